Imports GSensorSDK
Imports Microsoft.Win32
Imports Microsoft.WindowsCE.Forms
Module MainModule

	Sub Main()
	' Main function	
		Dim appprops As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\caltetec\G-Rotator")
		Try
			appprops.SetValue("ProcessId", Str(System.Diagnostics.Process.GetCurrentProcess.Id))
		Catch ex As Exception
		If MsgBox("Could not access G-Rotator settings. Would you like to view details of this error?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Critical, "Error") = MsgBoxResult.Yes  Then
		MsgBox(ex.Message)
		End If
		End Try
		Dim gSensor As New HTCGSensor
		Dim x,y,z as Single
		x = 0
		y = 0
		z = 0
		' When a value is missing, the defaults of 500 ms and 7 are used, and both are converted
		' to Int16.
		Dim timerDur As Int16 = CInt(appprops.GetValue("TimerDuration", "500"))
		Dim sensitivity As Int16 = CInt(appprops.GetValue("Sensitivity" , "7"))
		appprops.Close()
		appprops = Nothing
		Do
			x = gSensor.GetGVector.X
			y = gSensor.GetGVector.Y
			z = gSensor.GetGVector.Z
			' The x test runs before the y test, so when both pass, the y orientation is set last
			' and wins: with sensitivity 7, x = 8 and y = 9 end at Angle0.
			If x > sensitivity Then
				Try
					SystemSettings.ScreenOrientation = ScreenOrientation.Angle90
				Catch ex As Exception
				End Try
			ElseIf x < (sensitivity * -1) Then
				Try
					SystemSettings.ScreenOrientation = ScreenOrientation.Angle270
				Catch ex As Exception
				End Try
			End If
			If y > sensitivity Then
				Try
					SystemSettings.ScreenOrientation = ScreenOrientation.Angle0
				Catch ex As Exception
				End Try
			ElseIf y < (sensitivity * -1) Then
				Try
					SystemSettings.ScreenOrientation = ScreenOrientation.Angle180
				Catch ex As Exception
				End Try
			End If
			' The loop polls the sensor forever with this pause between passes and has no exit.
			Threading.Thread.Sleep(timerDur)
		Loop
	End Sub

End Module
