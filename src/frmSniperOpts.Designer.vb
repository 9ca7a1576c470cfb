Partial Public Class frmSniperOpts
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lstOpponents As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.lstOpponents = New System.Windows.Forms.ListBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.lstPuzzleLevel = New System.Windows.Forms.ListBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.tMyColor = New System.Windows.Forms.TextBox
        Me.btnStart = New System.Windows.Forms.Button
        Me.btnCan = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.tBotColor = New System.Windows.Forms.TextBox
        Me.picPalette = New System.Windows.Forms.PictureBox
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 8)
        Me.Label1.Size = New System.Drawing.Size(56, 16)
        Me.Label1.Text = "Opponent"
        '
        'lstOpponents
        '
        Me.lstOpponents.Items.Add("BabyBot")
        Me.lstOpponents.Items.Add("BozoBot")
        Me.lstOpponents.Items.Add("BrightBot")
        Me.lstOpponents.Items.Add("BrainyBot")
        Me.lstOpponents.Items.Add("BrilliantBot")
        Me.lstOpponents.Items.Add("BestBot")
        Me.lstOpponents.Location = New System.Drawing.Point(16, 24)
        Me.lstOpponents.Size = New System.Drawing.Size(96, 93)
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(120, 8)
        Me.Label2.Size = New System.Drawing.Size(88, 16)
        Me.Label2.Text = "Puzzle Difficulty"
        '
        'lstPuzzleLevel
        '
        Me.lstPuzzleLevel.Items.Add("Beginner")
        Me.lstPuzzleLevel.Items.Add("Intermediate")
        Me.lstPuzzleLevel.Items.Add("Advanced")
        Me.lstPuzzleLevel.Items.Add("Supreme")
        Me.lstPuzzleLevel.Location = New System.Drawing.Point(120, 24)
        Me.lstPuzzleLevel.Size = New System.Drawing.Size(100, 80)
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(16, 128)
        Me.Label3.Size = New System.Drawing.Size(64, 16)
        Me.Label3.Text = "My Color"
        '
        'tMyColor
        '
        Me.tMyColor.Location = New System.Drawing.Point(16, 144)
        Me.tMyColor.Size = New System.Drawing.Size(80, 20)
        Me.tMyColor.Text = ""
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(16, 232)
        Me.btnStart.Size = New System.Drawing.Size(72, 24)
        Me.btnStart.Text = "Engage !"
        '
        'btnCan
        '
        Me.btnCan.Location = New System.Drawing.Point(160, 232)
        Me.btnCan.Size = New System.Drawing.Size(64, 24)
        Me.btnCan.Text = "Cancel"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(16, 176)
        Me.Label4.Size = New System.Drawing.Size(88, 16)
        Me.Label4.Text = "Opponent Color"
        '
        'tBotColor
        '
        Me.tBotColor.BackColor = System.Drawing.Color.Gray
        Me.tBotColor.Location = New System.Drawing.Point(16, 192)
        Me.tBotColor.Size = New System.Drawing.Size(80, 20)
        Me.tBotColor.Text = "128,128,128"
        '
        'picPalette
        '
        Me.picPalette.Location = New System.Drawing.Point(120, 136)
        Me.picPalette.Size = New System.Drawing.Size(100, 80)
        '
        'frmSniperOpts
        '
        Me.Controls.Add(Me.picPalette)
        Me.Controls.Add(Me.tBotColor)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnCan)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.tMyColor)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lstPuzzleLevel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lstOpponents)
        Me.Controls.Add(Me.Label1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Sniper Options"

    End Sub

    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tMyColor As System.Windows.Forms.TextBox
    Friend WithEvents btnCan As System.Windows.Forms.Button
    Friend WithEvents lstPuzzleLevel As System.Windows.Forms.ListBox
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tBotColor As System.Windows.Forms.TextBox
    Friend WithEvents picPalette As System.Windows.Forms.PictureBox

End Class
