Partial Class frmConnection
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tInPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tOutPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents btnDisconnect As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents labStatus As System.Windows.Forms.Label
    Friend WithEvents Timer As System.Windows.Forms.Timer
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tInPort = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tOutPort = New System.Windows.Forms.NumericUpDown()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.btnDisconnect = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.labStatus = New System.Windows.Forms.Label()
        Me.Timer = New System.Windows.Forms.Timer()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnHelp = New System.Windows.Forms.Button()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Size = New System.Drawing.Size(40, 16)
        Me.Label1.Text = "In Port"
        '
        'tInPort
        '
        Me.tInPort.Location = New System.Drawing.Point(56, 16)
        Me.tInPort.Size = New System.Drawing.Size(48, 20)
        Me.tInPort.Value = New Decimal(New Integer() {8, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(120, 16)
        Me.Label2.Size = New System.Drawing.Size(48, 16)
        Me.Label2.Text = "Out Port"
        '
        'tOutPort
        '
        Me.tOutPort.Location = New System.Drawing.Point(176, 16)
        Me.tOutPort.Size = New System.Drawing.Size(48, 20)
        Me.tOutPort.Value = New Decimal(New Integer() {7, 0, 0, 0})
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(16, 64)
        Me.btnConnect.Size = New System.Drawing.Size(80, 32)
        Me.btnConnect.Text = "Connect"
        '
        'btnDisconnect
        '
        Me.btnDisconnect.Location = New System.Drawing.Point(136, 64)
        Me.btnDisconnect.Size = New System.Drawing.Size(88, 32)
        Me.btnDisconnect.Text = "Disconnect"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular)
        Me.Label3.Location = New System.Drawing.Point(16, 144)
        Me.Label3.Size = New System.Drawing.Size(64, 16)
        Me.Label3.Text = "Status:"
        '
        'labStatus
        '
        Me.labStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular)
        Me.labStatus.ForeColor = System.Drawing.Color.Red
        Me.labStatus.Location = New System.Drawing.Point(80, 144)
        Me.labStatus.Size = New System.Drawing.Size(136, 24)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(24, 200)
        Me.btnOK.Size = New System.Drawing.Size(96, 32)
        Me.btnOK.Text = "Continue"
        '
        'btnHelp
        '
        Me.btnHelp.Location = New System.Drawing.Point(168, 200)
        Me.btnHelp.Size = New System.Drawing.Size(56, 32)
        Me.btnHelp.Text = "Help"
        '
        'frmConnection
        '
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.labStatus)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnDisconnect)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.tOutPort)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.tInPort)
        Me.Controls.Add(Me.Label1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Bluetooth Connection"

    End Sub

End Class
