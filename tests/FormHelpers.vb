Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the program's forms as the program joins them: private members are reached by name,
''' and modal dialogs and message boxes are answered by a timer while they are open.
''' </summary>
Public Module FormHelpers

    Public ReadOnly AppFolder As String = IO.Path.GetDirectoryName(GetType(frmSudoku).Assembly.Location)

    ''' <summary>
    ''' Removes the files a run leaves in the program folder, and restores the shipped skin.
    ''' </summary>
    Public Sub ResetAppFolder()
        For Each name As String In New String() {"Prefs.xml", "PuzzlesSelected.dat", "current.sud"}
            IO.File.Delete(IO.Path.Combine(AppFolder, name))
        Next
        IO.File.Copy(IO.Path.Combine(AppFolder, "Default.skn"), IO.Path.Combine(AppFolder, "Classic.skn"), True)
    End Sub

    Public Function GetField(ByVal obj As Object, ByVal name As String) As Object
        Return obj.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(obj)
    End Function

    Public Sub SetField(ByVal obj As Object, ByVal name As String, ByVal value As Object)
        obj.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).SetValue(obj, value)
    End Sub

    Public Function CallPrivate(ByVal obj As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return obj.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(obj, args)
    End Function

    ''' <summary>
    ''' Starts the main window as Sub Main does, and waits for its Load to finish.
    ''' </summary>
    Public Function StartMainForm() As frmSudoku
        Dim frm As New frmSudoku()
        frm.Show()
        Application.DoEvents()
        Return frm
    End Function

    ''' <summary>
    ''' Runs action while answering each modal form that opens with answer, which gets the form;
    ''' returns the message texts of the message boxes that were shown.
    ''' </summary>
    Public Function Answering(ByVal action As Action, ByVal answer As Action(Of Form)) As List(Of String)
        Dim shown As New List(Of String)
        Dim seen As New List(Of Form)
        Dim t As New Timer()
        t.Interval = 100
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If f.Modal AndAlso Not seen.Contains(f) Then
                                       seen.Add(f)
                                       Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                       If text IsNot Nothing Then shown.Add(CStr(text.GetValue(f)))
                                       answer(f)
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            action()
        Finally
            t.Stop()
        End Try
        Return shown
    End Function

    ''' <summary>
    ''' Answers a message box with its button whose text is buttonText, such as "OK" or "No".
    ''' </summary>
    Public Sub ClickButton(ByVal f As Form, ByVal buttonText As String)
        For Each c As Control In f.Controls
            If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = buttonText Then CType(c, Button).PerformClick() : Exit Sub
        Next
        f.Close()
    End Sub

End Module

''' <summary>
''' Each test starts the main window in a clean program folder and closes it at the end.
''' </summary>
Public MustInherit Class MainWindowTest
    Implements IDisposable

    Protected frm As frmSudoku

    Public Sub New()
        ResetAppFolder()
        frm = StartMainForm()
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        frm.BotTimer.Enabled = False
        frm.Dispose()
        ResetAppFolder()
    End Sub

End Class

Public Module GameHelpers

    ''' <summary>
    ''' Menu > New Game... answered with the bot and level, as a user picks them in Sniper Options.
    ''' </summary>
    Public Function StartBotGame(ByVal frm As frmSudoku, ByVal bot As String, ByVal level As Integer) As List(Of String)
        Return Answering(Sub() CallPrivate(frm, "mnuNewGame_Click", frm, EventArgs.Empty),
                         Sub(f As Form)
                             If TypeOf f Is frmSniperOpts Then
                                 Dim opts As frmSniperOpts = CType(f, frmSniperOpts)
                                 opts.lstOpponents.SelectedItem = bot
                                 opts.lstPuzzleLevel.SelectedIndex = level
                                 opts.btnStart.PerformClick()
                             Else
                                 ClickButton(f, "OK")
                             End If
                         End Sub)
    End Function

    Public Function Board(ByVal frm As frmSudoku) As Sudoku
        Return CType(GetField(frm, "Sud"), Sudoku)
    End Function

    ''' <summary>
    ''' The first empty cell, in reading order, that is not in the excluded row.
    ''' </summary>
    Public Function EmptyCell(ByVal sud As Sudoku, Optional ByVal notRow As Integer = 0) As SudCell
        For row As Short = 1 To 9
            For col As Short = 1 To 9
                If sud(row, col).Value = 0 AndAlso row <> notRow Then Return sud(row, col)
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A tap on the grid at the middle of the cell.
    ''' </summary>
    Public Sub TapCell(ByVal frm As frmSudoku, ByVal cell As SudCell)
        CallPrivate(frm, "picGrid_MouseUp", frm, New MouseEventArgs(MouseButtons.Left, 1, (cell.Col - 1) * 26 + 13, (cell.Row - 1) * 26 + 13, 0))
    End Sub

    Public Sub PressKey(ByVal frm As frmSudoku, ByVal key As Keys)
        CallPrivate(frm, "frmSudoku_KeyUp", frm, New KeyEventArgs(key))
    End Sub

    Public Sub ClickTool(ByVal frm As frmSudoku, ByVal button As ToolBarButton)
        If button.Style = ToolBarButtonStyle.ToggleButton Then button.Pushed = Not button.Pushed
        CallPrivate(frm, "ToolBar_ButtonClick", frm, New ToolBarButtonClickEventArgs(button))
    End Sub

    Public Function Score(ByVal frm As frmSudoku, ByVal name As String) As Integer
        Return CInt(GetField(frm, name))
    End Function

End Module
