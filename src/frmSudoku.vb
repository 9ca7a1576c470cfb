Imports System.Drawing.Imaging

''' <summary>
''' Main game form. It owns the grid bitmap and all painting, turns taps and keys into cell entries,
''' and scores both sides. One timer, BotTimer, drives either the bot or a linked player.
''' </summary>
Public Class frmSudoku
    Inherits System.Windows.Forms.Form

#Region "Constants and Types"

#Region "NB - while ever TRIAL_VERSION is true, game will play same puzzles and registration disabled"

    'Make sure RELEASE matches LBL_MAIN value in register.sl
    'Make sure SUPPLIER matches value in Supplier Details in SudokuSniper.sl

    '** NB TRIAL_VERSION = false      -- MUST BE SET TO FALSE FOR FULL RELEASE, TRUE FOR TRIAL
    Private Const TRIAL_VERSION As Boolean = True
    Private Const RELEASE As String = "1.0"
    Private Const SUPPLIER As String = "www.dkmsoftware.com"

#End Region

    Private Const CELL_SIZE As Int16 = 26
    Private Const TEXT_OFFSET As Int16 = 2           'used when paintCell checks cell.Value text.Font is 15
    Private Const DQ As Char = """"c
    Private Const HUMAN_INTERVAL As Integer = 500   'milliseconds

    Private XMLLib As XMLFunctions

    'Bluetooth
    Private WithEvents BT As New BluetoothComms

    'Sound
    Private Sound As PlaySound

    'App path
    Private appPath As String

    'Sudoku Objects
    Private Skin As SudokuSkin
    Private Sud As New Sudoku()

    'Grid
    Private bm As Bitmap                 'the image we draw on
    Private bmInput As Bitmap            'the image used for the input panel
    Private bmScores As Bitmap           'the image used to display the scores
    Private gr As Graphics               'graphics used to draw on the picture box and/or its image
    Private grInput As Graphics          'holds graphics for input panel
    Private grScores As Graphics         'draws scores
    Private currCell As SudCell          'current (highlighted) cell - preserved for speed efficiency
    Private prevOppCell As SudCell       'previous cell selected by Opponent bot
    Private modified As Boolean          'whether a cell has been modified

    'Flags etc
    Private busySolvingPuzzle As Boolean       'preserved whether it's ok to start new puzzle
    Private inSplashScreen As Boolean          'preserved whether doing opening screen
    Private inBattle As Boolean                'preserved for when playing a game
    Private needRefresh As Boolean             'preserved whenever user doesnt want to save file changes - redraw tosave effort
    Private paused As Boolean                  'preserved for when game paused
    Private startTime As Date                  'preserved to keep track of elapsed time
    Private busyGeneratingPuzzle As Boolean    'preserved to tell whether to redraw grid during puzzle generation
    Private activeNumberMode As Boolean        'preserved to know whether to use active numbers
    Private activeNumber As Int16 = -1         '0 = eraser, 1-9 allowable numbers, -1 = none
    Private prefsDoc As New System.Xml.XmlDocument     'user preferences stored in prefs.xml
    Private bmTile(8) As Bitmap                'our sudoku tiles - all drawn on here by gdi+

    'Files
    Private autoPuzzleFile As String           'current puzzle file
    Private currFileName As String             'name of current puzzle file

    'Skin 
    Private skinGrid As SkinGrid          'contains grid info
    Private skinCell As SkinCell          'contains cell info
    Private imgAttribs As New ImageAttributes()

    'To keep track of timing
    Private elapsedSeconds As Long
    Private useSound As Boolean = True

    'Scores
    Private myScore As Int16
    Private oppScore As Int16

    'Opponent
    Private SudBot As SudokuBot

    'the puzzle Difficulty
    Private difficulty As Int16

    'Bluetooth ports
    Private btInPort As Int16
    Private btOutPort As Int16

    'message currently shown on the grid
    Private sMess As String

    ''' <summary>
    ''' The numeric value is the first character of every message sent over BT, and CheckForMessages
    ''' reads only that one character, so values must stay single digits. Unparsed messages fall
    ''' back to None and are ignored.
    ''' </summary>
    Private Enum PlayerActions As Int16
        None = 0
        Connect = 1
        Disconnect = 2
        NewGame = 3
        InputVal = 4
        Complete = 5
        Pause = 6
        ResumeGame = 7

    End Enum


#End Region

#Region "Properties"

#End Region

#Region "Constructors"

    Public Shared Sub Main()
        Application.Run(New frmSudoku)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Order matters here. The grid box is sized before PaintSplashScreen builds bm and gr from it.
    ''' The skin is applied before LoadPreferences writes colours into skinCell. SudBot exists
    ''' before preferences set its name.
    ''' </summary>
    Private Sub frmSudoku_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Setup ToolBar
        ToolBar.Buttons.Add(tbPen)
        ToolBar.Buttons.Add(tbPencil)
        ToolBar.Buttons.Add(tbInp)
        ToolBar.Buttons.Add(tbInfo)
        ToolBar.Buttons.Add(tbComms)
        ToolBar.ImageList = imgTools
        tbPen.ImageIndex = 0
        tbPencil.ImageIndex = 1
        tbInp.ImageIndex = 2
        tbInfo.ImageIndex = 3
        tbComms.ImageIndex = 6

        tbPen.Style = ToolBarButtonStyle.ToggleButton
        tbPencil.Style = ToolBarButtonStyle.ToggleButton
        tbInfo.Style = ToolBarButtonStyle.ToggleButton
        tbInp.Style = ToolBarButtonStyle.ToggleButton
        tbPen.Pushed = True

        'set paths
        appPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

        'initialize file paths
        autoPuzzleFile = appPath + "\current.sud"

        'adjust for resolution
        picGrid.Width = 240
        ' PaintSplashScreen sizes bm from these dimensions, so PaintGrid and the cell position
        ' formulas all work on a 240 by 240 image.
        picGrid.Height = 240

        picInput.Top = 7
        picScores.Width = panBottom.Width

        'create sniper object
        SudBot = New SudokuBot(Sud)

        'initialize splashscreen
        PaintSplashScreen()
        ' Lets the splash screen paint before skin loading and preference reading keep the UI
        ' thread busy.
        Application.DoEvents()

        'apply skin
        ApplySkin("Classic")

        'load user preferences
        LoadPreferences()

        'get starting time
        startTime = Now

        ' The trial build skips the licence check. Otherwise a failed check leaves the main menu
        ' disabled, and an exception shows a critical message box (style 16) and exits.
        If TRIAL_VERSION Then
            mnuRego.Text = "Purchase Information"
        Else 'check licence
            Try
                If Not LicenceCheck() Then
                    mnuMain.Enabled = False
                    Return
                End If
            Catch ex As Exception
                MsgBox(ex.Message, 16)
                Application.Exit()
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Loads a named skin and rebuilds everything drawn from it. An empty name only makes sure Skin
    ''' exists. On a failed load, skinGrid and skinCell keep their previous values.
    ''' </summary>
    Private Sub ApplySkin(ByVal name As String)

        'initialize skin if need be
        If Skin Is Nothing Then
            Skin = New SudokuSkin()
            Skin.AppPath = appPath
        End If

        'try to load skin
        If name = "" Then Exit Sub
        If Not Skin.LoadSkin(name) Then
            MsgBox("Unable to load skin", MsgBoxStyle.Critical)
            Exit Sub
        End If

        If Not Skin.LoadCanvas("QVGA") Then Exit Sub

        skinGrid = Skin.Canvas.Grid
        skinCell = skinGrid.Cells

        ' Must be set before CreateInputPanel, which draws the skin's number images through
        ' imgAttribs.
        If Not (Skin.TransColor.IsEmpty) Then
            imgAttribs.SetColorKey(Skin.TransColor, Skin.TransColor)
        End If


        'recreate the input panel
        CreateInputPanel()
        panBottom.BackColor = Skin.Canvas.Message.BackColor

        'apply changes to grid
        If Not (inSplashScreen) Then
            ' The grid is not painted while the splash screen is up; it is first painted when a
            ' game starts.
            PaintGrid()
        End If

        If activeNumberMode Then
            SetNewActiveNumber(activeNumber)
        End If
    End Sub

    ''' <summary>
    ''' Redraws the whole board into bm, lines first and then every cell over them, and clears
    ''' needRefresh.
    ''' </summary>
    Private Sub PaintGrid()

        Dim grPen As New Pen(skinGrid.ThinLineColor)
        Dim grPenThick As New Pen(skinGrid.ThickLineColor)
        Dim txPen As New Pen(Color.Black)
        Dim txBrush As New SolidBrush(skinGrid.ThickLineColor)

        Dim i As Int16

        'fill everything with background color and draw grid lines

        gr.Clear(skinGrid.Cells.BackColor)

        Dim lineX, lineY As Int16
        Dim thickRect, thickRect4x, thickRect7x As Rectangle
        Dim grPenTemp As Pen

        ' Vertical lines. lineX advances one cell per step, plus 2 extra pixels at each block
        ' boundary (i = 3 and 6), where a 3-pixel bar replaces the thin line. With 26-pixel cells
        ' the first bar covers x 78-80 and column 4 starts at 81, matching the formula in
        ' PaintCell.
        For i = 0 To 9

            If i = 3 Or i = 6 Then
                lineX = lineX + 1
                ' Only recorded here. The bars are filled after the horizontal pass so they lie
                ' over the horizontal lines.
                thickRect = New Rectangle(lineX - 1, 0, 3, bm.Height)
                If i = 3 Then
                    thickRect4x = thickRect
                Else
                    thickRect7x = thickRect
                End If
                lineX = lineX + 1

            Else
                If i = 0 Or i = 9 Then
                    grPenTemp = grPenThick
                Else
                    grPenTemp = grPen
                End If
                gr.DrawLine(grPenTemp, lineX, 0, lineX, bm.Height)

            End If

            lineX += skinCell.Size

        Next

        ' Horizontal lines use the same spacing, but their thick bars are filled at once.
        For i = 0 To 9
            If i = 3 Or i = 6 Then
                lineY += 1
                gr.FillRectangle(txBrush, 0, lineY - 1, bm.Width, 3)
                lineY += 1

            Else
                If i = 0 Or i = 9 Then
                    grPenTemp = grPenThick
                Else
                    grPenTemp = grPen
                End If
                gr.DrawLine(grPenTemp, 1, lineY, bm.Width - 3, lineY)
            End If

            lineY += skinCell.Size

        Next

        'draw thick vertical lines
        gr.FillRectangle(txBrush, thickRect4x)
        gr.FillRectangle(txBrush, thickRect7x)

        'draw right and bottom edges
        gr.DrawLine(txPen, bm.Width - 1, 0, bm.Width - 1, bm.Height)
        gr.DrawLine(txPen, 0, bm.Height - 1, bm.Width - 1, bm.Height - 1)

        Dim row, col As Int16  'row/col within puzzle
        Dim cell As SudCell

        'now cycle through cells and draw background according to style
        For row = 1 To 9
            For col = 1 To 9
                cell = Sud.Grid(row, col)
                If Not cell Is Nothing Then
                    If cell.Player > 0 Then
                        PaintOpponentCell(cell, False, False, False)
                    Else
                        PaintCell(cell, False, False, False)
                    End If
                End If
            Next
        Next

        'display new image
        picGrid.Image = bm

        needRefresh = False

    End Sub

    ''' <summary>
    ''' Paints one cell into bm: background from the skin image or colour, an optional highlight
    ''' border, then either pencil marks or the value. The bitmap is pushed to picGrid only when
    ''' updateGridImage is set.
    ''' </summary>
    Private Sub PaintCell(ByVal cell As SudCell, Optional ByVal updateGridImage As Boolean = False, Optional ByVal hilite As Boolean = False, _
                          Optional ByVal paintRed As Boolean = False)

        If cell Is Nothing Then Exit Sub

        'get cell pixel coords based on Grid image
        Dim cSize As Int16 = skinCell.Size
        ' Cell origin in pixels: one cell per step, plus 2 pixels per block bar crossed, plus 1
        ' for the outer line. With 26-pixel cells, column 9 gives 8*26 + 2*2 + 1 = 213.
        Dim x As Int16 = (cell.Col - 1) * cSize + Int((cell.Col - 1) / 3) * 2 + 1
        Dim y As Int16 = (cell.Row - 1) * cSize + Int((cell.Row - 1) / 3) * 2 + 1
        Dim sKey As String
        Dim grBrush As New SolidBrush(skinCell.InputColor)
        Dim grBackRect As Rectangle

        grBackRect = New Rectangle(x, y, cSize - 1, cSize - 1)


        If skinGrid.Image Is Nothing Then
            gr.FillRectangle(New SolidBrush(skinCell.BackColor), grBackRect)
        Else
            gr.DrawImage(skinGrid.Image, grBackRect, grBackRect, GraphicsUnit.Pixel)
        End If

        If hilite Then
            gr.DrawRectangle(New Pen(skinCell.HiLiteColor), x, y, cSize - 2, cSize - 2)
        End If

        'now put values on the cells
        If cell.Possible.Length Then
            ' Pencil marks take precedence over the value. Possible must hold only the digits 1-9,
            ' because CShort fails on anything else.
            sKey = cell.Possible
            Dim smalloff As Int16 = 8
            'now paint cell text on the canvas
            grBrush = New SolidBrush(skinCell.PossibColor)
            Dim i As Int16
            Dim v As Int16
            Dim tx, ty As Int16
            For i = 0 To sKey.Length - 1
                v = CShort(sKey.Substring(i, 1)) - 1
                tx = x + (v Mod 3) * smalloff + TEXT_OFFSET
                ' Marks sit on 8-pixel rows by digit: 1-3 on the top row, 4-6 in the middle, 7-9
                ' at the bottom.
                ty = y + Int(v / 3) * smalloff - 1
                gr.DrawString(sKey.Substring(i, 1), skinCell.PossibFont, grBrush, tx, ty)
            Next

        Else

            sKey = cell.Value.ToString
            ' A value of 0 means empty and draws nothing.
            If sKey = "0" Then sKey = ""

            If cell.Fixed Then
                grBrush.Color = skinCell.FixedColor
            Else
                ' Red is used only for a wrong digit the player entered; fixed cells always use
                ' FixedColor.
                If paintRed Then grBrush.Color = Color.Red
            End If

            gr.DrawString(sKey, skinCell.TxtFont, grBrush, x + TEXT_OFFSET + 5, y + TEXT_OFFSET - 1)
        End If

        'Repaint
        If updateGridImage Then picGrid.Image = bm

    End Sub

    ''' <summary>
    ''' Moves the highlight to cell and records it as currCell. It does nothing in active-number
    ''' mode, and nothing for fixed cells, opponent-owned cells, or correctly answered cells other
    ''' than the current one.
    ''' </summary>
    Private Sub HighlightCell(ByVal cell As SudCell, Optional ByVal off As Boolean = False)

        If cell Is Nothing Or activeNumberMode Then Exit Sub

        'only highlight if not fixed and is not signed by player
        'and not a correctly answered cell other than the current one
        If cell.Fixed Or cell.Player > 0 Then Exit Sub
        ' Keeps arrow navigation and taps off cells already solved, while still letting the
        ' current one be unhighlighted.
        If cell.Value = cell.Ans AndAlso Not cell Is currCell Then Exit Sub

        If skinCell.UseImages Then

            'using images probably best just to paint cell - paint cell will highlight if hilite = true
            If Not cell Is currCell AndAlso Not currCell Is Nothing Then
                PaintCell(currCell, False, False)
            End If
            PaintCell(cell, True, Not off)

        Else

            'using primitives, we just draw the cell border

            'unhighlight last cell
            If Not cell Is currCell AndAlso Not currCell Is Nothing Then
                ' This call with off = True also sets currCell to the old cell; the assignment at
                ' the end then moves it to the new one.
                HighlightCell(currCell, True)
            End If

            Dim x As Int16
            Dim y As Int16
            Dim rect As Rectangle

            'assume that already have bitmap image in gr
            Dim cSize As Int16 = skinCell.Size
            x = (cell.Col - 1) * cSize + Int((cell.Col - 1) / 3) * 2 + 1
            y = (cell.Row - 1) * cSize + Int((cell.Row - 1) / 3) * 2 + 1
            rect = New Rectangle(x, y, cSize - 2, cSize - 2)

            'highlight this cell
            If off Then
                ' Erases the border by redrawing it in the cell background colour.
                gr.DrawRectangle(New Pen(skinCell.BackColor), rect)
            Else
                gr.DrawRectangle(New Pen(skinCell.HiLiteColor), rect)
            End If

            'Repaint so image to picPuzzle
            picGrid.Image = bm

        End If

        currCell = cell

    End Sub

    ''' <summary>
    ''' difficulty is a row index 0-3 into the trial seed table. A seed of 0 leaves the choice of
    ''' puzzle to Sud. A nonzero seed lets both linked players generate from the same input.
    ''' </summary>
    Private Function NewPuzzle(Optional ByVal difficulty As Int16 = 0, Optional ByVal seed As Long = 0) As Boolean

        'first ask user if they really want to create new puzzle
        If Not OKToStartNew() Then Return False

        ShowMessage("Preparing game ...", False)
        Application.DoEvents()

        ' While this is set, BotTimer ticks append dots to the message instead of moving the bot.
        busyGeneratingPuzzle = True

        'set timer to repeat splash message until we've got the new puzzle
        BotTimer.Interval = 2000
        BotTimer.Enabled = True

        'generate puzzle - try to use realpuzzles from given seeds
        If TRIAL_VERSION And seed = 0 Then
            ' Only games started locally pick a trial seed; a seed received over BT is used as
            ' given.
            seed = GetTrialSeed(difficulty)
        End If

        If Not Sud.GenerateNew(difficulty, seed) Then
            busyGeneratingPuzzle = False
            BotTimer.Enabled = False
            MsgBox("Problem generating puzzle - please try again")
            Return False
        End If

        busyGeneratingPuzzle = False

        tbPen.Pushed = True
        tbPencil.Pushed = False

        'turn off show message and display puzzle
        BotTimer.Enabled = False
        PaintGrid()

        ' NewPuzzleStarted re-enables BotTimer only for a human opponent. For the bot, the caller
        ' sets the interval after this returns.
        NewPuzzleStarted()
        startTime = Now
        Return True

    End Function

    ''' <summary>
    ''' Loads a saved game, once OKToStartNew allows dropping the current one. Player(0) is always
    ''' the local player and Player(1) the opponent. The clock resumes from the saved time: with
    ''' 300 saved seconds, startTime becomes five minutes ago.
    ''' </summary>
    Private Sub LoadPuzzle(Optional ByVal fname As String = "")

        If fname = "" Then
            With OpenFileDialog
                .Filter = "Sudoku Puzzle(*.sud)|*.sud"

                If .ShowDialog() <> DialogResult.OK Then Exit Sub

                'remember chosen puzzle file
                fname = .FileName
                currFileName = fname
            End With
        End If

        If Not OKToStartNew() Then Exit Sub
        Sud.Load(fname)

        NewPuzzleStarted()

        'synchronize players with loaded values from XML
        myScore = Sud.Player(0).Score
        oppScore = Sud.Player(1).Score
        skinCell.InputColor = Sud.Player(0).Color
        skinCell.OpponentColor = Sud.Player(1).Color
        DisplayScores()

        'initialize opponent
        SudBot.Name = Sud.Player(1).Name
        SudBot.Initialize()
        ' PrepareNextSolvableCell gives seconds, and the timer takes milliseconds.
        BotTimer.Interval = SudBot.PrepareNextSolvableCell * 1000
        BotTimer.Enabled = True

        'draw puzzle
        PaintGrid()

        'adjust elapsed time
        startTime = Now.AddSeconds(-Sud.ElapsedSeconds)

    End Sub

    ''' <summary>
    ''' Saves the game with scores, colours, opponent name and elapsed time. Clearing modified means
    ''' a later new game or exit won't ask again.
    ''' </summary>
    Private Sub SavePuzzle(Optional ByVal fname As String = "")

        If fname = "" Then
            With SaveFileDialog
                .Filter = "Sudoku Puzzle(*.sud)|*.sud"
                .FileName = currFileName

                If .ShowDialog() <> DialogResult.OK Then Exit Sub

                fname = .FileName
                currFileName = fname
            End With
        End If

        'update players in puzzle and save
        Sud.ElapsedSeconds = DateDiff(DateInterval.Second, startTime, Now)
        Sud.Sniper = inBattle
        Sud.Player(0).Color = skinCell.InputColor
        Sud.Player(1).Color = skinCell.OpponentColor
        Sud.Player(1).Name = SudBot.Name
        Sud.Player(0).Score = myScore
        Sud.Player(1).Score = oppScore

        Sud.Save(fname)
        modified = False

    End Sub

    ''' <summary>
    ''' Resets the per-game state shared by new and loaded puzzles, and shows the input panel.
    ''' </summary>
    Private Sub NewPuzzleStarted()
        modified = False
        busySolvingPuzzle = True
        inSplashScreen = False
        paused = False
        tbInfo.Pushed = False
        currCell = Nothing
        prevOppCell = Nothing
        inBattle = True

        'bring up input panel
        ShowInputPanel()

        If SudBot.Human Then
            BotTimer.Interval = HUMAN_INTERVAL
            BotTimer.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Applies val (0 erases, 1-9 enters) to currCell; opponent cells never change. A cell already
    ''' holding its answer is locked, and in pen mode entering the same digit again erases it. A
    ''' nonzero entry is sent to a human peer as "4|rcv", one digit each: row 3, column 7, value 5
    ''' sends "4|375". Player is set to 0 before UpdateScores so BonusScored counts the cell as
    ''' ours.
    ''' </summary>
    Private Sub SetCellValue(ByVal val As Int16)

        If currCell Is Nothing Then Exit Sub

        'dont allow opponent values to be changed
        If currCell.Player > 0 Then Exit Sub

        'play sound
        If useSound Then
            PlaySound.PlayWavResource("clicker.wav")
        End If

        'See if already done right
        If currCell.Value = currCell.Ans Then Exit Sub

        If tbPencil.Pushed Then

            'player just wants to mark possibilities, just set into the possible string
            currCell.Value = 0
            ' 0 clears all marks; any other digit is added if absent and removed if present.
            If val = 0 Then
                currCell.Possible = ""
            Else
                Dim v As String = CStr(val)
                If currCell.Possible.IndexOf(v) < 0 Then
                    currCell.Possible &= v
                Else
                    currCell.Possible = currCell.Possible.Replace(v, "")
                End If
            End If

            PaintCell(currCell, True, False, False)
            HighlightCell(currCell, False)

        Else
            'If there is a current value, then make it 0 and exit sub
            If currCell.Value = val Then val = 0

            'set in value and clear possibilities
            currCell.Value = val
            currCell.Possible = ""
            modified = True

            'set keep track of modification player
            currCell.Player = 0

            'If sniper active, send and receive player input
            If SudBot.Human And val > 0 Then _
              BT.Send(PlayerActions.InputVal & "|" & currCell.Row & currCell.Col & val)

            'paint cell
            If val <> currCell.Ans And val > 0 Then
                'play a nice sounds
                If useSound Then PlaySound.PlayWavResource("Wrong.wav")
                ' Painted before UpdateScores, which resets a wrong cell to 0. The red digit stays
                ' on screen until the cell is repainted.
                PaintCell(currCell, True, False, True)
            Else
                PaintCell(currCell, True, False, False)
                HighlightCell(currCell, False)
            End If

            'modify score
            UpdateScores(0, currCell)

            'Game Over
            If Sud.KnownCells >= 81 Then GameOver()

            Me.Focus()

        End If

    End Sub

    ''' <summary>
    ''' Pause state follows tbInfo.Pushed, so callers set the button first. Pausing records elapsed
    ''' seconds. Resuming moves startTime back by that amount, so paused time isn't counted.
    ''' </summary>
    Private Sub PauseToggle()

        'Hide grid values and put paused back up
        paused = tbInfo.Pushed
        If paused Then
            elapsedSeconds = DateDiff(DateInterval.Second, startTime, Now)
            mnuMain.Enabled = False
            DisplayPause()

            'pause bot timer
            If inBattle Then BotTimer.Enabled = False
        Else
            startTime = Now.AddSeconds(-elapsedSeconds)
            mnuMain.Enabled = True
            PaintGrid()
            ShowInputPanel()
            If inBattle Then BotTimer.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Indices follow the order the buttons are added in frmSudoku_Load; reordering them there
    ''' changes which case runs.
    ''' </summary>
    Private Sub ToolBar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar.ButtonClick

        'handle user button clicks
        Select Case ToolBar.Buttons.IndexOf(e.Button)

            ' Pen and pencil act as a pair: pushing one sets the other to the opposite state.
            Case 0
                tbPencil.Pushed = Not tbPen.Pushed
            Case 1
                tbPen.Pushed = Not tbPencil.Pushed
            Case 2
                SetInputMode(tbInp.Pushed)

            Case 3
                ' Pausing is not allowed during the splash screen, so the push is undone.
                If inSplashScreen Then
                    tbInfo.Pushed = False
                    Exit Sub
                End If
                PauseToggle()
            Case 4
                'connect/disconnect
                HandleCommsConnect()

        End Select


    End Sub

    ''' <summary>
    ''' A tap while paused just resumes. Otherwise the tap selects a cell, or in active-number mode
    ''' writes the active number into it.
    ''' </summary>
    Private Sub picGrid_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picGrid.MouseUp

        If inSplashScreen Then Exit Sub

        If paused Then
            tbInfo.Pushed = False
            PauseToggle()
            Exit Sub
        End If

        'grid coordinate
        Dim gridCol As Int16
        Dim gridRow As Int16

        ' Column from pixel position with 26-pixel cells, less the 2-pixel bar before each block
        ' of 80 pixels: X = 100 gives Int(98 / 26) + 1 = 4. Taps past the ninth cell are ignored.
        gridCol = Int((e.X - Int(e.X / (3 * skinCell.Size + 2)) * 2) / skinCell.Size) + 1
        If gridCol < 1 Or gridCol > 9 Then Exit Sub

        gridRow = Int((e.Y - Int(e.Y / (3 * skinCell.Size + 2)) * 2) / skinCell.Size) + 1
        If gridRow < 1 Or gridRow > 9 Then Exit Sub

        If needRefresh Then PaintGrid()
        ShowInputPanel()

        'Take appropriate action based on whether:
        ' plain = find correct cell, press appropriate input panel num
        ' activeNum = select correct cell and automatically insert active num there - without needing to press input panel
        If activeNumberMode Then
            Dim cell As SudCell = Sud.Grid(gridRow, gridCol)
            ' Fixed cells are skipped here; other cells go through SetCellValue's own checks.
            If cell.Fixed Then Return
            currCell = cell
            SetCellValue(activeNumber)
        Else
            HighlightCell(Sud.Grid(gridRow, gridCol))
        End If

    End Sub

    Private Sub picInput_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picInput.MouseUp

        If needRefresh Then PaintGrid()

        'take appropriate action based on whether:
        ' activeNum:
        '  if mouse clicked outside eraser = activate a num - dismiss current activeNum if any
        '  if mouse clicked in eraser = dismiss current activeNum if any
        ' plain = put correct number into highlighted cell if any
        Dim val As Int16 = Int(e.X / 24) + 1
        ' Ten 24-pixel slots: X 0-23 gives 1, and X 216-239 gives slot 10, the eraser, mapped to
        ' 0.
        If val < 1 Or val > 10 Then Exit Sub
        If val = 10 Then val = 0

        If activeNumberMode Then
            SetNewActiveNumber(val)
        Else
            SetCellValue(val)
        End If

    End Sub


    Private Sub mnuQuickLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuQuickLoad.Click

        'try to load quick game if available
        If System.IO.File.Exists(autoPuzzleFile) Then
            LoadPuzzle(autoPuzzleFile)
        Else
            MsgBox("No puzzle has been saved by Quick Save", MsgBoxStyle.Information)
        End If

    End Sub

    Private Sub mnuQuickSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuQuickSave.Click

        'save to quick saved file - no question
        SavePuzzle(autoPuzzleFile)

    End Sub

    Private Sub mnuFileLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileLoad.Click

        LoadPuzzle()

    End Sub

    Private Sub mnuFileSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileSave.Click

        SavePuzzle()

    End Sub

    ''' <summary>
    ''' Switches between plain input and active-number mode. The old highlight is removed before the
    ''' mode flag is set, because HighlightCell does nothing once active-number mode is on. Leaving
    ''' the mode re-highlights currCell.
    ''' </summary>
    Private Sub SetInputMode(ByVal numMode As Boolean)

        If numMode Then
            HighlightCell(currCell, True)
            SetNewActiveNumber(0)
        Else
            SetNewActiveNumber(-1)
        End If
        activeNumberMode = numMode
        HighlightCell(currCell, False)

        tbInp.Pushed = numMode
        If tbInp.Pushed Then
            tbInp.ImageIndex = 5
        Else
            tbInp.ImageIndex = 2
        End If

    End Sub

    Private Sub mnuContents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuContents.Click

        ShowHelp()

    End Sub


    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click

        Dim sMess As String = "Sudoku Sniper Release 1.0"
        sMess &= vbCrLf & "(c) 2005 GALDEVIO Software"
        sMess &= vbCrLf & "www.dkmsoftware.com"
        MsgBox(sMess, MsgBoxStyle.Information)

    End Sub

    ''' <summary>
    ''' Drops the link first. Confirmation is asked only for a bot game still in progress.
    ''' </summary>
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click

        If BT.Status <> BluetoothComms.ConnectStatus.Disconnected Then BT.Disconnect()

        'first ask user if they really want to end the current game
        If busySolvingPuzzle And Not SudBot.Human Then
            If Not OKToStartNew() Then Return
        End If

        'save preferences
        SavePreferences()

        Application.Exit()
    End Sub

    Private Sub mnuRego_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRego.Click
        If TRIAL_VERSION Then
            DisplayTrialMessage("You are currently using a trial version of Sudoku Sniper.")
        End If
    End Sub

    Private Sub mnuEditSkin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditSkin.Click

        Dim frm As New frmSkinProps()

        'let's allow skin properties like colors etc to be edited
        frm.ShowDialog()

        'apply any changes
        If frm.changed Then

            'eeky way to allow fresh look, but without 3 line of code replicated
            Skin.Name = ""
            ApplySkin("Classic")
        End If
        frm.Dispose()

    End Sub

    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuConnect.Click

        HandleCommsConnect()

    End Sub

    ''' <summary>
    ''' Arrow keys jump to the next unsolved cell in that direction, wrapping at the edge; if none
    ''' is found the highlight stays put. Digit keys enter a value, and Back, Space or Delete erase.
    ''' Nothing happens until a cell is selected.
    ''' </summary>
    Private Sub frmSudoku_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

        'if not in the process of selecting a cell, return
        If currCell Is Nothing Then Exit Sub

        'otherwise, find next free cell or the cell with nonmatching answer

        Dim cell As SudCell

        'first check which key is pressed : left = 37, up = 38, right = 39, down = 40
        Dim col As Int16 = currCell.Col
        Dim row As Int16 = currCell.Row

        Select Case e.KeyCode

            Case Keys.Up
                'find next row up where cell.Value <> cell.Ans
                Do
                    row -= 1
                    If row < 1 Then row = 9
                    If row = currCell.Row Then Exit Sub
                    cell = Sud.Grid(row, col)
                Loop While cell.Value = cell.Ans
                HighlightCell(cell)
            Case Keys.Down
                Do
                    row += 1
                    If row > 9 Then row = 1
                    If row = currCell.Row Then Exit Sub
                    cell = Sud.Grid(row, col)
                Loop While cell.Value = cell.Ans
                HighlightCell(cell)
            Case Keys.Left
                Do
                    col -= 1
                    If col < 1 Then col = 9
                    If col = currCell.Col Then Exit Sub
                    cell = Sud.Grid(row, col)
                Loop While cell.Value = cell.Ans
                HighlightCell(cell)
            Case Keys.Right
                Do
                    col += 1
                    If col > 9 Then col = 1
                    If col = currCell.Col Then Exit Sub
                    cell = Sud.Grid(row, col)
                Loop While cell.Value = cell.Ans
                HighlightCell(cell)
            ' KeyCode for D1-D9 follows D0, so subtracting Keys.D0 gives 1-9.
            Case Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9
                SetCellValue(e.KeyCode - Keys.D0)
            Case Keys.Back, Keys.Space, Keys.Delete
                SetCellValue(0)
            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Regaining focus resumes only when the game was paused through tbInfo; losing focus pauses
    ''' unless the splash screen shows.
    ''' </summary>
    Private Sub frmSudoku_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        If tbInfo.Pushed Then
            tbInfo.Pushed = False
            PauseToggle()
        End If


    End Sub
    Private Sub frmSudoku_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate

        ' As on the toolbar, there is no pausing on the splash screen.
        If inSplashScreen Then Exit Sub
        tbInfo.Pushed = True
        PauseToggle()

    End Sub

    ''' <summary>
    ''' Saves preferences and, once past the splash screen, saves the current game to the Quick Save
    ''' file so Quick Load can restore it.
    ''' </summary>
    Private Sub frmSudoku_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        'save preferences
        SavePreferences()
        If Not inSplashScreen Then
            SavePuzzle(autoPuzzleFile)
        End If
    End Sub

    ''' <summary>
    ''' Moves the input panel highlight to num: -1 for none, 0 for the eraser (slot 10), or 1-9.
    ''' Slot v starts at x = v*24 - 23, so slot 1 is at 1 and the eraser at 217.
    ''' </summary>
    Private Sub SetNewActiveNumber(ByVal num As Int16)

        'First unHiLite old number
        Dim v As Int16

        If activeNumber = 0 Then
            v = 10
        Else
            v = activeNumber
        End If

        Dim grBrush As New SolidBrush(Skin.Canvas.InputPanel.ForeColor)
        Dim x As Int16 = v * 24 - 23
        Dim y As Int16

        ' The box height follows the panel height: 25 or 19 pixels.
        If picInput.Height > 23 Then
            y = 25
        Else
            y = 19
        End If

        ' With activeNumber -1, nothing is drawn or erased.
        If v > 0 Then

            grInput.DrawRectangle(New Pen(Skin.Canvas.InputPanel.BackColor), x, 1, 22, y)
        End If


        'Set New Number, NB we dont display eraser
        activeNumber = num

        If activeNumber = 0 Then
            v = 10
        Else
            v = activeNumber
        End If
        x = v * 24 - 23
        'HiLite new number
        If v > 0 Then
            grInput.DrawRectangle(New Pen(Skin.Canvas.InputPanel.HiLiteColor), x, 1, 22, y)
        End If

        picInput.Image = bmInput

    End Sub

    ''' <summary>
    ''' Returns the next unplayed trial seed for difficulty 0-3 and records it in
    ''' PuzzlesSelected.dat as a comma-separated list. Once all three for a level are listed, the
    ''' first is returned and the file is left unchanged.
    ''' </summary>
    Private Function GetTrialSeed(ByVal difficulty As Int16) As Long

        'keeps track of trial file and returns ... else alter difficulty
        Dim seeds(3, 2) As Long

        seeds(0, 0) = 1952650    'easy
        seeds(0, 1) = 1959050    'easy
        seeds(0, 2) = 1960950    'easy
        seeds(1, 0) = 1956001    'medium
        seeds(1, 1) = 1963551    'medium
        seeds(1, 2) = 1965151    'medium
        seeds(2, 0) = 1967952    'hard
        seeds(2, 1) = 1969702    'hard
        seeds(2, 2) = 1972752    'hard
        seeds(3, 0) = 1998203    'sniper
        seeds(3, 1) = 1981803    'sniper
        seeds(3, 2) = 1988003    'sniper

        'For the trial version of this program the number of trial puzzles is 3 per level
        'We save in appPath\PuzzlesSelected.dat the seeds already played
        'This is a comma seperated list of the seed used for any particular puzzle

        'Puzzles are selected in order from among those not already selected.
        'If all three have been selected then we revert back to the first puzzle.

        Dim puzzlesSelectedFile As String = appPath + "\PuzzlesSelected.dat"
        Dim puzzlesSelected As String = ""

        'Load puzzlesSelected if possible
        If System.IO.File.Exists(puzzlesSelectedFile) Then
            Dim PS As New System.IO.StreamReader(puzzlesSelectedFile)
            puzzlesSelected = PS.ReadToEnd()
            PS.Close()
        End If

        'find the first puzzle not yet selected
        Dim seed As Long
        Dim i As Int16
        Dim val As String
        For i = 0 To 2
            val = CStr(seeds(difficulty, i))
            ' A substring search over the whole list.
            If puzzlesSelected.IndexOf(val) < 0 Then
                seed = seeds(difficulty, i)
                Exit For
            End If
        Next

        ' Every table entry is nonzero, so 0 here means all three were used.
        If seed = 0 Then
            DisplayTrialMessage("All games for this puzzle level already played - repeating first game.")
            seed = seeds(difficulty, 0)
            ' Clears the "Preparing game" message.
            PaintMessageRect()
        Else
            puzzlesSelected &= "," & CStr(seed)
            Dim PS As New System.IO.StreamWriter(puzzlesSelectedFile, False)
            PS.Write(puzzlesSelected)
            PS.Close()
        End If

        Return seed

    End Function


    Private Sub ShowHelp()

        Process.CreateProc("Iexplore.exe", appPath + "\SudokuSniperHelp.htm", Nothing)

    End Sub

    Private Sub ShowInputPanel()
        picInput.Visible = True
        picScores.Visible = True
        tbInfo.Pushed = False
    End Sub

    Private Sub ShowNone()
        picInput.Visible = False
        picScores.Visible = False
    End Sub

    ''' <summary>
    ''' Draws mess in the message box over the grid. With append, it adds to the text last shown
    ''' instead of clearing it; BotTimer uses this for progress dots.
    ''' </summary>
    Private Sub ShowMessage(ByVal mess As String, Optional ByVal append As Boolean = False)

        Dim grFont As Font = New Font("Arial", 12, FontStyle.Bold)
        Dim grBrushF As New SolidBrush(Color.Black)

        'append to the message already displayed
        If append Then
            mess = sMess & mess
        Else
            PaintMessageRect()
        End If
        gr.DrawString(mess, grFont, grBrushF, 10, 110)

        picGrid.Image = bm
        sMess = mess

    End Sub

    ''' <summary>
    ''' The paused screen shows score bars, who leads, the level and puzzle number, and elapsed
    ''' time. The message box hides the cell values.
    ''' </summary>
    Private Sub DisplayPause()

        If Skin.Canvas Is Nothing Then Exit Sub
        Dim grFont As Font

        Dim grBrushR As New SolidBrush(Color.Red)
        Dim grBrushF As New SolidBrush(Color.Black)
        Dim sMess As String
        Dim sngWidth As SizeF

        PaintMessageRect()

        grFont = New Font("Arial", 12, FontStyle.Bold)
        gr.DrawString("Paused", grFont, grBrushR, 90, 58)

        'Display Score bars
        Dim scoreSize As Int16 = 4
        Dim loc As Int16
        ' Bars are 4 pixels per point, offset by 10, so a score of -10 or less still shows 1 pixel
        ' and a score of 5 draws 60 pixels.
        loc = scoreSize * (myScore + 10)
        If loc < 1 Then loc = 1
        gr.FillRectangle(New SolidBrush(skinCell.InputColor), 1, 80, loc, 16)
        loc = scoreSize * (oppScore + 10)
        If loc < 1 Then loc = 1
        gr.FillRectangle(New SolidBrush(skinCell.OpponentColor), 1, 100, loc, 16)

        Dim s As Int16 = oppScore - myScore
        Dim sP As String
        If Math.Abs(s) = 1 Then sP = " point" Else sP = " points"
        If s > 0 Then
            sMess = SudBot.Name & " is winning by " & CStr(s) & sP
        ElseIf s < 0 Then
            sMess = "You are beating " & SudBot.Name & " by " & CStr(-s) & sP
        Else
            sMess = "Game tied at the moment"
        End If
        grFont = New Font("Arial", 10, FontStyle.Regular)
        sngWidth = gr.MeasureString(sMess, grFont)
        ' Centred on the 240-pixel grid: a 100-pixel string starts at 70.
        gr.DrawString(sMess, grFont, grBrushF, Int((240 - sngWidth.Width) / 2), 125)

        'display puzzle difficulty
        gr.DrawString(Sud.Difficulty.ToString & "  #" & Sud.PuzzleNumber, grFont, grBrushF, 5, 165)

        'display time
        Dim elapsedHours As Int16
        Dim elapsedMinutes As Long
        Dim elapsedSeconds As Long
        elapsedSeconds = Me.elapsedSeconds
        ' Splits seconds into h:m:s, so 3725 becomes 01:02:05.
        elapsedMinutes = Int(elapsedSeconds / 60)
        elapsedSeconds = elapsedSeconds Mod 60
        elapsedHours = Int(elapsedMinutes / 60)
        elapsedMinutes = elapsedMinutes Mod 60
        sMess = elapsedHours.ToString("00") & ":" & elapsedMinutes.ToString("00") & ":" & elapsedSeconds.ToString("00")
        gr.DrawString(sMess, grFont, grBrushF, 180, 165)

        picGrid.Image = bm

    End Sub

    ''' <summary>
    ''' True when the current game may be dropped. With a human opponent or a live link it never
    ''' asks and leaves BotTimer running. Otherwise it stops BotTimer, asking first (Yes/No) when
    ''' there are unsaved moves.
    ''' </summary>
    Private Function OKToStartNew() As Boolean

        'check is set up for new game
        If SudBot.Human Or BT.Status = BluetoothComms.ConnectStatus.Connected Then Return True

        'check whether allowed to clear any current game
        If Not modified Then
            'nothing modified so ok to blat out
            BotTimer.Enabled = False
            Return True
        Else
            Dim ret As MsgBoxResult = MsgBox("OK To End Existing Game?", MsgBoxStyle.YesNo)
            If ret = MsgBoxResult.Yes Then
                BotTimer.Enabled = False
                Return True
            Else
                'player chose not to start new game or quit sniper
                Return False
            End If
        End If


    End Function

    ''' <summary>
    ''' Draws the title screen into a new bm and sets inSplashScreen, which blocks grid input and
    ''' pausing until a game starts. This is the only place bm and gr are created.
    ''' </summary>
    Private Sub PaintSplashScreen()

        Dim grPen As New Pen(Color.LightSteelBlue)
        Dim txPen As New Pen(Color.SteelBlue)
        Dim txGrayPen As New Pen(Color.Gray)
        Dim txBrush As New SolidBrush(Color.SteelBlue)

        'in case game start during splash screen
        bm = New Bitmap(picGrid.Width, picGrid.Height)
        gr = Graphics.FromImage(bm)

        'Fill the background
        gr.FillRectangle(New SolidBrush(Color.White), 0, 0, picGrid.Width, picGrid.Height)

        'Draw Grid
        Dim grFont As Font
        grFont = New Font("Tahoma", 16, FontStyle.Bold)
        Dim sTitle As String
        Dim i As Int16
        Dim x, y As Int16

        x = 7
        y = 70
        For i = 1 To 3
            gr.DrawLine(grPen, x, y, x + 225, y)
            y += 35
        Next
        gr.DrawLine(txGrayPen, x + 2, 141, x + 225, 141)

        y = 70
        For i = 1 To 10
            If i = 4 Or i = 7 Then
                gr.DrawLine(txPen, x, y, x, y + 70)
                gr.DrawLine(txPen, x + 1, y, x + 1, y + 70)
            Else
                gr.DrawLine(grPen, x, y, x, y + 70)
            End If
            x += 25
        Next
        gr.DrawLine(txGrayPen, x - 24, y + 2, x - 24, y + 71)

        'Title
        sTitle = "SUDOKU"
        y = 75
        x = 12
        For i = 0 To 5
            gr.DrawString(sTitle.Substring(i, 1), grFont, txBrush, x, y)
            x += 25
        Next

        sTitle = "SNIPER"
        y = 110
        x = 87
        For i = 0 To 5
            gr.DrawString(sTitle.Substring(i, 1), grFont, New SolidBrush(Color.Magenta), x, y)
            x += 25
        Next

        'Sniper Scope over S
        Dim grPenSniper As New Pen(Color.Red)
        gr.DrawRectangle(grPenSniper, 182, 70, 25, 35)
        gr.DrawLine(grPenSniper, 178, 87, 186, 87)
        gr.DrawLine(grPenSniper, 203, 87, 211, 87)
        gr.DrawLine(grPenSniper, 194, 66, 194, 74)
        gr.DrawLine(grPenSniper, 194, 101, 194, 109)

        'Version etc

        grFont = New Font("Tahoma", 9, FontStyle.Regular)
        sTitle = "Release " & RELEASE
        gr.DrawString(sTitle, grFont, txBrush, 80, 200)

        gr.DrawString("Copyright 2005 GALDEVIO Software", grFont, txBrush, 40, 215)

        picGrid.Image = bm

        ShowNone()

        inSplashScreen = True

    End Sub

    ''' <summary>
    ''' Clears the central band used for messages: a white box from y 55 to 184 between two 3-pixel
    ''' bars at 52 and 183. Does nothing before a skin is applied.
    ''' </summary>
    Private Sub PaintMessageRect()

        If skinGrid Is Nothing Then Exit Sub

        Dim grBrush As New SolidBrush(skinGrid.ThickLineColor)

        gr.FillRectangle(grBrush, 1, 52, 237, 3)
        gr.FillRectangle(New SolidBrush(Color.White), 1, 55, 237, 130)
        gr.FillRectangle(grBrush, 1, 183, 237, 3)

    End Sub

    ''' <summary>
    ''' Rebuilds the input panel as ten 24-pixel slots, digits 1-9 then the eraser. It must follow a
    ''' skin load, since the digits come from the skin's font or images.
    ''' </summary>
    Private Sub CreateInputPanel()

        Dim grPen As New Pen(Color.Black)
        Dim ipanel As SkinInputPanel = Skin.Canvas.InputPanel
        Dim grBrush As New SolidBrush(ipanel.ForeColor)

        'rebuild the bitmap
        bmInput = New Bitmap(picInput.Width, picInput.Height)
        grInput = Graphics.FromImage(bmInput)

        'Fill the background
        grInput.Clear(ipanel.BackColor)

        'create transparent attributes - incase we have GIF images
        Dim attr As New ImageAttributes()
        ' This near-white colour is drawn as transparent in the eraser image.
        attr.SetColorKey(Color.FromArgb(255, 250, 255), Color.FromArgb(255, 250, 255))

        'paint each number
        Dim i As Int16
        Dim iOffset As Int16
        Dim ch As Char
        Dim x, y As Int16
        Dim cwidth As Int16
        Dim rect As Rectangle

        x = 0

        If bmInput.Height > 24 Then
            iOffset = 6
        Else
            iOffset = 3
        End If


        For i = 1 To 10
            If ipanel.DrawBorder Then grInput.DrawRectangle(grPen, x, 0, 24, 27)

            y = iOffset
            rect = New Rectangle(x + 4, y, 16, 16)

            If ipanel.UseImages Then
                If i < 10 Then
                    ' The source rectangle is a square as tall as the number image.
                    cwidth = skinCell.NumberImages(i - 1).Image.Height
                    grInput.DrawImage(skinCell.NumberImages(i - 1).Image, rect, 0, 0, cwidth, cwidth, GraphicsUnit.Pixel, imgAttribs)
                Else
                    grInput.DrawImage(imgTools.Images(4), rect, 0, 0, 16, 16, GraphicsUnit.Pixel, attr)
                End If
            Else
                If i < 10 Then
                    ch = CChar(i.ToString)
                    grInput.DrawString(ch, ipanel.Font, grBrush, x + 9, y)
                Else
                    grInput.DrawImage(imgTools.Images(4), rect, 0, 0, 16, 16, GraphicsUnit.Pixel, attr)
                End If
            End If
            x += 24
        Next

        'hilite if active need be
        If activeNumberMode Then SetNewActiveNumber(activeNumber)

        'apply changes to image canvas
        picInput.Image = bmInput

    End Sub


    ''' <summary>
    ''' Reads Prefs.xml into the input mode, colours, opponent name, level and Bluetooth ports.
    ''' skinCell and SudBot must already exist. On any error, whatever wasn't read yet keeps its
    ''' default.
    ''' </summary>
    Private Sub LoadPreferences()

        Dim prefsFile As String = appPath + "\Prefs.xml"
        Dim val As String
        Dim nd As System.Xml.XmlElement

        Try
            If System.IO.File.Exists(prefsFile) Then
                prefsDoc.Load(prefsFile)
                activeNumberMode = ToBool(XMLFunctions.GetNodeText(prefsDoc.DocumentElement, "ActiveNumber"))
                tbInp.Pushed = activeNumberMode
                If tbInp.Pushed Then tbInp.ImageIndex = 5

                If activeNumberMode Then
                    ' Active-number mode starts on the eraser.
                    activeNumber = 0
                Else
                    activeNumber = -1
                End If

                nd = XMLFunctions.SelectSingleNode(prefsDoc.DocumentElement, "LastGame")
                If Not nd Is Nothing Then
                    'load current game settings
                    val = XMLFunctions.GetAttrib(nd, "mycolor")
                    If val.Length Then skinCell.InputColor = XMLFunctions.ConvertToColor(val)
                    val = XMLFunctions.GetAttrib(nd, "oppcolor")
                    If val.Length Then skinCell.OpponentColor = XMLFunctions.ConvertToColor(val)
                    SudBot.Name = XMLFunctions.GetAttrib(nd, "oppname")
                    difficulty = XMLFunctions.GetNumAttrib(nd, "level")
                End If

                nd = XMLFunctions.SelectSingleNode(prefsDoc.DocumentElement, "Bluetooth")
                If Not nd Is Nothing Then
                    'load bluetooth ports
                    btInPort = XMLFunctions.GetNumAttrib(nd, "inport")
                    btOutPort = XMLFunctions.GetNumAttrib(nd, "outport")
                End If

            End If
        Catch ex As Exception
            'an error occurred but by continuing we will generate defaults while ignoring any error
        End Try

    End Sub


    ''' <summary>
    ''' Writes Prefs.xml from scratch. Attributes are written with single quotes, and all of them
    ''' are turned into double quotes before parsing. Failures are silently ignored.
    ''' </summary>
    Private Sub SavePreferences()

        Dim prefsFile As String = appPath + "\Prefs.xml"
        Dim xml As String = "<SudokuPrefs><ActiveNumber>" & activeNumberMode.ToString & "</ActiveNumber>"
        xml &= "<LastGame mycolor='" & XMLFunctions.ColorToString(skinCell.InputColor) & "' oppcolor='" & _
                    XMLFunctions.ColorToString(skinCell.OpponentColor) & "' oppname='" & SudBot.Name & _
                    "' level='" & difficulty.ToString & "'/>"

        'if bluetooth used then save bt port info
        If btInPort > 0 Then
            ' Bluetooth ports are written only once a connection has been remembered.
            xml &= "<Bluetooth inport='" & CStr(btInPort) & "' outport='" & CStr(btOutPort) & "'/>"
        End If

        xml &= "</SudokuPrefs>"

        Try
            prefsDoc.InnerXml = xml.Replace("'", """")
            prefsDoc.Save(prefsFile)
        Catch ex As Exception
            'again if we cant save file we will just carry on without any error message
        End Try

    End Sub

    Private Function ToBool(ByVal str As String) As Boolean

        Return (str.ToLower = "true")

    End Function

    ''' <summary>
    ''' Used by non-trial builds only. Takes the key stored in RegKey.txt, if any, and checks it
    ''' against the device owner name; otherwise prompts for a key.
    ''' </summary>
    Private Function LicenceCheck() As Boolean

        'test if regkey file found
        'if so then use this licence key
        'otherwise ask user for key
        Dim regFile As String = appPath + "\RegKey.txt"
        Dim lic As New Licencing()
        Dim key As String

        key = lic.ReadLicenceKey(regFile)
        If key.Length Then

            'check still valid
            Dim id As String = GetOwnerName()
            If lic.ValidKey(id, key) Then
                Return True
            Else
                DisplayRegoError(id, key)
                Return False
            End If

        Else
            Return InputLicence()
        End If

    End Function

    Private Function InputLicence() As Boolean

        Dim regFile As String = appPath + "\RegKey.txt"
        Dim lic As New Licencing()
        Dim id As String = GetOwnerName()

        labGridMess.Visible = False
        Dim key As String = lic.InputLicenceKey(regFile, id)
        If lic.ValidKey(id, key) Then
            MsgBox("Thank you for purchasing this program.", 64)
            labGridMess.Visible = False
            PaintSplashScreen()
            Return True
        Else
            'display rego key error
            DisplayRegoError(id, key)
            Return False
        End If

    End Function
    ''' <summary>
    ''' Shows the error text in labGridMess over a cleared grid. An empty id gets the message asking
    ''' for an owner name.
    ''' </summary>
    Private Sub DisplayRegoError(ByVal id As String, ByVal key As String)

        Dim fsm As New Font("Tahoma", 9, FontStyle.Regular)
        Dim fb As New Font("Tahoma", 9, FontStyle.Bold)
        Dim br As New SolidBrush(Color.Black)
        Dim sm As String

        If id.Length = 0 Then
            sm = "The registration works on the Owner Name in your Pocket PC and you do not appear to have entered one." & vbCrLf
            sm &= "Please enter a name as per your order."
        Else
            sm = key & " is an invalid registration key for the Owner Name " & DQ & id & DQ
            sm &= ". The registration works on the Owner Name as stored in this Pocket PC. "
            sm &= "Most likely you specified a different Owner Name on your order form." & vbCrLf & vbCrLf
            sm &= "Please contact the company you purchased from quoting the name "
            sm &= DQ & id & DQ & " to get a new key." & vbCrLf & vbCrLf
            sm &= "Sorry for the inconvenience."
        End If

        gr.Clear(Color.AliceBlue)
        picGrid.Image = bm

        labGridMess.Text = sm
        labGridMess.Visible = True

    End Sub

    Private Function GetOwnerName() As String

        'Get user id
        Dim reg As New Registry()
        Return Registry.GetString(Registry.RootKey.CurrentUser, "ControlPanel\Owner", "Owner")

    End Function


    Private Sub DisplayTrialMessage(ByVal mess As String)

        mess &= vbCrLf & "If you like the program, please purchase a copy at www.dkmsoftware.com"
        MsgBox(mess, MsgBoxStyle.Information)

    End Sub

    ''' <summary>
    ''' Shows the new-game options. It then starts either a linked game, sending the seed to the
    ''' peer, or a bot game at the chosen level. Scores reset only after the dialog is accepted.
    ''' </summary>
    Private Sub mnuNewGame_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNewGame.Click

        If Not OKToStartNew() Then Return

        modified = False

        'Show Start New Game
        Dim frm As New frmSniperOpts()

        frm.tMyColor.Text = XMLFunctions.ColorToString(skinCell.InputColor)
        frm.tMyColor.BackColor = skinCell.InputColor
        frm.tBotColor.Text = XMLFunctions.ColorToString(skinCell.OpponentColor)
        frm.tBotColor.BackColor = skinCell.OpponentColor
        frm.lstPuzzleLevel.SelectedIndex = difficulty

        If BT.Status = BluetoothComms.ConnectStatus.Connected Then
            frm.lstOpponents.Visible = False
        Else
            frm.lstOpponents.Visible = True
            frm.lstOpponents.SelectedItem = SudBot.Name
        End If

        frm.ShowDialog()

        If Not frm.accept Then Exit Sub

        skinCell.OpponentColor = XMLFunctions.ConvertToColor(frm.tBotColor.Text)
        skinCell.InputColor = XMLFunctions.ConvertToColor(frm.tMyColor.Text)
        difficulty = frm.lstPuzzleLevel.SelectedIndex

        myScore = 0
        oppScore = 0
        DisplayScores()

        'If bluetooth we send a new game message
        If BT.Status = BluetoothComms.ConnectStatus.Connected Then

            SudBot.Name = "Human"

            'create unique seed
            Dim seed As Long = (Now.Hour * 3600 + Now.Minute * 60 + Now.Second) * Now.Day
            ' The seed is time of day times day of month, with the level appended as the last
            ' digit. For example, 10:30:15 on day 5 gives 37815 * 5 = 189075, which becomes
            ' 1890752 at level 2. Both sides call NewPuzzle with this seed and difficulty 0.
            seed = seed * 10 + difficulty

            BT.Send(PlayerActions.NewGame & "|" & seed)

            NewPuzzle(0, seed)
        Else

            SudBot.Name = CStr(frm.lstOpponents.SelectedItem)
            If Not NewPuzzle(difficulty) Then Exit Sub

            'set bot to start solving
            SudBot.Initialize()
            BotTimer.Interval = SudBot.PrepareNextSolvableCell * 1000
            BotTimer.Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' One timer drives three jobs: progress dots during generation, polling BT messages every
    ''' HUMAN_INTERVAL while linked, and one bot move per tick otherwise.
    ''' </summary>
    Private Sub BotTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BotTimer.Tick

        If busyGeneratingPuzzle Then
            ShowMessage(".", True)
            Application.DoEvents()
        Else
            ' Stopped first so a slow tick can't overlap the next; each branch restarts it as
            ' needed.
            BotTimer.Enabled = False

            'while connected, check for messages
            If BT.Status = BluetoothComms.ConnectStatus.Connected Then

                CheckForMessages()
                BotTimer.Enabled = True

            Else

                BT.Disconnect()

                'not bluetooth, so bot is simulating opponent
                Dim cell As SudCell = SudBot.NextCell
                ' If the bot has no cell, the timer stays off.
                If cell Is Nothing Then Exit Sub

                ' The bot only fills a cell that is still empty; a cell the player has already
                ' filled is passed over.
                If cell.Value = 0 Then
                    cell.Value = cell.Ans
                    OpponentFilledCell(cell)
                End If

                'check puzzle completed
                If Sud.KnownCells >= 81 Then
                    GameOver()
                Else
                    'set bot to prepare next cell
                    BotTimer.Interval = SudBot.PrepareNextSolvableCell * 1000
                    BotTimer.Enabled = True
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Marks the cell as the opponent's, shows it and scores it. Player must be set before
    ''' UpdateScores for the bonus check to count the cell. Ignored after the game ends.
    ''' </summary>
    Private Sub OpponentFilledCell(ByVal cell As SudCell)

        If Not inBattle Then Exit Sub

        cell.Player = 1
        HighlightOpponentCell(cell)
        If useSound Then PlaySound.PlayWavResource("WaterDrop.wav")
        UpdateScores(1, cell)
        modified = True

    End Sub

    ''' <summary>
    ''' Only the latest opponent cell is shown filled; the previous one returns to plain
    ''' opponent-coloured text.
    ''' </summary>
    Private Sub HighlightOpponentCell(ByVal cell As SudCell)

        'If need be, highlight opponents current move
        If needRefresh Then PaintGrid()

        If Not prevOppCell Is Nothing Then PaintOpponentCell(prevOppCell, False, False, False)
        PaintOpponentCell(cell, True, True, Not cell.Value = cell.Ans)
        prevOppCell = cell

    End Sub

    ''' <summary>
    ''' Highlighted opponent cells are filled in the opponent colour, or red if wrong, with the
    ''' digit in the background colour. Otherwise the digit is drawn in the opponent colour.
    ''' </summary>
    Private Sub PaintOpponentCell(ByVal cell As SudCell, Optional ByVal updateGridImage As Boolean = False, Optional ByVal hilite As Boolean = False, _
                          Optional ByVal paintRed As Boolean = False)

        If cell Is Nothing Then Exit Sub

        'get cell pixel coords based on Grid image
        Dim cSize As Int16 = skinCell.Size
        Dim x As Int16 = (cell.Col - 1) * cSize + Int((cell.Col - 1) / 3) * 2 + 1
        Dim y As Int16 = (cell.Row - 1) * cSize + Int((cell.Row - 1) / 3) * 2 + 1
        Dim sKey As String
        Dim grBrush As SolidBrush
        Dim grBackRect As Rectangle

        grBackRect = New Rectangle(x, y, cSize - 1, cSize - 1)

        If hilite Then
            If paintRed Then
                grBrush = New SolidBrush(Color.Red)
            Else
                grBrush = New SolidBrush(skinCell.OpponentColor)
            End If
            gr.FillRectangle(grBrush, grBackRect)
            grBrush = New SolidBrush(skinCell.BackColor)
        Else
            grBrush = New SolidBrush(skinCell.OpponentColor)
            If skinGrid.Image Is Nothing Then
                gr.FillRectangle(New SolidBrush(skinCell.BackColor), grBackRect)
            Else
                gr.DrawImage(skinGrid.Image, grBackRect, grBackRect, GraphicsUnit.Pixel)
            End If

        End If

        sKey = cell.Value.ToString
        If sKey = "0" Then sKey = ""

        If paintRed And Not hilite Then
            grBrush.Color = Color.Red
        End If
        gr.DrawString(sKey, skinCell.TxtFont, grBrush, x + TEXT_OFFSET + 5, y + TEXT_OFFSET - 1)

        'Repaint
        If updateGridImage Then picGrid.Image = bm

    End Sub

    ''' <summary>
    ''' Scores a filled cell for player 0 (local) or 1: +1 for a correct entry, +3 with a bonus, -3
    ''' for a wrong one. A wrong cell is emptied and unowned. Empty cells score nothing, so erasing
    ''' is free.
    ''' </summary>
    Private Sub UpdateScores(ByVal player As Int16, ByVal cell As SudCell)

        'modify score
        If cell.Value = 0 Then
            Exit Sub
        End If
        Dim delta As Int16

        If cell.Value <> cell.Ans Then
            delta = -3

            cell.Value = 0
            cell.Player = 0
        Else
            delta = 1
            If BonusScored(player, cell) Then
                delta += 2
                If useSound Then PlaySound.PlayWavResource("Bonus.wav")
            End If
        End If

        'note - score can be negative
        If player = 0 Then
            myScore += delta
        Else
            oppScore += delta
        End If

        DisplayScores()

    End Sub

    ''' <summary>
    ''' Score strip with the local bar on top and the opponent below, each 3 pixels high. On a
    ''' 240-pixel strip each point is 4 pixels, and a score of 5 fills 60.
    ''' </summary>
    Private Sub DisplayScores()

        If bmScores Is Nothing Then
            bmScores = New Bitmap(picScores.Width, picScores.Height)
            grScores = Graphics.FromImage(bmScores)
        End If

        Dim scoreSize As Int16 = CInt(bmScores.Width / 60)

        'Fill the background
        grScores.Clear(Color.White)

        Dim loc As Int16
        loc = scoreSize * (myScore + 10)
        If loc < 1 Then loc = 1
        grScores.FillRectangle(New SolidBrush(skinCell.InputColor), 0, 0, loc, 3)
        loc = scoreSize * (oppScore + 10)
        If loc < 1 Then loc = 1
        grScores.FillRectangle(New SolidBrush(skinCell.OpponentColor), 0, 3, loc, 3)

        picScores.Image = bmScores

    End Sub

    ''' <summary>
    ''' True when this entry completes a row, column or block in which every non-fixed cell is
    ''' filled by player; fixed cells count for either player. Checking stops at the first completed
    ''' unit, so at most one bonus is given per entry.
    ''' </summary>
    Private Function BonusScored(ByVal player As Int16, ByVal cell As SudCell) As Boolean

        'player gets a bonus on completing a row, column or block
        Dim teCol As Int16
        Dim teBl As Int16
        Dim teRow As Int16
        Dim bonusCell As SudCell

        'Make sure current player has all cells across before awarding bonus
        For teCol = 1 To 9
            bonusCell = Sud.Grid(cell.Row, teCol)
            If Not bonusCell.Fixed AndAlso (bonusCell.Value = 0 Or Not (bonusCell.Player = player)) Then Exit For
        Next
        ' A For loop that ends without Exit For leaves its counter at 10.
        If teCol > 9 Then Return True

        For teRow = 1 To 9
            bonusCell = Sud.Grid(teRow, cell.Col)
            If Not bonusCell.Fixed AndAlso (bonusCell.Value = 0 Or Not (bonusCell.Player = player)) Then Exit For
        Next
        If teRow > 9 Then Return True

        'block
        teBl = cell.Block
        Dim r As Int16
        Dim c As Int16
        Dim j As Int16
        For r = Sud.RowStart(teBl) To Sud.RowStart(teBl) + 2
            For c = Sud.ColStart(teBl) To Sud.ColStart(teBl) + 2
                bonusCell = Sud.Grid(r, c)
                ' j flags the break so the outer loop stops too.
                If Not bonusCell.Fixed AndAlso (bonusCell.Value = 0 Or Not (bonusCell.Player = player)) Then j = 1 : Exit For
            Next
            If j = 1 Then Exit For
        Next
        'All filled by this player
        If r > Sud.RowStart(teBl) + 2 And c > Sud.ColStart(teBl) + 2 Then Return True

        Return False

    End Function

    ''' <summary>
    ''' Ends the game and shows the result. paused is set so the next grid tap goes through
    ''' PauseToggle and repaints the board. Against a human, the timer keeps polling and the final
    ''' score is sent.
    ''' </summary>
    Private Sub GameOver()

        If Not SudBot.Human Then BotTimer.Enabled = False
        elapsedSeconds = DateDiff(DateInterval.Second, startTime, Now)
        DisplayEndOfGame()
        inBattle = False
        modified = False
        busySolvingPuzzle = False
        paused = True

        If SudBot.Human Then BT.Send(PlayerActions.Complete & "|" & myScore)

    End Sub

    Private Sub DisplayEndOfGame()

        Dim grFont As Font
        Dim grBrushR As New SolidBrush(Color.Red)
        Dim grBrushF As New SolidBrush(Color.Black)
        Dim sMess As String
        Dim sngWidth As SizeF

        PaintMessageRect()
        grFont = New Font("Arial", 12, FontStyle.Regular)
        gr.DrawString("Puzzle Completed", grFont, grBrushF, 50, 65)

        Dim s As Int16 = oppScore - myScore
        Dim sP As String
        If Math.Abs(s) = 1 Then sP = " point!" Else sP = " points!"
        If s > 0 Then
            sMess = SudBot.Name & " wins by " & CStr(s) & sP
        ElseIf s < 0 Then
            sMess = "You win by " & CStr(-s) & sP
        Else
            sMess = "Game tied!"
        End If
        sngWidth = gr.MeasureString(sMess, grFont)
        gr.DrawString(sMess, grFont, grBrushR, Int((240 - sngWidth.Width) / 2), 110)

        'display puzzle difficulty
        grFont = New Font("Arial", 10, FontStyle.Regular)
        gr.DrawString(Sud.Difficulty.ToString & "  #" & Sud.PuzzleNumber, grFont, grBrushF, 5, 165)

        'display time
        Dim elapsedHours As Int16
        Dim elapsedMinutes As Long
        Dim elapsedSeconds As Long
        elapsedSeconds = Me.elapsedSeconds
        elapsedMinutes = Int(elapsedSeconds / 60)
        elapsedSeconds = elapsedSeconds Mod 60
        elapsedHours = Int(elapsedMinutes / 60)
        elapsedMinutes = elapsedMinutes Mod 60
        sMess = elapsedHours.ToString("00") & ":" & elapsedMinutes.ToString("00") & ":" & elapsedSeconds.ToString("00")
        gr.DrawString(sMess, grFont, grBrushF, 180, 165)

        picGrid.Image = bm

    End Sub

    ''' <summary>
    ''' Handles all queued BT messages in order, oldest first at index 1. Each message starts with a
    ''' PlayerActions digit and "|".
    ''' </summary>
    Private Sub CheckForMessages()

        Dim cellText As String
        Dim action As PlayerActions
        Dim sCell As SudCell

        While BT.Messages.Count
            SyncLock BT.Messages
                cellText = CStr(BT.Messages(1))
                BT.Messages.Remove(1)
            End SyncLock

            If cellText.Length > 0 AndAlso Char.IsDigit(cellText(0)) Then
                action = CShort(cellText.Substring(0, 1))
            Else
                action = PlayerActions.None
            End If

            Select Case action
                Case PlayerActions.InputVal
                    'text format is 4|rcv
                    If cellText.Length >= 5 AndAlso IsCellDigit(cellText(2)) AndAlso IsCellDigit(cellText(3)) _
                      AndAlso IsCellDigit(cellText(4)) Then
                        ' Row, column and value must each be 1-9, so an erase is never applied
                        ' from a message.
                        sCell = Sud.Grid(CShort(cellText.Substring(2, 1)), CShort(cellText.Substring(3, 1)))
                        ' A cell that already holds its answer stays as it is.
                        If Not sCell Is Nothing AndAlso sCell.Value <> sCell.Ans Then
                            sCell.Value = CShort(cellText.Substring(4, 1))
                            OpponentFilledCell(sCell)

                            'check puzzle completed
                            If Sud.KnownCells >= 81 Then GameOver()
                        End If
                    End If
                Case PlayerActions.NewGame
                    SudBot.Name = "Human"     'human sniper is name
                    myScore = 0
                    oppScore = 0
                    DisplayScores()

                    If TRIAL_VERSION Then
                        ' In the trial build, only seed text beginning "19" is accepted. Anything
                        ' else ends processing, and later queued messages wait for the next tick.
                        If cellText.Length < 4 OrElse cellText.Substring(2, 2) <> "19" Then
                            DisplayTrialMessage("You must start game when using trial version.")
                            Exit While
                        End If
                    End If

                    Dim seed As Long
                    If cellText.Length > 2 AndAlso Long.TryParse(cellText.Substring(2), seed) Then
                        NewPuzzle(0, seed)
                    End If
                Case PlayerActions.Complete
                    Dim remoteScore As Int16
                    If cellText.Length > 2 AndAlso Int16.TryParse(cellText.Substring(2), remoteScore) Then
                        ' The peer's own count replaces oppScore, and the result is redrawn.
                        If remoteScore <> oppScore Then
                            oppScore = remoteScore
                            DisplayEndOfGame()
                        End If
                    End If
                    ' The peer has already finished with inBattle False, so the Complete that
                    ' GameOver sends back doesn't bounce again.
                    If inBattle Then GameOver()
                Case PlayerActions.Pause
                    tbInfo.Pushed = True
                    PauseToggle()
                Case PlayerActions.ResumeGame
                    tbInfo.Pushed = False
                    PauseToggle()

            End Select

        End While

    End Sub

    Private Function IsCellDigit(ByVal ch As Char) As Boolean

        Return ch >= "1"c AndAlso ch <= "9"c

    End Function

    ''' <summary>
    ''' Shows the connection dialog filled with the last ports, and keeps the new ports only if it
    ''' ended connected.
    ''' </summary>
    Private Sub HandleCommsConnect()

        Dim frm As New frmConnection()
        frm.BT = BT
        'assign last used ports
        If btInPort > 0 Then frm.tInPort.Text = CStr(btInPort)
        If btOutPort > 0 Then frm.tOutPort.Text = CStr(btOutPort)
        frm.labStatus.Text = BT.Status.ToString

        frm.ShowDialog()

        'remember ports when connected
        If BT.Status = BluetoothComms.ConnectStatus.Connected Then
            btInPort = Convert.ToInt16(frm.tInPort.Value)
            btOutPort = Convert.ToInt16(frm.tOutPort.Value)
        End If

        SetConnectedState()

    End Sub

    ''' <summary>
    ''' While connected, the timer polls at HUMAN_INTERVAL and the File menu is disabled. Otherwise
    ''' a human game's polling stops, a bot game goes on, and File is enabled again.
    ''' </summary>
    Private Sub SetConnectedState()

        Select Case BT.Status
            Case BluetoothComms.ConnectStatus.Connected
                BotTimer.Interval = HUMAN_INTERVAL
                BotTimer.Enabled = True
                tbComms.ImageIndex = 7
                mnuFile.Enabled = False
            Case Else
                If SudBot.Human Then BotTimer.Enabled = False
                tbComms.ImageIndex = 6
                mnuFile.Enabled = True
        End Select

    End Sub

    ''' <summary>
    ''' Stops polling after the peer drops; the board stays as it is.
    ''' </summary>
    Private Sub BT_RemoteDisconnect() Handles BT.RemoteDisconnect

        ShowMessage("Opponent disconnected", False)
        BT.Disconnect()
        BotTimer.Enabled = False

    End Sub

#End Region

End Class
