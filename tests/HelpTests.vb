Public Class HelpTests

    <Fact>
    Public Sub HelpContents_AndTheLinkDialogsHelp_StartTheBrowserWithTheHelpPage()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(folder)
        Dim browser As String = IO.Path.Combine(folder, "Iexplore.exe")
        IO.File.WriteAllText(browser, "#!/bin/sh" & vbLf & "echo ""$*"" >> """ & folder & "/pages""" & vbLf)
        Shell("chmod +x """ & browser & """", AppWinStyle.Hide, True)
        Dim oldPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", folder & ":" & oldPath)
        Dim frm As frmSudoku = StartMainForm()
        Dim dialog As New frmConnection()
        Try
            CallPrivate(frm, "mnuContents_Click", frm, EventArgs.Empty)
            CallPrivate(dialog, "btnHelp_Click", dialog, EventArgs.Empty)
            Dim pages As String = ""
            For i As Integer = 1 To 50
                If IO.File.Exists(folder & "/pages") Then pages = IO.File.ReadAllText(folder & "/pages")
                If pages.Split(CChar(vbLf)).Length > 2 Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Dim page As String = AppFolder & "\SudokuSniperHelp.htm"
            Assert.Equal(page & vbLf & page & "#human" & vbLf, pages)
            Assert.Contains("<a name=""human"">", IO.File.ReadAllText(IO.Path.Combine(AppFolder, "SudokuSniperHelp.htm")))
        Finally
            Environment.SetEnvironmentVariable("PATH", oldPath)
            dialog.Dispose()
            frm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub AboutAndPurchaseInformation_ShowTheirMessages()
        Dim frm As frmSudoku = StartMainForm()
        Try
            Dim shown As List(Of String) = Answering(Sub()
                                                         CallPrivate(frm, "mnuAbout_Click", frm, EventArgs.Empty)
                                                         CallPrivate(frm, "mnuRego_Click", frm, EventArgs.Empty)
                                                     End Sub, Sub(f As Form) ClickButton(f, "OK"))
            Assert.Equal(2, shown.Count)
            Assert.StartsWith("Sudoku Sniper Release 1.0", shown(0))
            Assert.StartsWith("You are currently using a trial version of Sudoku Sniper.", shown(1))
        Finally
            frm.Dispose()
        End Try
    End Sub

End Class
