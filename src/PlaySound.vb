''' <summary>
''' Plays the program's sounds, which are WAV files embedded in the program as resources.
''' </summary>
Public Class PlaySound

    ''' <summary>
    ''' Plays the embedded WAV file name, for example "clicker.wav", without waiting for it to end.
    ''' A resource that is missing plays nothing.
    ''' </summary>
    Public Shared Sub PlayWavResource(ByVal name As String)
        Dim wav As System.IO.Stream = GetType(PlaySound).Assembly.GetManifestResourceStream(GetType(PlaySound), name)
        If wav Is Nothing Then Exit Sub
        Dim player As New System.Media.SoundPlayer(wav)
        player.Play()
    End Sub

End Class
