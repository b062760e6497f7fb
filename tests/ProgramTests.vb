Imports System.Collections.Concurrent
Imports System.IO
Imports System.Threading
Imports Microsoft.Win32
Imports Xunit

' Both programs run from this folder, as built, the way the README starts them. The tests
' share the rotator's settings key, so they stay in one class and never run at the same time.
Public Class ProgramTests
	Implements IDisposable

	Const LoaderKey As String = "Software\example.team\G-Rotator"
	Const RotatorKey As String = "Software\caltetec\G-Rotator"
	Private ReadOnly folder As String = AppDomain.CurrentDomain.BaseDirectory
	Private ReadOnly sensorFile As String = Path.GetTempFileName()
	Private ReadOnly printed As New ConcurrentQueue(Of String)
	Private rotator As Process

	Private Function Start(program As String) As Process
		Dim info As New ProcessStartInfo("mono", Path.Combine(folder, program)) With {.UseShellExecute = False, .RedirectStandardOutput = True}
		info.EnvironmentVariables("GSENSOR_FILE") = sensorFile
		info.EnvironmentVariables("MONO_IOMAP") = "all"
		Return Process.Start(info)
	End Function

	' Replaces the sensor file at once, so that the rotator never reads it half written.
	Private Sub Tilt(reading As String)
		File.WriteAllText(sensorFile & ".new", reading)
		File.Replace(sensorFile & ".new", sensorFile, Nothing)
	End Sub

	' What the rotator prints while the phone lies flat, is tilted by the reading, and lies flat again.
	Private Function Turns(reading As String) As String()
		Dim line As String = Nothing
		Do While printed.TryDequeue(line) : Loop
		Tilt(reading)
		Thread.Sleep(500)
		Tilt("0 0 9.8")
		Thread.Sleep(250)
		Return printed.ToArray()
	End Function

	<Fact>
	Public Sub LoaderStartsTheRotator()
		Dim installed As RegistryKey = Registry.CurrentUser.CreateSubKey(LoaderKey)
		installed.SetValue("InstalledDir", folder & "/")
		installed.Close()
		' The rotator's own key is left for it to create, as on a first run.
		Tilt("0 0 9.8")
		Start("GRotatorLoader.exe").WaitForExit()
		Dim id As Object = Nothing
		Assert.True(SpinWait.SpinUntil(Function()
			Using settings As RegistryKey = Registry.CurrentUser.OpenSubKey(RotatorKey)
				id = settings?.GetValue("ProcessId")
			End Using
			Return id IsNot Nothing
		End Function, 10000))
		rotator = Process.GetProcessById(CInt(id))
		Assert.False(rotator.HasExited)
	End Sub

	<Fact>
	Public Sub RotatorTurnsTheScreenWhenTheTiltPassesTheSensitivity()
		Dim settings As RegistryKey = Registry.CurrentUser.CreateSubKey(RotatorKey)
		settings.SetValue("TimerDuration", "50")
		settings.SetValue("Sensitivity", "3")
		settings.Close()
		Tilt("4 0 9.8")
		rotator = Start("Rotator.exe")
		AddHandler rotator.OutputDataReceived, Sub(sender, e) If e.Data IsNot Nothing Then printed.Enqueue(e.Data)
		rotator.BeginOutputReadLine()
		Assert.True(SpinWait.SpinUntil(Function() printed.Count > 0, 10000))
		Assert.Empty(Turns("3 -3 9.8"))
		Assert.Equal({"ScreenOrientation = Angle90"}, Turns("4 0 9.8").Distinct())
		Assert.Equal({"ScreenOrientation = Angle270"}, Turns("-4 0 9.8").Distinct())
		Assert.Equal({"ScreenOrientation = Angle0"}, Turns("0 4 0").Distinct())
		Assert.Equal({"ScreenOrientation = Angle180"}, Turns("0 -4 0").Distinct())
		Dim both() As String = Turns("4 -4 0")
		Assert.Equal("ScreenOrientation = Angle90", both.First())
		Assert.Equal("ScreenOrientation = Angle180", both.Last())
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		If rotator IsNot Nothing AndAlso Not rotator.HasExited Then rotator.Kill()
		Registry.CurrentUser.DeleteSubKeyTree(LoaderKey, False)
		Registry.CurrentUser.DeleteSubKeyTree(RotatorKey, False)
		File.Delete(sensorFile)
	End Sub
End Class
