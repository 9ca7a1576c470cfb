''' <summary>
''' The link runs over the serial-port stand-in: ports are named pipes in the current folder.
''' </summary>
Public Class BluetoothTests
    Inherits MainWindowTest

    ''' <summary>
    ''' Taken when the test object is built, before New switches folders, so Dispose can put the
    ''' working folder back once the test ends.
    ''' </summary>
    Private ReadOnly oldFolder As String = Environment.CurrentDirectory
    Private ReadOnly peer As New BluetoothComms()

    Public Sub New()
        ' Each test gets its own new folder under the temp path as the current folder, so the
        ' ports it opens can't meet those of an earlier test.
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(folder)
        Environment.CurrentDirectory = folder
    End Sub

    Public Overrides Sub Dispose()
        ' FormLink reads a field of the form, so both ends are dropped before the base class
        ' disposes the form and resets the program folder; the old folder comes back last.
        FormLink().Disconnect()
        peer.Disconnect()
        MyBase.Dispose()
        Environment.CurrentDirectory = oldFolder
    End Sub

    Private Function FormLink() As BluetoothComms
        Return CType(GetField(frm, "_BT"), BluetoothComms)
    End Function

    ''' <summary>
    ''' Connects the peer as a second user does, a little after the first side.
    ''' </summary>
    Private Sub ConnectPeer()
        ' The pause lets the first side reach Waiting before the peer appears, as a second user
        ' joining later would.
        Threading.Thread.Sleep(1000)
        peer.Connect(7, 8)
    End Sub

    Private Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim until As Date = Now.AddSeconds(10)
        ' Pumps messages every 50 ms so the form's timers and link events run on this thread; a
        ' condition still false after 10 s fails the Assert below instead of hanging.
        While Not condition() AndAlso Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        Assert.True(condition())
    End Sub

    <Fact>
    Public Sub TwoLinksWithCrossedPorts_Connect_PassMessages_AndADisconnectReachesThePeer()
        Dim other As New BluetoothComms()
        Dim dropped As Boolean
        AddHandler peer.RemoteDisconnect, Sub() dropped = True
        other.Connect(8, 7)
        Assert.Equal(BluetoothComms.ConnectStatus.Waiting, other.Status)
        ' Both sides connecting at once still see each other's first message.
        peer.Connect(7, 8)
        WaitFor(Function() other.Status = BluetoothComms.ConnectStatus.Connected AndAlso peer.Status = BluetoothComms.ConnectStatus.Connected)
        other.Send("4|123")
        WaitFor(Function() peer.Messages.Count = 1)
        Assert.Equal("4|123", peer.Messages(1))
        other.Disconnect()
        Assert.Equal(BluetoothComms.ConnectStatus.Disconnected, other.Status)
        WaitFor(Function() dropped)
        ' The side that was left drops back to Waiting, while the side that called Disconnect is
        ' Disconnected.
        Assert.Equal(BluetoothComms.ConnectStatus.Waiting, peer.Status)
    End Sub

    <Fact>
    Public Sub ConnectDialog_WaitsThenConnects_AndThePortsAreRemembered()
        Dim statuses As New List(Of String)
        ' The menu handler opens the connection dialog modally; Answering runs the lambda from a
        ' timer tick while it is open, inside the dialog's message loop.
        Answering(Sub() CallPrivate(frm, "mnuConnect_Click", frm, EventArgs.Empty),
                  Sub(f As Form)
                      Dim dialog As frmConnection = CType(f, frmConnection)
                      dialog.btnConnect.PerformClick()
                      statuses.Add(dialog.labStatus.Text)
                      ' ConnectPeer blocks a second inside the tick, then WaitFor pumps messages
                      ' until the dialog's label shows the link is up.
                      ConnectPeer()
                      WaitFor(Function() dialog.labStatus.Text = "Connected")
                      statuses.Add(dialog.labStatus.Text)
                      dialog.btnOK.PerformClick()
                  End Sub)
        Assert.Equal({"Waiting", "Connected"}, statuses)
        Assert.False(frm.mnuFile.Enabled)
        Assert.True(frm.BotTimer.Enabled)
        ' Closing the window writes Prefs.xml to the program folder, which must then hold the
        ' ports used in the dialog.
        frm.Close()
        Dim prefs As String = IO.File.ReadAllText(IO.Path.Combine(AppFolder, "Prefs.xml"))
        Assert.Contains("<Bluetooth inport=""8"" outport=""7"" />", prefs)
    End Sub

    <Fact>
    Public Sub LinkedGame_NewGameSendsThePuzzleNumber_EntriesAndDisconnectReachThePeer()
        FormLink().Connect(8, 7)
        ConnectPeer()
        WaitFor(Function() FormLink().Status = BluetoothComms.ConnectStatus.Connected)
        ' A new game sends "3|" and the puzzle number; the number's last digit is the level, so
        ' level 2 makes it end in 2.
        StartBotGame(frm, "BabyBot", 2)
        WaitFor(Function() peer.Messages.Count = 1)
        Assert.Equal("3|" & Board(frm).PuzzleNumber, peer.Messages(1))
        Assert.EndsWith("2", CStr(peer.Messages(1)))

        Dim cell As SudCell = EmptyCell(Board(frm))
        TapCell(frm, cell)
        PressKey(frm, CType(Keys.D0 + cell.Ans, Keys))
        WaitFor(Function() peer.Messages.Count = 2)
        ' An entry is sent as "4|" followed by row, column and digit run together, e.g. row 2,
        ' column 5, answer 7 gives "4|257".
        Assert.Equal("4|" & cell.Row & cell.Col & cell.Ans, peer.Messages(2))

        peer.Disconnect()
        WaitFor(Function() FormLink().Status = BluetoothComms.ConnectStatus.Disconnected)
        Assert.Equal("Opponent disconnected", GetField(frm, "sMess"))
    End Sub

    <Fact>
    Public Sub ReceivedMessages_BuildTheSamePuzzle_ShowEntriesAsTheOpponents_AndExchangeScores()
        Dim inbox As Collection = FormLink().Messages
        ' Messages are put straight into the form's inbox and handled by calling CheckForMessages,
        ' so no peer is needed; "3|" builds the same puzzle here and makes the bot Human.
        inbox.Add("3|1967952")
        CallPrivate(frm, "CheckForMessages")
        Assert.Equal(1967952L, Board(frm).PuzzleNumber)
        Assert.True(CType(GetField(frm, "SudBot"), SudokuBot).Human)

        Dim cell As SudCell = EmptyCell(Board(frm))
        inbox.Add("4|" & cell.Row & cell.Col & cell.Ans)
        CallPrivate(frm, "CheckForMessages")
        Assert.Equal(cell.Ans, cell.Value)
        Assert.Equal(1S, cell.Player)
        Assert.Equal(1, Score(frm, "oppScore"))

        ' An entry for a cell already answered here leaves it ours.
        Dim mine As SudCell = EmptyCell(Board(frm))
        ' Setting Value directly marks the cell as answered on this side before the opponent's
        ' entry for it arrives.
        mine.Value = mine.Ans
        inbox.Add("4|" & mine.Row & mine.Col & mine.Ans)
        CallPrivate(frm, "CheckForMessages")
        Assert.Equal(0S, mine.Player)
        Assert.Equal(1, Score(frm, "oppScore"))

        inbox.Add("5|7")
        CallPrivate(frm, "CheckForMessages")
        ' "5|7" sets oppScore to 7 rather than adding to 1, and ends the battle.
        Assert.Equal(7, Score(frm, "oppScore"))
        Assert.False(CBool(GetField(frm, "inBattle")))
    End Sub

    <Fact>
    Public Sub ReceivedNewGame_TheTrialBuildRefusesANumberNotStartingWith19()
        FormLink().Messages.Add("3|2345671")
        Dim shown As List(Of String) = Answering(Sub() CallPrivate(frm, "CheckForMessages"), Sub(f As Form) ClickButton(f, "OK"))
        Assert.Single(shown)
        Assert.StartsWith("You must start game when using trial version.", shown(0))
        Assert.Equal(0L, Board(frm).PuzzleNumber)
    End Sub

End Class
