' Generates, solves and stores a 9x9 Sudoku. Generation has two stages. PlaceNumber first builds a
' complete random answer grid in pGrid. DetermineFixedCells then chooses which cells are fixed
' givens: it fixes cells in point-symmetric pairs until SolveKnown can fill the grid by
' elimination alone, then adds or removes givens to suit the difficulty. Solving, hints and
' generation all share the candidate strings in each cell's Possible. CalculatePossibles builds
' them, and CalcPossiblesLevel2 and CalcPossiblesLevel3 narrow them, in that order. BackupPuzzle
' and RestorePuzzle keep one snapshot in pBackup so trial work can be undone. XML and Load turn
' the puzzle, elapsed time and two-player sniper scores into XML and back.
Imports System.Xml

Public Class Sudoku

  Event FixedCells(ByVal cells As SudCellList)

  ''' <summary>
  ''' Name, colour and score of one of the two sniper players. Load and XML read and write them
  ''' through Player(0) and Player(1).
  ''' </summary>
  Structure SniperPlayer
    Friend Name As String
    Friend Color As Color
    Friend Score As Short
  End Structure

  ''' <summary>
  ''' Its numeric values match the last decimal digit of a puzzle number, which is how GenerateNew
  ''' and Load recover the difficulty.
  ''' </summary>
  Friend Enum level As Short
    Beginner = 0
    Intermediate = 1
    Advanced = 2
    Supreme = 3
  End Enum

  ''' <summary>
  ''' Names the row, column or block in which a single candidate was found. ClueDomain and the hint
  ''' text turn it into words with ToString.
  ''' </summary>
  Private Enum Domain As Byte
    Row = 0
    Column = 1
    Block = 2
  End Enum

  ''' <summary>
  ''' Answer grid used only while generating, with 0 meaning empty. It is sized 10x10 so rows and
  ''' columns can be indexed 1 to 9; index 0 is never used.
  ''' </summary>
  Private pGrid(9, 9) As Short
  ''' <summary>
  ''' The playable puzzle. Each cell holds its answer (Ans), the current entry (Value, 0 when
  ''' empty), the given flag (Fixed) and its candidate digits (Possible).
  ''' </summary>
  Private pPuzzle(9, 9) As SudCell
  ''' <summary>
  ''' Single snapshot slot, created on the first BackupPuzzle. Each backup overwrites the previous
  ''' one, so backups cannot be nested.
  ''' </summary>
  Private pBackup(9, 9) As SudCell
  ''' <summary>
  ''' The seed used to generate the puzzle. Its last decimal digit encodes the difficulty.
  ''' </summary>
  Private pPuzzleNumber As Long
  Private pDifficulty As level
  Private pElapsedSeconds As Long

  Private pSniper As Boolean ' Indicates we are playing sniper variation
  Friend Player(1) As SniperPlayer

  Private rnd As Random

  ''' <summary>
  ''' Top-left row and column of blocks 1 to 9; slot 0 is a placeholder. For example, block 6 starts
  ''' at row 4, column 7.
  ''' </summary>
  Private blockRowStart() As Short = New Short() {0, 1, 1, 1, 4, 4, 4, 7, 7, 7}
  Private blockColStart() As Short = New Short() {0, 1, 4, 7, 1, 4, 7, 1, 4, 7}
  Private lastDerivedCell As SudCell
  Private cellsToFix As New SudCellList
  ''' <summary>
  ''' Set by CalcPossiblesLevel2, or by SolveOneCell, to the first cell narrowed to one candidate,
  ''' together with the domain that forced it. ClueCell and ClueDomain expose them after a hint.
  ''' </summary>
  Private firstKnownCell As SudCell
  Private firstKnownDomain As Domain

  ''' <summary>
  ''' Indexed with row and column from 1 to 9. It returns the live cell object, so callers that
  ''' change it change the puzzle.
  ''' </summary>
  Default ReadOnly Property Grid(ByVal row As Short, ByVal col As Short) As SudCell
    Get
      Return pPuzzle(row, col)
    End Get
  End Property
  Public ReadOnly Property PuzzleNumber As Long
    Get
      Return pPuzzleNumber
    End Get
  End Property
  Friend ReadOnly Property Difficulty As level
    Get
      Return pDifficulty
    End Get
  End Property
  Public Property ElapsedSeconds() As Long
    Get
      Return pElapsedSeconds
    End Get
    Set(Value As Long)
      pElapsedSeconds = Value
    End Set
  End Property
  Public ReadOnly Property ClueCell As SudCell
    Get
      Return firstKnownCell
    End Get
  End Property
  Public ReadOnly Property ClueDomain As String
    Get
      Return firstKnownDomain.ToString
    End Get
  End Property
  Public ReadOnly Property RowStart(ByVal block As Short) As Short
    Get
      Return blockRowStart(block)
    End Get
  End Property
  Public ReadOnly Property ColStart(ByVal block As Short) As Short
    Get
      Return blockColStart(block)
    End Get
  End Property
  Public Property Sniper As Boolean
    Get
      Return pSniper
    End Get
    Set(Value As Boolean)
      pSniper = Value
    End Set
  End Property
  ''' <summary>
  ''' True only when every cell's Value equals its stored answer, so any empty cell whose answer is
  ''' non-zero makes it False.
  ''' </summary>
  Public Function CheckValues() As Boolean
    Dim row As Short
    Dim col As Short

    For row = 1 To 9
      For col = 1 To 9
        If pPuzzle(row, col).Value <> pPuzzle(row, col).Ans Then
          CheckValues = False
          Exit Function
        End If
      Next
    Next
    CheckValues = True
  End Function
  Public Function CheckSolution() As Boolean
    Dim block As Short
    Dim row As Short
    Dim col As Short

    ' Matching the stored answers is the quick path. The checks below also accept a full grid that
    ' differs from Ans but still obeys the rules.
    If CheckValues() Then Return True

    ' A grid with any empty cell cannot be a solution.
    If KnownCells < 81 Then Return False

    ' With all 81 cells filled, finding each digit in every row, column and block leaves no room
    ' for a duplicate, because each of those units holds exactly nine cells.
    For num As Short = 1 To 9
      For row = 1 To 9
        If Not InRow(row, num) Then Return False
      Next

      For col = 1 To 9
        If Not InCol(col, num) Then Return False
      Next

      For block = 1 To 9
        If Not InBlock(block, num) Then Return False
      Next

    Next

    Return True
  End Function
  ''' <summary>
  ''' A positive seed reproduces an earlier puzzle, with its difficulty taken from the seed's last
  ''' digit. For example, 1234562 gives Advanced, and digits 4 to 9 fall back to Advanced. With no
  ''' seed, the number is built from the time of day and the day of month. At 10:00:00 on day 3 that
  ''' is 36000 * 3 = 108000, which becomes 1080001 for Intermediate.
  ''' </summary>
  Public Function GenerateNew(Optional ByVal difficulty As Short = 0, Optional ByVal seed As Long = 0) As Boolean
    Dim attempt As Short
    Dim backup(9, 9) As Short
    Dim block As Short
    Dim cell As SudCell
    Dim col As Short
    Dim row As Short
    Dim failureCount As Short
    Dim tries As Short

    If seed > 0 Then
      pPuzzleNumber = seed
      Dim sNum As String = seed.ToString
      pDifficulty = CShort(sNum.Substring(sNum.Length - 1, 1))
      If pDifficulty > level.Supreme Then pDifficulty = level.Advanced
    Else
      ' Compute seed based on time and date
      pPuzzleNumber = ((Now.Hour * 3600) + (Now.Minute * 60) + Now.Second) * Now.Day
      pPuzzleNumber = pPuzzleNumber * 10 + difficulty
      pDifficulty = CType(difficulty, level)
    End If

    ' Everything random below draws from this generator, so the same puzzle number gives the same
    ' answer grid and the same givens.
    rnd = New Random(CInt(pPuzzleNumber))

    ' Each pass tries to build a whole answer grid. Up to 20 passes are made before giving up.
    Do
      For row = 1 To 9
        For col = 1 To 9
          pGrid(row, col) = 0
        Next
      Next

      ' Place numbers 1 to 9 sequentially.
      ' For each number, place 9 instances in the random grid (one in each row, one in each column, one in each 3x3 block)
      '  such that each number is only in the puzzle once, and each number does not appear more than once in any row,
      '  column or block.
      attempt = 1
      failureCount = 0 ' Don't want this loop to run forever!
      ' On success a copy of the grid is kept in backup and the next digit follows. On failure
      ' that copy is put back and the same digit is tried again with new random columns. Twenty
      ' failures in a row abandon this pass.
      While attempt <= 9 And failureCount < 20
        If PlaceNumber(attempt) Then
          backup = CType(pGrid.Clone(), Short(,))
          attempt += 1
          failureCount = 0
        Else
          failureCount += 1
          pGrid = CType(backup.Clone(), Short(,))
        End If
        ' Keeps the Windows Forms message loop running during the long search.
        Application.DoEvents()
      End While

      ' If we made it to the end then we have a complete random grid
      If attempt > 9 Then Exit Do
      tries += 1S
      ' Don't want this to go forever! Quit after 20 tries.
    Loop While tries < 20

    If tries >= 20 Then Return False

    ' Create the puzzle grid from the random grid
    For row = 1 To 9
      For col = 1 To 9
        cell = New SudCell()
        cell.Ans = pGrid(row, col)
        cell.Col = col
        cell.Row = row
        cell.Block = GetBlock(row, col)
        pPuzzle(row, col) = cell
      Next
    Next


    ' Now remove numbers from the puzzle grid until individual cells can be solved.
    ' For each cell, compute possible values using simple elimination rules (i.e. if a value
    '  appears in a row, column or block then it can not be used as a possible value for any
    '  other cell in the same row, column or block). If there is only one possible value for a
    '  particular cell, then we can remove the fixed value attribute for the cell. Otherwise, we
    '  try a second level of analysis (i.e. if a pair of numbers [say 1 and 2] appear as
    '  possible values in a particular block, row or column and no other cells in that domain
    '  (block, row or column) can take on the value 1 or 2, then these values can be removed
    '  as possible values for other cells in the same block, row or column)
    attempt = 0
    ' Each attempt starts from the same snapshot, so the fixed flags and values of a failed
    ' attempt are thrown away. The shared random generator makes every attempt choose differently.
    Do
      BackupPuzzle()
      If DetermineFixedCells(pDifficulty) Then Exit Do
      RestorePuzzle()
      attempt += 1
      Application.DoEvents()
    Loop While attempt < 30

    If attempt >= 30 Then Return False

    ' Now clear any puzzle values that are derived (we just want to verify that all cells can be solved
    '  using the two levels of analysis described above
    ClearDerivedCells()

    Return True

  End Function
  ''' <summary>
  ''' Prepares an empty grid for manual entry, reusing existing cell objects where they exist.
  ''' Puzzle number 0 marks the puzzle as not generated.
  ''' </summary>
  Public Sub InitializeNewPuzzle()
    Dim row As Short
    Dim col As Short
    Dim cell As SudCell

    For row = 1 To 9
      For col = 1 To 9
        cell = pPuzzle(row, col)
        If cell Is Nothing Then cell = New SudCell()
        cell.Ans = 0
        cell.Value = 0
        cell.Fixed = False
        cell.Possible = ""
        cell.Col = col
        cell.Row = row
        cell.Block = GetBlock(row, col)
        pPuzzle(row, col) = cell
      Next
    Next
    pPuzzleNumber = 0

  End Sub
  ''' <summary>
  ''' fname is either a file path or, when it starts with "&lt;", the XML text itself. On any
  ''' failure it throws an ApplicationException that carries the original message, so it returns
  ''' True or throws.
  ''' </summary>
  Public Function Load(ByVal fname As String) As Boolean
    Dim cell As SudCell
    Dim col As Short
    Dim xdoc As New XmlDocument
    Dim treeElement As XmlElement
    Dim rowElement As XmlElement
    Dim row_cnt As Short
    Dim cellElement As XmlElement
    Dim readValue As String
    Dim sColor As Integer
    Dim player_cnt As Short

    Try

      ' With no resolver, external DTDs and entities are not fetched while parsing.
      xdoc.XmlResolver = Nothing
      If fname.StartsWith("<") Then
        xdoc.LoadXml(fname)
      Else
        xdoc.Load(fname)
      End If

      ' Either the document element or Grid/GridRow/cell
      treeElement = CType(SelectSingleNode(xdoc.DocumentElement, "Grid"), XmlElement)
      If treeElement Is Nothing Then treeElement = xdoc.DocumentElement

      For Each rowElement In treeElement.ChildNodes
        If rowElement.Name = "GridRow" Then
          ' The row comes from the row attribute, but each cell's column comes from its position
          ' among the row's children, counting from 1.
          row_cnt = CShort(rowElement.GetAttribute("row"))
          col = 0
          For Each cellElement In rowElement.ChildNodes
            col += 1
            cell = New SudCell
            cell.Col = col
            cell.Row = row_cnt
            cell.Block = GetBlock(row_cnt, col)
            cell.Ans = CShort(cellElement.GetAttribute("ans"))
            cell.Value = CShort(cellElement.GetAttribute("value"))
            cell.Fixed = CBool(cellElement.GetAttribute("fixed"))
            If cellElement.HasAttribute("possible") Then
              cell.Possible = cellElement.GetAttribute("possible")
            Else
              cell.Possible = ""
            End If
            If cellElement.HasAttribute("player") Then
              cell.Player = CShort(cellElement.GetAttribute("player"))
            End If
            pPuzzle(row_cnt, col) = cell
          Next
        End If
      Next

      ' The difficulty is recovered from the last digit of the saved number. Digits above 3 fall
      ' back to Beginner here.
      readValue = GetNodeText(xdoc.DocumentElement, "Info/number")
      ' A non-zero length counts as True, so a missing or empty node leaves the default.
      If readValue.Length Then
        pPuzzleNumber = CLng(readValue)
        pDifficulty = CShort(readValue.Substring(readValue.Length - 1, 1))
        If pDifficulty > level.Supreme Then pDifficulty = level.Beginner
      Else
        pPuzzleNumber = 0
      End If

      readValue = GetNodeText(xdoc.DocumentElement, "Info/elapsed")
      If readValue.Length Then
        pElapsedSeconds = CLng(readValue)
      Else
        pElapsedSeconds = 0
      End If

      ' The presence of a Sniper element alone turns on sniper mode. Each child fills the next
      ' Player slot, and there are only two, so a third child fails with an index error that is
      ' rethrown as ApplicationException.
      treeElement = CType(SelectSingleNode(xdoc.DocumentElement, "Sniper"), XmlElement)
      If treeElement Is Nothing Then
        pSniper = False
      Else
        pSniper = True
        For Each rowElement In treeElement.ChildNodes
          Player(player_cnt).Name = rowElement.GetAttribute("name")
          Player(player_cnt).Score = CShort(rowElement.GetAttribute("score"))
          sColor = CInt(rowElement.GetAttribute("color"))
          ' The colour is stored as the signed ARGB integer that XML writes.
          Player(player_cnt).Color = Color.FromArgb(sColor)
          player_cnt = CShort(player_cnt + 1)
        Next
      End If

    Catch ex As Exception
      Throw New ApplicationException(ex.Message)
    End Try

    Load = True

  End Function
  ''' <summary>
  ''' Overwrites the file with XML(), without a comment. Any failure is reported as an
  ''' ApplicationException naming the file.
  ''' </summary>
  Public Sub Save(ByVal fname As String)
    Try
      Dim writer As New System.IO.StreamWriter(fname, False)
      writer.Write(XML())
      writer.Close()
    Catch ex As Exception
      Throw New ApplicationException("Unable to write file " & fname)
    End Try
  End Sub
  ''' <summary>
  ''' Each pass rebuilds candidates from the current Values, narrows them, and fills every cell left
  ''' with a single candidate. A filled cell gets an empty candidate string on the next pass, so
  ''' each productive pass shrinks the set of empty cells and the loop ends within 81 passes. It
  ''' changes the Values of non-fixed cells, which callers clear with ClearDerivedCells before
  ''' reusing the grid.
  ''' </summary>
  Public Function SolveKnown() As Boolean
    Dim cell As SudCell
    Dim col As Short
    Dim derived As Boolean = False
    Dim possible As String
    Dim row As Short

    Do
      ' Repeat until there are no more cells we can derive

      CalculatePossibles()
      CalcPossiblesLevel2()
      CalcPossiblesLevel3()

      derived = False
      For row = 1 To 9
        For col = 1 To 9
          cell = pPuzzle(row, col)
          possible = cell.Possible
          If possible.Length = 1 Then
            cell.Value = CShort(cell.Possible)
            derived = True
          End If
        Next
      Next
    Loop While derived

    ' It succeeds only when elimination alone filled every cell. It does not compare the result
    ' with Ans.
    Return KnownCells() = 81

  End Function
  ''' <summary>
  ''' Tries a single level of guessing, block by block. In each block it takes the empty cell with
  ''' the fewest candidates and tries each candidate with SolveKnown, restoring the snapshot after
  ''' every failure. It relies on candidate strings left by an earlier solve, and when a guess works
  ''' it stops with the solved values in place.
  ''' </summary>
  Public Sub SolveWithGuess()
    Dim block As Short = 1
    Dim cell As SudCell
    Dim num As Short
    Dim possibles As String

    Do While block <= 9
      cell = CellWithLeastPossibilities(block)
      If cell IsNot Nothing Then
        possibles = cell.Possible
        For num = 0 To possibles.Length - 1
          BackupPuzzle()
          cell.Value = CShort(possibles.Substring(num, 1))
          If SolveKnown() Then
            Dim col As Short
            Dim row As Short
            ' Setting row and col to 20 breaks out of both loops, leaving them at 21. A full scan
            ' with no conflict leaves both at 10, which is what the test below checks.
            For row = 1 To 9
              For col = 1 To 9
                If IllegalValue(pPuzzle(row, col)) Then
                  col = 20
                  row = 20
                End If
              Next
            Next
            If row <= 10 And col <= 10 Then Exit Do
          End If
          RestorePuzzle()
        Next
      End If
      block += 1S
    Loop

  End Sub
  ''' <summary>
  ''' Gives a hint without filling the cell. It returns an empty string when the grid is full,
  ''' "error=" followed by a message when no hint can be given, or text such as "3,7=5. " followed
  ''' by the reason. It refuses to hint while any entered value is wrong. The checks run in order: a
  ''' digit with only one place in its domain, then a cell with one candidate after Level 2, then
  ''' one after the pair rule.
  ''' </summary>
  Public Function SolveOneCell() As String
    Dim cell As SudCell
    Dim col As Short
    Dim derived As Boolean = False
    Dim incorrect As Short
    Dim msg As String
    Dim possible As String
    Dim row As Short

    If KnownCells() = 81 Then Return ""

    incorrect = NumberIncorrect()
    If incorrect > 0 Then
      If incorrect = 1 Then
        msg = "There is one incorrect cell."
      Else
        msg = "There are " & incorrect.ToString & " incorrect cells."
      End If
      Return "error=" & msg
    End If

    ' The snapshot lets RestorePossibles put the players' candidate strings back after the
    ' analysis. Values are not touched.
    BackupPuzzle()

    ' See if we can go to the next level (i.e. look for pairs that lead to a derived value) and RE-analyze

    CalculatePossibles()
    CalcPossiblesLevel2()

    ' Level 2 records the first cell forced because no other cell in its block, row or column can
    ' take the digit.
    If firstKnownCell IsNot Nothing Then
      msg = firstKnownCell.Row.ToString & "," & firstKnownCell.Col.ToString & "=" & firstKnownCell.Possible & ". This number cannot go anywhere else in same " & firstKnownDomain.ToString.ToLower & "."
      RestorePossibles()
      Return msg
    End If

    ' No cell was forced by Level 2, so any single candidate left is a cell where every other
    ' digit is already used in its block, row or column.
    cell = CellWithOnePossib()
    If cell IsNot Nothing Then
      firstKnownCell = cell
      firstKnownDomain = Domain.Row
      msg = cell.Row.ToString & "," & cell.Col.ToString & "=" & cell.Possible & ". All other numbers are either in the same block, row or column."
      RestorePossibles()
      Return msg
    End If

    CalcPossiblesLevel3()
    cell = CellWithOnePossib()
    If cell IsNot Nothing Then
      firstKnownCell = cell
      firstKnownDomain = Domain.Row
      msg = cell.Row.ToString & "," & cell.Col.ToString & "=" & cell.Possible & ". Only valid number after eliminating number pairs."
      RestorePossibles()
      Return msg
    End If

    RestorePossibles()
    Return "error=I am stuck - would have to guess at this point."

  End Function
  ''' <summary>
  ''' Empty cells are ignored, so only entries that disagree with the answer count.
  ''' </summary>
  Public Function NumberIncorrect() As Short
    Dim col As Short
    Dim cnt As Short

    For row As Short = 1 To 9
      For col = 1 To 9
        If pPuzzle(row, col).Value > 0 And pPuzzle(row, col).Value <> pPuzzle(row, col).Ans Then cnt += 1
      Next
    Next
    Return cnt
  End Function
  ''' <summary>
  ''' Meant for filled cells. The cell's own value is cleared while searching so it does not match
  ''' itself, then put back. With value 0, any other empty cell in the row would count as a match.
  ''' </summary>
  Public Function IllegalValue(ByVal cell As SudCell) As Boolean
    Dim value As Short = cell.Value
    cell.Value = 0
    If InRow(cell.Row, value) Then
      IllegalValue = True
    ElseIf InCol(cell.Col, value) Then
      IllegalValue = True
    ElseIf InBlock(cell.Block, value) Then
      IllegalValue = True
    End If
    cell.Value = value
  End Function
  ''' <summary>
  ''' Builds, for each empty cell, the ascending digits not already used as a Value in its block,
  ''' row or column, for example "257". Filled cells get "". Any earlier narrowing is discarded.
  ''' </summary>
  Public Sub CalculatePossibles()
    Dim cell As SudCell
    Dim col As Short
    For row As Short = 1 To 9
      For col = 1 To 9
        pPuzzle(row, col).Possible = ""
        If pPuzzle(row, col).Value = 0 Then
          cell = pPuzzle(row, col)
          For num As Short = 1 To 9
            If InBlock(cell.Block, num) Or InRow(cell.Row, num) Or InCol(cell.Col, num) Then Continue For
            cell.Possible &= num.ToString
          Next
        End If
      Next
    Next
  End Sub
  ''' <summary>
  ''' For each candidate digit in a cell, if no other cell in the same block (then row, then column)
  ''' lists it, the cell must hold it and its candidates collapse to that digit. The work is done in
  ''' place in row-major order, so later cells see earlier collapses. firstKnownCell records the
  ''' first collapse.
  ''' </summary>
  Public Sub CalcPossiblesLevel2()
    firstKnownCell = Nothing
    Dim cell As SudCell
    Dim col As Short
    Dim num As Char
    Dim possibles As String
    For row As Short = 1 To 9
      For col = 1 To 9
        cell = pPuzzle(row, col)
        possibles = cell.Possible
        For num_ix As Short = 0 To possibles.Length - 1
          num = CChar(possibles.Substring(num_ix, 1))
          If Not PossibleInBlock(cell, num) Then
            cell.Possible = num
            If firstKnownCell Is Nothing Then
              firstKnownCell = cell
              firstKnownDomain = Domain.Block
            End If
            Exit For
          ElseIf Not PossibleInRow(cell, num) Then
            cell.Possible = num
            If firstKnownCell Is Nothing Then
              firstKnownCell = cell
              firstKnownDomain = Domain.Row
            End If
            Exit For
          ElseIf Not PossibleInCol(cell, num) Then
            cell.Possible = num
            If firstKnownCell Is Nothing Then
              firstKnownCell = cell
              firstKnownDomain = Domain.Column
            End If
            Exit For
          End If
        Next
      Next
    Next
  End Sub
  ''' <summary>
  ''' Applies the pair rule to rows and then columns. When two cells in a line have the same
  ''' two-candidate string, those two digits are removed from every other cell in the line. For
  ''' example, with two "47" cells in a row, a third cell "147" becomes "1". Matching is by exact
  ''' string, which works because candidates are always built in ascending order.
  ''' </summary>
  Public Sub CalcPossiblesLevel3()
    Dim cell As SudCell
    Dim col As Short
    Dim firstNum As Char
    Dim possibles As String
    Dim secondNum As Char
    For row As Short = 1 To 9
      possibles = PairInRow(row)
      If possibles.Length Then
        firstNum = CChar(possibles.Substring(0, 1))
        secondNum = CChar(possibles.Substring(1, 1))
        For col = 1 To 9
          cell = pPuzzle(row, col)
          ' Cells whose candidates equal the pair are skipped, which keeps the pair itself intact.
          If cell.Possible <> possibles Then
            If cell.Possible.IndexOf(firstNum) >= 0 Then
              cell.Possible = cell.Possible.Replace(firstNum, "")
            End If
            If cell.Possible.IndexOf(secondNum) >= 0 Then
              cell.Possible = cell.Possible.Replace(secondNum, "")
            End If
          End If
        Next
      End If
    Next
    For col = 1 To 9
      possibles = PairInCol(col)
      If possibles.Length Then
        firstNum = CChar(possibles.Substring(0, 1))
        secondNum = CChar(possibles.Substring(1, 1))
        For row As Short = 1 To 9
          cell = pPuzzle(row, col)
          If cell.Possible <> possibles Then
            If cell.Possible.IndexOf(firstNum) >= 0 Then
              cell.Possible = cell.Possible.Replace(firstNum, "")
            End If
            If cell.Possible.IndexOf(secondNum) >= 0 Then
              cell.Possible = cell.Possible.Replace(secondNum, "")
            End If
          End If
        Next
      End If
    Next
  End Sub
  Public Function NumberFixed() As Short
    Dim cnt As Short = 0
    For row As Short = 1 To 9
      For col As Short = 1 To 9
        If pPuzzle(row, col).Fixed Then cnt += 1S
      Next
    Next
    Return cnt
  End Function
  Public Function KnownCells() As Short
    Dim cnt As Short = 0
    For row As Short = 1S To 9S
      For col As Short = 1S To 9S
        If pPuzzle(row, col).Value > 0 Then cnt += 1S
      Next
    Next
    Return cnt
  End Function
  ''' <summary>
  ''' Erases everything not given, so each solvability test starts from the fixed cells alone and
  ''' cannot benefit from values derived earlier.
  ''' </summary>
  Public Sub ClearDerivedCells()
    For row As Short = 1S To 9S
      For col As Short = 1S To 9S
        If pPuzzle(row, col).Fixed = False Then
          pPuzzle(row, col).Value = 0
          pPuzzle(row, col).Possible = ""
        End If
      Next
    Next
  End Sub
  Public Sub ClearPossibilities()
    For row As Short = 1 To 9
      For col As Short = 1 To 9
        pPuzzle(row, col).Possible = ""
      Next
    Next
  End Sub
  ''' <summary>
  ''' Attributes are built with single quotes and all of them are turned into double quotes at the
  ''' end; player names and the comment are escaped first, so they keep their apostrophes.
  ''' </summary>
  Public Function XML(Optional ByVal comment As String = "") As String
    Dim cell As SudCell
    Dim col As Short
    Dim row As Short
    Dim sb As New System.Text.StringBuilder("<SudokuPuzzle>")

    ' Write the grid.
    sb.Append(vbCrLf & "<Grid>")
    For row = 1 To 9
      sb.Append(vbCrLf & "<GridRow row='" & row.ToString & "'>")
      For col = 1 To 9
        cell = pPuzzle(row, col)
        ' Fixed is written as True or False, the form CBool reads back in Load.
        sb.Append("<cell ans='" & pPuzzle(row, col).Ans.ToString & "' value='" & pPuzzle(row, col).Value.ToString & "' fixed='" & pPuzzle(row, col).Fixed.ToString & "'")
        If pPuzzle(row, col).Possible.Length Then sb.Append(" possible='" & pPuzzle(row, col).Possible & "'")
        ' A non-zero Player counts as True here, so cells with player 0 carry no player attribute.
        If pPuzzle(row, col).Player Then
          sb.Append(" player='" & pPuzzle(row, col).Player.ToString & "'")
        End If
        sb.Append("/>")
      Next
      sb.Append("</GridRow>")
    Next
    sb.Append(vbCrLf & "</Grid>")

    ' Write the Info.
    sb.Append(vbCrLf & "<Info>" & "<number>" & pPuzzleNumber.ToString & "</number>")
    If pElapsedSeconds > 0 Then
      sb.Append(vbCrLf & "<elapsed>" & pElapsedSeconds.ToString & "</elapsed>")
    End If
    If comment.Length Then sb.Append(vbCrLf & "<comment>" & System.Security.SecurityElement.Escape(comment) & "</comment>")
    sb.Append(vbCrLf & "</Info>")

    ' Write the scores
    If pSniper Then
      sb.Append(vbCrLf & "<Sniper>")
      ' col serves as the player index, and both players are always written.
      For col = 0 To 1
        sb.Append(vbCrLf & "<player name='" & System.Security.SecurityElement.Escape(Player(col).Name) & "' color='" & Player(col).Color.ToArgb.ToString & "' score='" & Player(col).Score.ToString & "'/>")
      Next
      sb.Append(vbCrLf & "</Sniper>")
    End If
    sb.Append(vbCrLf & "</SudokuPuzzle>")

    XML = sb.Replace("'"c, Chr(34)).ToString

  End Function
  ' Private GENERATOR Code
  Private Function PlaceNumber(ByVal number As Short) As Boolean
    ' Places one copy of number in each row. Each row starts at a random column and scans right,
    ' wrapping around, to the first empty cell whose column and block have not yet taken this
    ' number. A full wrap with no free cell returns False and leaves partial placements for the
    ' caller to undo. One copy per row, column and block means nine copies land in nine different
    ' blocks.
    Dim block As Short
    Dim col As Short
    Dim col1 As Short
    Dim rowColUsed(9) As Boolean
    Dim rowBlockUsed(9) As Boolean
    Dim row As Short

    For row = 1 To 9
      col = CShort(rnd.Next(1, 9))
      col1 = col
      block = GetBlock(row, col)

      While rowColUsed(col) Or rowBlockUsed(block) OrElse pGrid(row, col) > 0
        col += 1S
        If col > 9 Then col = 1
        If col = col1 Then Return False       ' Couldn't find an open slot
        block = GetBlock(row, col)
      End While

      pGrid(row, col) = number
      rowColUsed(col) = True
      rowBlockUsed(block) = True
    Next

    Return True

  End Function
  ''' <summary>
  ''' Blocks are numbered 1 to 9, left to right and then top to bottom. For example, row 5, column 8
  ''' is block 6.
  ''' </summary>
  Private Function GetBlock(ByVal row As Short, ByVal col As Short) As Short
    If row < 4 Then
      If col < 4 Then
        Return 1
      ElseIf col < 7 Then
        Return 2
      Else
        Return 3
      End If
    ElseIf row < 7 Then
      If col < 4 Then
        Return 4
      ElseIf col < 7 Then
        Return 5
      Else
        Return 6
      End If
    Else
      If col < 4 Then
        Return 7
      ElseIf col < 7 Then
        Return 8
      Else
        Return 9
      End If
    End If

  End Function
  ''' <summary>
  ''' Stage one fixes cells, each with its mirror, until SolveKnown can solve from the givens. At 10
  ''' or fewer givens it picks cells at random. From 11 to 20 it takes the cell with the most
  ''' candidates after Level 2. Above 20 it first tries to break a swappable pair, and otherwise
  ''' uses the candidates left by the last SolveKnown. Stage two then adjusts the number of givens
  ''' for the chosen difficulty.
  ''' </summary>
  Private Function DetermineFixedCells(ByVal difficulty As level) As Boolean

    Dim cell As SudCell = Nothing
    Dim col As Short
    Dim numFixed As Short
    Dim row As Short
    Dim symmetric As Boolean

    numFixed = 0
    Do
      cell = Nothing
      If numFixed > 10 Then

        If numFixed > 20 Then
          cell = MultipleSolutionFix()
          If cell Is Nothing Then cell = CellWithMostPossibilities()
        Else
          ' Get the elimination lists narrowed down
          CalculatePossibles()
          CalcPossiblesLevel2()
          cell = CellWithMostPossibilities()
        End If
      End If

      If cell Is Nothing Then cell = RandomUnfixedCell()

      ' Set the cell to fixed
      FixCellPair(cell)

      ' The centre cell (5,5) is its own mirror, so fixing it adds one given instead of two.
      If cell.Row = 5 And cell.Col = 5 Then
        numFixed += 1S
      Else
        numFixed += 2S
      End If

      ' Solving is only tried once 20 cells are counted, because fewer givens would rarely be
      ' enough.
      If numFixed >= 20 Then
        ClearDerivedCells()
        If SolveKnown() Then Exit Do
      End If
      Application.DoEvents()

    Loop While numFixed < 81

    numFixed = NumberFixed()
    ' Only Supreme allows givens that are not in mirror pairs.
    symmetric = (difficulty <> level.Supreme)

    Select Case difficulty

      Case level.Beginner
        ' Beginner is trimmed to 34 givens. Otherwise it is accepted if at least 18 cells are
        ' immediately forced, and if not, forced cells are added as givens up to 34.
        If numFixed > 34 Then
          Return ReduceFixedCells(34, symmetric)
        ElseIf OnePossibCnt() >= 18 Then
          Return True
        Else
          Return IncreaseFixedCells(34, symmetric)
        End If

      Case level.Intermediate
        ' Intermediate is trimmed to 30, then to 28 if it is still this easy. Below 28 it is
        ' accepted with 12 to 17 forced cells, and otherwise givens are added up to 28.
        If numFixed > 30 Then
          DetermineFixedCells = ReduceFixedCells(30, symmetric)
          If OnePossibCnt() >= 18 Then DetermineFixedCells = ReduceFixedCells(28, symmetric)
        ElseIf numFixed < 28 Then
          Dim improvement As Short = OnePossibCnt()
          If improvement > 11 And improvement < 18 Then
            Return True
          Else
            Return IncreaseFixedCells(28, symmetric)
          End If
        Else
          Return True
        End If

      Case level.Advanced
        If numFixed > 27 Then
          ' A negative target makes ReduceFixedCells remove every given it can and report success
          ' only if the count ends at 27 or below. On failure it is still accepted when at most 12
          ' cells are forced and fewer than 30 givens remain.
          DetermineFixedCells = ReduceFixedCells(-27, symmetric)
          If Not DetermineFixedCells Then
            If OnePossibCnt() <= 12 And NumberFixed() < 30 Then Return True
          End If
        Else
          Return True
        End If

      Case level.Supreme
        ' Supreme removes givens one at a time down toward 24, and any result with more than 10
        ' immediately forced cells is rejected.
        DetermineFixedCells = ReduceFixedCells(-24, symmetric)
        If OnePossibCnt() > 10 Then DetermineFixedCells = False

    End Select


  End Function
  ''' <summary>
  ''' Adds givens until target is reached. Each new given is a cell with a single candidate after
  ''' full narrowing, which is the easiest kind of cell to fix. Candidates are computed once before
  ''' the loop, and fixing a cell empties its candidate string so the next search moves on. It
  ''' returns False when no single-candidate cell is left before the target.
  ''' </summary>
  Private Function IncreaseFixedCells(ByVal target As Short, ByVal symmetric As Boolean) As Boolean

    Dim cell As SudCell
    Dim col As Short
    Dim numFixed As Short = NumberFixed()
    Dim row As Short

    If numFixed >= target Then Return True

    ClearDerivedCells()
    CalculatePossibles()
    CalcPossiblesLevel2()
    CalcPossiblesLevel3()
    Do
      cell = CellWithOnePossib()
      If cell Is Nothing Then Return False

      If symmetric Then
        FixCellPair(cell)
        If cell.Row = 5 And cell.Col = 5 Then
          numFixed += 1S
        Else
          numFixed += 2S
        End If
      Else
        FixCell(cell)
        numFixed += 1S
      End If

      If numFixed >= target Then Return True
    Loop

  End Function
  ''' <summary>
  ''' Walks the givens in row-major order. It un-fixes each one (with its mirror in symmetric mode)
  ''' and keeps the removal only if SolveKnown can still solve from the remaining givens; otherwise
  ''' the given is restored. A positive target stops as soon as it is reached. A negative target
  ''' never matches the early checks, so every given is tried before the final test.
  ''' </summary>
  Private Function ReduceFixedCells(ByVal target As Short, ByVal symmetric As Boolean) As Boolean
    Dim col As Short
    Dim maxValue As Short
    Dim numFixed As Short = NumberFixed()
    Dim row As Short

    If numFixed <= target Then Return True

    ' In symmetric mode only rows 1 to 4 and row 5 up to the centre are visited, and each removal
    ' takes the mirror cell (10 - row, 10 - col) with it.
    If symmetric Then
      maxValue = 5S
    Else
      maxValue = 9S
    End If

    For row = 1S To maxValue
      For col = 1S To If(row = maxValue, maxValue, 9S)
        If pPuzzle(row, col).Fixed Then

          ' Unfix the cell (say this is a mistake), then clear out everything and try to derive the values without it
          ' fixed. When done, replace the current value with value from the derived grid
          If symmetric Then
            UnFixCellPair(pPuzzle(row, col))
          Else
            UnFixCell(pPuzzle(row, col))
          End If

          ' So far, is the removal of this cell creating unique solutino?
          ClearDerivedCells()
          If SolveKnown() Then
            If symmetric Then
              If row = 5 And col = 5 Then
                numFixed -= 1S
              Else
                numFixed -= 2S
              End If
            Else
              numFixed -= 1S
            End If
            If numFixed <= target Then Return True
          Else
            If symmetric Then
              FixCellPair(pPuzzle(row, col))
            Else
              FixCell(pPuzzle(row, col))
            End If
          End If
        End If
      Next
      Application.DoEvents()
    Next

    ' At this point we have a puzzle with the minimum number to be solved easily. But it may be easier than the
    '  minimum if we go over with just the edge cells. In fact, the difficulty of the puzzle is directly related
    '  to the number of fixed cells on the edge. So we can continue to work out. Experimentation shows that the
    '  the following numbers can be achieved.
    '      Beginner     34 (this is the natural result)
    '      Intermediate 30
    '      Advanced     27
    '      Supreme      24
    Return target < 0 AndAlso numFixed <= Math.Abs(target)

  End Function
  ''' <summary>
  ''' Counts empty cells that have exactly one candidate after full narrowing from the givens, which
  ''' the difficulty rules use as a measure of how easy the puzzle is. With recalc set it also
  ''' clears derived values first.
  ''' </summary>
  Private Function OnePossibCnt(Optional ByVal recalc As Boolean = True) As Short
    Dim cell As SudCell
    Dim col As Short
    Dim cnt As Short
    Dim row As Short

    If recalc Then
      ClearDerivedCells()
      CalculatePossibles()
      CalcPossiblesLevel2()
      CalcPossiblesLevel3()
    End If
    For row = 1 To 9
      For col = 1 To 9
        cell = pPuzzle(row, col)
        If cell.Possible.Length = 1 Then cnt += 1S
      Next
    Next
    Return cnt

  End Function
  ''' <summary>
  ''' Returns the first two-digit candidate string that appears twice in the row, or "" if none
  ''' does. Searching eight slots is enough, because the match is checked before a ninth string
  ''' would be stored. For example, columns 2 and 5 both holding "36" return "36".
  ''' </summary>
  Private Function PairInRow(ByVal row As Short) As String
    Dim col As Short
    Dim pairs() As String = New String() {"", "", "", "", "", "", "", "", "", ""}
    Dim pairIndex As Short = -1
    Dim possibles As String

    For col = 1 To 9
      If pPuzzle(row, col).Possible.Length = 2 Then
        possibles = pPuzzle(row, col).Possible
        If pairIndex >= 0 AndAlso Array.IndexOf(pairs, possibles, 0, 8) >= 0 Then
          Return possibles
        Else
          pairIndex += 1S
          pairs(pairIndex) = possibles
        End If
      End If
    Next

    Return ""

  End Function
  Private Function PairInCol(ByVal col As Short) As String
    Dim pairs() As String = New String() {"", "", "", "", "", "", "", "", "", ""}
    Dim pairIndex As Short = -1
    Dim possibles As String
    Dim row As Short

    For row = 1 To 9
      If pPuzzle(row, col).Possible.Length = 2 Then
        possibles = pPuzzle(row, col).Possible
        If pairIndex >= 0 AndAlso Array.IndexOf(pairs, possibles, 0, 8) >= 0 Then
          Return possibles
        Else
          pairIndex += 1S
          pairs(pairIndex) = possibles
        End If
      End If
    Next

    Return ""

  End Function
  ''' <summary>
  ''' True when any other cell in the block lists the digit among its candidates. The check uses
  ''' object identity to skip the cell itself, and filled cells, whose candidate strings are empty,
  ''' never count.
  ''' </summary>
  Private Function PossibleInBlock(ByVal cell As SudCell, ByVal numChar As Char) As Boolean
    Dim block As Short = cell.Block
    Dim colX As Short
    Dim rowX As Short

    For rowX = blockRowStart(block) To blockRowStart(block) + 2
      For colX = blockColStart(block) To blockColStart(block) + 2
        If pPuzzle(rowX, colX) Is cell Then Continue For
        If pPuzzle(rowX, colX).Possible.IndexOf(numChar) >= 0 Then Return True
      Next
    Next

    Return False

  End Function
  Private Function PossibleInRow(ByVal cell As SudCell, ByVal numChar As Char) As Boolean
    Dim colX As Short
    Dim rowX As Short = cell.Row
    For colX = 1 To 9
      If pPuzzle(rowX, colX) Is cell Then Continue For
      If pPuzzle(rowX, colX).Possible.IndexOf(numChar) >= 0 Then Return True
    Next

    Return False

  End Function
  Private Function PossibleInCol(ByVal cell As SudCell, ByVal numChar As Char) As Boolean
    Dim colX As Short = cell.Col
    Dim rowX As Short
    For rowX = 1 To 9
      If pPuzzle(rowX, colX) Is cell Then Continue For
      If pPuzzle(rowX, colX).Possible.IndexOf(numChar) >= 0 Then Return True
    Next

    Return False

  End Function
  ''' <summary>
  ''' Looks only at entered Values. When nothing matches, the function falls through and returns
  ''' False.
  ''' </summary>
  Private Function InBlock(ByVal block As Short, ByVal number As Short) As Boolean
    Dim col As Short
    Dim row As Short
    For row = blockRowStart(block) To blockRowStart(block) + 2
      For col = blockColStart(block) To blockColStart(block) + 2
        If pPuzzle(row, col).Value = number Then Return True
      Next
    Next
  End Function
  Private Function InRow(ByVal row As Short, ByVal number As Short) As Boolean
    Dim col As Short

    For col = 1 To 9
      If pPuzzle(row, col).Value = number Then Return True
    Next

  End Function
  Private Function InCol(ByVal col As Short, ByVal number As Short) As Boolean
    Dim row As Short

    For row = 1 To 9
      If pPuzzle(row, col).Value = number Then Return True
    Next

  End Function
  Private Function KnownInBlock(ByVal block As Short) As Short
    Dim col As Short
    Dim cnt As Short = 0
    Dim row As Short

    For row = blockRowStart(block) To blockRowStart(block) + 2
      For col = blockColStart(block) To blockColStart(block) + 2
        If pPuzzle(row, col).Value > 0 Then cnt += 1S
      Next
    Next

    Return cnt

  End Function
  Private Function FixedInBlock(ByVal block As Short) As Short
    Dim col As Short
    Dim cnt As Short = 0
    Dim row As Short

    For row = blockRowStart(block) To blockRowStart(block) + 2
      For col = blockColStart(block) To blockColStart(block) + 2
        If pPuzzle(row, col).Fixed Then cnt += 1S
      Next
    Next

    Return cnt

  End Function
  ''' <summary>
  ''' Ties go to the lowest-numbered block.
  ''' </summary>
  Private Function LeastPopulatedBlock() As Short
    Dim block As Short
    Dim cnt As Short
    Dim numKnown As Short = 10
    Dim leastPopulated As Short

    For block = 1 To 9
      cnt = KnownInBlock(block)
      If cnt < numKnown Then
        leastPopulated = block
        numKnown = cnt
      End If
    Next

    Return leastPopulated

  End Function
  ''' <summary>
  ''' Returns 0 when every block is empty.
  ''' </summary>
  Private Function MostPopulatedBlock() As Short
    Dim block As Short
    Dim cnt As Short
    Dim numKnown As Short = 0
    Dim mostPopulated As Short

    For block = 1 To 9
      cnt = KnownInBlock(block)
      If cnt > numKnown Then
        mostPopulated = block
        numKnown = cnt
      End If
    Next

    Return mostPopulated

  End Function
  ''' <summary>
  ''' Returns 0 when every block has all nine cells fixed.
  ''' </summary>
  Private Function LeastFixedBlock() As Short
    Dim block As Short
    Dim cnt As Short
    Dim numFixed As Short = 9
    Dim leastFixed As Short

    For block = 1 To 9
      cnt = FixedInBlock(block)
      If cnt < numFixed Then
        leastFixed = block
        numFixed = cnt
      End If
    Next

    If numFixed = 9 Then leastFixed = 0

    Return leastFixed

  End Function
  Private Function FindNumberInBlock(ByVal number As Short, ByVal block As Short) As SudCell
    Dim col As Short
    Dim row As Short
    For row = blockRowStart(block) To blockRowStart(block) + 2
      For col = blockColStart(block) To blockColStart(block) + 2
        If pPuzzle(row, col).Ans = number Then Return pPuzzle(row, col)
      Next
    Next
  End Function
  ''' <summary>
  ''' Marks a random unfixed cell in the block as fixed, without setting its Value. If 100 tries all
  ''' hit fixed cells, nothing changes.
  ''' </summary>
  Private Sub FixCellInBlock(ByVal block As Short)
    Dim col As Short
    Dim row As Short
    Dim index As Short

    ' Look for unknown cell in block.
    index = 0
    Do
      row = CShort(blockRowStart(block) + rnd.Next(0, 2))
      col = CShort(blockColStart(block) + rnd.Next(0, 2))
      If pPuzzle(row, col).Fixed = False Then
        pPuzzle(row, col).Fixed = True
        Exit Do
      End If
      index += 1S
    Loop While index < 100

  End Sub
  Private Function CellWithNumberInRow(ByVal row As Short, ByVal number As Short) As SudCell
    Dim col As Short

    For col = 1 To 9
      If pPuzzle(row, col).Ans = number Then Return pPuzzle(row, col)
    Next
  End Function
  Private Function CellWithNumberInCol(ByVal col As Short, ByVal number As Short) As SudCell
    Dim row As Short

    For row = 1 To 9
      If pPuzzle(row, col).Ans = number Then Return pPuzzle(row, col)
    Next
  End Function
  Private Function CellWithNumberInBlock(ByVal block As Short, ByVal number As Short) As SudCell
    Dim col As Short
    Dim row As Short

    For row = blockRowStart(block) To blockRowStart(block) + 2
      For col = blockColStart(block) To blockColStart(block) + 2
        If pPuzzle(row, col).Ans = number Then Return pPuzzle(row, col)
      Next
    Next
  End Function
  ''' <summary>
  ''' Returns the first cell, in row-major order, with the longest candidate string, or Nothing when
  ''' every string is empty.
  ''' </summary>
  Private Function CellWithMostPossibilities() As SudCell
    Dim cell As SudCell
    Dim col As Short
    Dim maxposs As Short = 0
    Dim mostCell As SudCell
    Dim row As Short

    For row = 1 To 9
      For col = 1 To 9
        cell = pPuzzle(row, col)
        If cell.Possible.Length > maxposs Then
          maxposs = CShort(cell.Possible.Length)
          mostCell = cell
        End If
      Next
    Next
    Return mostCell

  End Function
  ''' <summary>
  ''' Considers only empty cells. It returns Nothing when the block is full.
  ''' </summary>
  Private Function CellWithLeastPossibilities(ByVal block As Short) As SudCell
    Dim cell As SudCell
    Dim col As Short
    Dim minposs As Short = 10
    Dim leastCell As SudCell
    Dim row As Short
    ' Find unknown cell in block.
    For row = blockRowStart(block) To blockRowStart(block) + 2
      For col = blockColStart(block) To blockColStart(block) + 2
        cell = pPuzzle(row, col)
        If cell.Value = 0 Then
          If cell.Possible.Length < minposs Then
            minposs = CShort(cell.Possible.Length)
            leastCell = cell
          End If
        End If
      Next
    Next
    Return leastCell

  End Function
  ''' <summary>
  ''' Returns the first cell, in row-major order, with a single candidate, or Nothing. The GoTo
  ''' leaves both loops at once.
  ''' </summary>
  Private Function CellWithOnePossib() As SudCell
    Dim cell As SudCell
    Dim col As Short
    Dim leastCell As SudCell
    Dim row As Short

    For row = 1 To 9
      For col = 1 To 9
        cell = pPuzzle(row, col)
        If cell.Possible.Length = 1 Then
          leastCell = cell
          GoTo good_exit
        End If
      Next
    Next
good_exit:
    Return leastCell

  End Function
  ''' <summary>
  ''' Looks for a block with seven cells filled whose two empty cells have the same candidate
  ''' string, for example both "28". Such a pair could be swapped, so the block alone does not
  ''' settle it. It takes the digit that is not the second cell's answer and returns the cell in
  ''' that cell's column, or else its row, whose answer is that digit. The caller fixes that cell so
  ''' the pair is settled.
  ''' </summary>
  Private Function MultipleSolutionFix() As SudCell
    Dim block As Short = 1
    Dim col As Short
    Dim row As Short
    Dim revealed As String
    Dim num As Short
    Dim cnt As Short

    ' Look for block where the only two cells left to solve have the same values
    Do While block <= 9
      cnt = 0
      If KnownInBlock(block) = 7 Then
        revealed = ""
        For row = blockRowStart(block) To blockRowStart(block) + 2
          For col = blockColStart(block) To blockColStart(block) + 2
            If pPuzzle(row, col).Value = 0 Then
              If revealed = "" Then
                revealed = pPuzzle(row, col).Possible
              Else
                If pPuzzle(row, col).Possible = revealed Then
                  num = CShort(revealed.Substring(0, 1))
                  If pPuzzle(row, col).Ans = num Then num = CShort(revealed.Substring(1, 1))
                  Dim found As SudCell = CellWithNumberInCol(col, num)
                  If found Is Nothing Then found = CellWithNumberInRow(row, num)
                  Return found
                End If
              End If
            End If
          Next
        Next
      End If
      block += 1S
    Loop

    Return Nothing

  End Function
  ''' <summary>
  ''' Keeps drawing random positions until it lands on a cell that is not fixed.
  ''' </summary>
  Private Function RandomUnfixedCell() As SudCell
    Dim cell As SudCell
    Dim col As Short
    Dim row As Short

    Do
      row = CShort(rnd.Next(1, 9))
      col = CShort(rnd.Next(1, 9))
      cell = pPuzzle(row, col)
    Loop While cell.Fixed

    Return cell

  End Function

  ''' <summary>
  ''' The partner is the cell rotated 180 degrees about the centre, for example (2,3) and (8,7).
  ''' This keeps the givens point-symmetric.
  ''' </summary>
  Private Sub FixCellPair(ByVal cell As SudCell)
    cell.Fixed = True
    cell.Value = cell.Ans
    cell.Possible = ""
    Dim cellPair As SudCell = pPuzzle(10 - cell.Row, 10 - cell.Col)

    cellPair.Fixed = True
    cellPair.Value = cellPair.Ans
    cellPair.Possible = ""
  End Sub
  ''' <summary>
  ''' Candidate strings are left as they are. Callers run ClearDerivedCells or a fresh candidate
  ''' pass before relying on them.
  ''' </summary>
  Private Sub UnFixCellPair(ByVal cell As SudCell)
    cell.Fixed = False
    cell.Value = 0

    Dim cellPair As SudCell = pPuzzle(10 - cell.Row, 10 - cell.Col)
    cellPair.Fixed = False
    cellPair.Value = 0
  End Sub
  Private Sub FixCell(ByVal cell As SudCell)
    cell.Fixed = True
    cell.Value = cell.Ans
    cell.Possible = ""
  End Sub
  Private Sub UnFixCell(ByVal cell As SudCell)
    cell.Fixed = False
    cell.Value = 0
  End Sub
  ''' <summary>
  ''' Copies Ans, Value, Fixed and Possible only. RestorePuzzle writes back into the same pPuzzle
  ''' objects, so cell references held by callers, such as the guessed cell in SolveWithGuess, stay
  ''' valid.
  ''' </summary>
  Private Sub BackupPuzzle()
    Dim col As Short
    Dim firstBackup As Boolean
    Dim row As Short

    firstBackup = pBackup(1, 1) Is Nothing
    With pBackup
      For row = 1 To 9
        For col = 1 To 9
          If firstBackup Then pBackup(row, col) = New SudCell
          pBackup(row, col).Ans = pPuzzle(row, col).Ans
          pBackup(row, col).Value = pPuzzle(row, col).Value
          pBackup(row, col).Fixed = pPuzzle(row, col).Fixed
          pBackup(row, col).Possible = pPuzzle(row, col).Possible
        Next
      Next
    End With
  End Sub
  Private Sub RestorePuzzle()
    Dim col As Short
    Dim row As Short

    For row = 1 To 9
      For col = 1 To 9
        With pPuzzle(row, col)
          .Ans = pBackup(row, col).Ans
          .Value = pBackup(row, col).Value
          .Fixed = pBackup(row, col).Fixed
          .Possible = pBackup(row, col).Possible
        End With
      Next
    Next
  End Sub
  ''' <summary>
  ''' Restores only the candidate strings, so hint analysis can be undone without touching the
  ''' players' entries.
  ''' </summary>
  Private Sub RestorePossibles()
    Dim row As Short
    Dim col As Short

    For row = 1 To 9
      For col = 1 To 9
        With pPuzzle(row, col)
          .Possible = pBackup(row, col).Possible
        End With
      Next
    Next

  End Sub
  ''' <summary>
  ''' Returns "" when the base element or any step of the path is missing. For example,
  ''' "Info/number" reads the saved puzzle number.
  ''' </summary>
  Public Function GetNodeText(ByVal BaseNode As XmlElement, ByVal path As String) As String
    Dim rowNode As XmlElement

    GetNodeText = ""
    If BaseNode Is Nothing Then Exit Function
    rowNode = CType(SelectSingleNode(BaseNode, path), XmlElement)

    If Not rowNode Is Nothing Then
      GetNodeText = rowNode.InnerText
    End If

  End Function
  Private Function SelectSingleNode(ByVal BaseNode As XmlNode, ByVal path As String) As XmlNode
    ' Because of a problem selecting root node ("/") from document (XmlDOcument.SelectSingleNode can be called without
    '  an XmlElement child node) which should theoretically work but doesn't, I wrote this function. It basically traverses to
    '  nodes from one node (level) to the next. It doesn't support complex patterns such as many traversals (..) and subsetting
    '  but can be used to find to a particular node which begins at the root node. With due diligence, this could be improved upon
    '  if needed. Or, standard SelectSingleNode( ) can be used for the complex searches.
    Dim curNode As XmlNode = BaseNode
    ' Each step takes the first child with a matching name. A trailing "/" leaves an empty final
    ' part that no node name matches, so such a path returns Nothing.
    Dim foundIt As Boolean
    Dim partURL As String() = path.Split(New Char() {"/"c})
    Dim steps As Short = CShort(partURL.GetUpperBound(0))
    If path.EndsWith("/") Then steps -= 1S
    For index As Short = 0 To partURL.GetUpperBound(0)
      ' Step through each part of the path (i.e. "Colors", "Color", "Name")
      foundIt = False
      For Each thing As XmlNode In curNode.ChildNodes
        If thing.Name = partURL(index) Then
          ' If part of path found, step down to next level
          curNode = thing
          foundIt = True
          Exit For
        End If
      Next
      ' If we were not able to find part of the path at a particular node level, no go - nothing found.
      If Not foundIt Then Exit For
    Next
    If foundIt Then Return curNode
    Return Nothing
  End Function
End Class
