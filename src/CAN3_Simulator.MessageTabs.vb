' Keeps the control panel in step with the chosen CAN message and signal. Switching message tabs
' resets that message's signal list so only its first signal is selected. listview_handle then
' shows the selected signal's objects in Panel_Control_Object. Both methods index CAN_Database by
' the selected tab, so the tab order must match the database order.
Partial Public Class CAN3_Simulator

    Private Sub TC_CAN_Message_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TC_CAN_Message.SelectedIndexChanged


        ' Guards against events raised before data_module is assigned.
        If (data_module Is Nothing) Then
            Return
        End If

        ' SelectedIndex is -1 when no tab is selected, which is not a valid CAN_Database position.
        If (TC_CAN_Message.SelectedIndex < 0) Then
            Return
        End If

        ' Unchecked all signals
        For i As Integer = 0 To data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items.Count - 1 Step +1
            data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items.Item(i).Selected = False
        Next
        ' Checked the first one (default), if the message has any signal
        If data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items.Count > 0 Then data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items.Item(0).Selected = True

    End Sub

    Private Sub HardwareSettingToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HardwareSettingToolStripMenuItem.Click
        DeviceConfig.ShowDialog()
    End Sub

    Private Sub listview_handle(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim index As Integer
        Dim message As Data_Module.CAN_SIGNAL

        ' Clear panel
        Panel_Control_Object.Controls.Clear()

        ' sender is late-bound. The first selected row's index is used as the position in
        ' CAN_SIGNALS, so the list rows must follow that array's order. With no selection, the
        ' panel is left empty.
        If sender.SelectedIndices.Count > 0 Then
            index = sender.SelectedIndices.Item(0)
            message = data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(index)

            ' Loop to add signal on object
            If ((message.CAN_SIGNAL_OBJECT) IsNot Nothing) Then
                For i = 0 To message.CAN_SIGNAL_OBJECT.Length - 1
                    ' Timer entries are kept out of the panel, and only the other objects are
                    ' added as controls.
                    If Not message.CAN_SIGNAL_OBJECT(i).GetType().Equals(GetType(Timer)) Then
                        Panel_Control_Object.Controls.Add(message.CAN_SIGNAL_OBJECT(i))
                        message.CAN_SIGNAL_OBJECT(i).Refresh()
                    End If
                Next i
                Panel_Control_Object.Refresh()
            End If
        End If
    End Sub
End Class 'CAN3_Simulator
