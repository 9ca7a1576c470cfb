''' <summary>
''' STAND-IN for the seller's registration (licence keys bought from the seller). The real key
''' check can't be had here, so ValidKey never accepts a key: a build with TRIAL_VERSION False
''' stays unregistered.
''' </summary>
Public Class Licencing

    ''' <summary>
    ''' The key stored in regFile, or "" when there is none.
    ''' </summary>
    Public Function ReadLicenceKey(ByVal regFile As String) As String
        If Not System.IO.File.Exists(regFile) Then Return ""
        Return System.IO.File.ReadAllText(regFile).Trim
    End Function

    ''' <summary>
    ''' Asks for a key for the owner name id and stores it in regFile.
    ''' </summary>
    Public Function InputLicenceKey(ByVal regFile As String, ByVal id As String) As String
        Dim key As String = InputBox("Registration key for " & id, "Sudoku Sniper")
        If key.Length Then System.IO.File.WriteAllText(regFile, key)
        Return key
    End Function

    Public Function ValidKey(ByVal id As String, ByVal key As String) As Boolean
        Return False
    End Function

End Class
