' Prepares the CAN3 simulator window when the form loads. It stops and closes the form if
' MathsFormula.dll is absent from the current directory. It then builds paths under the work
' folder and creates missing folders. It restores the last-used INI and replay directories,
' copying older files from C:\WT when the work-folder copies are absent. It reads saved bit-timing
' indices, reports the detected hardware, and chooses between enabling the online button and
' starting the demo timer. Last it shows the form and opens the device configuration dialog
' modally.
Imports canlibCLSNET
Imports canlibCLSNET.Canlib
Imports OBSARIO_Configuration
Imports System.Threading
Imports System.IO

Partial Public Class CAN3_Simulator

    Public WithEvents scrollbar As System.Windows.Forms.HScrollBar
    Public WithEvents numbox As System.Windows.Forms.NumericUpDown
    Public WithEvents listbox As System.Windows.Forms.ComboBox
    Public WithEvents checklist As System.Windows.Forms.CheckedListBox
    Public WithEvents timer1 As System.Windows.Forms.Timer

    ''' <summary>
    ''' Empties the message checklist, the message tabs and the control-object panel so they hold no
    ''' items, pages or controls afterwards.
    ''' </summary>
    Private Sub Initialize_GUI()
        Check_List_Box.Items.Clear()
        TC_CAN_Message.TabPages.Clear()
        Panel_Control_Object.Controls.Clear()
    End Sub

    Private Sub WT_CAN_Message_Simulation_Load(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles MyBase.Load

        ' RootDir keeps the directory current at load time, before any later step can change it.
        RootDir = CurDir()
        Dim idx As Integer
        Dim newIniCANDatFile, txt, fname, value As String

        fname = CurDir() & IO.Path.DirectorySeparatorChar & "MathsFormula.dll"
        If (File.Exists(fname) = False) Then
            txt = "File <MathsFormula.dll>  is missing from the root directory." & vbNewLine & vbNewLine
            txt = txt & "Please re-install this program. If problem persist, please conntact administration."
            MsgBox(txt, MsgBoxStyle.Critical, "Warning")
            ' Exit Sub after Close keeps the rest of the load from running on a form that is
            ' closing.
            Me.Close()
            Exit Sub
        End If

        ' This call must come first, because every path built below starts from CAN3WorkFolder.
        CAN3Sim_GetWTWorkFolder()

        Try
            Dim reader As StreamReader
            Dim myarr() As String

            fileDeviceDataDir = CAN3WorkFolder & "\Kvaser Device Data\Access Key"
            CAN3DatFileName = CAN3WorkFolder & "\CAN3\CAN3 Sim-Mon Device Setting.dat"

            ' Dir with vbDirectory returns an empty string when the folder is absent, so MkDir
            ' runs only for a missing folder.
            If (Dir(fileDeviceDataDir, vbDirectory) = "") Then
                MkDir(fileDeviceDataDir)
            End If

            newIniCANDatFile = CAN3WorkFolder & "\CAN3"
            If (Dir(newIniCANDatFile, vbDirectory) = "") Then
                MkDir(newIniCANDatFile)
            End If

            CAN3SimIniFileName = CAN3WorkFolder & "\CAN3\LastSimIniFolder.txt"
            newIniCANDatFile = "C:\WT\LastSimIniFolder.txt"
            ' The older file is copied only when the work-folder file is missing, so an existing
            ' work-folder copy is never overwritten.
            If ((File.Exists(CAN3SimIniFileName) = False) AndAlso (File.Exists(newIniCANDatFile) = True)) Then
                File.Copy(newIniCANDatFile, CAN3SimIniFileName)
            End If

            If (File.Exists(CAN3SimIniFileName) = True) Then
                reader = New StreamReader(CAN3SimIniFileName)
                ' Only the first line is used as the directory; the C:\ default applies only when
                ' the file does not exist.
                SimIniDirectory = reader.ReadLine
                reader.Close()
            Else
                SimIniDirectory = "C:\"
            End If

            CAN3SimReplayFileName = CAN3WorkFolder & "\CAN3\LastSimReplayFolder.txt"
            newIniCANDatFile = "C:\WT\LastSimReplayFolder.txt"
            If ((File.Exists(CAN3SimReplayFileName) = False) AndAlso (File.Exists(newIniCANDatFile) = True)) Then
                File.Copy(newIniCANDatFile, CAN3SimReplayFileName)
            End If

            If (File.Exists(CAN3SimReplayFileName) = True) Then
                reader = New StreamReader(CAN3SimReplayFileName)
                SimReplayDirectory = reader.ReadLine
                reader.Close()
            Else
                SimReplayDirectory = "C:\"
            End If

            If (File.Exists(CAN3DatFileName) = True) Then
                reader = New StreamReader(CAN3DatFileName)
                ' Each line is read as "key: value". Keys that match no case are ignored, and Val
                ' turns a non-numeric value into 0.
                While reader.EndOfStream = False
                    newIniCANDatFile = reader.ReadLine

                    idx = InStr(1, newIniCANDatFile, ":")
                    txt = Trim(Strings.Left(newIniCANDatFile, idx))
                    ' InStr is 1-based, so idx + 2 is the 1-based position after the colon and one
                    ' separator character. For "DeviceBaudrateIdx: 3", idx is 18, the key is
                    ' "DeviceBaudrateIdx:" and the value is "3". A line without a colon gives an
                    ' empty key and matches no case; a blank line or one ending in its colon gives
                    ' an empty value.
                    value = Trim(Mid(newIniCANDatFile, idx + 2))

                    Select Case txt
                        Case "DeviceBaudrateIdx:"
                            BaudrateIdx = CInt(Val(value))

                        Case "DeviceSamplingPointIdx:"
                            SamplingPointIdx = CInt(Val(value))

                        Case "DeviceSJWIdx:"
                            SJWIdx = CInt(Val(value))

                    End Select
                End While
                reader.Close()
            End If

            myarr = Kvaser_Functions.Hardware_Type()
            ' An empty array means no hardware was found, so the online button and demo timer are
            ' left untouched.
            If (myarr.Length = 0) Then
                TSSL_Hardware_Type.Text = "Hardware Not Detected"
            Else
                Dim hardware() As String = Kvaser_Functions.Hardware_Type()
                ' hardwareChannel is zero-based, so adding 1 gives the channel number shown, while
                ' the same index selects the name.
                TSSL_Hardware_Type.Text = "H/W: " & (hardwareChannel + 1).ToString & " - " & hardware(hardwareChannel)

                If (Module_DeviceKey.Check_Device()) Then
                    BTN_ONLINE.Enabled = True

                    DEMO_TIMER.Enabled = False
                    demo_count = 0
                Else
                    ' 300 is set only when the count is zero, so a count already running is kept.
                    If (demo_count.Equals(0)) Then
                        demo_count = 300
                    End If

                    DEMO_TIMER.Enabled = True
                End If
            End If

            TSSL_Baudrate.Text = "Baudrate: " & Kvaser_Functions.Baudrate_Type(baudrate)
            TSSL_Sample.Text = "S/P: 62.5%"
            TSSL_SJW.Text = "SJW: 1"
            TSSL_Status.Text = "Status : OFF-LINE"
            deviceOnOff = False

            ToolTip1.SetToolTip(Check_List_Box, "CHECKED CAN Message to transmit")

            DeviceConfig = New DeviceConfig(Me)
            Me.Text = "CAN3 Simulator - Parameter File(INI) Not Loaded"

            ' Show comes before ShowDialog so the main window is visible behind the configuration
            ' dialog, which blocks until it is closed.
            Me.Show()
            DeviceConfig.ShowDialog()
        Catch ex As Exception
            Application.DoEvents()
        End Try

    End Sub

End Class
