' Launches Rotator.exe from the install folder stored under the current user's registry key, and
' on failure offers to show the error message.
Imports Microsoft.Win32

Module MainModule
    Public Sub Main()
        Dim regKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\example.team\G-Rotator", False)
        Try
            ' If the key is absent, regKey is Nothing, so this call throws and the Catch reports
            ' it.
            Process.Start(regKey.GetValue("InstalledDir") + "\Rotator.exe", "")
        Catch ex As Exception
            If MsgBox("Could not start G-Rotator. Would you like to view details of this error?", MsgBoxStyle.YesNoCancel + MsgBoxStyle.Critical, "Error") = MsgBoxResult.Yes Then
                MsgBox(ex.Message)
            End If
        End Try
        ' Guards the close because the key may never have opened.
        If regKey IsNot Nothing Then
            regKey.Close()
        End If
        regKey = Nothing
    End Sub
End Module
