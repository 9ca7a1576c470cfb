' Options dialog where the player picks a puzzle level, opponents and two colors, one for
' themselves and one for the bots. On load it paints twenty 20-pixel color squares into a bitmap
' shown in picPalette. Clicking the palette copies the clicked pixel's color into whichever color
' textbox currently has focus, tracked through focusObj. accept stays False unless Start is
' clicked with the player's color filled in.
Partial Public Class frmSniperOpts

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public accept As Boolean

    Private XMLLib As XMLFunctions
    Private focusObj As TextBox
    Private bmSwatch As Bitmap

    Private Sub frmSniperOpts_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i, x, y As Int16
        Dim palette() As Color

        ' Falls back to the first entry when nothing is selected.
        If lstPuzzleLevel.SelectedIndex <= 0 Then lstPuzzleLevel.SelectedIndex = 0
        If lstOpponents.SelectedIndex < 0 Then lstOpponents.SelectedIndex = 0

        ReDim palette(19)
        palette(0) = Color.SteelBlue
        palette(1) = Color.Green
        palette(2) = Color.Magenta
        palette(3) = Color.Indigo
        palette(4) = Color.Brown
        palette(5) = Color.HotPink
        palette(6) = Color.Turquoise
        palette(7) = Color.Salmon
        palette(8) = Color.Purple
        palette(9) = Color.Teal
        palette(10) = Color.Navy
        palette(11) = Color.Olive
        palette(12) = Color.Maroon
        palette(13) = Color.Chocolate
        palette(14) = Color.DarkOrange
        palette(15) = Color.Goldenrod
        palette(16) = Color.YellowGreen
        palette(17) = Color.Violet
        palette(18) = Color.Gray
        palette(19) = Color.RosyBrown
        ' Squares wrap to a new row once x reaches the bitmap width: a 100-pixel-wide box holds 5
        ' per row, so 4 rows need 80 pixels of height, and anything below the bitmap is clipped.
        bmSwatch = New Bitmap(picPalette.Width, picPalette.Height)
        Dim g As Graphics = Graphics.FromImage(bmSwatch)
        x = 0
        y = 0
        For i = 0 To palette.GetUpperBound(0)
            Dim brush As New SolidBrush(palette(i))
            g.FillRectangle(brush, x, y, 20, 20)
            brush.Dispose()
            x += 20
            If x >= bmSwatch.Width Then
                x = 0
                y += 20
            End If
        Next
        g.Dispose()
        picPalette.Image = bmSwatch
    End Sub

    Private Sub btnCan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCan.Click
        Me.Close()
    End Sub

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        If tMyColor.Text = "" Then
            MsgBox("Select your color first", MsgBoxStyle.Information)
        Else
            accept = True
            Me.Close()
        End If
    End Sub

    Private Sub picPalette_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPalette.MouseUp
        If focusObj Is Nothing Then Return
        ' GetPixel throws outside the bitmap, and a mouse released after dragging off the box
        ' reports such coordinates.
        If e.X < 0 OrElse e.Y < 0 OrElse e.X >= bmSwatch.Width OrElse e.Y >= bmSwatch.Height Then Return
        Dim c As Color = bmSwatch.GetPixel(e.X, e.Y)
        ' Stored as "R,G,B"; for example, SteelBlue gives "70,130,180".
        focusObj.Text = c.R & "," & c.G & "," & c.B
        focusObj.BackColor = c
    End Sub
    Private Sub ColorGotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tMyColor.GotFocus, tBotColor.GotFocus
        focusObj = CType(sender, TextBox)
    End Sub
    Private Sub ColorLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tMyColor.LostFocus, tBotColor.LostFocus
        Dim c As TextBox = CType(sender, TextBox)
        ' A nonzero Length counts as True, so typed text is parsed back into a color only when
        ' present.
        If c.Text.Length Then c.BackColor = XMLFunctions.ConvertToColor(c.Text)
        ' Clearing focusObj makes palette clicks do nothing until a color box is focused again.
        focusObj = Nothing
    End Sub

End Class
