Option Strict On
''' <summary>
''' This form shows and drives the BT link; the owner form assigns BT before showing it.
''' </summary>
Public Class frmConnection

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region " THE BT Object "

    ''' <summary>
    ''' The BT object is the BluetoothComms class that is the primary 
    ''' communications link.
    ''' 
    ''' For the most part, we will not explicitly close out this form.
    ''' The form is shut down by mainform upon application close.
    ''' 
    ''' One of the things that is provided by this form is an
    ''' end-user visibility into the working of the bluetooth
    ''' communications.  It is intended that one should be able
    ''' to monitor the status of the bluetooth communications.
    ''' </summary>
    Public WithEvents BT As BluetoothComms

    ''' <summary>
    ''' By the time Load is executed, the BT variable should have been
    ''' set by the mainform.
    ''' </summary>
    ''' <remarks>
    ''' All we do here is to set something up in the Timer that will
    ''' occasionally update the Status property on the BT and will
    ''' allow us to update the UI.
    ''' </remarks>
    Private Sub frmConnection_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' BT must be assigned before Load runs, or this line throws NullReferenceException.
        If BT.Status = BluetoothComms.ConnectStatus.Disconnected Then
            btnDisconnect.Enabled = False
        Else
            btnConnect.Enabled = False
            ' The timer polls Status every 2000 ms instead of handling StatusChanged, which may be
            ' raised off the UI thread.
            Timer.Interval = 2000
            Timer.Enabled = True
        End If
    End Sub

#End Region

#Region " Button Go-Go Land "

    ''' <summary>
    ''' If the user clicks the Connect button, that should imply
    ''' that we want to establish bluetooth communications.
    ''' </summary>
    ''' <remarks>
    ''' Unfortunately, this does not take care of the "Windows XP Pro"
    ''' insistence of having to touch the screen to get things to happen.
    ''' That order of operations must hapen from the PC which will
    ''' not respond until the PC screen is touched.
    ''' 
    ''' With any luck, the PPC will already be in the waiting state,
    ''' that is, after first turning on the PPC, the user will
    ''' walk over to the PC, wake it up, touch the screen, launch
    ''' the app, punch the Connect button and watch the little lights
    ''' come alive!
    ''' 
    ''' Given the sequence, this button Click code performs the
    ''' connection and gets the current status.
    ''' </remarks>
    Private Sub btnConnect_Click(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs) _
                                Handles btnConnect.Click
        ' The defaults In 8 / Out 7 mirror COM7 In / COM8 Out, pairing each side's In with the
        ' peer's Out. The NumericUpDown default range 0 to 100 keeps Convert.ToInt16 in range.
        BT.Connect(Convert.ToInt16(tInPort.Value), Convert.ToInt16(tOutPort.Value))
        Application.DoEvents()
        ' Right after Connect, this normally reads "Waiting".
        labStatus.Text = BT.Status.ToString
        btnConnect.Enabled = False
        btnDisconnect.Enabled = True
        Timer.Interval = 2000
        Timer.Enabled = True
    End Sub

    ''' <summary>
    ''' When the user clicks the DisConnect button, give the
    ''' BT object the opportunity to signal the remote side of the
    ''' disconnect, and then close the open file handles.
    ''' </summary>
    Private Sub btnDisconnect_Click(ByVal sender As System.Object, _
                                    ByVal e As System.EventArgs) _
                                    Handles btnDisconnect.Click
        ' The timer stops first because the label is set directly once Disconnect returns.
        Timer.Enabled = False
        BT.Disconnect()
        btnConnect.Enabled = True
        btnDisconnect.Enabled = False
        Application.DoEvents()
        labStatus.Text = BT.Status.ToString
    End Sub

    ''' <summary>
    ''' The Timer is used to query the Status property to assure
    ''' that the user is always viewing the current state.
    ''' </summary>
    ''' <remarks>
    ''' The Timer causes the query the Status (BT.Status) on the BT
    ''' every some seconds.  This is the faster alternative to 
    ''' using the BT.StatusChanged event.
    ''' This is called a latched variable with a periodic test.
    ''' </remarks>
    Private Sub Timer_Tick(ByVal sender As Object, _
                    ByVal e As System.EventArgs) Handles Timer.Tick
        ' labStatus starts empty, so the first tick always updates. The buttons change only when
        ' the shown text differs from Status.
        If labStatus.Text <> BT.Status.ToString Then
            labStatus.Text = BT.Status.ToString
            ' Waiting counts as not disconnected, so Disconnect stays available while waiting and
            ' after a remote LOGOFF.
            btnConnect.Enabled = BT.Status = BluetoothComms.ConnectStatus.Disconnected
            btnDisconnect.Enabled = Not btnConnect.Enabled
            ' ASSERT (btnConnect.Enabled XOR btnDisconnect.Enabled)
        End If
    End Sub

    ''' <summary>
    ''' The only thing we really need to do here is to close the form.
    ''' </summary>
    ''' <remarks>
    ''' We do not bother the Bluetooth comms here, since it is managed 
    ''' from the mainform, (1) because it makes sense (2) because it
    ''' is neither feasible nor desirable for the implementation of
    ''' the bluetooth comms to cross apartment boundaries.
    ''' </remarks>
    Private Sub btnOK_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
                            Handles btnOK.Click
        ' Closing the form leaves the BT link in whatever state it is in; its status timer stops.
        Timer.Enabled = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Gets a help form corresponding to the form "name" 
    ''' from the .htm file.
    ''' </summary>
    ''' <remarks>
    ''' I'm not positive about the correct way to do this in .Net
    ''' but here is my brute force way.
    ''' </remarks>
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        Dim appPath As String = System.IO.Path.GetDirectoryName( _
                           System.Reflection.Assembly.GetExecutingAssembly.Location)
        ' The "#human" fragment opens the help page at that anchor.
        Process.CreateProc("Iexplore.exe", appPath & "\SudokuSniperHelp.htm#human", Nothing)
    End Sub

#End Region

End Class
