Partial Class frmSudoku

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents imgTools As System.Windows.Forms.ImageList
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents tbPen As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbPencil As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbInfo As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbInp As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbComms As System.Windows.Forms.ToolBarButton
    Friend WithEvents picGrid As System.Windows.Forms.PictureBox
    Friend WithEvents mnuRego As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMain As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuContents As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents panBottom As System.Windows.Forms.Panel
    Friend WithEvents picInput As System.Windows.Forms.PictureBox
    Friend WithEvents labGridMess As System.Windows.Forms.Label
    Friend WithEvents mnuQuickLoad As System.Windows.Forms.MenuItem
    Friend WithEvents mnuQuickSave As System.Windows.Forms.MenuItem
    Friend WithEvents BotTimer As System.Windows.Forms.Timer
    Friend WithEvents picScores As System.Windows.Forms.PictureBox
    Friend WithEvents mnuNewGame As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileLoad As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileSave As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEditSkin As System.Windows.Forms.MenuItem
    Friend WithEvents mnuConnect As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmSudoku))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuMain = New System.Windows.Forms.MenuItem
        Me.mnuNewGame = New System.Windows.Forms.MenuItem
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.mnuQuickLoad = New System.Windows.Forms.MenuItem
        Me.mnuQuickSave = New System.Windows.Forms.MenuItem
        Me.mnuFileLoad = New System.Windows.Forms.MenuItem
        Me.mnuFileSave = New System.Windows.Forms.MenuItem
        Me.mnuEditSkin = New System.Windows.Forms.MenuItem
        Me.mnuConnect = New System.Windows.Forms.MenuItem
        Me.MenuItem12 = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        Me.mnuContents = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuRego = New System.Windows.Forms.MenuItem
        Me.imgTools = New System.Windows.Forms.ImageList
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.tbPen = New System.Windows.Forms.ToolBarButton
        Me.tbPencil = New System.Windows.Forms.ToolBarButton
        Me.tbInfo = New System.Windows.Forms.ToolBarButton
        Me.tbInp = New System.Windows.Forms.ToolBarButton
        Me.tbComms = New System.Windows.Forms.ToolBarButton
        Me.ToolBar = New System.Windows.Forms.ToolBar
        Me.picGrid = New System.Windows.Forms.PictureBox
        Me.panBottom = New System.Windows.Forms.Panel
        Me.picScores = New System.Windows.Forms.PictureBox
        Me.picInput = New System.Windows.Forms.PictureBox
        Me.labGridMess = New System.Windows.Forms.Label
        Me.BotTimer = New System.Windows.Forms.Timer
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.mnuMain)
        Me.MainMenu1.MenuItems.Add(Me.mnuHelp)
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuNewGame)
        Me.mnuMain.MenuItems.Add(Me.mnuFile)
        Me.mnuMain.MenuItems.Add(Me.mnuEditSkin)
        Me.mnuMain.MenuItems.Add(Me.mnuConnect)
        Me.mnuMain.MenuItems.Add(Me.MenuItem12)
        Me.mnuMain.MenuItems.Add(Me.mnuExit)
        Me.mnuMain.Text = "Menu"
        '
        'mnuNewGame
        '
        Me.mnuNewGame.Text = "New Game ..."
        '
        'mnuFile
        '
        Me.mnuFile.MenuItems.Add(Me.mnuQuickLoad)
        Me.mnuFile.MenuItems.Add(Me.mnuQuickSave)
        Me.mnuFile.MenuItems.Add(Me.mnuFileLoad)
        Me.mnuFile.MenuItems.Add(Me.mnuFileSave)
        Me.mnuFile.Text = "File"
        '
        'mnuQuickLoad
        '
        Me.mnuQuickLoad.Text = "Quick Load"
        '
        'mnuQuickSave
        '
        Me.mnuQuickSave.Text = "Quick Save"
        '
        'mnuFileLoad
        '
        Me.mnuFileLoad.Text = "Load ..."
        '
        'mnuFileSave
        '
        Me.mnuFileSave.Text = "Save As ..."
        '
        'mnuEditSkin
        '
        Me.mnuEditSkin.Text = "Grid Colors ..."
        '
        'mnuConnect
        '
        Me.mnuConnect.Text = "Connect ..."
        '
        'MenuItem12
        '
        Me.MenuItem12.Text = "-"
        '
        'mnuExit
        '
        Me.mnuExit.Text = "Exit"
        '
        'mnuHelp
        '
        Me.mnuHelp.MenuItems.Add(Me.mnuContents)
        Me.mnuHelp.MenuItems.Add(Me.mnuAbout)
        Me.mnuHelp.MenuItems.Add(Me.MenuItem1)
        Me.mnuHelp.MenuItems.Add(Me.mnuRego)
        Me.mnuHelp.Text = "Help"
        '
        'mnuContents
        '
        Me.mnuContents.Text = "Contents"
        '
        'mnuAbout
        '
        Me.mnuAbout.Text = "About"
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "-"
        '
        'mnuRego
        '
        Me.mnuRego.Text = "Enter Registration Key"
        '
        'imgTools
        '
        Me.imgTools.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.imgTools.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        Me.imgTools.Images.Add(CType(resources.GetObject("resource2"), System.Drawing.Image))
        Me.imgTools.Images.Add(CType(resources.GetObject("resource3"), System.Drawing.Image))
        Me.imgTools.Images.Add(CType(resources.GetObject("resource4"), System.Drawing.Image))
        Me.imgTools.Images.Add(CType(resources.GetObject("resource5"), System.Drawing.Image))
        Me.imgTools.Images.Add(CType(resources.GetObject("resource6"), System.Drawing.Image))
        Me.imgTools.Images.Add(CType(resources.GetObject("resource7"), System.Drawing.Image))
        Me.imgTools.ImageSize = New System.Drawing.Size(16, 16)
        '
        'SaveFileDialog
        '
        Me.SaveFileDialog.FileName = "Puzzle1"
        '
        'picGrid
        '
        Me.picGrid.Size = New System.Drawing.Size(240, 208)
        '
        'panBottom
        '
        Me.panBottom.Controls.Add(Me.picScores)
        Me.panBottom.Controls.Add(Me.picInput)
        Me.panBottom.Location = New System.Drawing.Point(0, 240)
        Me.panBottom.Size = New System.Drawing.Size(240, 30)
        '
        'picScores
        '
        Me.picScores.Size = New System.Drawing.Size(240, 6)
        Me.picScores.Visible = False
        '
        'picInput
        '
        Me.picInput.Location = New System.Drawing.Point(0, 16)
        Me.picInput.Size = New System.Drawing.Size(240, 23)
        Me.picInput.Visible = False
        '
        'labGridMess
        '
        Me.labGridMess.Location = New System.Drawing.Point(16, 24)
        Me.labGridMess.Size = New System.Drawing.Size(208, 192)
        Me.labGridMess.Visible = False
        '
        'frmSudoku
        '
        Me.BackColor = System.Drawing.Color.AliceBlue
        Me.ClientSize = New System.Drawing.Size(240, 296)
        Me.ToolBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.KeyPreview = True
        Me.Controls.Add(Me.labGridMess)
        Me.Controls.Add(Me.panBottom)
        Me.Controls.Add(Me.picGrid)
        Me.Controls.Add(Me.ToolBar)
        Me.Menu = Me.MainMenu1
        Me.Text = "Sudoku Sniper"

    End Sub

End Class
