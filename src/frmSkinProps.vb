' Lets the user edit one skin's colours through a set of colour text boxes and a clickable colour
' swatch. On load it reads the "Classic" skin's QVGA canvas and shows each colour as a text box's
' BackColor. Clicking the swatch paints the last focused colour box, and leaving a box converts
' its typed text into its colour. Accept writes every box's BackColor back into the skin and saves
' it.
Option Strict On
Imports System.IO

Partial Public Class frmSkinProps
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' focusObj is set when a colour box gains focus and cleared when it loses focus, so swatch
    ''' clicks only affect a box while one is active.
    ''' </summary>
    Dim XMLLib As XMLFunctions
    Dim bmSwatch As Bitmap
    Dim focusObj As TextBox
    Dim appPath As String
    Dim Skin As SudokuSkin
    ''' <summary>
    ''' Becomes True only after Accept saves, so a caller can tell a save from a cancel.
    ''' </summary>
    Public changed As Boolean

    Private Sub frmSkinProps_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        appPath = System.IO.Path.GetDirectoryName( _
          System.Reflection.Assembly.GetExecutingAssembly().Location)

        Skin = New SudokuSkin()
        Skin.AppPath = appPath

        ' The image is copied into a Bitmap so that GetPixel can read colours from it on each
        ' click.
        bmSwatch = New Bitmap(picSwatch.Image)

        LoadSkin("Classic")

    End Sub

    Private Sub picSwatch_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSwatch.MouseUp

        If focusObj Is Nothing Then
            Exit Sub
        End If

        Dim c As Color = bmSwatch.GetPixel(e.X, e.Y)

        ' The near-white pixel 255,251,255 is stored as pure white.
        If (c.R = 255 And c.G = 251 And c.B = 255) Then
            c = Color.White
        End If

        ' The text takes the form "R,G,B", for example "0,128,255". BackColor is set too, so the
        ' new colour shows at once.
        focusObj.Text = c.R & "," & c.G & "," & c.B
        focusObj.BackColor = c

    End Sub


    Private Sub ColorGotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tThickLine.GotFocus, tThinLine.GotFocus, tInpFore.GotFocus, tInpBack.GotFocus, tCellBack.GotFocus, tCellInput.GotFocus, tCellFixed.GotFocus, tCellHilite.GotFocus, tCellOpp.GotFocus
        focusObj = CType(sender, TextBox)
    End Sub

    Private Sub ColorLostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tThickLine.LostFocus, tThinLine.LostFocus, tInpFore.LostFocus, tInpBack.LostFocus, tCellBack.LostFocus, tCellInput.LostFocus, tCellFixed.LostFocus, tCellHilite.LostFocus, tCellOpp.LostFocus

        Dim txt As TextBox = CType(sender, TextBox)

        ' An empty box keeps its previous colour.
        If Not txt.Text.Length = 0 Then
            txt.BackColor = XMLFunctions.ConvertToColor(txt.Text)
        End If

        focusObj = Nothing

    End Sub

    Private Sub LoadSkin(ByVal name As String)

        ' If loading fails, the controls keep their current colours.
        If Not Skin.LoadSkin(name) Then Exit Sub

        Skin.LoadCanvas("QVGA")

        With Skin.Canvas.Grid
            tThinLine.BackColor = .ThinLineColor
            tThickLine.BackColor = .ThickLineColor
        End With

        With Skin.Canvas.Grid.Cells
            tCellBack.BackColor = .BackColor
            tCellInput.BackColor = .InputColor
            tCellFixed.BackColor = .FixedColor
            tCellHilite.BackColor = .HiLiteColor
            tCellOpp.BackColor = .OpponentColor
        End With

        With Skin.Canvas.InputPanel
            tInpBack.BackColor = .BackColor
            tInpFore.BackColor = .ForeColor
            chkInpBorder.Checked = .DrawBorder
        End With
    End Sub

    Private Sub btnCan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCan.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' BackColor, not Text, is the value saved, so typed text counts only once LostFocus has
    ''' converted it.
    ''' </summary>
    Private Sub btnAccept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAccept.Click

        With Skin.Canvas.Grid
            .ThinLineColor = tThinLine.BackColor
            .ThickLineColor = tThickLine.BackColor
        End With

        With Skin.Canvas.Grid.Cells
            .BackColor = tCellBack.BackColor
            .InputColor = tCellInput.BackColor
            .FixedColor = tCellFixed.BackColor
            .HiLiteColor = tCellHilite.BackColor
            .OpponentColor = tCellOpp.BackColor
        End With

        With Skin.Canvas.InputPanel
            .BackColor = tInpBack.BackColor
            .ForeColor = tInpFore.BackColor
            .DrawBorder = chkInpBorder.Checked
        End With

        ' The result is always saved as Classic.skn in the application folder, whichever skin was
        ' loaded.
        Skin.Save(appPath & "\Classic.skn", False)
        changed = True

        Me.Close()

    End Sub

    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ' Only the controls are refreshed here, and nothing is saved until Accept.
        LoadSkin(appPath & "\Default.skn")
    End Sub

End Class
