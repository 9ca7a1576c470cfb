''' <summary>
''' Computer opponent for a Sudoku game: SudokuBot decides which empty cell it fills next and how
''' long it waits before doing so, using SudCell objects held in the typed SudCellList. Initialize
''' must run before PrepareNextSolvableCell, because it creates the solveCells cache. Each call
''' first looks for a line or block with a single empty cell. Otherwise it drops filled cells from
''' the cache, rebuilds the cache by running the solver passes on a copy of the puzzle once it is
''' empty, and picks one cell at random. Setting Name chooses the skill level, which scales the
''' returned delay.
''' </summary>
Public Class SudCell
    Private pValue As Short
    Private pAns As Short
    Private pFixed As Boolean = False
    ''' <summary>
    ''' Candidate digits kept as text; CreateListSolvableCells treats a length of exactly 1 as a
    ''' cell whose answer is determined.
    ''' </summary>
    Private pPossible As String = ""
    Private pCol As Short
    Private pRow As Short
    Private pBlock As Short
    Private pPlayer As Short
    Public Property Ans() As Short
        Get
            Return pAns
        End Get
        Set(ByVal value As Short)
            pAns = value
        End Set
    End Property
    Public Property Value() As Short
        Get
            Return pValue
        End Get
        Set(ByVal value As Short)
            pValue = value
        End Set
    End Property
    Friend Property Fixed() As Boolean
        Get
            Return pFixed
        End Get
        Set(ByVal value As Boolean)
            pFixed = value
        End Set
    End Property
    Friend Property Col() As Short
        Get
            Return pCol
        End Get
        Set(ByVal value As Short)
            pCol = value
        End Set
    End Property
    Friend Property Row() As Short
        Get
            Return pRow
        End Get
        Set(ByVal value As Short)
            pRow = value
        End Set
    End Property
    Friend Property Block() As Short
        Get
            Return pBlock
        End Get
        Set(ByVal value As Short)
            pBlock = value
        End Set
    End Property
    Friend Property Possible() As String
        Get
            Return pPossible
        End Get
        Set(ByVal value As String)
            pPossible = value
        End Set
    End Property
    Friend Property Player() As Short
        Get
            Return pPlayer
        End Get
        Set(ByVal value As Short)
            pPlayer = value
        End Set
    End Property

End Class
Public Class SudCellList
    Inherits CollectionBase
    Friend Sub Add(ByVal cell As SudCell)
        MyBase.List.Add(cell)
    End Sub
    Friend Sub Remove(ByVal cell As SudCell)
        MyBase.List.Remove(cell)
    End Sub
    Friend Sub Insert(ByVal index As Integer, ByVal cell As SudCell)
        MyBase.List.Insert(index, cell)
    End Sub
    Default Public ReadOnly Property Item(ByVal index As Integer) As SudCell
        Get
            Return CType(MyBase.List(index), SudCell)
        End Get
    End Property
    Friend Function Last() As SudCell
        If MyBase.List.Count > 0 Then
            Return CType(MyBase.List(MyBase.List.Count - 1), SudCell)
        End If
    End Function
End Class

Public Class SudokuBot
    Private Sud As Sudoku
    ''' <summary>
    ''' A name's index in this array becomes the skill level, so BabyBot is 0 and BestBot is 5,
    ''' which is the range the Select Case in PrepareNextSolvableCell handles.
    ''' </summary>
    Private pBotNames() As String = {"BabyBot", "BozoBot", "BrightBot", "BrainyBot", "BrilliantBot", "BestBot"}
    Private pSkillLevel As Short
    Private pName As String
    Private solveCells As SudCellList
    Private pNextCell As SudCell
    Private pHuman As Boolean
    Private rnd As New Random

    Public Property Name() As String
        Get
            Return pName
        End Get
        Set(ByVal Value As String)
            pName = Value
            ' IndexOf gives -1 for a name not in pBotNames. An unknown name gets level 0. Only the
            ' exact name Human marks a human opponent, and that name is then renamed; any other
            ' unknown name leaves Human as it was.
            pSkillLevel = Array.IndexOf(pBotNames, pName, 0, pBotNames.GetLength(0))
            If pSkillLevel >= 0 Then
                pHuman = False
            Else
                pSkillLevel = 0
                If (pName = "Human") Then
                    pName = "Opponent"
                    pHuman = True
                End If
            End If
        End Set
    End Property
    Public Property SkillLevel() As Short
        Get
            Return pSkillLevel
        End Get
        Set(ByVal Value As Short)
            pSkillLevel = Value
        End Set
    End Property
    Public ReadOnly Property NextCell() As SudCell
        Get
            Return pNextCell
        End Get
    End Property
    Public Property Human() As Boolean
        Get
            Return pHuman
        End Get
        Set(ByVal value As Boolean)
            pHuman = value
        End Set
    End Property

    Sub New(ByVal sudo As Sudoku)
        Sud = sudo
    End Sub

    ''' <summary>
    ''' Must be called before PrepareNextSolvableCell, which uses solveCells without checking for
    ''' Nothing. Later calls keep the same list and empty it.
    ''' </summary>
    Sub Initialize()
        If solveCells Is Nothing Then
            solveCells = New SudCellList
        Else
            solveCells.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Returns the delay for the cell it leaves in NextCell. A human opponent gets 1 and no new
    ''' cell. A lone empty cell gets (6 - skill) * 2, which is 12 at level 0 and 2 at level 5. A
    ''' result of 0 means nothing is solvable.
    ''' </summary>
    Function PrepareNextSolvableCell() As Short
        Dim timeleft As Short
        If pHuman Then Return 1

        pNextCell = OneLeft()
        If pNextCell Is Nothing = False Then
            ' it's a freebie!
            Return (6 - pSkillLevel) * 2
        End If

        'remove solvedsofar cells
        Dim i As Short

        i = 0
        Do While solveCells.Count And i < solveCells.Count
            If solveCells(i).Value > 0 Then
                solveCells.RemoveAt(i)
            Else
                i += 1
            End If
        Loop

        ' The cache is rebuilt only once it is used up, so the solver passes do not run on every
        ' move. If the rebuild finds nothing, 0 is returned and NextCell stays Nothing from
        ' OneLeft.
        If solveCells.Count = 0 Then CreateListSolvableCells()
        If solveCells.Count = 0 Then Return 0

        'always pick randomly (all cells must be solveable by AI)
        i = rnd.Next(0, solveCells.Count)
        pNextCell = solveCells.Item(i)


        Dim total As Short
        ' ratioleft is the share of empty cells that are solvable now. For example, 30 empty cells
        ' with 12 solvable gives 0.4, so level 3 waits 28 - CInt(25 * 0.4) = 18.
        total = 81 - Sud.KnownCells()
        Dim ratioleft As Single
        ratioleft = solveCells.Count / total
        ' Each level has its own base, slope and floor, so the delay shrinks as the solvable share
        ' grows. Levels 0 to 2 also halve it, rounding down, once 10 or fewer cells are empty. A
        ' SkillLevel outside 0 to 5 matches no case and returns 0.
        Select Case (pSkillLevel)
            Case 0
                ' time left depends on how many solvable cells left
                timeleft = CShort(60 - CInt(40 * ratioleft))
                If (total <= 10) Then
                    timeleft = CShort(Int(timeleft / 2))
                End If
                If (timeleft < 5) Then timeleft = 5
            Case 1
                timeleft = CShort(45 - CInt(35 * ratioleft))
                If (total <= 10) Then
                    timeleft = CShort(Int(timeleft / 2))
                End If
                If (timeleft < 4) Then timeleft = 4
            Case 2
                timeleft = CShort(35 - CInt(30 * ratioleft))
                If (total <= 10) Then
                    timeleft = CShort(Int(timeleft / 2))
                End If
                If (timeleft < 3) Then timeleft = 3
            Case 3
                timeleft = CShort(28 - CInt(25 * ratioleft))
                If (timeleft < 3) Then timeleft = 3
            Case 4
                timeleft = CShort(20 - CInt(20 * ratioleft))
                If (timeleft < 2) Then timeleft = 2
            Case 5
                timeleft = CShort(15 - CInt(15 * ratioleft))
                If (timeleft < 1) Then timeleft = 1
        End Select

        Return timeleft
    End Function
    ''' <summary>
    ''' Fills solveCells with the cells the solver passes can pin down. The puzzle is copied through
    ''' its XML, so the passes change only the copy's candidates.
    ''' </summary>
    Private Sub CreateListSolvableCells()
        Dim sudo As New Sudoku
        Dim i, j As Short
        Dim c As SudCell

        If Sud.KnownCells() >= 81 Then Exit Sub


        If Not sudo.Load(Sud.XML("")) Then
            Exit Sub
        End If

        ' calc all answers
        sudo.CalculatePossibles()
        sudo.CalcPossiblesLevel2()
        sudo.CalcPossiblesLevel3()

        For i = 1 To 9
            For j = 1 To 9
                ' c comes from the solved copy, but the cell added is the matching one from Sud,
                ' so the later pruning by Value sees the live board.
                c = sudo(i, j)
                If c.Possible.Length = 1 Then
                    solveCells.Add(Sud(i, j))
                End If
            Next
        Next
        sudo = Nothing
    End Sub
    ''' <summary>
    ''' Returns a cell that is the only empty one in its line or block, or Nothing when there is
    ''' none. It scans with the first index fixed, then the second, then by block.
    ''' </summary>
    Private Function OneLeft() As SudCell
        ' first check each row
        Dim i, j As Short
        Dim c, onecell As SudCell
        For i = 1 To 9
            onecell = Nothing
            For j = 1 To 9
                If Sud(i, j).Value = 0 Then
                    ' A second empty cell ends the scan early, which leaves j at 9 or less.
                    If onecell Is Nothing = False Then Exit For
                    onecell = Sud(i, j)
                End If
            Next
            ' j reaches 10 only when the loop ran to the end without Exit For. Together with a
            ' found cell, that means exactly one empty cell; a full line leaves onecell as
            ' Nothing.
            If j > 9 And (onecell Is Nothing = False) Then
                ' only 1 cell empty, so bot wins!
                Return onecell
            End If
        Next

        ' next do the same for each column
        For j = 1 To 9
            onecell = Nothing
            For i = 1 To 9
                If Sud(i, j).Value = 0 Then
                    If onecell Is Nothing = False Then Exit For
                    onecell = Sud(i, j)
                End If
            Next
            If i > 9 And (onecell Is Nothing = False) Then
                ' only 1 cell empty, so bot wins!
                Return onecell
            End If
        Next

        ' now break down by block
        Dim block(9) As SudCell
        ' Both arrays are indexed by each cell's Block. block keeps the first empty cell seen, and
        ' blockcount stays True only until a second empty cell turns up, because block is then
        ' already set.
        Dim blockcount(9) As Boolean
        For i = 1 To 9
            For j = 1 To 9
                c = Sud(i, j)
                If c.Value = 0 Then
                    If block(c.Block) Is Nothing Then
                        block(c.Block) = c
                        blockcount(c.Block) = True
                    Else
                        blockcount(c.Block) = False
                    End If
                End If
            Next
        Next
        For i = 1 To 9
            If blockcount(i) Then
                ' bot wins with block!
                Return block(i)
            End If
        Next

    End Function
End Class
