Option Strict On

Partial Public Class frmSkinProps
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso bmSwatch IsNot Nothing Then bmSwatch.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tCellBack As System.Windows.Forms.TextBox
    Friend WithEvents tCellInput As System.Windows.Forms.TextBox
    Friend WithEvents tCellFixed As System.Windows.Forms.TextBox
    Friend WithEvents picSwatch As System.Windows.Forms.PictureBox
    Friend WithEvents btnAccept As System.Windows.Forms.Button
    Friend WithEvents btnCan As System.Windows.Forms.Button
    Friend WithEvents tabInput As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents tInpBack As System.Windows.Forms.TextBox
    Friend WithEvents tInpFore As System.Windows.Forms.TextBox
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents chkInpBorder As System.Windows.Forms.CheckBox
    Friend WithEvents tCellHilite As System.Windows.Forms.TextBox
    Friend WithEvents tCellOpp As System.Windows.Forms.TextBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabGrid As System.Windows.Forms.TabPage
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tThinLine As System.Windows.Forms.TextBox
    Friend WithEvents tThickLine As System.Windows.Forms.TextBox
    Friend WithEvents tabCells As System.Windows.Forms.TabPage

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmSkinProps))
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tabGrid = New System.Windows.Forms.TabPage
        Me.tThickLine = New System.Windows.Forms.TextBox
        Me.tThinLine = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.tabCells = New System.Windows.Forms.TabPage
        Me.tCellHilite = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.tCellOpp = New System.Windows.Forms.TextBox
        Me.tCellFixed = New System.Windows.Forms.TextBox
        Me.tCellInput = New System.Windows.Forms.TextBox
        Me.tCellBack = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.tabInput = New System.Windows.Forms.TabPage
        Me.chkInpBorder = New System.Windows.Forms.CheckBox
        Me.tInpFore = New System.Windows.Forms.TextBox
        Me.tInpBack = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.picSwatch = New System.Windows.Forms.PictureBox
        Me.btnAccept = New System.Windows.Forms.Button
        Me.btnCan = New System.Windows.Forms.Button
        Me.btnReset = New System.Windows.Forms.Button
        Me.TabControl1.Controls.Add(Me.tabGrid)
        Me.TabControl1.Controls.Add(Me.tabCells)
        Me.TabControl1.Controls.Add(Me.tabInput)
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(240, 146)
        Me.tabGrid.Controls.Add(Me.tThickLine)
        Me.tabGrid.Controls.Add(Me.tThinLine)
        Me.tabGrid.Controls.Add(Me.Label3)
        Me.tabGrid.Controls.Add(Me.Label2)
        Me.tabGrid.Location = New System.Drawing.Point(4, 4)
        Me.tabGrid.Size = New System.Drawing.Size(232, 120)
        Me.tabGrid.Text = "Grid"
        Me.tThickLine.Location = New System.Drawing.Point(104, 40)
        Me.tThickLine.Size = New System.Drawing.Size(80, 20)
        Me.tThickLine.Text = ""
        Me.tThinLine.Location = New System.Drawing.Point(104, 16)
        Me.tThinLine.Size = New System.Drawing.Size(80, 20)
        Me.tThinLine.Text = ""
        Me.Label3.Location = New System.Drawing.Point(8, 40)
        Me.Label3.Size = New System.Drawing.Size(88, 16)
        Me.Label3.Text = "Thick Line Color"
        Me.Label2.Location = New System.Drawing.Point(8, 16)
        Me.Label2.Size = New System.Drawing.Size(88, 16)
        Me.Label2.Text = "Thin Line Color"
        Me.tabCells.Controls.Add(Me.tCellHilite)
        Me.tabCells.Controls.Add(Me.Label11)
        Me.tabCells.Controls.Add(Me.tCellOpp)
        Me.tabCells.Controls.Add(Me.tCellFixed)
        Me.tabCells.Controls.Add(Me.tCellInput)
        Me.tabCells.Controls.Add(Me.tCellBack)
        Me.tabCells.Controls.Add(Me.Label7)
        Me.tabCells.Controls.Add(Me.Label6)
        Me.tabCells.Controls.Add(Me.Label5)
        Me.tabCells.Controls.Add(Me.Label4)
        Me.tabCells.Location = New System.Drawing.Point(4, 4)
        Me.tabCells.Size = New System.Drawing.Size(232, 120)
        Me.tabCells.Text = "Cells"
        Me.tCellHilite.Location = New System.Drawing.Point(104, 96)
        Me.tCellHilite.Size = New System.Drawing.Size(80, 20)
        Me.tCellHilite.Text = ""
        Me.Label11.Location = New System.Drawing.Point(8, 76)
        Me.Label11.Size = New System.Drawing.Size(88, 16)
        Me.Label11.Text = "Opponent Color"
        Me.tCellOpp.Location = New System.Drawing.Point(104, 74)
        Me.tCellOpp.Size = New System.Drawing.Size(80, 20)
        Me.tCellOpp.Text = ""
        Me.tCellFixed.Location = New System.Drawing.Point(104, 30)
        Me.tCellFixed.Size = New System.Drawing.Size(80, 20)
        Me.tCellFixed.Text = ""
        Me.tCellInput.Location = New System.Drawing.Point(104, 52)
        Me.tCellInput.Size = New System.Drawing.Size(80, 20)
        Me.tCellInput.Text = ""
        Me.tCellBack.Location = New System.Drawing.Point(104, 8)
        Me.tCellBack.Size = New System.Drawing.Size(80, 20)
        Me.tCellBack.Text = ""
        Me.Label7.Location = New System.Drawing.Point(8, 96)
        Me.Label7.Size = New System.Drawing.Size(64, 16)
        Me.Label7.Text = "HiLite Color"
        Me.Label6.Location = New System.Drawing.Point(8, 32)
        Me.Label6.Size = New System.Drawing.Size(72, 16)
        Me.Label6.Text = "Fixed Color"
        Me.Label5.Location = New System.Drawing.Point(8, 56)
        Me.Label5.Size = New System.Drawing.Size(80, 16)
        Me.Label5.Text = "My Input Color"
        Me.Label4.Location = New System.Drawing.Point(8, 8)
        Me.Label4.Size = New System.Drawing.Size(72, 16)
        Me.Label4.Text = "Back Color"
        Me.tabInput.Controls.Add(Me.chkInpBorder)
        Me.tabInput.Controls.Add(Me.tInpFore)
        Me.tabInput.Controls.Add(Me.tInpBack)
        Me.tabInput.Controls.Add(Me.Label8)
        Me.tabInput.Controls.Add(Me.Label1)
        Me.tabInput.Location = New System.Drawing.Point(4, 4)
        Me.tabInput.Size = New System.Drawing.Size(232, 120)
        Me.tabInput.Text = "Input"
        Me.chkInpBorder.Location = New System.Drawing.Point(8, 72)
        Me.chkInpBorder.Size = New System.Drawing.Size(96, 16)
        Me.chkInpBorder.Text = "Draw Borders"
        Me.tInpFore.Location = New System.Drawing.Point(80, 40)
        Me.tInpFore.Size = New System.Drawing.Size(80, 20)
        Me.tInpFore.Text = ""
        Me.tInpBack.Location = New System.Drawing.Point(80, 16)
        Me.tInpBack.Size = New System.Drawing.Size(80, 20)
        Me.tInpBack.Text = ""
        Me.Label8.Location = New System.Drawing.Point(8, 40)
        Me.Label8.Size = New System.Drawing.Size(64, 16)
        Me.Label8.Text = "Fore Color"
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Size = New System.Drawing.Size(64, 16)
        Me.Label1.Text = "Back Color"
        Me.picSwatch.Image = CType(resources.GetObject("picSwatch.Image"), System.Drawing.Image)
        Me.picSwatch.Location = New System.Drawing.Point(24, 156)
        Me.picSwatch.Size = New System.Drawing.Size(193, 97)
        Me.btnAccept.Location = New System.Drawing.Point(8, 264)
        Me.btnAccept.Size = New System.Drawing.Size(56, 24)
        Me.btnAccept.Text = "Accept"
        Me.btnCan.Location = New System.Drawing.Point(76, 264)
        Me.btnCan.Size = New System.Drawing.Size(56, 24)
        Me.btnCan.Text = "Cancel"
        Me.btnReset.Location = New System.Drawing.Point(144, 264)
        Me.btnReset.Size = New System.Drawing.Size(88, 24)
        Me.btnReset.Text = "Reset Default"
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.ClientSize = New System.Drawing.Size(240, 296)
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.btnCan)
        Me.Controls.Add(Me.btnAccept)
        Me.Controls.Add(Me.picSwatch)
        Me.Controls.Add(Me.TabControl1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Customize Grid Colors"

    End Sub

End Class
