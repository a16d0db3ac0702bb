' Lets the user pick a CAN hardware channel, bit rate, sampling point and SJW, writing each choice
' straight into fields and status-bar labels of the owning form passed to the constructor. The
' load handler runs the hardware scan, which fills the channel list. Depending on
' Module_DeviceKey.Check_Device, the scan either unlocks the timing settings or locks them to
' fixed defaults and starts the owner's DEMO_TIMER. Each selection handler reveals the Save
' button, which asks the owner to persist the settings. The handlers all dereference Form1, so
' they expect the constructor that takes the owner.
Imports canlibCLSNET

Public Class DeviceConfig
    ''' <summary>
    ''' Held as Object, so every member used on it, such as BaudrateIdx or DEMO_TIMER, is late-bound
    ''' and resolved only at runtime.
    ''' </summary>
    Private Form1 As Object

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal sender As Object)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Form1 = sender
        ' Each assignment fires the matching SelectedIndexChanged handler, which writes the value
        ' back into Form1, sets its status text and shows Save. Form1 must be assigned first, and
        ' Save is hidden afterwards so restoring stored indices leaves it hidden.
        CB_Baudrate.SelectedIndex = Form1.BaudrateIdx
        ' Processes pending window messages between the assignments.
        Application.DoEvents()
        CB_SamplingPoint.SelectedIndex = Form1.SamplingPointIdx
        Application.DoEvents()
        CB_SJW.SelectedIndex = Form1.SJWIdx
        Application.DoEvents()
        btn_Save.Visible = False
    End Sub

    Private Sub DeviceConfig_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The scan can reassign the timing combos, whose handlers show Save again, so it is hidden
        ' once more afterwards.
        btn_hardwareScan_Click(sender, e)
        btn_Save.Visible = False
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        DialogResult = DialogResult.OK
        Close()
    End Sub


    Private Sub btn_hardwareScan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_hardwareScan.Click

        CB_Hardware.Text = ""
        CB_Hardware.Items.Clear()

        ' Items keep the order returned by Hardware_Type, so an item's index is used directly as
        ' the hardware channel number.
        CB_Hardware.Items.AddRange(Kvaser_Functions.Hardware_Type())

        ' Prefixes a 1-based number; the second device "X" becomes "2 - X" while its channel index
        ' stays 1.
        For i As Integer = 1 To CB_Hardware.Items.Count
            CB_Hardware.Items(i - 1) = i.ToString() + " - " + CB_Hardware.Items(i - 1).ToString()
        Next

        If CB_Hardware.Items.Count <> 0 Then

            ' A stored channel that no longer exists, e.g. 3 with only two devices, falls back to
            ' channel 0. Setting SelectedIndex after Clear changes it from -1, so
            ' CB_Hardware_SelectedIndexChanged also runs and repeats the device check below.
            If Form1.hardwareChannel >= CB_Hardware.Items.Count Then
                CB_Hardware.SelectedIndex = 0
                Form1.hardwareChannel = 0
            Else
                CB_Hardware.SelectedIndex = Form1.hardwareChannel
            End If


            ' On success the demo timer is stopped, its counter cleared and the timing combos
            ' unlocked; the window title then reflects whether a parameter file is loaded.
            If Module_DeviceKey.Check_Device() = True Then
                Form1.BTN_ONLINE.Enabled = True
                Form1.DEMO_TIMER.Enabled = False
                Form1.demo_count = 0


                CB_Baudrate.Enabled = True
                CB_SamplingPoint.Enabled = True
                CB_SJW.Enabled = True

                If Form1.data_module Is Nothing Then
                    Form1.Text = "CAN3 Simulator - Parameter File(INI) Not Loaded"
                Else
                    ' An empty project title gives the generic "is ready" caption instead of a
                    ' bare prefix.
                    If Not Form1.data_module.Project_Title.Equals("") Then
                        Form1.Text = "CAN3 Simulator - " + Form1.data_module.Project_Title
                    Else
                        Form1.Text = "CAN3 Simulator - Parameter File(INI) is ready"
                    End If
                End If

            Else
                ' Only a zero count is seeded with 300, so a repeated scan keeps any nonzero value
                ' already there.
                If Form1.demo_count.Equals(0) = True Then
                    Form1.demo_count = 300
                End If

                ' Forces the defaults 500K (index 6), 62.5% sampling point (index 2) and SJW 1
                ' (index 0); each assignment fires its handler, which updates Form1.
                CB_Baudrate.SelectedIndex = 6
                CB_Baudrate.Enabled = False
                CB_SamplingPoint.SelectedIndex = 2
                CB_SamplingPoint.Enabled = False
                CB_SJW.SelectedIndex = 0
                CB_SJW.Enabled = False

                Form1.DEMO_TIMER.Enabled = True

            End If
        Else

            ' With no hardware only the status label changes; the combos, online button and demo
            ' timer keep their previous state.
            Form1.TSSL_Hardware_Type.Text = "Hardware Not Detected"
        End If

    End Sub

    Private Sub CB_Baudrate_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CB_Baudrate.SelectedIndexChanged

        ' Any index outside 0-7, including -1 when nothing is selected, falls back to 500K.
        Select Case (CB_Baudrate.SelectedIndex)
            Case 0
                Form1.baudrate = Canlib.canBITRATE_50K
                Form1.TSSL_Baudrate.Text = "Baudrate: 50K"
            Case 1
                Form1.baudrate = Canlib.canBITRATE_62K
                Form1.TSSL_Baudrate.Text = "Baudrate: 62K"
            Case 2
                Form1.baudrate = Canlib.canBITRATE_83K
                Form1.TSSL_Baudrate.Text = "Baudrate: 83K"
            Case 3
                Form1.baudrate = Canlib.canBITRATE_100K
                Form1.TSSL_Baudrate.Text = "Baudrate: 100K"
            Case 4
                Form1.baudrate = Canlib.canBITRATE_125K
                Form1.TSSL_Baudrate.Text = "Baudrate: 125K"
            Case 5
                Form1.baudrate = Canlib.canBITRATE_250K
                Form1.TSSL_Baudrate.Text = "Baudrate: 250K"
            Case 6
                Form1.baudrate = Canlib.canBITRATE_500K
                Form1.TSSL_Baudrate.Text = "Baudrate: 500K"
            Case 7
                Form1.baudrate = Canlib.canBITRATE_1M
                Form1.TSSL_Baudrate.Text = "Baudrate: 1M"
            Case Else
                Form1.baudrate = Canlib.canBITRATE_500K
                Form1.TSSL_Baudrate.Text = "Baudrate: 500K"

        End Select

        ' Stores the raw index, which the owner-taking constructor restores the next time the
        ' dialog opens.
        Form1.BaudrateIdx = CB_Baudrate.SelectedIndex 'update in PARAMETER INI FILE

        btn_Save.Enabled = True
        btn_Save.Visible = True
    End Sub

    Private Sub CB_Hardware_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CB_Hardware.SelectedIndexChanged
        ' The selected index is the channel number because items follow the Hardware_Type order.
        Form1.hardwareChannel = CB_Hardware.SelectedIndex
        Form1.TSSL_Hardware_Type.Text = "H/W: " + CB_Hardware.SelectedItem.ToString()

        'update in PARAMETER INI FILE
        'update hardware code for demo timer is disabled
        If Module_DeviceKey.Check_Device() = True Then
            Form1.BTN_ONLINE.Enabled = True
            Form1.DEMO_TIMER.Enabled = False
            Form1.demo_count = 0


            CB_Baudrate.Enabled = True
            CB_SamplingPoint.Enabled = True
            CB_SJW.Enabled = True

            If Form1.data_module Is Nothing Then
                Form1.Text = "CAN3 Simulator - Parameter File(INI) Not Loaded"
            Else
                If Not Form1.data_module.Project_Title.Equals("") Then
                    Form1.Text = "CAN3 Simulator - " + Form1.data_module.Project_Title
                Else
                    Form1.Text = "CAN3 Simulator - Parameter File(INI) is ready"
                End If
            End If

        Else
            If Form1.demo_count.Equals(0) = True Then
                Form1.demo_count = 300
            End If

            CB_Baudrate.SelectedIndex = 6
            CB_Baudrate.Enabled = False
            CB_SamplingPoint.SelectedIndex = 2
            CB_SamplingPoint.Enabled = False
            CB_SJW.SelectedIndex = 0
            CB_SJW.Enabled = False


            Form1.DEMO_TIMER.Enabled = True

        End If
    End Sub


    Private Sub CB_SamplingPoint_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CB_SamplingPoint.SelectedIndexChanged


        ' Each pair gives sample point = (1 + tseg1) / (1 + tseg1 + tseg2); e.g. case 1 is 9/16 =
        ' 56.25%, shown as "56.3%". An index outside 0-6 matches no case, leaving the previous
        ' tseg values while SamplingPointIdx still takes the index.
        Select Case CB_SamplingPoint.SelectedIndex

            Case 0
                Form1.tseg1 = 3
                Form1.tseg2 = 4
                Form1.TSSL_Sample.Text = "S/P: 50%"
                Form1.sample = "50%"
                'update in PARAMETER INI FILE
            Case 1
                Form1.tseg1 = 8
                Form1.tseg2 = 7
                Form1.TSSL_Sample.Text = "S/P: 56.3%"
                Form1.sample = "56.3%"
                'update in PARAMETER INI FILE
            Case 2
                Form1.tseg1 = 4
                Form1.tseg2 = 3
                Form1.TSSL_Sample.Text = "S/P: 62.5%"
                Form1.sample = "62.5%"
                'update in PARAMETER INI FILE
            Case 3
                Form1.tseg1 = 10
                Form1.tseg2 = 5
                Form1.TSSL_Sample.Text = "S/P: 68.8%"
                Form1.sample = "68.8%"
                'update in PARAMETER INI FILE
            Case 4
                Form1.tseg1 = 5
                Form1.tseg2 = 2
                Form1.TSSL_Sample.Text = "S/P: 75%"
                Form1.sample = "75%"
                'update in PARAMETER INI FILE
            Case 5
                Form1.tseg1 = 12
                Form1.tseg2 = 3
                Form1.TSSL_Sample.Text = "S/P: 81.3%"
                Form1.sample = "81.3%"
                'update in PARAMETER INI FILE
            Case 6
                Form1.tseg1 = 13
                Form1.tseg2 = 2
                Form1.TSSL_Sample.Text = "S/P: 87.5%"
                Form1.sample = "87.5%"
                'update in PARAMETER INI FILE
        End Select
        Form1.SamplingPointIdx = CB_SamplingPoint.SelectedIndex ''sample index in ini filer

        btn_Save.Enabled = True
        btn_Save.Visible = True
    End Sub

    Private Sub CB_SJW_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CB_SJW.SelectedIndexChanged

        ' SJW is the index plus one; an index outside 0-3 leaves sjw unchanged but is still stored
        ' in SJWIdx.
        Select Case (CB_SJW.SelectedIndex)
            Case 0
                Form1.sjw = 1
                Form1.TSSL_SJW.Text = "SJW: 1"
            Case 1
                Form1.sjw = 2
                Form1.TSSL_SJW.Text = "SJW: 2"
            Case 2
                Form1.sjw = 3
                Form1.TSSL_SJW.Text = "SJW: 3"
            Case 3
                Form1.sjw = 4
                Form1.TSSL_SJW.Text = "SJW: 4"
        End Select
        Form1.SJWIdx = CB_SJW.SelectedIndex 'sjw index form ini file

        btn_Save.Enabled = True
        btn_Save.Visible = True
    End Sub


    Private Sub btn_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Save.Click
        ' Persistence is done entirely by the owner form using the values the handlers have
        ' already written into it.
        Form1.CAN3Sim_SaveDeviceSetting()
    End Sub


End Class
