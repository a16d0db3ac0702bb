' Handles edits to value-type ("V") signals of the CAN message on the selected tab, and writes the
' chosen value into that message's row, data bytes and transmit buffer. The handler finds the
' signal whose control is the sender. It reads a number from a text entry or from a
' "number=description" list item. It then shows the number and its description in columns 4 and 5
' of the signal table and passes it to data_module.Set_Raw_Data_value. It also updates the
' signal's Tx label and hands the message ID and CAN_DATA to tx_module.Update_TX_Buffer.
Imports canlibCLSNET

Partial Public Class CAN3_Simulator

    Private Sub listbox_handle(ByVal sender As Object, ByVal e As System.EventArgs)

        ' -1 marks that no signal of the selected message owns the sender, so the handler does
        ' nothing.
        Dim index As Integer = -1
        Dim value As Data_Module.CAN_SIGNAL

        ' The signal is matched when its type is "V" and slot 1 of CAN_SIGNAL_OBJECT is the
        ' control that raised the event.
        For m As Integer = 0 To data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNALS.Count - 1
            If data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(m).CAN_SIGNAL_TYPE.Equals("V") AndAlso data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(m).CAN_SIGNAL_OBJECT(1).Equals(sender) Then
                index = m
                value = data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(m)
                Exit For
            End If
        Next m

        If index.Equals(-1) Then
            Exit Sub
        End If

        ' With no list of defined values, the sender is read as a free-text entry. Otherwise it is
        ' read as a list whose selected item has the form "number=description".
        If value.CAN_SIGNAL_VALUE Is Nothing Then
            'My application is nor responding
            Application.DoEvents()

            'application is responding
            Dim upper_limit As Long = (2 ^ value.CAN_SIGNAL_BITS) - 1
            Dim data As Long

            Try
                ' sender is late-bound, so .Text is looked up at run time. Text such as "abc" or
                ' an empty box makes the conversion throw, and the catch below leaves everything
                ' unchanged.
                data = Convert.ToInt64(sender.Text)

                If data <= upper_limit Then
                    data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(index).SubItems(4).Text = data.ToString & "(" & Hex(data) & "h)"
                    If data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(index).CAN_SIGNAL_Check_Default_Value(data) Then
                        data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(index).SubItems(5).Text = data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(index).CAN_FORMULA_DEFAULT_DESCRIPTION
                    Else
                        data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(index).SubItems(5).Text = "Reserved/Undefined Signal"
                    End If
                    ' raw_data refers to the same array as CAN_DATA, not a copy. CAN_DATA is then
                    ' what goes to the transmit buffer.
                    Dim raw_data() As Byte = (data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_DATA)
                    data_module.Set_Raw_Data_value(data, value.CAN_SIGNAL_LSB, value.CAN_SIGNAL_BITS, raw_data, data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_DLC)
                    ' Slot 5 of CAN_SIGNAL_OBJECT is the label that shows the value sent.
                    value.CAN_SIGNAL_OBJECT(5).Text = "Tx Data: " & data.ToString & " (" & Hex(data) & "h)"

                    If data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_TYPE Then
                        tx_module.Update_TX_Buffer(data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_ID, data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_DATA)
                    Else
                        tx_module.Update_TX_Buffer(data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_ID, data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_DATA)
                    End If
                End If
            Catch ex As Exception

                Application.DoEvents()

            End Try
        Else
            Dim data As Long
            ' For the item "3=On", the text before "=" gives data = 3.
            data = Convert.ToInt64(sender.SelectedItem.ToString.Split(CChar("="))(0))

            data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(index).SubItems(4).Text = data.ToString & "(" & Hex(data) & "h)"

            If data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(index).CAN_SIGNAL_Check_Default_Value(data) Then
                data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(index).SubItems(5).Text = data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(index).CAN_FORMULA_DEFAULT_DESCRIPTION
            Else
                ' Each non-matching entry writes the fallback text: the signal's general default
                ' description, or else the text after "=" in the selected item. A match writes its
                ' own description and stops the loop. The cell therefore ends with the matched
                ' description, or with the fallback if nothing matches.
                For i As Integer = 0 To value.CAN_SIGNAL_VALUE.Length - 1
                    If value.CAN_SIGNAL_VALUE(i).Equals(data) Then
                        data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(index).SubItems(5).Text = value.CAN_SIGNAL_VALUE_DESCRIPTION(i)
                        Exit For
                    Else
                        If data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(index).CAN_GENERAL_OTHER_DEFAULT_DESCRIPTION Is Nothing Then
                            data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(index).SubItems(5).Text = sender.SelectedItem.ToString.Split(CChar("="))(1)
                        Else
                            data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(index).SubItems(5).Text = data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(index).CAN_GENERAL_OTHER_DEFAULT_DESCRIPTION
                        End If
                    End If
                Next i
            End If

            Dim raw_data() As Byte = (data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_DATA)
            data_module.Set_Raw_Data_value(data, value.CAN_SIGNAL_LSB, value.CAN_SIGNAL_BITS, raw_data, data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_DLC)
            value.CAN_SIGNAL_OBJECT(5).Text = "Tx Data: " & data.ToString & " (" & Hex(data) & "h)"

            If data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_TYPE Then
                tx_module.Update_TX_Buffer(data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_ID, data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_DATA)
            Else
                tx_module.Update_TX_Buffer(data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_ID, data_module.CAN_Database(TC_CAN_Message.SelectedIndex).CAN_DATA)
            End If
        End If

    End Sub

End Class
