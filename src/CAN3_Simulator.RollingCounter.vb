' Advances a rolling-counter signal inside a CAN message each time its sender fires, then hands
' the updated bytes to the transmit module. The handler finds the signal whose object slot 9 is
' the sender and reads its current raw value. It adds the step held in object slot 4, wraps or
' masks the result to the signal width, and writes it back into the message data. While the device
' is off, the sender is instead disabled and collected in Rolling_Counter.
Partial Public Class CAN3_Simulator

    Private Sub rolling_counter_handle(sender As Object, e As EventArgs)

        ' When the device is off, the counter is not advanced; the sender is disabled and kept in
        ' Rolling_Counter.
        If Not deviceOnOff Then
            sender.Enabled = False
            Rolling_Counter.Add(sender)
            Exit Sub
        End If

        Dim CANDatabaseIndex As Integer = -1
        Dim CANSignalIndex As Integer = -1
        Dim CAN_Data_Array() As Byte
        Dim CAN_SIGNAL_XY As New Data_Module.CAN_SIGNAL
        Dim CAN_RC_COUNTER As Long
        Dim CAN_COUNTER_ROLL_OVER_VALUE As Integer
        Dim Counter_Default_Value As Single
        Dim Counter_Default_Desc As String

        If Me.data_module Is Nothing Then
            Exit Sub
        End If

        ' Only messages whose CAN_CounterRC is not -1 are searched, and within them only "RC"
        ' signals; the GoTo stops at the first match.
        For loop3 As Integer = 0 To Me.data_module.CAN_Database.Count - 1
            Dim Rc_Counter_Index As Integer = Me.data_module.CAN_Database(loop3).CAN_CounterRC
            If Not (Rc_Counter_Index = -1) Then
                For loop4 As Integer = 0 To Me.data_module.CAN_Database(loop3).CAN_SIGNALS.Count - 1

                    If Me.data_module.CAN_Database(loop3).CAN_SIGNALS(loop4).CAN_SIGNAL_TYPE.Equals("RC") Then
                        If Me.data_module.CAN_Database(loop3).CAN_SIGNALS(loop4).CAN_SIGNAL_OBJECT(9).Equals(sender) Then
                            CAN_Data_Array = Me.data_module.CAN_Database(loop3).CAN_DATA
                            CAN_SIGNAL_XY = Me.data_module.CAN_Database(loop3).CAN_SIGNALS(loop4)
                            CANSignalIndex = loop4
                            CANDatabaseIndex = loop3
                            GoTo Signal_Found
                        End If
                    End If
                Next
            End If
        Next
Signal_Found:

        ' No matching signal leaves the index at -1, so the message is left untouched.
        If CANSignalIndex < 0 Then
            Exit Sub
        End If

        '================================================================================================================

        CAN_RC_COUNTER = Me.data_module.Get_Raw_Data_Value(CAN_SIGNAL_XY.CAN_SIGNAL_LSB, CAN_SIGNAL_XY.CAN_SIGNAL_BITS, CAN_Data_Array)
        CAN_COUNTER_ROLL_OVER_VALUE = CType(CAN_SIGNAL_XY.CAN_SIGNAL_OBJECT(4).Value, Integer)
        Counter_Default_Desc = CAN_SIGNAL_XY.CAN_FORMULA_DEFAULT_DESCRIPTION
        Counter_Default_Value = CAN_SIGNAL_XY.CAN_FORMULA_DEFAULT_VALUE

        ' With a default description set, the default value acts as a wrap limit. For example,
        ' with limit 15 and step 1, a count of 14 becomes 15, which is at least 15, so it drops to
        ' 0. A step equal to the limit sets the counter straight to the limit.
        If Not UCase(CAN_SIGNAL_XY.CAN_FORMULA_DEFAULT_DESCRIPTION) = "" Then
            If (CAN_SIGNAL_XY.CAN_SIGNAL_OBJECT(4).Value = CAN_SIGNAL_XY.CAN_FORMULA_DEFAULT_VALUE) Then
                CAN_RC_COUNTER = CAN_SIGNAL_XY.CAN_FORMULA_DEFAULT_VALUE
            Else
                CAN_RC_COUNTER += CAN_SIGNAL_XY.CAN_SIGNAL_OBJECT(4).Value
                If Not (CAN_SIGNAL_XY.CAN_FORMULA_DEFAULT_VALUE = 0) Then
                    If (CAN_RC_COUNTER >= CAN_SIGNAL_XY.CAN_FORMULA_DEFAULT_VALUE) Then
                        CAN_RC_COUNTER -= CAN_SIGNAL_XY.CAN_FORMULA_DEFAULT_VALUE
                    End If
                End If
            End If
        Else
            CAN_RC_COUNTER += CAN_SIGNAL_XY.CAN_SIGNAL_OBJECT(4).Value
        End If

        ' Keeps only the signal's bits, e.g. with 4 bits 16 And 15 gives 0.
        CAN_RC_COUNTER = CAN_RC_COUNTER And (2 ^ (CAN_SIGNAL_XY.CAN_SIGNAL_BITS) - 1)

        Me.data_module.Set_Raw_Data_value(CAN_RC_COUNTER, CAN_SIGNAL_XY.CAN_SIGNAL_LSB, CAN_SIGNAL_XY.CAN_SIGNAL_BITS, CAN_Data_Array, Me.data_module.CAN_Database(CANDatabaseIndex).CAN_DLC)


        ' Passes the new bytes under the message ID so the buffered frame carries the updated
        ' count.
        If Me.data_module.CAN_Database(CANDatabaseIndex).CAN_TYPE Then
            Me.tx_module.Update_TX_Buffer(Me.data_module.CAN_Database(CANDatabaseIndex).CAN_ID, CAN_Data_Array)
        Else

            Me.tx_module.Update_TX_Buffer(Me.data_module.CAN_Database(CANDatabaseIndex).CAN_ID, CAN_Data_Array)
        End If

        '================================================================================================================
        Application.DoEvents()
    End Sub

End Class
