''' <summary>
''' Saves and restores games through the main window. PlayALittle starts a bot game, makes one
''' correct player entry and one bot move, and sets an opponent colour. It returns the board XML.
''' AssertSameGame compares a second window against frm on puzzle, scores, colour, bot and grid. The
''' tests cover Quick Save and Quick Load across a new window, the quick save written on close,
''' Quick Load with nothing saved, Save As and Load through the file dialogs, and cancelling those
''' dialogs.
''' </summary>
Public Class SaveLoadTests
    Inherits MainWindowTest

    ''' <summary>
    ''' A game with one right entry of each side, and the opponent's colour changed.
    ''' </summary>
    Private Function PlayALittle() As String
        StartBotGame(frm, "BrightBot", 1)
        ' The timer stays off so the bot moves only when the test ticks it.
        frm.BotTimer.Enabled = False
        Dim cell As SudCell = EmptyCell(Board(frm))
        TapCell(frm, cell)
        ' Adding the answer to Keys.D0 gives the digit key: an answer of 7 gives Keys.D7, so the
        ' entry is correct.
        PressKey(frm, CType(Keys.D0 + cell.Ans, Keys))
        CallPrivate(frm, "BotTimer_Tick", frm, EventArgs.Empty)
        ' It is turned off again after the tick so no further bot moves happen.
        frm.BotTimer.Enabled = False
        ' A non-default colour shows whether the skin setting survives saving.
        CType(GetField(frm, "skinCell"), SkinCell).OpponentColor = Color.FromArgb(9, 8, 7)
        Return Board(frm).XML()
    End Function

    Private Sub AssertSameGame(ByVal again As frmSudoku, ByVal grid As String)
        Dim sud As Sudoku = Board(again)
        ' The restored game must be the puzzle PlayALittle started.
        Assert.Equal(1956001L, sud.PuzzleNumber)
        Assert.Equal(Score(frm, "myScore"), Score(again, "myScore"))
        Assert.Equal(Score(frm, "oppScore"), Score(again, "oppScore"))
        Assert.Equal(Color.FromArgb(9, 8, 7).ToArgb, CType(GetField(again, "skinCell"), SkinCell).OpponentColor.ToArgb)
        Assert.Equal("BrightBot", CType(GetField(again, "SudBot"), SudokuBot).Name)
        ' Only the XML before "<Info>" is compared. Both strings are cut at the offset found in
        ' grid.
        Assert.Equal(grid.Substring(0, grid.IndexOf("<Info>")), sud.XML().Substring(0, grid.IndexOf("<Info>")))
        ' After a load the bot timer must be running again.
        Assert.True(again.BotTimer.Enabled)
    End Sub

    <Fact>
    Public Sub QuickSave_ThenQuickLoadAfterARestart_BringsTheGameBack()
        Dim grid As String = PlayALittle()
        CallPrivate(frm, "mnuQuickSave_Click", frm, EventArgs.Empty)
        ' Quick Load over unsaved moves asks first, and No keeps them.
        SetField(frm, "modified", True)
        Dim shown As List(Of String) = Answering(Sub() CallPrivate(frm, "mnuQuickLoad_Click", frm, EventArgs.Empty), Sub(f As Form) ClickButton(f, "No"))
        Assert.Equal({"OK To End Existing Game?"}, shown)
        Assert.True(CBool(GetField(frm, "modified")))
        ' A fresh main window plays the restarted program, so the game can only come back from the
        ' saved file.
        Dim again As frmSudoku = StartMainForm()
        Try
            CallPrivate(again, "mnuQuickLoad_Click", again, EventArgs.Empty)
            AssertSameGame(again, grid)
        Finally
            again.BotTimer.Enabled = False
            again.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ClosingTheWindowQuickSaves()
        PlayALittle()
        ' Closing the form must write current.sud in the app folder. Player(1) is the bot.
        frm.Close()
        Dim saved As New Sudoku()
        saved.Load(IO.Path.Combine(AppFolder, "current.sud"))
        Assert.Equal(1956001L, saved.PuzzleNumber)
        Assert.Equal("BrightBot", saved.Player(1).Name)
    End Sub

    <Fact>
    Public Sub QuickLoad_BeforeAnySave_SaysSo()
        Dim shown As List(Of String) = Answering(Sub() CallPrivate(frm, "mnuQuickLoad_Click", frm, EventArgs.Empty), Sub(f As Form) ClickButton(f, "OK"))
        Assert.Equal({"No puzzle has been saved by Quick Save"}, shown)
        ' A failed Quick Load leaves the splash screen up.
        Assert.True(CBool(GetField(frm, "inSplashScreen")))
    End Sub

    <Fact>
    Public Sub SaveAs_ThenLoad_ThroughTheFileDialogs()
        Dim grid As String = PlayALittle()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "saved game.sud")
        ' Deleting the file first means the Exists check proves this save wrote it.
        IO.File.Delete(file)
        SetField(frm, "currFileName", file)
        Answering(Sub() CallPrivate(frm, "mnuFileSave_Click", frm, EventArgs.Empty), Sub(f As Form) ClickButton(f, "Save"))
        Assert.True(IO.File.Exists(file))

        Dim again As frmSudoku = StartMainForm()
        Try
            ' Presetting the dialog's file name lets the Open click pick the saved file.
            again.OpenFileDialog.FileName = file
            Answering(Sub() CallPrivate(again, "mnuFileLoad_Click", again, EventArgs.Empty), Sub(f As Form) ClickButton(f, "Open"))
            AssertSameGame(again, grid)
        Finally
            again.BotTimer.Enabled = False
            again.Dispose()
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub SaveAsAndLoad_CancelDoesNothing()
        PlayALittle()
        Dim sud As Sudoku = Board(frm)
        Answering(Sub() CallPrivate(frm, "mnuFileSave_Click", frm, EventArgs.Empty), Sub(f As Form) ClickButton(f, "Cancel"))
        Answering(Sub() CallPrivate(frm, "mnuFileLoad_Click", frm, EventArgs.Empty), Sub(f As Form) ClickButton(f, "Cancel"))
        ' Neither dialog records a file name on Cancel, and the game and its modified flag stay as
        ' played.
        Assert.Null(GetField(frm, "currFileName"))
        Assert.Equal(1956001L, sud.PuzzleNumber)
        Assert.True(CBool(GetField(frm, "modified")))
    End Sub

End Class
