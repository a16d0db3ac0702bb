' Runs the transmit side of the simulator form. It toggles bits of the selected signal, brings the
' Kvaser channel online or offline, enables or disables messages for transmission and counts down
' a demo session that closes the form. The handlers for tx_module's events rewrite a message's
' CAN_DATA in data_module's CAN_Database and pass the bytes back through Update_TX_Buffer. Item
' positions in Check_List_Box are used directly as CAN_Database indices. An alive counter advances
' only while its Counter_Update flag is False, and Alive_Counter_Reset clears that flag again.
Option Explicit On
Imports canlibCLSNET
Imports System.IO.Ports
Imports System.IO
Imports System.Runtime.InteropServices.marshal
Imports System.Threading

Partial Public Class CAN3_Simulator

    ''' <summary>
    ''' Flips one bit of the signal selected in the current message's signal table. The sender's
    ''' SelectedIndex is the bit position. The new value is shown in the table and the label,
    ''' written into the message bytes and queued for sending.
    ''' </summary>
    Private Sub checklist_handle(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim index As Integer
        Dim signalIndex As Integer
        Dim Raw_Value As Int64
        Dim Raw_Data() As Byte
        Dim NewValue As Int64
        Dim Check_Signal_Value As Boolean

        ' Takes the first selected row of the signal table, so a row must be selected or Item(0)
        ' throws.
        signalIndex = Me.data_module.CAN_Database.Item(Me.TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.SelectedIndices.Item(0)

        index = sender.SelectedIndex

        'Calculation here
        Raw_Value = Me.data_module.Get_Raw_Data_Value(Me.data_module.CAN_Database.Item(Me.TC_CAN_Message.SelectedIndex).CAN_SIGNALS(signalIndex).CAN_SIGNAL_LSB, Me.data_module.CAN_Database.Item(Me.TC_CAN_Message.SelectedIndex).CAN_SIGNALS(signalIndex).CAN_SIGNAL_BITS, Me.data_module.CAN_Database.Item(Me.TC_CAN_Message.SelectedIndex).CAN_DATA)
        ' XOR with a power of two flips only that bit. For example, raw value 5 with SelectedIndex
        ' 1 gives 5 Xor 2 = 7, and clicking the same bit again gives 7 Xor 2 = 5.
        NewValue = Raw_Value Xor (2 ^ sender.SelectedIndex)
        ' Column 4 shows the value in decimal and hex, so 7 appears as "7 / 7h".
        Me.data_module.CAN_Database.Item(Me.TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(signalIndex).SubItems(4).Text = NewValue.ToString & " / " & Hex(NewValue) & "h"

        'Default Value
        Check_Signal_Value = Me.data_module.CAN_Database.Item(Me.TC_CAN_Message.SelectedIndex).CAN_SIGNALS(signalIndex).CAN_SIGNAL_Check_Default_Value(NewValue)
        ' Column 5 gets the default description only when CAN_SIGNAL_Check_Default_Value accepts
        ' the new value; any other value clears it.
        If (Check_Signal_Value) Then
            Me.data_module.CAN_Database.Item(Me.TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(signalIndex).SubItems(5).Text = Me.data_module.CAN_Database.Item(Me.TC_CAN_Message.SelectedIndex).CAN_SIGNALS(signalIndex).CAN_FORMULA_DEFAULT_DESCRIPTION
        Else
            Me.data_module.CAN_Database.Item(Me.TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(signalIndex).SubItems(5).Text = ""
        End If

        ' Raw_Data refers to the same byte array as the message's CAN_DATA, so bytes written into
        ' it by Set_Raw_Data_value are the ones Update_TX_Buffer receives below.
        Raw_Data = Me.data_module.CAN_Database.Item(Me.TC_CAN_Message.SelectedIndex).CAN_DATA
        Me.data_module.Set_Raw_Data_value(NewValue, Me.data_module.CAN_Database.Item(Me.TC_CAN_Message.SelectedIndex).CAN_SIGNALS(signalIndex).CAN_SIGNAL_LSB, Me.data_module.CAN_Database.Item(Me.TC_CAN_Message.SelectedIndex).CAN_SIGNALS(signalIndex).CAN_SIGNAL_BITS, Raw_Data, Me.data_module.CAN_Database.Item(Me.TC_CAN_Message.SelectedIndex).CAN_DLC)

        Me.data_module.CAN_Database.Item(Me.TC_CAN_Message.SelectedIndex).CAN_SIGNALS(signalIndex).CAN_SIGNAL_OBJECT(5).Text = "Tx Data: " & NewValue.ToString & " (" & Hex(NewValue) & "h)"


        'Send CAN Message
        'If CAN Type = Standard CAN Message Then

        If (Me.data_module.CAN_Database.Item(Me.TC_CAN_Message.SelectedIndex).CAN_TYPE) Then
            ' Hands the message ID and its current bytes to tx_module, which sends them from its
            ' transmit buffer.
            Me.tx_module.Update_TX_Buffer(Me.data_module.CAN_Database.Item(Me.TC_CAN_Message.SelectedIndex).CAN_ID, Me.data_module.CAN_Database.Item(Me.TC_CAN_Message.SelectedIndex).CAN_DATA)
        Else
            Me.tx_module.Update_TX_Buffer(Me.data_module.CAN_Database.Item(Me.TC_CAN_Message.SelectedIndex).CAN_ID, Me.data_module.CAN_Database.Item(Me.TC_CAN_Message.SelectedIndex).CAN_DATA)
        End If

    End Sub
    ''' <summary>
    ''' Checks the device key first. Only then does it switch the connection, using the button
    ''' caption as the on/off state.
    ''' </summary>
    Private Sub BTN_ONLINE_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_ONLINE.Click

        'Check Device Key
        If (Check_Device) Then

            Me.BTN_ONLINE.Enabled = True
            Me.DEMO_TIMER.Enabled = False
            Me.demo_count = 0
            If (Me.data_module Is Nothing) Then
                Me.Text = "CAN3 Simulator - Parameter File(INI) Not Loaded"
            Else
                If (Not Me.data_module.Project_Title.Equals("")) Then
                    Me.Text = "CAN3 Simulator - " + Me.data_module.Project_Title

                Else
                    Me.Text = "CAN3 Simulator - Parameter File(INI) is ready"
                End If
            End If

        Else
            ' The demo countdown is set to 300 only when it is at zero, so clicking again during a
            ' demo does not restart it.
            If (Me.demo_count.Equals(0)) Then
                Me.demo_count = 300
            End If
            Me.DEMO_TIMER.Enabled = True
        End If

        ' Without a loaded parameter file there is no message database or transmit module, so
        ' going online is refused.
        If (Me.data_module Is Nothing Or Me.tx_module Is Nothing) Then
            MessageBox.Show("Parameter File(INI) is not ready!", "INI file required!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim index As Integer


        ' A caption of "Online" means the channel is currently offline and this click should
        ' connect.
        If (Me.BTN_ONLINE.Text.Equals("Online")) Then
            ' Disabling the button and pumping messages lets the form repaint and blocks a second
            ' click while activation may take time.
            Me.BTN_ONLINE.Enabled = False
            Application.DoEvents()

            ' Opens the hardware channel with the stored bit-timing settings. The receive queue is
            ' flushed on success so that frames left from before are discarded.
            If (Kvaser_Functions.ActivateCAN(Me.hardwareChannel, Me.baudrate, Me.tseg1, Me.tseg2, Me.sjw, Me.noOfSample)) Then
                Kvaser_Functions.Flush_Receive_Queue()
                Me.BTN_ONLINE.Text = "Offline"
                Me.HardwareSettingToolStripMenuItem.Enabled = False
                Me.BTN_ONLINE.ForeColor = Color.Red


                ' Data replay and hardware settings are locked while online because both depend on
                ' the channel being free.
                Me.MI_Data_Replay.Enabled = False
                Me.TSSL_Status.Text = "Connection status : ON-LINE"
                deviceOnOff = True
                Me.tx_module.Start_TX_Routine()

                'Reset Rolling Counter
                For index = 0 To Me.Rolling_Counter.Count - 1
                    Me.Rolling_Counter(index).Enabled = True

                Next
                Me.Rolling_Counter.Clear()


            Else
                ' Activation failed, so the form is kept in the offline state and any transmit
                ' routine is stopped.
                Me.HardwareSettingToolStripMenuItem.Enabled = True
                Me.TSSL_Status.Text = "Connection status : OFF-LINE"
                Me.MI_Data_Replay.Enabled = True
                Me.tx_module.Stop_TX_Routine()

                deviceOnOff = False
            End If
            Application.DoEvents()
            Me.BTN_ONLINE.Enabled = True
        Else

            ' Going offline closes the channel, stops the update timer and the transmit routine,
            ' and re-enables hardware settings and replay.
            Kvaser_Functions.DeActivateCAN()
            Me.HardwareSettingToolStripMenuItem.Enabled = True

            Me.BTN_ONLINE.Text = "Online"
            Me.TSSL_Status.Text = "Connection status : OFF-LINE"

            Me.BTN_ONLINE.ForeColor = Color.Green
            Me.Update_Data_Timer.Enabled = False
            Me.tx_module.Stop_TX_Routine()

            deviceOnOff = False

            Me.MI_Data_Replay.Enabled = True


        End If

    End Sub
    ''' <summary>
    ''' Sends the checked state of the selected item to tx_module under the CAN ID at the same index
    ''' in CAN_Database.
    ''' </summary>
    Private Sub Check_List_Box_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Check_List_Box.SelectedIndexChanged
        Dim canID As Integer
        canID = Me.data_module.CAN_Database.Item(sender.SelectedIndex).CAN_ID

        Me.tx_module.Enable_CAN_Message(canID, Me.Check_List_Box.GetItemChecked(Me.Check_List_Box.SelectedIndex))

    End Sub

    ''' <summary>
    ''' Checks or unchecks every item. Only items whose state actually changes are touched, and each
    ''' of them is reported to tx_module with its new state. SetItemChecked does not change the
    ''' selection, so the handler above does not send these changes.
    ''' </summary>
    Private Sub cb_EnableAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_EnableAll.CheckedChanged
        Dim index As Integer
        Dim canID As Integer

        If (Me.cb_EnableAll.Checked) Then
            For index = 0 To Me.Check_List_Box.Items.Count - 1

                If Not (Me.Check_List_Box.GetItemChecked(index)) Then
                    Me.Check_List_Box.SetItemChecked(index, True)
                    canID = Me.data_module.CAN_Database.Item(index).CAN_ID

                    Me.tx_module.Enable_CAN_Message(canID, Me.Check_List_Box.GetItemChecked(index))
                End If
            Next
        Else
            For index = 0 To Me.Check_List_Box.Items.Count - 1
                If (Me.Check_List_Box.GetItemChecked(index)) Then
                    Me.Check_List_Box.SetItemChecked(index, False)
                    canID = Me.data_module.CAN_Database.Item(index).CAN_ID
                    Me.tx_module.Enable_CAN_Message(canID, Me.Check_List_Box.GetItemChecked(index))

                End If
            Next
        End If
    End Sub

    Private Sub Update_Data_Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Update_Data_Timer.Tick
    End Sub

    ''' <summary>
    ''' Each tick removes one unit from demo_count. When it reaches zero, transmission stops, a
    ''' message is shown and the form closes.
    ''' </summary>
    Private Sub DEMO_TIMER_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DEMO_TIMER.Tick
        Me.demo_count = Me.demo_count - 1

        If (Me.demo_count <= 0) Then
            Me.DEMO_TIMER.Enabled = False
            If (Not Me.tx_module Is Nothing) Then
                Me.tx_module.Stop_TX_Routine()
            End If
            MessageBox.Show("Thank you for using CAN3 Simulator", "Demo time's up", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Close()
            Exit Sub
        End If
        ' The count is shown as seconds. For example, 300 ticks down to 299 and the title shows
        ' "00:04:59 Remaining".
        Dim calTime As TimeSpan = New TimeSpan(0, 0, Me.demo_count)
        If (Me.data_module Is Nothing) Then
            Me.Text = "(DEMO)CAN3 Simulator - Parameter File(INI) Not Loaded - " + calTime.ToString() + " Remaining"
        Else
            If (Not Me.data_module.Project_Title.Equals("")) Then
                Me.Text = "(DEMO)CAN3 Simulator - " + Me.data_module.Project_Title + " - " + calTime.ToString() + " Remaining"

            Else
                Me.Text = "(DEMO)CAN3 Simulator - Parameter File(INI) is ready - " + calTime.ToString() + " Remaining"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Stops transmission before disposing the form, but only when the user confirms.
    ''' </summary>
    Private Sub MI_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Exit.Click
        Dim dlgResult As DialogResult

        dlgResult = MessageBox.Show("Do you want to exit the program ?", "CAN3 Simulator", MessageBoxButtons.YesNo)
        If (dlgResult = Windows.Forms.DialogResult.Yes) Then
            If Not (Me.tx_module Is Nothing) Then
                Me.tx_module.Stop_TX_Routine()
            End If
            Me.Dispose()


        End If
    End Sub

    ''' <summary>
    ''' When tx_module reports that a message has finished repeating, its list item is unchecked.
    ''' The index is found by locating the message in CAN_Database.
    ''' </summary>
    Private Sub Repeat_Completed(ByVal id As Integer) Handles tx_module.Repeat_Completed
        Dim CAN_MSG As Data_Module.CAN_MESSAGE
        Dim index As Integer

        CAN_MSG = Me.data_module.Get_CAN_Message(id)
        index = Me.data_module.CAN_Database.IndexOf(CAN_MSG)
        Update_Check_List_Box_Off(id, index)

    End Sub
    ''' <summary>
    ''' The event may arrive on a thread other than the list box's own. In that case the method
    ''' calls itself again through Invoke, and the item is unchecked and disabled only on the
    ''' control's thread.
    ''' </summary>
    Private Sub Update_Check_List_Box_Off(ByVal id As Integer, ByVal index As Integer)
        If Me.Check_List_Box.InvokeRequired Then

            Me.Check_List_Box.Invoke(New ListBoxInvoke(AddressOf Update_Check_List_Box_Off), id, index)
        Else
            Me.Check_List_Box.SetItemChecked(index, False)
            Me.tx_module.Enable_CAN_Message(id, False)
        End If


    End Sub

    ''' <summary>
    ''' Advances every "AC" signal of the message by its step value, wrapping at the signal's bit
    ''' width, then queues the new bytes.
    ''' </summary>
    Private Sub Check_Alive_Counter(ByVal id As Integer) Handles tx_module.Alive_Counter_Check

        Dim CAN_MSG As Data_Module.CAN_MESSAGE
        Dim index As Integer
        Dim CAN_DATA() As Byte

        If data_module Is Nothing Then
            Exit Sub
        End If

        CAN_MSG = Me.data_module.Get_CAN_Message(id)

        ' A result equal to Nothing means no message has this ID, so there is nothing to update.
        If CAN_MSG.Equals(Nothing) Then
            Exit Sub

        End If

        index = Me.data_module.CAN_Database.IndexOf(CAN_MSG)

        Dim CAN_Signal_Tmp As Data_Module.CAN_SIGNAL
        Dim Calc_Int64 As Int64

        ' A CAN_CounterAC of -1 makes the message skip alive counter handling entirely.
        If (CAN_MSG.CAN_CounterAC = -1) Then
            Exit Sub
        End If

        For index1 = 0 To CAN_MSG.CAN_SIGNALS.Count - 1

            If (CAN_MSG.CAN_SIGNALS.Item(index1).CAN_SIGNAL_TYPE.Equals("AC")) Then

                'Is Alive Counter " Signal Type = AC

                CAN_DATA = CAN_MSG.CAN_DATA
                CAN_Signal_Tmp = CAN_MSG.CAN_SIGNALS.Item(index1)

                ' The flag makes a counter advance once per check. It cannot advance again until
                ' Reset_Alive_Counter clears the flag. The flagged signal is stored back into the
                ' database entry so the flag persists.
                If (CAN_Signal_Tmp.Counter_Update = False) Then
                    CAN_Signal_Tmp.Counter_Update = True
                    Me.data_module.CAN_Database.Item(index).CAN_SIGNALS(index1) = CAN_Signal_Tmp

                    Calc_Int64 = data_module.Get_Raw_Data_Value(CAN_Signal_Tmp.CAN_SIGNAL_LSB, CAN_Signal_Tmp.CAN_SIGNAL_BITS, CAN_DATA)

                    ' The step comes from the value of the signal's fifth control.
                    Calc_Int64 = Calc_Int64 + CAN_Signal_Tmp.CAN_SIGNAL_OBJECT(4).Value

                    ' Masking to the bit width wraps the counter. For example, with 4 bits a raw
                    ' value of 15 plus step 1 gives 16 And 15 = 0.
                    Calc_Int64 = Calc_Int64 And CLng((2 ^ CAN_Signal_Tmp.CAN_SIGNAL_BITS) - 1)
                    Me.data_module.Set_Raw_Data_value(Calc_Int64, CAN_Signal_Tmp.CAN_SIGNAL_LSB, CAN_Signal_Tmp.CAN_SIGNAL_BITS, CAN_DATA, CAN_MSG.CAN_DLC)

                    If (CAN_MSG.CAN_TYPE) Then
                        Me.tx_module.Update_TX_Buffer(CAN_MSG.CAN_ID, CAN_DATA)
                    Else
                        Me.tx_module.Update_TX_Buffer(CAN_MSG.CAN_ID, CAN_DATA)
                    End If

                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears Counter_Update on every "AC" signal of the message, so the next Alive_Counter_Check
    ''' advances those counters again.
    ''' </summary>
    Private Sub Reset_Alive_Counter(ByVal id As Integer) Handles tx_module.Alive_Counter_Reset

        Dim CAN_MSG As Data_Module.CAN_MESSAGE
        Dim index As Integer
        If data_module Is Nothing Then
            Exit Sub
        End If
        CAN_MSG = Me.data_module.Get_CAN_Message(id)
        If CAN_MSG.Equals(Nothing) Then
            Exit Sub
        End If

        index = Me.data_module.CAN_Database.IndexOf(CAN_MSG)

        Dim CAN_Signal_Tmp As Data_Module.CAN_SIGNAL

        For index1 = 0 To CAN_MSG.CAN_SIGNALS.Count - 1

            If (CAN_MSG.CAN_SIGNALS.Item(index1).CAN_SIGNAL_TYPE.Equals("AC")) Then

                'If Alive Counter " Signal Type = AC

                CAN_Signal_Tmp = CAN_MSG.CAN_SIGNALS.Item(index1)

                If (CAN_Signal_Tmp.Counter_Update = True) Then

                    CAN_Signal_Tmp.Counter_Update = False

                    Me.data_module.CAN_Database.Item(index).CAN_SIGNALS(index1) = CAN_Signal_Tmp
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Recomputes every "CS" signal of the message from its formula. The names B0 to B7 stand for
    ''' data bytes 0 to 7, and the result is written into the signal's bits and queued.
    ''' </summary>
    Private Sub Check_CS_Counter(ByVal id As Integer) Handles tx_module.CS_Counter_Check
        Dim CAN_MSG As Data_Module.CAN_MESSAGE
        Dim Raw_Value As Int64
        Dim index As Integer
        Dim CAN_DATA() As Byte

        Dim CAN_Signal_Tmp As Data_Module.CAN_SIGNAL

        Dim CS_Formula As String
        Dim Bit_0 As Integer
        Dim Bit_1 As Integer
        Dim Bit_2 As Integer
        Dim Bit_3 As Integer
        Dim Bit_4 As Integer
        Dim Bit_5 As Integer
        Dim Bit_6 As Integer
        Dim Bit_7 As Integer
        Dim MAX_CS_Value As Integer

        If data_module Is Nothing Then
            Exit Sub
        End If

        CAN_MSG = Me.data_module.Get_CAN_Message(id)

        If CAN_MSG.Equals(Nothing) Then
            Exit Sub

        End If

        index = Me.data_module.CAN_Database.IndexOf(CAN_MSG)

        ' A CAN_CounterCS of -1 makes the message skip checksum handling.
        If (CAN_MSG.CAN_CounterCS = -1) Then
            Exit Sub
        End If

        For index1 = 0 To CAN_MSG.CAN_SIGNALS.Count - 1
            If (CAN_MSG.CAN_SIGNALS.Item(index1).CAN_SIGNAL_TYPE.Equals("CS")) Then

                'Is Check Sum Counter "CS" - Signal Type = CS
                ' What I want to do here is to replace the B0 TO B7 with all 8 bytes data.
                'example "(255 XOR 327) Mod 256 XOR B0 XOR B1"
                'Then I replace B0 TO B7  with all the byte data and calculate the CS counter.

                CAN_DATA = CAN_MSG.CAN_DATA

                CAN_Signal_Tmp = CAN_MSG.CAN_SIGNALS.Item(index1)

                Raw_Value = data_module.Get_Raw_Data_Value(CAN_Signal_Tmp.CAN_SIGNAL_LSB, CAN_Signal_Tmp.CAN_SIGNAL_BITS, CAN_DATA)
                ' Upper-casing lets lowercase byte names such as "b0" in the formula match the
                ' replacements below.
                CS_Formula = UCase(CAN_Signal_Tmp.CAN_SIGNAL_Formula)
                'Replace all B's with individual data bytes

                Bit_0 = CAN_DATA(0)
                ' Bytes 0 to 7 are always read, so CAN_DATA must hold at least eight bytes
                ' whatever the DLC is. They are read before the new checksum is written, so a
                ' formula covering the checksum's own byte sees its previous value.
                Bit_1 = CAN_DATA(1)
                Bit_2 = CAN_DATA(2)
                Bit_3 = CAN_DATA(3)
                Bit_4 = CAN_DATA(4)
                Bit_5 = CAN_DATA(5)
                Bit_6 = CAN_DATA(6)
                Bit_7 = CAN_DATA(7)

                ' Str puts a leading space before non-negative numbers. For example, "B0 XOR B1"
                ' with bytes 18 and 52 becomes " 18 XOR  52".
                CS_Formula = CS_Formula.Replace("B0", Str(Bit_0))
                CS_Formula = CS_Formula.Replace("B1", Str(Bit_1))
                CS_Formula = CS_Formula.Replace("B2", Str(Bit_2))
                CS_Formula = CS_Formula.Replace("B3", Str(Bit_3))
                CS_Formula = CS_Formula.Replace("B4", Str(Bit_4))
                CS_Formula = CS_Formula.Replace("B5", Str(Bit_5))
                CS_Formula = CS_Formula.Replace("B6", Str(Bit_6))
                CS_Formula = CS_Formula.Replace("B7", Str(Bit_7))

                ' This is the largest value the signal can hold; for example, 8 bits give 255.
                ' Get_CS_Value receives it together with the substituted formula.
                MAX_CS_Value = (2 ^ CAN_Signal_Tmp.CAN_SIGNAL_BITS) - 1
                Raw_Value = data_module.Get_CS_Value(CS_Formula, MAX_CS_Value)
                Me.data_module.Set_Raw_Data_value(Raw_Value, CAN_Signal_Tmp.CAN_SIGNAL_LSB, CAN_Signal_Tmp.CAN_SIGNAL_BITS, CAN_DATA, CAN_MSG.CAN_DLC)


                If (CAN_MSG.CAN_TYPE) Then
                    Me.tx_module.Update_TX_Buffer(CAN_MSG.CAN_ID, CAN_DATA)
                Else
                    Me.tx_module.Update_TX_Buffer(CAN_MSG.CAN_ID, CAN_DATA)
                End If

            End If

        Next

    End Sub

End Class
