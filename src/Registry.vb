''' <summary>
''' Reads values from the registry.
''' </summary>
Public Class Registry

    Public Enum RootKey
        CurrentUser
    End Enum

    ''' <summary>
    ''' The text of value name under key, for example key "ControlPanel\Owner" and name "Owner";
    ''' "" when the key or value is missing.
    ''' </summary>
    Public Shared Function GetString(ByVal root As RootKey, ByVal key As String, ByVal name As String) As String
        Dim regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(key)
        If regKey Is Nothing Then Return ""
        Dim value As Object = regKey.GetValue(name, "")
        regKey.Close()
        Return value.ToString
    End Function

End Class
