''' <summary>
''' Starts other programs, such as the browser that shows the help page.
''' </summary>
Public Class Process

    ''' <summary>
    ''' Starts program, found on the PATH, with arguments and returns at once. True when it started.
    ''' </summary>
    Public Shared Function CreateProc(ByVal program As String, ByVal arguments As String, ByVal info As Object) As Boolean
        ' Mono splits the arguments as a shell does, where a backslash escapes the next character,
        ' so the backslashes of Windows paths are doubled to reach the program as they are.
        Dim start As New System.Diagnostics.ProcessStartInfo(program, arguments.Replace("\", "\\"))
        start.UseShellExecute = False
        Return Not System.Diagnostics.Process.Start(start) Is Nothing
    End Function

End Class
