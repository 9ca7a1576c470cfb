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
