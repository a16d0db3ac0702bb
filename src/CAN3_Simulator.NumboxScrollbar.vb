' Keeps the signals of the message selected in TC_CAN_Message in step with their input controls.
' numbox_handle finds the "F" signal whose element 4 raised the event and reads that raw value. It
' mirrors the value into the signal's other controls and table row, and shows either a
' default-value description or the formula-calculated value. It then packs the raw value into the
' message's data bytes and hands them to tx_module. The two scrollbar handlers write the
' scrollbar's value into element 4 of the signal selected in CAN_SIGNAL_TABLE.
Partial Public Class CAN3_Simulator
    Private Sub numbox_handle(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim tx_buff1() As Byte
        Dim index As Integer = -1
        Dim tx_value As New Data_Module.CAN_SIGNAL
        Dim tx_calculated_value As Double
        Dim i As Integer

        ' This is a linear search over the selected message's signals. It matches only type "F"
        ' signals whose element 4 is the sender itself, and the first match wins.
        For i = 0 To data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNALS.Count - 1
            If (data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(i).CAN_SIGNAL_TYPE.Equals("F") AndAlso data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(i).CAN_SIGNAL_OBJECT(4).Equals(sender)) Then
                tx_value = data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(i)
                index = i
                Exit For
            End If
        Next i

        ' If no signal owns the sender, the handler returns before touching the display or the
        ' transmit data.
        If (index.Equals(-1)) Then Exit Sub

        tx_calculated_value = data_module.Get_Calculated_Value(tx_value.CAN_SIGNAL_Formula, tx_value.CAN_SIGNAL_OBJECT(4).Value)

        'Update Display
        data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(index).SubItems(4).Text = tx_value.CAN_SIGNAL_OBJECT(4).Value.ToString + "(" + Hex(tx_value.CAN_SIGNAL_OBJECT(4).Value) + "h)"
        tx_value.CAN_SIGNAL_OBJECT(11).Text = "Tx Data: " + tx_value.CAN_SIGNAL_OBJECT(4).Value.ToString + " (" + Hex(tx_value.CAN_SIGNAL_OBJECT(4).Value) + "h)"
        ' Element 1 is set to the same raw value so that both input controls show it.
        tx_value.CAN_SIGNAL_OBJECT(1).Value = tx_value.CAN_SIGNAL_OBJECT(4).Value

        ' A raw value that counts as a default shows the signal's default description instead of a
        ' number, and element 6 is hidden.
        If (data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(index).CAN_SIGNAL_Check_Default_Value(Convert.ToInt64(tx_value.CAN_SIGNAL_OBJECT(4).Value))) Then
            'Update List
            data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(index).SubItems(5).Text = data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(index).CAN_FORMULA_DEFAULT_DESCRIPTION
            ' Element 5 is placed just right of element 8, and element 6 just right of element 5.
            ' So element 5 must be moved before element 6's position is computed.
            tx_value.CAN_SIGNAL_OBJECT(5).Location = New Point(tx_value.CAN_SIGNAL_OBJECT(8).Location.X + tx_value.CAN_SIGNAL_OBJECT(8).Width, tx_value.CAN_SIGNAL_OBJECT(8).Location.Y)
            tx_value.CAN_SIGNAL_OBJECT(5).Text = data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(index).CAN_FORMULA_DEFAULT_DESCRIPTION
            tx_value.CAN_SIGNAL_OBJECT(6).Location = New Point(tx_value.CAN_SIGNAL_OBJECT(5).Location.X + tx_value.CAN_SIGNAL_OBJECT(5).Width, tx_value.CAN_SIGNAL_OBJECT(5).Location.Y)
            tx_value.CAN_SIGNAL_OBJECT(6).Visible = False
        Else
            'Update List
            data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(index).SubItems(5).Text = tx_calculated_value.ToString + " " + tx_value.CAN_SIGNAL_UNIT
            'Update Gui
            tx_value.CAN_SIGNAL_OBJECT(5).Location = New Point(tx_value.CAN_SIGNAL_OBJECT(8).Location.X + tx_value.CAN_SIGNAL_OBJECT(8).Width, tx_value.CAN_SIGNAL_OBJECT(8).Location.Y)
            tx_value.CAN_SIGNAL_OBJECT(5).Text = tx_calculated_value.ToString
            tx_value.CAN_SIGNAL_OBJECT(6).Location = New Point(tx_value.CAN_SIGNAL_OBJECT(5).Location.X + tx_value.CAN_SIGNAL_OBJECT(5).Width, tx_value.CAN_SIGNAL_OBJECT(5).Location.Y)
            tx_value.CAN_SIGNAL_OBJECT(6).Visible = True
        End If

        tx_buff1 = data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_DATA
        ' Writes the raw value into the message bytes at bit CAN_SIGNAL_LSB, CAN_SIGNAL_BITS wide,
        ' within CAN_DLC bytes, and then updates the transmit buffer for CAN_ID.
        Call data_module.Set_Raw_Data_value(tx_value.CAN_SIGNAL_OBJECT(4).Value, tx_value.CAN_SIGNAL_LSB, tx_value.CAN_SIGNAL_BITS, tx_buff1, data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_DLC)

        If (data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_TYPE) Then
            tx_module.Update_TX_Buffer(data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_ID, tx_buff1)
        Else
            tx_module.Update_TX_Buffer(data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_ID, tx_buff1)
        End If

    End Sub

    Private Sub General_Scrollbar_Handle(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Item(0) needs at least one selected row in the table. With none selected, this line
        ' throws.
        Dim index As Integer = data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.SelectedIndices.Item(0)
        ' sender.Value is resolved at run time, so the sender must expose a Value property.
        data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(index).CAN_SIGNAL_OBJECT(4).Value = sender.Value

    End Sub

    Private Sub scrollbar_handle(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' This does the same as General_Scrollbar_Handle, which also needs a selected table row.
        Dim index As Integer = data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.SelectedIndices.Item(0)
        data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(index).CAN_SIGNAL_OBJECT(4).Value = sender.Value

    End Sub

End Class
