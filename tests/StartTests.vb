''' <summary>
''' Checks a freshly started main window: the splash screen is showing, the Classic skin's cell size
''' and thick-line colour are loaded, and the trial Purchase Information menu is present.
''' </summary>
Public Class StartTests
    Inherits MainWindowTest

    <Fact>
    Public Sub Start_ShowsSplashWithClassicSkinAndTrialHelp()
        Assert.True(CBool(GetField(frm, "inSplashScreen")))
        Dim cell As SkinCell = CType(GetField(frm, "skinCell"), SkinCell)
        Assert.Equal(26S, cell.Size)
        Assert.Equal(Color.FromArgb(70, 130, 180).ToArgb, CType(GetField(frm, "skinGrid"), SkinGrid).ThickLineColor.ToArgb)
        Assert.Equal("Purchase Information", frm.mnuRego.Text)
        Assert.True(frm.mnuMain.Enabled)
    End Sub

End Class
