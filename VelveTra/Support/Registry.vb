' Reads and writes string values under keys of the current user's registry hive. Each call opens
' or creates its key and closes it in a Finally block, so the handle is released even when the
' read or write throws.
Namespace Support
Public Class Registry

    Function GetRegistryKey(ByVal tstrRegKey As String, ByVal tstrRegName As String) As String
        Dim lobjRegistryKey As Microsoft.Win32.RegistryKey

        lobjRegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(tstrRegKey, True)

        ' A missing key gives an empty string rather than an error. A missing value under an
        ' existing key gives whatever GetValue returns, which is Nothing.
        If lobjRegistryKey Is Nothing Then
            Return ""
        Else
            Try
                Return lobjRegistryKey.GetValue(tstrRegName)
            Finally
                lobjRegistryKey.Close()
            End Try
        End If

    End Function

    Sub SetRegistryKey(ByVal tstrRegKey As String, ByVal tstrRegName As String, ByVal tstrRegValue As String)
        Dim lobjRegistryKey As Microsoft.Win32.RegistryKey

        ' CreateSubKey opens the key if it exists and creates it otherwise, so a write does not
        ' fail because the key is missing.
        lobjRegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(tstrRegKey)

        Try
            lobjRegistryKey.SetValue(tstrRegName, tstrRegValue)
        Finally
            lobjRegistryKey.Close()
        End Try

    End Sub

End Class
End Namespace
