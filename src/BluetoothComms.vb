Option Strict On
Imports System
Imports System.Runtime.InteropServices
Imports System.Threading


''' <summary>
''' This class is provided for Bluetooth communications.
''' It opens the comm 'port' in both directions, with separate
''' error channels for each direction.
''' </summary>
''' <remarks>
''' Bluetooth communications are treated as comm ports, as part
''' of CoreDll.  We are using the dedicated comm ports for each
''' direction, COM7 for In and COM8 for Out.
''' </remarks>
Public Class BluetoothComms

    ' Access and creation values for CreateFile
    Const GENERIC_READ As Int32 = &H80000000 'read access
    ''' <summary>
    ''' GENERIC_READ and GENERIC_WRITE are OR-ed together so each port handle can both read and
    ''' write.
    ''' </summary>
    Const GENERIC_WRITE As Integer = &H40000000 'write access
    ''' <summary>
    ''' With OPEN_EXISTING, CreateFile fails rather than creating anything if the named port does
    ''' not exist.
    ''' </summary>
    Const OPEN_EXISTING As Integer = 3 'the file or device must exist

    ' The CreateFile API is used to open a serial port for 
    ' unmanaged data access.
    Private Declare Function CreateFile Lib "coredll.dll" ( _
       ByVal lpFileName As String, _
       ByVal dwDesiredAccess As Integer, _
       ByVal dwShareMode As Integer, _
       ByVal lpSecurityAttributes As Integer, _
       ByVal dwCreationDisposition As Integer, _
       ByVal dwFlagsAndAttributes As Integer, _
       ByVal hTemplateFile As Integer) As Integer

    'This API is used to read the incoming message.
    Private Declare Function ReadFile Lib "coredll.dll" (ByVal hFile As Integer, _
    ByVal Buffer() As Byte, _
     ByVal nNumberOfBytesToRead As Integer, _
     ByRef lpNumberOfBytesRead As Integer, _
     ByVal lpOverlapped As Integer) As Integer

    'This API is used to write an outgoing message.
    Private Declare Function WriteFile Lib "coredll.dll" ( _
    ByVal hFile As Integer, _
    ByVal Buffer() As Byte, _
     ByVal nNumberOfBytesToWrite As Integer, _
     ByRef lpNumberOfBytesWritten As Integer, _
     ByVal lpOverlapped As Integer) As Boolean

    'This API is used to close the port when disconnecting.
    Private Declare Function CloseHandle Lib "coredll.dll" ( _
    ByVal hObject As Integer) As Integer

#Region " Declarations "

    ''' <summary>
    ''' Each read is compared whole against these strings, so a data message equal to one of them is
    ''' treated as control and never reaches Messages. Both peers must use the same values.
    ''' </summary>
    Const ARE_YOU_THERE As String = "_ack"
    Const ACKNOWLEDGE As String = "_nack"
    Const LOGOFF As String = "_off"

    ''' <summary>
    ''' CreateFile returns an Integer; the handles are stored as Long and narrowed back with CInt at
    ''' every API call.
    ''' </summary>
    Private infileHandler As Long
    Private outfileHandler As Long
    Private numReadWrite As Int32
    Private threadReceive As Thread
    ''' <summary>
    ''' ReceiveLoop checks this flag only at the top of each pass, so setting it takes effect after
    ''' the pending ReadFile returns and the 500 ms sleep ends.
    ''' </summary>
    Private stopThread As Boolean = False
    Dim pMessage As String
    ''' <summary>
    ''' Filled from the receive thread, under SyncLock on the collection. A Microsoft.VisualBasic
    ''' Collection indexes from 1.
    ''' </summary>
    Dim pMessages As New Collection
    ''' <summary>
    ''' Starting as Disconnected makes Disconnect a no-op before any Connect.
    ''' </summary>
    Dim pStatus As ConnectStatus = ConnectStatus.Disconnected
#End Region

#Region " Bluetooth Communications "

    ''' <summary>
    ''' The form shows these names through ToString, so renaming a member changes the status text
    ''' the user sees.
    ''' </summary>
    Public Enum ConnectStatus As Short
        Disconnected = 0
        Connected = 1
        Waiting = 2
    End Enum

    ''' <summary>
    ''' Receiving the RemoteDisconnect event reflects the receipt of
    ''' a disconnect message from the remote device.  This is only
    ''' used when some kind of acknowledgement is needed, which is
    ''' not required in the Sudoku Sniper application.
    ''' </summary>
    ''' <remarks>
    ''' The RemoteDisconnect event only signals receipt of a message
    ''' "_off" from the remote port.  At present, there is no need
    ''' to respond to the disconnect.
    ''' </remarks>
    Public Event RemoteDisconnect()

    ''' <summary>
    ''' Receiving the StatusChanged event reflects a change in
    ''' the Communications status, for example - when the remote
    ''' device responds, when a timeout occurs, or when a message
    ''' is received from the remote device.
    ''' </summary>
    ''' <remarks>
    ''' The primary use of the StatusChanged event is to signal an
    ''' acknowledgement message has been received from the remote
    ''' device.
    ''' </remarks>
    Public Event StatusChanged()

    ''' <summary>
    ''' Status provides immediate access to the status of the connection.
    ''' </summary>
    ''' <value>One of the ConnectStatus values: Disconnected, Connected, or Waiting.</value>
    ''' <returns>The current status.</returns>
    ''' <remarks>Status is updated as events occur, and may be queried at any time.</remarks>
    Public ReadOnly Property Status() As ConnectStatus
        Get
            Return pStatus
        End Get
    End Property

    ''' <summary>
    ''' Messages returns a collection of string messages 
    ''' that were received from the remote device.
    ''' </summary>
    ''' <remarks>
    ''' By design, the BluetoothComms class captures all of the received
    ''' messages into this collection of string messages.  The presumption
    ''' is that the user of the class will, at some time, retrieve the 
    ''' message or messages and process them in any way that makes sense.
    ''' </remarks>
    Public ReadOnly Property Messages() As Collection
        Get
            ' This returns the live collection, so items added later by the receive thread show up
            ' in it.
            Return pMessages
        End Get
    End Property

    ''' <summary>
    ''' Connect initiates a connection with a remote device using the
    ''' specified ComPort numbers.
    ''' </summary>
    ''' <param name="inPort">Peer's Out port number.</param>
    ''' <param name="outPort">Peer's In port number.</param>
    ''' <remarks>
    ''' Connect only initiates the connection; all state should be
    ''' monitored through the Status property and the StatusChanged
    ''' event.  (This provides user presentation flexibility.)
    ''' 
    ''' The inPort value is used directly to create the In file; 
    ''' the out port value is used directly to create the Out file.
    ''' So the connection is peer In- peer Out to my Out - my In.
    ''' 
    ''' Connect will post an ARE_YOU_THERE message to the remote
    ''' device.  In the Sudoku Sniper application, the remote device
    ''' should be running this code as well, and will respond with
    ''' an ACKNOWLEDGE message.  At that time, the StatusChanged
    ''' event will have been posted.
    ''' </remarks>
    Public Sub Connect(ByVal inPort As Short, ByVal outPort As Short)
        ' With inPort 8 the device name is "COM8:". Share mode 0 opens the port exclusively, so a
        ' second Connect without a Disconnect cannot open it again.
        infileHandler = CreateFile("COM" & inPort & ":", _
                                GENERIC_READ Or GENERIC_WRITE, 0, 0, _
                                OPEN_EXISTING, 0, 0)
        Application.DoEvents()
        outfileHandler = CreateFile("COM" & outPort & ":", _
                                    GENERIC_READ Or GENERIC_WRITE, 0, 0, _
                                    OPEN_EXISTING, 0, 0)
        Application.DoEvents()
        ' The flag is reset before the new thread starts; a True left over from an earlier
        ' Disconnect would otherwise end the new loop on its first check.
        stopThread = False
        ' Waiting lasts until ReceiveLoop reads ARE_YOU_THERE or ACKNOWLEDGE; it is set before the
        ' loop starts, so a reply read at once is not overwritten.
        pStatus = ConnectStatus.Waiting
        ' A Thread is a foreground thread unless IsBackground is set, so a running loop keeps the
        ' process alive.
        threadReceive = New Thread(AddressOf ReceiveLoop)
        threadReceive.Start()
        Send(ARE_YOU_THERE)
        RaiseEvent StatusChanged()
    End Sub

    ''' <summary>
    ''' Disconnect closes the files which signals the RemoteDisconnect
    ''' event on the remote device.
    ''' </summary>
    ''' <remarks>
    ''' The logoff is signaled to the remote device.
    ''' The thread processing the ReceiveLoop is terminated.
    ''' The files opened in Connect are closed.
    ''' The state of the object is set to disconnected.
    ''' </remarks>
    Public Sub Disconnect()
        ' No action is necessary if we are already disconnected
        If pStatus = ConnectStatus.Disconnected Then Exit Sub

        ' Only send a logoff if, in fact, we are in the connected state.
        If pStatus = ConnectStatus.Connected Then Send(LOGOFF)

        ' The loop sees this at its next pass, up to one read plus 500 ms later.
        stopThread = True
        Application.DoEvents()
        ' Close can crash...
        CloseHandle(CInt(infileHandler))
        CloseHandle(CInt(outfileHandler))
        ' Status becomes Disconnected whatever CloseHandle returns.
        pStatus = ConnectStatus.Disconnected
        RaiseEvent StatusChanged()
    End Sub

    ''' <summary>
    ''' Send is called to transmit the specified data.
    ''' </summary>
    ''' <param name="message">String to transmit to the remote device.</param>
    ''' <returns>Non-zero if successful; zero on error.</returns>
    ''' <remarks>
    ''' If Send returns an error, we reasonably should expect that the
    ''' link is defunct and should disconnect.
    ''' </remarks>
    Public Function Send(ByVal message As String) As Integer
        ' StringToByteArray gives one byte per character, so message.Length equals the byte count.
        ' CInt(True) is -1 in VB, so success returns -1 and failure returns 0.
        Return CInt(WriteFile(CInt(outfileHandler), _
                            StringToByteArray(message), _
                            message.Length, _
                            numReadWrite, _
                            0))
    End Function

    ''' <summary>
    ''' This method is executed within the receive thread.  The sole
    ''' purpose is to execute a read of the In port, check for a
    ''' non-zero value, and process accordingly.
    ''' </summary>
    ''' <remarks>
    ''' If a LOGOFF message is received, we assume that the remote
    ''' device will be closing the port, and we will be waiting for
    ''' the remote device to restart the communications.
    ''' </remarks>
    Public Sub ReceiveLoop()
        ' Bounds 0 to 300 give a 301-byte buffer.
        Dim bytesReceived(300) As Byte
        Dim returnValue As Integer

        ' The opening read asks for no bytes, so a message the peer sent first is left for the loop.
        returnValue = _
        ReadFile(CInt(infileHandler), _
        bytesReceived, _
        0, _
        numReadWrite, 0)
        Application.DoEvents()

        ' Once the outer loop is started, we can terminate the loop
        ' by seeing an error or by setting the flag from the
        ' Disconnect method.
        While Not stopThread

            ' Reset the byte array for each loop
            bytesReceived = New Byte(300) {}

            ' Perform the communications read
            ' It is filled with zeroes by default
            returnValue = ReadFile( _
                CInt(infileHandler), _
                bytesReceived, _
                bytesReceived.Length, _
                numReadWrite, 0)

            ' Check the return value to assure that we're still connected.
            If returnValue = 0 Then
                ' Bail if connection is broken. A link that dropped by itself closes its handles
                ' here, since Disconnect does nothing once the status is Disconnected.
                If Not stopThread Then
                    CloseHandle(CInt(infileHandler))
                    CloseHandle(CInt(outfileHandler))
                End If
                pStatus = ConnectStatus.Disconnected
                ' When raised from here, StatusChanged runs on the receive thread. Windows Forms
                ' handlers must marshal to the UI thread before touching controls.
                RaiseEvent StatusChanged()
                ' Leaving the Sub ends this thread; only a new Connect starts another.
                Exit Sub
            End If

            ' Receipt of a zero-length string is interpreted as a "no message"
            ' thus indicating a connection that is still alive and well.

            ' OK, we have communications; let's check the message
            pMessage = ByteArrayToString(bytesReceived)

            ' The comparison covers the whole decoded read. If two messages arrive in one read,
            ' they form a single string and fall to Case Else.
            Select Case pMessage
                ' A read that returned no bytes lands here, because the buffer was freshly zeroed.
                Case ""
                    ' A zero length message is treated as a "ReceiveTimeout"
                    ' meaning that, maybe the comm link is broken,
                    ' maybe the remote device just isn't saying anything.
                    ' This only has effect to the Waiting state.
                    ' HOLD POSITION

                Case ARE_YOU_THERE
                    ' ARE-YOU-THERE is treated as the indicator for having communications,
                    ' transitioning from Waiting to Connected.
                    Send(ACKNOWLEDGE)
                    ' Receiving the probe also sets Connected, so both sides reach Connected
                    ' whichever one probed first.
                    pStatus = ConnectStatus.Connected
                    RaiseEvent StatusChanged()

                Case ACKNOWLEDGE
                    ' If we receive an Acknowledge, this also represents the 
                    ' transition from Waiting to Connected.  In this application,
                    ' primarily used for the initial acknowledgement on establishing
                    ' bluetooth communications.
                    pStatus = ConnectStatus.Connected
                    RaiseEvent StatusChanged()

                ' The handles stay open and the loop keeps reading. Because the status is Waiting,
                ' a later Disconnect sends no LOGOFF but still closes the handles.
                Case LOGOFF
                    ' If we receive a formal shutdown message (LOGOFF),
                    ' then close the file handles and prepare to reopen
                    ' How formal this is, I don't know!
                    pStatus = ConnectStatus.Waiting
                    RaiseEvent StatusChanged()
                    ' StatusChanged is raised first, so RemoteDisconnect handlers already see
                    ' Waiting.
                    RaiseEvent RemoteDisconnect()

                Case Else
                    ' If some other message was received, then it is a data message
                    ' and should be saved for later perusal.
                    ' Ideally, the app will handle the newly added message in
                    ' response to a RemoteDisconnect or a StatusChanged event.
                    SyncLock pMessages
                        pMessages.Add(pMessage)
                    End SyncLock
            End Select

            ' Once we've completely processed the previous transmission,
            ' then and only then, may we return control to the thread
            ' to wait for (and process) any subsequent message.
            '
            ' When you take the Sleep out of here, it just craps out
            ' on the first message send to the other side.  Complete
            ' quality-assurance wasn't the highest priority here!
            Application.DoEvents()
            Thread.Sleep(500)
        End While

    End Sub

    ''' <summary>
    ''' Convert.ToByte throws OverflowException for a character above 255. An empty string gives a
    ''' zero-length array. For example, "_off" becomes 95, 111, 102, 102.
    ''' </summary>
    Private Function StringToByteArray(ByVal str As String) As Byte()
        Dim temp() As Char = str.ToCharArray()
        Dim bytes(temp.Length - 1) As Byte
        For n As Integer = 0 To temp.Length - 1
            bytes(n) = Convert.ToByte(temp(n))
        Next
        Return bytes
    End Function

    Public Function ByteArrayToString(ByVal b() As Byte) As String
        ' b must have at least one element. A zero first byte means no message.
        If b(0) = 0 Then
            Return ""
        End If
        Dim i As Short

        ' CShort limits b to 32768 elements. If no zero byte is found, i ends at b.Length, for
        ' example 301, and the whole buffer is decoded.
        For i = 0 To CShort(b.Length - 1)
            If b(i) = 0 Then
                Exit For
            End If
        Next
        ' For 95, 111, 102, 102, 0, ... i is 4 and the result is "_off". Bytes are decoded as
        ' UTF-8, so only ASCII characters match what Send wrote as single bytes.
        Return System.Text.Encoding.UTF8.GetString(b, 0, i)

    End Function

#End Region

End Class
