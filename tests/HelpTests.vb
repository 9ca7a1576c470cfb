''' <summary>
''' Checks that the Help commands start a browser on the help page, and that About and Purchase
''' Information each show their message. The first test puts a fake Iexplore.exe shell script first
''' on PATH. Each launch appends its arguments as one line to a "pages" file in a temporary folder,
''' so the test reads that file to see which pages were opened and in what order. The second test
''' answers each message box with OK and checks the collected texts.
''' </summary>
Public Class HelpTests
    Inherits MainWindowTest

    <Fact>
    Public Sub HelpContents_AndTheLinkDialogsHelp_StartTheBrowserWithTheHelpPage()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(folder)
        Dim browser As String = IO.Path.Combine(folder, "Iexplore.exe")
        ' The script echoes all of its arguments on one line and appends it to folder/pages, so
        ' the file holds one line per launch.
        IO.File.WriteAllText(browser, "#!/bin/sh" & vbLf & "echo ""$*"" >> """ & folder & "/pages""" & vbLf)
        ' Shell waits for chmod to finish, so the script is executable before any Help command
        ' runs.
        Shell("chmod +x """ & browser & """", AppWinStyle.Hide, True)
        Dim oldPath As String = Environment.GetEnvironmentVariable("PATH")
        ' The folder goes before the old PATH, using the ":" separator, so this script is found
        ' ahead of any real browser.
        Environment.SetEnvironmentVariable("PATH", folder & ":" & oldPath)
        Dim dialog As New frmConnection()
        Try
            ' The browser starts on its own, so this polls up to 50 times at 100 ms, about five
            ' seconds. Splitting on LF gives one more piece than there are finished lines: "p\n"
            ' splits into 2 pieces, which is more than a count of 1. On timeout it returns
            ' whatever text it has, and the assertion then shows that text.
            Dim pages As Func(Of Integer, String) = Function(count As Integer)
                                                         Dim text As String = ""
                                                         For i As Integer = 1 To 50
                                                             If IO.File.Exists(folder & "/pages") Then text = IO.File.ReadAllText(folder & "/pages")
                                                             If text.Split(CChar(vbLf)).Length > count Then Exit For
                                                             Threading.Thread.Sleep(100)
                                                         Next
                                                         Return text
                                                     End Function
            Dim page As String = AppFolder & "\SudokuSniperHelp.htm"
            CallPrivate(frm, "mnuContents_Click", frm, EventArgs.Empty)
            Assert.Equal(page & vbLf, pages(1))
            CallPrivate(dialog, "btnHelp_Click", dialog, EventArgs.Empty)
            ' The file keeps growing, so the second check expects both launches, the dialog's one
            ' adding the "#human" anchor.
            Assert.Equal(page & vbLf & page & "#human" & vbLf, pages(2))
            ' The anchor the dialog opens must exist in the shipped help file.
            Assert.Contains("<a name=""human"">", IO.File.ReadAllText(IO.Path.Combine(AppFolder, "SudokuSniperHelp.htm")))
        Finally
            ' Restoring PATH stops later tests from launching the fake browser.
            Environment.SetEnvironmentVariable("PATH", oldPath)
            dialog.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub AboutAndPurchaseInformation_ShowTheirMessages()
        Dim shown As List(Of String) = Answering(Sub()
                                                     CallPrivate(frm, "mnuAbout_Click", frm, EventArgs.Empty)
                                                     CallPrivate(frm, "mnuRego_Click", frm, EventArgs.Empty)
                                                 End Sub, Sub(f As Form) ClickButton(f, "OK"))
        ' Each menu command must show exactly one message.
        Assert.Equal(2, shown.Count)
        Assert.StartsWith("Sudoku Sniper Release 1.0", shown(0))
        Assert.StartsWith("You are currently using a trial version of Sudoku Sniper.", shown(1))
    End Sub

End Class
