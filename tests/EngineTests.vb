''' <summary>
''' Checks the puzzle engine with no window open. NewPuzzle builds a grid from a puzzle number, and
''' Givens turns its 81 values into one string, 0 for an empty cell, so two grids compare whole. The
''' tests generate, solve by the elimination rules or with a guess, ask for hints, check answers and
''' round-trip a game through XML; where a test removes givens it calls ClearDerivedCells before
''' solving again.
''' </summary>
Public Class EngineTests

    Private Shared Function NewPuzzle(ByVal number As Long) As Sudoku
        Dim sud As New Sudoku()
        Assert.True(sud.GenerateNew(0, number))
        Return sud
    End Function

    Private Shared Function Givens(ByVal sud As Sudoku) As String
        Dim text As String = ""
        For row As Short = 1 To 9
            For col As Short = 1 To 9
                text &= sud(row, col).Value
            Next
        Next
        Return text
    End Function

    <Fact>
    Public Sub GenerateNew_SameNumberGivesSamePuzzleThatSolvesToItsAnswers()
        ' Generation depends only on the number: the same number twice gives the same givens, and
        ' a last digit 0 gives Beginner.
        Dim sud As Sudoku = NewPuzzle(1952650)
        Assert.Equal(Givens(NewPuzzle(1952650)), Givens(sud))
        Assert.Equal(Sudoku.level.Beginner, sud.Difficulty)
        Assert.True(sud.SolveKnown())
        Assert.True(sud.CheckValues())
        Assert.True(sud.CheckSolution())

        ' An Advanced puzzle keeps no mirrored pair of givens that it could do without.
        sud = NewPuzzle(19037112)
        ' Rows 1 to 5 against their mirror (10 - row, 10 - col) reach every point-symmetric pair,
        ' e.g. (2,3) with (8,7); (5,5) pairs with itself.
        For row As Short = 1 To 5
            For col As Short = 1 To 9
                Dim cell As SudCell = sud(row, col)
                Dim pair As SudCell = sud(10 - row, 10 - col)
                If cell.Fixed Then
                    cell.Fixed = False : pair.Fixed = False
                    ' Once both givens of a pair are taken away the rules must fail, showing the
                    ' pair is needed; the assert message names the cell.
                    sud.ClearDerivedCells()
                    Assert.False(sud.SolveKnown(), row & "," & col)
                    cell.Fixed = True : pair.Fixed = True
                    cell.Value = cell.Ans : pair.Value = pair.Ans
                End If
            Next
        Next
    End Sub

    <Fact>
    Public Sub GenerateNew_EveryTrialPuzzleNumberGenerates()
        ' Three numbers for each last digit 0 to 3, and that digit is the level, e.g. 1998203 is
        ' level 3.
        For Each number As Long In New Long() {1952650, 1959050, 1960950, 1956001, 1963551, 1965151, 1967952, 1969702, 1972752, 1998203, 1981803, 1988003}
            Dim sud As Sudoku = NewPuzzle(number)
            Assert.Equal(number, sud.PuzzleNumber)
            Assert.Equal(CInt(number Mod 10), CInt(sud.Difficulty))
            Assert.True(sud.SolveKnown(), "puzzle " & number)
        Next
    End Sub

    <Fact>
    Public Sub PuzzleNumber_LastDigitGivesTheLevel_AndOutOfRangeDigitsFallBack()
        Dim sud As New Sudoku()
        sud.GenerateNew(0, 1952657)
        Assert.Equal(Sudoku.level.Advanced, sud.Difficulty)
        ' Last digit 7 gives Advanced from GenerateNew, but the level read back by Load from XML()
        ' is Beginner.
        sud.Load(sud.XML())
        Assert.Equal(Sudoku.level.Beginner, sud.Difficulty)
    End Sub

    <Fact>
    Public Sub SolveOneCell_GivesAHintThenReportsWrongCellsStuckAndFull()
        Dim sud As Sudoku = NewPuzzle(1963551)
        Dim hint As String = sud.SolveOneCell()
        Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(hint, "^(\d),(\d)=(\d)\. ")
        Assert.True(m.Success, hint)
        Dim cell As SudCell = sud(CShort(m.Groups(1).Value), CShort(m.Groups(2).Value))
        Assert.Equal(cell.Ans, CShort(m.Groups(3).Value))
        Assert.Equal(0S, cell.Value)

        ' Ans Mod 9 + 1 is always another digit from 1 to 9: 4 gives 5 and 9 gives 1.
        cell.Value = CShort(cell.Ans Mod 9 + 1)
        Assert.Equal(1S, sud.NumberIncorrect())
        Assert.Equal("error=There is one incorrect cell.", sud.SolveOneCell())

        ' With the grid reset no cell can be deduced, so the hint is the stuck error; a solved
        ' grid gives an empty hint.
        sud.InitializeNewPuzzle()
        Assert.Equal("error=I am stuck - would have to guess at this point.", sud.SolveOneCell())

        sud = NewPuzzle(1963551)
        sud.SolveKnown()
        Assert.Equal("", sud.SolveOneCell())
    End Sub

    <Fact>
    Public Sub SolveWithGuess_FillsAPuzzleThatNeedsOneGuess()
        Dim sud As Sudoku = NewPuzzle(1963551)
        ' Givens taken away until the elimination rules alone no longer finish the grid.
        For row As Short = 1 To 9
            For col As Short = 1 To 9
                ' Removed givens are never put back, so each pass takes one more away until
                ' SolveKnown fails; then derived values are cleared and candidates recalculated
                ' before the guessing solver runs.
                If sud(row, col).Fixed Then
                    sud(row, col).Fixed = False
                    sud.ClearDerivedCells()
                    If Not sud.SolveKnown() Then
                        sud.ClearDerivedCells()
                        sud.CalculatePossibles()
                        sud.SolveWithGuess()
                        Assert.True(sud.CheckSolution())
                        Return
                    End If
                End If
            Next
        Next
        Assert.True(False, "every reduced puzzle was solved without a guess")
    End Sub

    <Fact>
    Public Sub CheckSolution_AcceptsAnyValidFullGrid_CheckValuesOnlyTheAnswers()
        Dim sud As Sudoku = NewPuzzle(1956001)
        sud.SolveKnown()
        ' Swapping two digits everywhere keeps every row, column and block valid.
        For row As Short = 1 To 9
            For col As Short = 1 To 9
                Dim v As Short = sud(row, col).Value
                If v = 1 Then sud(row, col).Value = 2
                If v = 2 Then sud(row, col).Value = 1
            Next
        Next
        Assert.False(sud.CheckValues())
        ' Each row holds one 1 and one 2, so the swap makes 9 × 2 = 18 cells differ from their
        ' answers while CheckSolution still accepts the grid.
        Assert.Equal(18S, sud.NumberIncorrect())
        Assert.True(sud.CheckSolution())
        sud(1, 1).Value = sud(1, 2).Value
        Assert.False(sud.CheckSolution())
    End Sub

    <Fact>
    Public Sub Candidates_ExcludeDigitsInTheRowColumnAndBlock_AndThePairRuleRemovesAPair()
        Dim sud As New Sudoku()
        sud.InitializeNewPuzzle()
        sud(1, 1).Value = 1
        sud(1, 9).Value = 2
        sud(9, 2).Value = 3
        sud(3, 3).Value = 4
        sud.CalculatePossibles()
        ' Row 1 holds 1 and 2, column 2 holds 3 and block 1 holds 4, so (1,2) keeps 56789;
        ' candidates are ascending digit strings and a filled cell has none.
        Assert.Equal("56789", sud(1, 2).Possible)
        Assert.Equal("", sud(1, 1).Possible)

        sud.InitializeNewPuzzle()
        sud(1, 1).Possible = "12"
        sud(1, 5).Possible = "12"
        sud(1, 7).Possible = "1267"
        sud(4, 5).Possible = "12"
        sud.CalcPossiblesLevel3()
        ' The "12" pair in row 1 strips 1 and 2 from the rest of the row, so "1267" becomes "67";
        ' the pair cells keep theirs.
        Assert.Equal("67", sud(1, 7).Possible)
        Assert.Equal("12", sud(1, 5).Possible)
        Assert.Equal("12", sud(4, 5).Possible)
    End Sub

    <Fact>
    Public Sub Xml_SaveAndLoad_RoundTripTheGridNumberTimeAndPlayers()
        Dim sud As Sudoku = NewPuzzle(1969702)
        sud(1, 1).Possible = "37"
        sud.ElapsedSeconds = 321
        sud.Sniper = True
        sud.Player(0).Name = "Jo's <Bot> & Co"
        sud.Player(0).Color = Color.FromArgb(1, 2, 3)
        sud.Player(0).Score = 5
        sud.Player(1).Name = "BestBot"
        sud.Player(1).Score = -3
        For Each cell As SudCell In New SudCell() {sud(9, 9), sud(5, 5)}
            If cell.Value = 0 Then cell.Value = cell.Ans : cell.Player = 1
        Next
        Dim file As String = IO.Path.GetTempFileName()
        sud.Save(file)

        ' Load takes either a file path or XML text, and each must give back a game whose XML()
        ' matches the original.
        For Each source As String In New String() {file, sud.XML()}
            Dim copy As New Sudoku()
            Assert.True(copy.Load(source))
            Assert.Equal(sud.XML(), copy.XML())
            Assert.Equal(1969702L, copy.PuzzleNumber)
            Assert.Equal(321L, copy.ElapsedSeconds)
            Assert.Equal("BestBot", copy.Player(1).Name)
            Assert.Equal("Jo's <Bot> & Co", copy.Player(0).Name)
            Assert.Equal(Color.FromArgb(1, 2, 3).ToArgb, copy.Player(0).Color.ToArgb)
        Next
        IO.File.Delete(file)
        ' XML also accepts a text argument; one holding a quote, angle brackets and an ampersand
        ' must still load.
        Assert.True(New Sudoku().Load(sud.XML("It's <new> & fun")))
    End Sub

    <Fact>
    Public Sub Load_OfAFileThatIsNotASavedGame_Throws()
        Dim file As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(file, "not a saved game")
        Assert.Throws(Of ApplicationException)(Function() New Sudoku().Load(file))
        IO.File.Delete(file)
    End Sub

End Class
