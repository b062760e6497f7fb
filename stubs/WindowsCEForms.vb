' Stand-in for the phone's display setting (Microsoft.WindowsCE.Forms, part of the host):
' it prints each orientation it is given to standard output.
Namespace Microsoft.WindowsCE.Forms
	Public Enum ScreenOrientation
		Angle0
		Angle90
		Angle180
		Angle270
	End Enum

	Public Class SystemSettings
		Public Shared WriteOnly Property ScreenOrientation As ScreenOrientation
			Set(value As ScreenOrientation)
				Console.WriteLine("ScreenOrientation = " & value.ToString())
			End Set
		End Property
	End Class
End Namespace
