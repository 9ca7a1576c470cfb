''' <summary>
''' Plays the main window as a user would, through the helpers of FormHelpers and GameHelpers: menu
''' handlers, taps, keys and toolbar clicks are private methods called by reflection, and Sniper
''' Options and message boxes are answered while the call runs. Each test gets a newly started
''' window in a reset program folder, so PuzzlesSelected.dat and Prefs.xml start absent. Most tests
''' start a bot game and then turn BotTimer off, since its ticks let the bot fill cells and would
''' change the board and scores under the checks.
''' </summary>
Public Class GameTests
    Inherits MainWindowTest

    <Fact>
    Public Sub NewGame_StartsTheNextTrialPuzzleOfTheLevelAgainstTheChosenBot()
        ' No message box is shown; level 1 starts with its first trial number, and
        ' PuzzlesSelected.dat records each number used, with a comma before it.
        Assert.Empty(StartBotGame(frm, "BozoBot", 1))
        Assert.Equal(1956001L, Board(frm).PuzzleNumber)
        Assert.Equal("BozoBot", CType(GetField(frm, "SudBot"), SudokuBot).Name)
        Assert.True(frm.BotTimer.Enabled)
        Assert.False(CBool(GetField(frm, "inSplashScreen")))
        Assert.Equal(",1956001", IO.File.ReadAllText(IO.Path.Combine(AppFolder, "PuzzlesSelected.dat")))

        StartBotGame(frm, "BozoBot", 1)
        Assert.Equal(1963551L, Board(frm).PuzzleNumber)
    End Sub

    <Fact>
    Public Sub NewGame_CancelKeepsTheCurrentGame()
        StartBotGame(frm, "BabyBot", 0)
        Dim sud As Sudoku = Board(frm)
        Answering(Sub() CallPrivate(frm, "mnuNewGame_Click", frm, EventArgs.Empty),
                  Sub(f As Form) CType(f, frmSniperOpts).btnCan.PerformClick())
        ' Cancel leaves the same board and number, and adds nothing to PuzzlesSelected.dat.
        Assert.Equal(1952650L, sud.PuzzleNumber)
        Assert.Equal(",1952650", IO.File.ReadAllText(IO.Path.Combine(AppFolder, "PuzzlesSelected.dat")))
    End Sub

    <Fact>
    Public Sub SniperOptions_EngageWithoutMyColorAsksForIt()
        Dim opts As New frmSniperOpts()
        opts.Show()
        opts.tMyColor.Text = ""
        Dim shown As List(Of String) = Answering(Sub() opts.btnStart.PerformClick(), Sub(f As Form) ClickButton(f, "OK"))
        Assert.Equal({"Select your color first"}, shown)
        Assert.False(opts.accept)
        opts.Dispose()
    End Sub

    <Fact>
    Public Sub SniperOptions_PaletteClickAndTypedColorSetTheBox()
        Dim opts As New frmSniperOpts()
        opts.Show()
        ' Focusing the bot colour box makes it the one the palette click fills; the colour is
        ' written as R,G,B.
        CallPrivate(opts, "ColorGotFocus", opts.tBotColor, EventArgs.Empty)
        CallPrivate(opts, "picPalette_MouseUp", opts.picPalette, New MouseEventArgs(MouseButtons.Left, 1, 25, 5, 0))
        Assert.Equal("0,128,0", opts.tBotColor.Text)
        opts.tMyColor.Text = "1,2,3"
        CallPrivate(opts, "ColorLostFocus", opts.tMyColor, EventArgs.Empty)
        Assert.Equal(Color.FromArgb(1, 2, 3).ToArgb, opts.tMyColor.BackColor.ToArgb)
        opts.Dispose()
    End Sub

    <Fact>
    Public Sub TrialPuzzles_AfterThreeALevelTheFirstRepeatsWithAMessage()
        Dim seeds As New List(Of Long)
        Dim shown As List(Of String) = Answering(Sub()
                                                     For i As Integer = 1 To 4
                                                         ' GetTrialSeed takes a Short level; four calls at
                                                         ' level 3 give its three numbers in turn and then
                                                         ' the first again, with one message.
                                                         seeds.Add(CLng(CallPrivate(frm, "GetTrialSeed", 3S)))
                                                     Next
                                                 End Sub, Sub(f As Form) ClickButton(f, "OK"))
        Assert.Equal({1998203L, 1981803L, 1988003L, 1998203L}, seeds)
        Assert.Single(shown)
        Assert.StartsWith("All games for this puzzle level already played", shown(0))
    End Sub

    <Fact>
    Public Sub EnteringValues_ByTapAndKeys_ScoresRightAndWrongDigits()
        StartBotGame(frm, "BabyBot", 0)
        frm.BotTimer.Enabled = False
        Dim cell As SudCell = EmptyCell(Board(frm))
        TapCell(frm, cell)
        ' Ans Mod 9 + 1 is never the answer; a wrong digit costs 3 points and leaves the cell
        ' empty.
        PressKey(frm, CType(Keys.D0 + (cell.Ans Mod 9 + 1), Keys))
        Assert.Equal(-3, Score(frm, "myScore"))
        Assert.Equal(0S, cell.Value)

        ' The right digit fills the cell as player 0 and adds one: -3 + 1 = -2.
        PressKey(frm, CType(Keys.D0 + cell.Ans, Keys))
        Assert.Equal(cell.Ans, cell.Value)
        Assert.Equal(0S, cell.Player)
        Assert.Equal(-2, Score(frm, "myScore"))
        ' A pencil mark leaves a right answer in place.
        ClickTool(frm, frm.tbPencil)
        PressKey(frm, Keys.D5)
        Assert.Equal(cell.Ans, cell.Value)

        Dim other As SudCell = EmptyCell(Board(frm))
        PressKey(frm, If(other.Col > cell.Col Or other.Row > cell.Row, Keys.Right, Keys.Down))
        ' x = 2 * 24 + 5 taps the third number, 3, of the input strip, whose numbers are 24 px
        ' apart; with the pencil on, 3 and then key 5 become the candidates "35".
        CallPrivate(frm, "picInput_MouseUp", frm, New MouseEventArgs(MouseButtons.Left, 1, 2 * 24 + 5, 5, 0))
        PressKey(frm, Keys.D5)
        Dim marked As SudCell = CType(GetField(frm, "currCell"), SudCell)
        Assert.Equal("35", marked.Possible)
        Assert.Equal(0S, marked.Value)
        ' Candidate marks sit three to a row: 3 at the top right of the cell, 5 in the middle.
        Dim x As Integer = (marked.Col - 1) * 26 + ((marked.Col - 1) \ 3) * 2 + 1
        Dim y As Integer = (marked.Row - 1) * 26 + ((marked.Row - 1) \ 3) * 2 + 1
        Assert.True(Inked(frm, x + 18, y + 1, 6, 7))
        Assert.True(Inked(frm, x + 10, y + 8, 7, 8))
        Assert.False(Inked(frm, x + 2, y + 1, 7, 6))
        PressKey(frm, Keys.Delete)
        Assert.Equal("", marked.Possible)
    End Sub

    ''' <summary>
    ''' Whether the board shows anything but the cell background in the rectangle.
    ''' </summary>
    Private Shared Function Inked(ByVal frm As frmSudoku, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer) As Boolean
        Dim image As Bitmap = CType(frm.picGrid.Image, Bitmap)
        Dim back As Integer = CType(GetField(frm, "skinCell"), SkinCell).BackColor.ToArgb
        For px As Integer = x To x + w - 1
            For py As Integer = y To y + h - 1
                If image.GetPixel(px, py).ToArgb <> back Then Return True
            Next
        Next
        Return False
    End Function

    <Fact>
    Public Sub Bonus_CompletingARowOfOwnCellsScoresThree()
        StartBotGame(frm, "BabyBot", 0)
        frm.BotTimer.Enabled = False
        Dim last As SudCell = EmptyCell(Board(frm))
        For col As Short = 1 To 9
            Dim cell As SudCell = Board(frm)(last.Row, col)
            ' The row's other empty cells are filled straight into the grid, so the key entry
            ' below completes a row of own cells and myScore ends at 3.
            If cell IsNot last AndAlso cell.Value = 0 Then cell.Value = cell.Ans
        Next
        TapCell(frm, last)
        PressKey(frm, CType(Keys.D0 + last.Ans, Keys))
        Assert.Equal(3, Score(frm, "myScore"))

        ' A row holding an opponent's cell gives no bonus.
        Dim cell2 As SudCell = EmptyCell(Board(frm), last.Row)
        For col As Short = 1 To 9
            Dim cell As SudCell = Board(frm)(cell2.Row, col)
            ' Here the row's other cells belong to player 1, so the entry adds only its single
            ' point: 3 + 1 = 4.
            If cell IsNot cell2 AndAlso cell.Value = 0 Then cell.Value = cell.Ans : cell.Player = 1
        Next
        TapCell(frm, cell2)
        PressKey(frm, CType(Keys.D0 + cell2.Ans, Keys))
        Assert.Equal(4, Score(frm, "myScore"))
    End Sub

    <Fact>
    Public Sub ActiveNumberMode_EachTapPlacesThePickedNumber()
        StartBotGame(frm, "BabyBot", 0)
        frm.BotTimer.Enabled = False
        ClickTool(frm, frm.tbInp)
        Assert.True(CBool(GetField(frm, "activeNumberMode")))
        Dim cell As SudCell = EmptyCell(Board(frm))
        ' In active number mode the number is picked first on the input strip, at (Ans - 1) * 24 +
        ' 5, e.g. 77 for a 4, and then a tap on the cell places it for one point.
        CallPrivate(frm, "picInput_MouseUp", frm, New MouseEventArgs(MouseButtons.Left, 1, (cell.Ans - 1) * 24 + 5, 5, 0))
        TapCell(frm, cell)
        Assert.Equal(cell.Ans, cell.Value)
        Assert.Equal(1, Score(frm, "myScore"))
    End Sub

    <Fact>
    Public Sub Bot_FillsASolvableCellAndScores()
        StartBotGame(frm, "BestBot", 0)
        frm.BotTimer.Enabled = False
        Dim bot As SudokuBot = CType(GetField(frm, "SudBot"), SudokuBot)
        Dim cell As SudCell = bot.NextCell
        Assert.Equal(0S, cell.Value)
        ' One tick of the timer writes the prepared cell as player 1, records it as prevOppCell
        ' and leaves the timer running.
        CallPrivate(frm, "BotTimer_Tick", frm, EventArgs.Empty)
        Assert.Equal(cell.Ans, cell.Value)
        Assert.Equal(1S, cell.Player)
        Assert.Same(cell, GetField(frm, "prevOppCell"))
        Assert.True(Score(frm, "oppScore") >= 1)
        Assert.True(frm.BotTimer.Enabled)

        ' The link dialog left without connecting keeps the bot playing.
        Answering(Sub() CallPrivate(frm, "mnuConnect_Click", frm, EventArgs.Empty), Sub(f As Form) CType(f, frmConnection).btnOK.PerformClick())
        Assert.True(frm.BotTimer.Enabled)
    End Sub

    <Fact>
    Public Sub BotDelay_ShorterForHigherSkill_AndAFreebieForALoneGap()
        Dim sud As New Sudoku()
        sud.GenerateNew(0, 1952650)
        Dim baby As New SudokuBot(sud) With {.Name = "BabyBot"}
        Dim best As New SudokuBot(sud) With {.Name = "BestBot"}
        baby.Initialize()
        best.Initialize()
        ' PrepareNextSolvableCell returns a delay that depends on the bot's name: here BabyBot's
        ' lands in 20 to 60 and BestBot's in 1 to 15.
        Dim slow As Short = baby.PrepareNextSolvableCell()
        Dim fast As Short = best.PrepareNextSolvableCell()
        Assert.InRange(slow, 20S, 60S)
        Assert.InRange(fast, 1S, 15S)
        ' The chosen cell is one the elimination rules solve.
        Dim chosen As SudCell = best.NextCell
        ' After the three candidate passes the chosen cell's only candidate is its answer.
        sud.CalculatePossibles()
        sud.CalcPossiblesLevel2()
        sud.CalcPossiblesLevel3()
        Assert.Equal(chosen.Ans.ToString, chosen.Possible)

        sud.SolveKnown()
        sud(4, 4).Value = 0
        ' With one gap left at (4,4), both bots pick it and the delay drops to 12 for BabyBot and
        ' 2 for BestBot.
        Assert.Equal(12S, baby.PrepareNextSolvableCell())
        Assert.Same(sud(4, 4), baby.NextCell)
        Assert.Equal(2S, best.PrepareNextSolvableCell())
    End Sub

    <Fact>
    Public Sub Pause_FromTheToolbarOrLosingFocus_StopsTheBot_AndATapOrFocusResumes()
        StartBotGame(frm, "BabyBot", 0)
        ' tbInfo pauses the game: the bot timer stops and the main menu is disabled until a tap on
        ' the grid resumes.
        ClickTool(frm, frm.tbInfo)
        Assert.True(CBool(GetField(frm, "paused")))
        Assert.False(frm.BotTimer.Enabled)
        Assert.False(frm.mnuMain.Enabled)
        TapCell(frm, Board(frm)(1, 1))
        Assert.False(CBool(GetField(frm, "paused")))
        Assert.True(frm.BotTimer.Enabled)
        Assert.True(frm.mnuMain.Enabled)

        ' Losing focus pauses too, and getting it back resumes.
        CallPrivate(frm, "frmSudoku_Deactivate", frm, EventArgs.Empty)
        Assert.True(CBool(GetField(frm, "paused")))
        CallPrivate(frm, "frmSudoku_Activated", frm, EventArgs.Empty)
        Assert.False(CBool(GetField(frm, "paused")))
        Assert.True(frm.BotTimer.Enabled)
    End Sub

    <Fact>
    Public Sub GameOver_AFullGridEndsTheGame()
        StartBotGame(frm, "BabyBot", 0)
        Dim sud As Sudoku = Board(frm)
        Dim last As SudCell = EmptyCell(sud)
        For row As Short = 1 To 9
            For col As Short = 1 To 9
                ' Every cell but one is filled directly, so the key entry completes the grid,
                ' which ends the battle, pauses and stops the bot.
                If sud(row, col) IsNot last Then sud(row, col).Value = sud(row, col).Ans
            Next
        Next
        TapCell(frm, last)
        PressKey(frm, CType(Keys.D0 + last.Ans, Keys))
        Assert.False(CBool(GetField(frm, "inBattle")))
        Assert.True(CBool(GetField(frm, "paused")))
        Assert.False(frm.BotTimer.Enabled)
    End Sub

    <Fact>
    Public Sub Preferences_WrittenOnCloseAndReadAtTheNextStart()
        StartBotGame(frm, "BrainyBot", 2)
        frm.BotTimer.Enabled = False
        ClickTool(frm, frm.tbInp)
        CType(GetField(frm, "skinCell"), SkinCell).InputColor = Color.FromArgb(10, 20, 30)
        ' Closing writes Prefs.xml; the second window must read back level, bot, input mode with
        ' its pushed button, and the skin's input colour.
        frm.Close()
        Dim again As frmSudoku = StartMainForm()
        Try
            Assert.Equal(2S, CShort(GetField(again, "difficulty")))
            Assert.Equal("BrainyBot", CType(GetField(again, "SudBot"), SudokuBot).Name)
            Assert.True(CBool(GetField(again, "activeNumberMode")))
            Assert.True(again.tbInp.Pushed)
            Assert.Equal(Color.FromArgb(10, 20, 30).ToArgb, CType(GetField(again, "skinCell"), SkinCell).InputColor.ToArgb)
        Finally
            ' Disposed in Finally so a failed Assert doesn't leave the second window open; the
            ' base Dispose handles the first.
            again.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub Exit_WithUnsavedMovesAsksFirst_AndNoKeepsTheGame()
        StartBotGame(frm, "BabyBot", 0)
        SetField(frm, "modified", True)
        Dim shown As List(Of String) = Answering(Sub() CallPrivate(frm, "mnuExit_Click", frm, EventArgs.Empty), Sub(f As Form) ClickButton(f, "No"))
        Assert.Equal({"OK To End Existing Game?"}, shown)
        ' Answering No keeps the window open, and since nothing closed, no Prefs.xml is written.
        Assert.False(IO.File.Exists(IO.Path.Combine(AppFolder, "Prefs.xml")))
        Assert.True(frm.Visible)
    End Sub

End Class
