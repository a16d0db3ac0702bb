Imports System.IO
Partial Public Class CAN3_Simulator
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Both folders default to the executable's folder, read once when the form is constructed.
    ''' </summary>
    Public SimIniDirectory As String = Application.StartupPath()
    Public SimReplayDirectory As String = Application.StartupPath()
    ''' <summary>
    ''' These path strings have no initializer, so each stays Nothing until something assigns it.
    ''' </summary>
    Public CAN3DatFileName As String
    Public CAN3SimIniFileName As String
    Public CAN3SimReplayFileName As String
    Public CAN3WorkFolder As String
    Public fileDeviceDataDir As String
    Public RootDir As String

    ''' <summary>
    ''' data_module and DeviceConfig start as Nothing, because they are declared without New.
    ''' </summary>
    Public data_module As Data_Module
    ''' <summary>
    ''' WithEvents keeps any Handles tx_module clauses bound to whichever CAN_TX object is assigned
    ''' here; until one is assigned, no handler fires.
    ''' </summary>
    Public WithEvents tx_module As CAN_TX
    Public DeviceConfig As DeviceConfig
    Public baudrate As Integer = -2 ' 060328 -2 
    ''' <summary>
    ''' Under the CAN bit-timing scheme these names follow, one bit is one sync quantum plus tseg1
    ''' plus tseg2, so the defaults give 1 + 4 + 3 = 8 quanta with the sample point after 5 of them
    ''' (62.5%); sjw = 1 bounds resynchronisation to one quantum.
    ''' </summary>
    Public tseg1 As Integer = 4
    Public tseg2 As Integer = 3
    Public sample As String = ""
    Public sjw As Integer = 1
    Public BaudrateIdx As Integer = 6
    Public SamplingPointIdx As Integer = 2
    Public SJWIdx As Integer = 0
    Public noOfSample As Integer = 3
    Public hardwareChannel As Integer = 0
    ''' <summary>
    ''' Defaults to False until set.
    ''' </summary>
    Public deviceOnOff As Boolean
    ''' <summary>
    ''' InitializeComponent neither creates this ListView nor adds it to Controls, so it stays
    ''' Nothing and off the form until code assigns and adds it.
    ''' </summary>
    Public WithEvents listview As ListView
    Public demo_count As Integer
    ''' <summary>
    ''' The ArrayList is untyped, so items come back as Object and need a cast when read.
    ''' </summary>
    Public Rolling_Counter As New ArrayList

    ''' <summary>
    ''' InitializeComponent creates every designer control, so those fields stay Nothing until it
    ''' has run and no control may be used before this call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit Dispose; components is Nothing if
        ' InitializeComponent never ran.
        If disposing AndAlso components IsNot Nothing Then
            ' MainMenu1, ToolTip1 and both timers were created with this container, so disposing
            ' it stops the timers and releases the menu.
            components.Dispose()
        End If
        ' The base call must run on every path, including finalization, so the form's own
        ' resources are released.
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CAN3_Simulator))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.LoadDataFileToolStripMenuItem = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MI_Exit = New System.Windows.Forms.MenuItem
        Me.HardwareSettingToolStripMenuItem = New System.Windows.Forms.MenuItem
        Me.MI_Data_Replay = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.TC_CAN_Message = New System.Windows.Forms.TabControl
        Me.BTN_ONLINE = New System.Windows.Forms.Button
        Me.Check_List_Box = New System.Windows.Forms.CheckedListBox
        Me.StatusStrip1 = New System.Windows.Forms.StatusBar
        Me.TSSL_Hardware_Type = New System.Windows.Forms.StatusBarPanel
        Me.TSSL_Baudrate = New System.Windows.Forms.StatusBarPanel
        Me.TSSL_Sample = New System.Windows.Forms.StatusBarPanel
        Me.TSSL_SJW = New System.Windows.Forms.StatusBarPanel
        Me.TSSL_Status = New System.Windows.Forms.StatusBarPanel
        Me.cb_EnableAll = New System.Windows.Forms.CheckBox
        Me.Update_Data_Timer = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.DEMO_TIMER = New System.Windows.Forms.Timer(Me.components)
        Me.Panel_Control_Object = New System.Windows.Forms.Panel
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        CType(Me.TSSL_Hardware_Type, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TSSL_Baudrate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TSSL_Sample, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TSSL_SJW, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TSSL_Status, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.HardwareSettingToolStripMenuItem, Me.MI_Data_Replay, Me.MenuItem2})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.LoadDataFileToolStripMenuItem, Me.MenuItem3, Me.MI_Exit})
        Me.MenuItem1.Text = "File"
        '
        'LoadDataFileToolStripMenuItem
        '
        Me.LoadDataFileToolStripMenuItem.Index = 0
        Me.LoadDataFileToolStripMenuItem.Text = "Load Parameter File(INI)"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 1
        Me.MenuItem3.Text = "-"
        '
        'MI_Exit
        '
        Me.MI_Exit.Index = 2
        Me.MI_Exit.Text = "Exit"
        '
        'HardwareSettingToolStripMenuItem
        '
        Me.HardwareSettingToolStripMenuItem.Index = 1
        Me.HardwareSettingToolStripMenuItem.Text = "Device Config"
        '
        'MI_Data_Replay
        '
        Me.MI_Data_Replay.Index = 2
        Me.MI_Data_Replay.Text = "Data Replay"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 3
        Me.MenuItem2.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem4, Me.MenuItem6, Me.MenuItem5})
        Me.MenuItem2.Text = "Help"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 0
        Me.MenuItem4.Text = "EULA"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 1
        Me.MenuItem6.Text = "-"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 2
        Me.MenuItem5.Text = "About CAN3 Simulator"
        '
        'TC_CAN_Message
        '
        Me.TC_CAN_Message.Font = New System.Drawing.Font("Comic Sans MS", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TC_CAN_Message.Location = New System.Drawing.Point(146, 0)
        Me.TC_CAN_Message.Multiline = True
        Me.TC_CAN_Message.Name = "TC_CAN_Message"
        Me.TC_CAN_Message.SelectedIndex = 0
        Me.TC_CAN_Message.Size = New System.Drawing.Size(762, 351)
        Me.TC_CAN_Message.TabIndex = 5
        '
        'BTN_ONLINE
        '
        Me.BTN_ONLINE.BackColor = System.Drawing.SystemColors.Control
        Me.BTN_ONLINE.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BTN_ONLINE.ForeColor = System.Drawing.Color.Green
        Me.BTN_ONLINE.Location = New System.Drawing.Point(3, 4)
        Me.BTN_ONLINE.Name = "BTN_ONLINE"
        Me.BTN_ONLINE.Size = New System.Drawing.Size(141, 20)
        Me.BTN_ONLINE.TabIndex = 1
        Me.BTN_ONLINE.Text = "Online"
        Me.BTN_ONLINE.UseVisualStyleBackColor = False
        '
        'Check_List_Box
        '
        Me.Check_List_Box.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Check_List_Box.CheckOnClick = True
        Me.Check_List_Box.Font = New System.Drawing.Font("Comic Sans MS", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Check_List_Box.ForeColor = System.Drawing.Color.Black
        Me.Check_List_Box.Location = New System.Drawing.Point(3, 26)
        Me.Check_List_Box.Name = "Check_List_Box"
        Me.Check_List_Box.Size = New System.Drawing.Size(141, 484)
        Me.Check_List_Box.TabIndex = 2
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 533)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.TSSL_Hardware_Type, Me.TSSL_Baudrate, Me.TSSL_Sample, Me.TSSL_SJW, Me.TSSL_Status})
        Me.StatusStrip1.ShowPanels = True
        Me.StatusStrip1.Size = New System.Drawing.Size(908, 22)
        Me.StatusStrip1.TabIndex = 29
        Me.StatusStrip1.Text = "StatusBar1"
        '
        'TSSL_Hardware_Type
        '
        Me.TSSL_Hardware_Type.Name = "TSSL_Hardware_Type"
        Me.TSSL_Hardware_Type.Width = 350
        '
        'TSSL_Baudrate
        '
        Me.TSSL_Baudrate.Name = "TSSL_Baudrate"
        '
        'TSSL_Sample
        '
        Me.TSSL_Sample.Name = "TSSL_Sample"
        Me.TSSL_Sample.Width = 80
        '
        'TSSL_SJW
        '
        Me.TSSL_SJW.Name = "TSSL_SJW"
        Me.TSSL_SJW.Width = 70
        '
        'TSSL_Status
        '
        Me.TSSL_Status.Name = "TSSL_Status"
        Me.TSSL_Status.Width = 150
        '
        'cb_EnableAll
        '
        Me.cb_EnableAll.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cb_EnableAll.Location = New System.Drawing.Point(3, 511)
        Me.cb_EnableAll.Name = "cb_EnableAll"
        Me.cb_EnableAll.Size = New System.Drawing.Size(92, 16)
        Me.cb_EnableAll.TabIndex = 30
        Me.cb_EnableAll.Text = "Enable All"
        '
        'Update_Data_Timer
        '
        Me.Update_Data_Timer.Interval = 1000
        '
        'DEMO_TIMER
        '
        Me.DEMO_TIMER.Interval = 1000
        '
        'Panel_Control_Object
        '
        Me.Panel_Control_Object.BackColor = System.Drawing.Color.LightGray
        Me.Panel_Control_Object.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel_Control_Object.Location = New System.Drawing.Point(146, 353)
        Me.Panel_Control_Object.Name = "Panel_Control_Object"
        Me.Panel_Control_Object.Size = New System.Drawing.Size(762, 179)
        Me.Panel_Control_Object.TabIndex = 0
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        Me.OpenFileDialog1.Title = "CAN3 Simulator"
        '
        'CAN3_Simulator
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 13)
        Me.BackColor = System.Drawing.Color.DarkGray
        Me.ClientSize = New System.Drawing.Size(908, 555)
        Me.Controls.Add(Me.cb_EnableAll)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.Check_List_Box)
        Me.Controls.Add(Me.BTN_ONLINE)
        Me.Controls.Add(Me.TC_CAN_Message)
        Me.Controls.Add(Me.Panel_Control_Object)
        Me.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Name = "CAN3_Simulator"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CAN3 Simulator"
        CType(Me.TSSL_Hardware_Type, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TSSL_Baudrate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TSSL_Sample, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TSSL_SJW, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TSSL_Status, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' These fields are filled by InitializeComponent. WithEvents lets handlers bind through
    ''' Handles clauses, and assigning a new object to a field moves those bindings to it.
    ''' </summary>
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Public WithEvents BTN_ONLINE As System.Windows.Forms.Button
    Friend WithEvents TC_CAN_Message As System.Windows.Forms.TabControl
    Friend WithEvents Check_List_Box As System.Windows.Forms.CheckedListBox
    Friend WithEvents LoadDataFileToolStripMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents HardwareSettingToolStripMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Public WithEvents StatusStrip1 As System.Windows.Forms.StatusBar
    ''' <summary>
    ''' Panels appear in the order added to StatusStrip1: hardware type, baudrate, sample, SJW,
    ''' status; TSSL_Baudrate keeps the default width.
    ''' </summary>
    Public WithEvents TSSL_Hardware_Type As System.Windows.Forms.StatusBarPanel
    Public WithEvents TSSL_Baudrate As System.Windows.Forms.StatusBarPanel
    Public WithEvents TSSL_Status As System.Windows.Forms.StatusBarPanel
    Friend WithEvents cb_EnableAll As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Both timers get a 1000 ms interval but are left disabled, so neither ticks until enabled.
    ''' </summary>
    Friend WithEvents Update_Data_Timer As System.Windows.Forms.Timer
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents DEMO_TIMER As System.Windows.Forms.Timer
    Friend WithEvents MI_Exit As System.Windows.Forms.MenuItem
    Friend WithEvents Panel_Control_Object As System.Windows.Forms.Panel
    Public WithEvents TSSL_Sample As System.Windows.Forms.StatusBarPanel
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Data_Replay As System.Windows.Forms.MenuItem
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Public WithEvents TSSL_SJW As System.Windows.Forms.StatusBarPanel

End Class
