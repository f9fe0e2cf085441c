' On startup, writes a DWORD value of 9999, named after this executable's file name, under the
' current user's Internet Explorer FEATURE_BROWSER_EMULATION key. On shutdown, deletes that value
' again. Both handlers swallow every exception.
Namespace My
    Partial Friend Class MyApplication

        Private Sub MyApplication_Shutdown(sender As Object, e As EventArgs) Handles Me.Shutdown
            Try
                ' If the key is absent, Key is Nothing and the resulting exception is swallowed.
                Using Key = My.Computer.Registry.CurrentUser.OpenSubKey(
              "Software\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION", True)

                    ' Uses the file name alone, matching the value name written at startup.
                    Key.DeleteValue(
                  My.Computer.FileSystem.GetFileInfo(
                    Diagnostics.Process.GetCurrentProcess.MainModule.FileName).Name)

                End Using
            Catch ex As Exception

            End Try

        End Sub

        Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            Try
                ' CreateSubKey opens the key if it already exists, so repeated starts overwrite
                ' the value.
                Using Key = My.Computer.Registry.CurrentUser.CreateSubKey(
              "Software\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION",
              Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                    If Key IsNot Nothing Then

                        Key.SetValue(
                      My.Computer.FileSystem.GetFileInfo(
                        Diagnostics.Process.GetCurrentProcess.MainModule.FileName).Name,
                      9999, Microsoft.Win32.RegistryValueKind.DWord)
                    End If
                End Using
            Catch ex As Exception

            End Try

        End Sub

    End Class
End Namespace
