''' <summary>
''' Exercises the skin properties dialog and SudokuSkin. Colours are picked by clicking a swatch or
''' by typing "r,g,b" text. Accepting must repaint the board and persist the skin for the next
''' window. Cancel must leave Classic.skn unchanged, and Reset must restore the default colour. A
''' saved skin must reload with the same canvas XML, and GetBitmap's transparent copy must key out a
''' colour.
''' </summary>
Public Class SkinTests
    Inherits MainWindowTest

    ''' <summary>
    ''' Picks a colour for box as a user does: the box takes focus, then a click on the swatch.
    ''' </summary>
    Private Shared Sub PickFromSwatch(ByVal props As frmSkinProps, ByVal box As TextBox, ByVal x As Integer, ByVal y As Integer)
        ' The focus call must come first: it selects the text box that the swatch click fills.
        CallPrivate(props, "ColorGotFocus", box, EventArgs.Empty)
        ' A single left-button release at (x, y) picks the swatch colour under that point.
        CallPrivate(props, "picSwatch_MouseUp", props.picSwatch, New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub

    <Fact>
    Public Sub GridColors_AcceptSavesTheSkinAndTheBoardRepaintsWithIt()
        StartBotGame(frm, "BabyBot", 0)
        frm.BotTimer.Enabled = False
        Answering(Sub() CallPrivate(frm, "mnuEditSkin_Click", frm, EventArgs.Empty),
                  Sub(f As Form)
                      Dim props As frmSkinProps = CType(f, frmSkinProps)
                      ' The cell background starts white under the Classic skin.
                      Assert.Equal(Color.FromArgb(255, 255, 255).ToArgb, props.tCellBack.BackColor.ToArgb)
                      PickFromSwatch(props, props.tCellBack, 170, 26)
                      ' The picked colour is written into the box as "R,G,B" text.
                      Assert.Equal("0,255,0", props.tCellBack.Text)
                      props.tThickLine.Text = "1,2,3"
                      ' Typed text takes effect only when the box loses focus.
                      CallPrivate(props, "ColorLostFocus", props.tThickLine, EventArgs.Empty)
                      props.btnAccept.PerformClick()
                  End Sub)
        Dim cell As SkinCell = CType(GetField(frm, "skinCell"), SkinCell)
        Assert.Equal(Color.FromArgb(0, 255, 0).ToArgb, cell.BackColor.ToArgb)
        ' Pixel (3,3) of the redrawn grid image must carry the new cell background.
        Assert.Equal(Color.FromArgb(0, 255, 0).ToArgb, CType(frm.picGrid.Image, Bitmap).GetPixel(3, 3).ToArgb)

        ' A new window reads the skin from disk, which shows the typed thick-line colour was
        ' saved.
        Dim again As frmSudoku = StartMainForm()
        Try
            Assert.Equal(Color.FromArgb(1, 2, 3).ToArgb, CType(GetField(again, "skinGrid"), SkinGrid).ThickLineColor.ToArgb)
        Finally
            again.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub GridColors_CancelChangesNothing_ResetShowsTheDefaultColours()
        ' This snapshot lets the test prove that Cancel wrote nothing.
        Dim before As String = IO.File.ReadAllText(IO.Path.Combine(AppFolder, "Classic.skn"))
        Answering(Sub() CallPrivate(frm, "mnuEditSkin_Click", frm, EventArgs.Empty),
                  Sub(f As Form)
                      Dim props As frmSkinProps = CType(f, frmSkinProps)
                      PickFromSwatch(props, props.tInpBack, 2, 2)
                      props.btnCan.PerformClick()
                  End Sub)
        Assert.Equal(before, IO.File.ReadAllText(IO.Path.Combine(AppFolder, "Classic.skn")))

        ' The dialog is shown directly, without the main window, to test Reset alone.
        Dim props2 As New frmSkinProps()
        props2.Show()
        PickFromSwatch(props2, props2.tCellHilite, 2, 2)
        props2.btnReset.PerformClick()
        ' Reset overrides the swatch pick with the default highlight colour.
        Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb, props2.tCellHilite.BackColor.ToArgb)
        props2.Dispose()
    End Sub

    <Fact>
    Public Sub SkinXml_RoundTripsThroughSaveAndLoad()
        ' AppPath is the folder that skin and canvas names are looked up in. LoadSkin also accepts
        ' a full file path, as used below.
        Dim skin As New SudokuSkin() With {.AppPath = AppFolder}
        Assert.True(skin.LoadSkin("Classic"))
        Assert.True(skin.LoadCanvas("QVGA"))
        skin.Canvas.Grid.Cells.HiLiteColor = Color.FromArgb(4, 5, 6)
        skin.Canvas.InputPanel.DrawBorder = True
        Dim file As String = AppFolder & "\RoundTrip.skn"
        skin.Save(file)

        Dim copy As New SudokuSkin() With {.AppPath = AppFolder}
        Assert.True(copy.LoadSkin(file))
        copy.LoadCanvas("QVGA")
        Assert.Equal(skin.Canvas.XML(), copy.Canvas.XML())
        ' The size and font come from the QVGA canvas, unchanged by the round trip.
        Assert.Equal(26S, copy.Canvas.Grid.Cells.Size)
        Assert.Equal(Color.FromArgb(4, 5, 6).ToArgb, copy.Canvas.Grid.Cells.HiLiteColor.ToArgb)
        Assert.True(copy.Canvas.InputPanel.DrawBorder)
        Assert.Equal(12.0F, copy.Canvas.Grid.Cells.TxtFont.Size)
        IO.File.Delete(IO.Path.Combine(AppFolder, "RoundTrip.skn"))

        ' A transparent copy keys out the colour at the corner of the source region.
        Dim source As New Bitmap(4, 4)
        source.SetPixel(0, 0, Color.Red)
        source.SetPixel(1, 1, Color.Red)
        source.SetPixel(3, 3, Color.Blue)
        ' The skipped optional arguments keep their defaults. The final True asks for the
        ' transparent copy.
        Dim image As Bitmap = skin.GetBitmap(New Rectangle(0, 0, 4, 4), source, , , True)
        ' The corner pixel's red becomes fully transparent, while the blue pixel keeps its colour.
        Assert.Equal(0, image.GetPixel(0, 0).A)
        Assert.Equal(Color.Blue.ToArgb, image.GetPixel(3, 3).ToArgb)
    End Sub

End Class
