''' <summary>
''' Starts other programs, such as the browser that shows the help page.
''' </summary>
Public Class Process

    ''' <summary>
    ''' Starts program, found on the PATH, with arguments and returns at once. True when it started.
    ''' </summary>
    Public Shared Function CreateProc(ByVal program As String, ByVal arguments As String, ByVal info As Object) As Boolean
        Dim start As New System.Diagnostics.ProcessStartInfo(program, arguments)
        start.UseShellExecute = False
        Return Not System.Diagnostics.Process.Start(start) Is Nothing
    End Function

End Class
