' Stand-in for the phone's G-sensor SDK (a device): each reading is read afresh
' from the text file named by GSENSOR_FILE, which holds "x y z".
Imports System.Globalization
Imports System.IO

Namespace GSensorSDK
	Public Class GVector
		Public X, Y, Z As Single
	End Class

	Public Class HTCGSensor
		Public Function GetGVector() As GVector
			Dim parts() As String = File.ReadAllText(Environment.GetEnvironmentVariable("GSENSOR_FILE")).Split(New Char() {}, StringSplitOptions.RemoveEmptyEntries)
			Dim axes() As Single = Array.ConvertAll(parts, Function(p) Single.Parse(p, CultureInfo.InvariantCulture))
			Return New GVector With {.X = axes(0), .Y = axes(1), .Z = axes(2)}
		End Function
	End Class
End Namespace
