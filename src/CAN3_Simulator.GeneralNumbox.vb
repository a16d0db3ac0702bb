' Handles a value change in a signal's numeric box on the selected message tab, and refreshes that
' signal's related controls and table row. The handler finds the signal whose fifth control is the
' sender, then branches on its type. RC signals show a physical value from the signal formula. AC
' signals show the raw value. The remaining GUI types also pack the raw value into the message's
' data bytes and push them to the TX buffer. Option Strict Off lets the control values and the
' Value-to-Int64 conversions be late-bound.
Option Strict Off
Option Explicit On

Imports canlibCLSNET
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Partial Public Class CAN3_Simulator

	Private Sub General_Numbox_Handle(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Dim i, Start_index As Integer
		Dim Changed_Signal As New Data_Module.CAN_SIGNAL
		Dim Modified_CAN_Message As New Data_Module.CAN_MESSAGE
		Dim Changed_Signal_PhyValue As Double, Changed_Signal_Index As Integer
		Dim Changed_DATA() As Byte
		Dim Is_means_GUI As Boolean

		Start_index = 0
		' -1 means no matching signal has been found yet; the check after the loop depends on
		' this.
		Changed_Signal_Index = -1

		'find signal label and value box
		'find signal name
		For i = Start_index To data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_SIGNALS.Count - 1
			' Reset for each signal so that a GUI type found on an earlier signal does not carry
			' over.
			Is_means_GUI = False

			' Only signals of type G, S, RC, AC or CS have a numeric box that can raise this
			' event; other types are skipped.
			If data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(i).CAN_SIGNAL_TYPE.Equals("G") Then
				Is_means_GUI = True
			End If

			If data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(i).CAN_SIGNAL_TYPE.Equals("S") Then
				Is_means_GUI = True
			End If

			If data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(i).CAN_SIGNAL_TYPE.Equals("RC") Then
				Is_means_GUI = True
			End If

			If data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(i).CAN_SIGNAL_TYPE.Equals("AC") Then
				Is_means_GUI = True
			End If

			If data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(i).CAN_SIGNAL_TYPE.Equals("CS") Then
				Is_means_GUI = True
			End If

			If Is_means_GUI = True Then
				' The sender is matched by reference against each signal's control at index 4,
				' which identifies which signal's box changed.
				If data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(i).CAN_SIGNAL_OBJECT(4).Equals(sender) Then
					Changed_Signal = data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_SIGNALS(i)
					Modified_CAN_Message = data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex)
					Changed_Signal_Index = i
					Exit For
				End If
			End If
		Next

		' If no GUI signal owns the sender, the handler stops without touching any control or
		' data.
		If Changed_Signal_Index.Equals(-1) Then
			Exit Sub
		End If

		'Get Physical value from GUI
		If Changed_Signal.CAN_SIGNAL_TYPE.Equals("RC") Then
			'Get physical value from formula
			Changed_Signal_PhyValue = data_module.Get_Calculated_Value(Changed_Signal.CAN_SIGNAL_Formula, Changed_Signal.CAN_SIGNAL_OBJECT(4).Value)

			'update radio button  to None selected
			data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(Changed_Signal_Index).SubItems(4).Text = "--"

			'update value oftext box and other tab
			data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(Changed_Signal_Index).SubItems(5).Text = Changed_Signal_PhyValue.ToString & " " & Changed_Signal.CAN_SIGNAL_UNIT

			' This caption is overwritten below when the value equals the signal's default.
			Changed_Signal.CAN_SIGNAL_OBJECT(8).Text = "Change Value: " & Changed_Signal_PhyValue.ToString & " " & Changed_Signal.CAN_SIGNAL_UNIT

			'radio button tab
			Changed_Signal.CAN_SIGNAL_OBJECT(1).Value = Changed_Signal.CAN_SIGNAL_OBJECT(4).Value
			' A value that matches the signal's default shows the default description instead of
			' the computed value, and disables control 9.
			If Changed_Signal.CAN_SIGNAL_Check_Default_Value(Convert.ToInt64(Changed_Signal.CAN_SIGNAL_OBJECT(4).Value)) Then
				Changed_Signal.CAN_SIGNAL_OBJECT(8).Text = "Change Value: " & Changed_Signal.CAN_FORMULA_DEFAULT_DESCRIPTION
				data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(Changed_Signal_Index).SubItems(5).Text = Changed_Signal.CAN_FORMULA_DEFAULT_DESCRIPTION
				Changed_Signal.CAN_SIGNAL_OBJECT(9).Enabled = False
			Else
				'update value of text box and other tab
				data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(Changed_Signal_Index).SubItems(5).Text = Changed_Signal_PhyValue.ToString & " " & Changed_Signal.CAN_SIGNAL_UNIT
				Changed_Signal.CAN_SIGNAL_OBJECT(9).Enabled = True
			End If
		Else
			' AC signals update only the display and control 1; unlike the final branch, they do
			' not change the message bytes or the TX buffer.
			If Changed_Signal.CAN_SIGNAL_TYPE.Equals("AC") Then
				'update radio button  to None selected
				data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(Changed_Signal_Index).SubItems(4).Text = "--"

				'update value of text box and other tab
				Changed_Signal.CAN_SIGNAL_OBJECT(8).Text = "Change Value: " & Changed_Signal.CAN_SIGNAL_OBJECT(4).Value.ToString & " (" & Hex(Changed_Signal.CAN_SIGNAL_OBJECT(4).Value) & "h)"

				'NOTE: 
				'value of combo box is equal value of text box

				'Analog Raw control tab
				Changed_Signal.CAN_SIGNAL_OBJECT(1).Value = Changed_Signal.CAN_SIGNAL_OBJECT(4).Value
				If Changed_Signal.CAN_SIGNAL_Check_Default_Value(Convert.ToInt64(Changed_Signal.CAN_SIGNAL_OBJECT(4).Value)) Then
					data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(Changed_Signal_Index).SubItems(5).Text = Changed_Signal.CAN_FORMULA_DEFAULT_DESCRIPTION
				Else
					' With no other-default description, column 5 shows "--"; otherwise it shows
					' the raw value.
					If Changed_Signal.CAN_GENERAL_OTHER_DEFAULT_DESCRIPTION Is Nothing Then
						data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(Changed_Signal_Index).SubItems(5).Text = "--"
					Else
						data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(Changed_Signal_Index).SubItems(5).Text = Changed_Signal.CAN_SIGNAL_OBJECT(4).Value.ToString & " "
					End If
				End If
			Else
				' For a value of 255, Hex gives "FF", so column 4 reads "255(FFh)" and the caption
				' below reads "Tx Data: 255 (FFh)".
				data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(Changed_Signal_Index).SubItems(4).Text = Changed_Signal.CAN_SIGNAL_OBJECT(4).Value.ToString & "(" & Hex(Changed_Signal.CAN_SIGNAL_OBJECT(4).Value) & "h)"

				'update value of text box and other tab
				Changed_Signal.CAN_SIGNAL_OBJECT(8).Text = "Tx Data: " & Changed_Signal.CAN_SIGNAL_OBJECT(4).Value.ToString & " (" & Hex(Changed_Signal.CAN_SIGNAL_OBJECT(4).Value) & "h)"

				'NOTE:
				'value of combo box is equal value of text box
				'Analog Raw control tab
				Changed_Signal.CAN_SIGNAL_OBJECT(1).Value = Changed_Signal.CAN_SIGNAL_OBJECT(4).Value
				' The same default check as in the other branches picks the column 5 text, and the
				' other-default description is used when one exists.
				If Changed_Signal.CAN_SIGNAL_Check_Default_Value(Convert.ToInt64(Changed_Signal.CAN_SIGNAL_OBJECT(4).Value)) Then
					data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(Changed_Signal_Index).SubItems(5).Text = Changed_Signal.CAN_FORMULA_DEFAULT_DESCRIPTION
				Else
					If Changed_Signal.CAN_GENERAL_OTHER_DEFAULT_DESCRIPTION Is Nothing Then
						data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(Changed_Signal_Index).SubItems(5).Text = "--"
					Else
						data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_SIGNAL_TABLE.Items(Changed_Signal_Index).SubItems(5).Text = Changed_Signal.CAN_GENERAL_OTHER_DEFAULT_DESCRIPTION
					End If

				End If
				'change value of other control
				Changed_DATA = data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_DATA
				' Changed_DATA refers to the message's own CAN_DATA array, since assigning an
				' array does not copy it. The raw value is placed at the signal's LSB position and
				' bit width, within the message's DLC.
				data_module.Set_Raw_Data_value(Changed_Signal.CAN_SIGNAL_OBJECT(4).Value, Changed_Signal.CAN_SIGNAL_LSB, Changed_Signal.CAN_SIGNAL_BITS, Changed_DATA, data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_DLC)
				'update in TX buffer
				If data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_TYPE Then
					tx_module.Update_TX_Buffer(data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_ID, Changed_DATA)
				Else
					tx_module.Update_TX_Buffer(data_module.CAN_Database.Item(TC_CAN_Message.SelectedIndex).CAN_ID, Changed_DATA)
				End If
			End If
		End If

	End Sub

End Class
