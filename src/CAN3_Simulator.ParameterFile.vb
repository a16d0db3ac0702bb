' Loads a parameter INI file into the simulator when the user picks one from the menu. The file's
' folder is saved to the simulator's own INI file, any running transmit module is stopped, and a
' Data_Module is built from the chosen path. Three checks must then pass in order: file, version
' and syntax. Any failure shows a message, drops data_module and ends the load. On success a new
' CAN_TX gets one entry per message in CAN_Database, each message's tab page and signal table join
' the form, and each signal's controls are seeded with its startup value, which is also encoded
' into that message's data bytes. If the simulator was online before the load, it is taken offline
' first and put back online at the end.
Option Explicit On

Imports System.IO

Partial Public Class CAN3_Simulator

    Private Sub LoadDataFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadDataFileToolStripMenuItem.Click
        Dim OPEN_Data_DIALOG As OpenFileDialog
        OPEN_Data_DIALOG = New OpenFileDialog
        OPEN_Data_DIALOG.DefaultExt = "*.ini"
        OPEN_Data_DIALOG.Filter = "INI File (*.ini)|*.ini|All Files (*.*)|*.*"
        ' The dialog opens in the folder remembered from the previous successful pick, which is
        ' read back from the simulator INI file.
        OPEN_Data_DIALOG.InitialDirectory = SimIniDirectory
        ' And does not short-circuit in VB, so both tests run; after a cancel FileName is an empty
        ' string, so the length test is harmless and the handler does nothing.
        If (OPEN_Data_DIALOG.ShowDialog = DialogResult.OK And OPEN_Data_DIALOG.FileName.Length > 0) Then
            ' Store the directory of the opened file in the simulator INI file for next open
            SimIniDirectory = OPEN_Data_DIALOG.FileName.Substring(0, OPEN_Data_DIALOG.FileName.LastIndexOf(IO.Path.DirectorySeparatorChar))
            ' The line above keeps everything before the last directory separator:
            ' C:\sim\cfg\car.ini gives C:\sim\cfg. FileMode.Create creates or truncates
            ' CAN3SimIniFileName, so afterwards the file holds only that path.
            Dim CAN3_SIM_INI As FileStream = New FileStream(CAN3SimIniFileName, FileMode.Create)
            Dim Text_Writer As StreamWriter = New StreamWriter(CAN3_SIM_INI)
            Text_Writer.Write(SimIniDirectory)
            ' Closing the StreamWriter flushes the text and also closes the FileStream beneath it;
            ' without this the path may not reach disk and the file stays locked.
            Text_Writer.Close()
            ' Check if Currently Online
            Dim Start_After_Loading_File As Boolean = False
            ' The button reads OFFLINE while the simulator is online. Calling its click handler
            ' takes the simulator offline before the databases are replaced, and the flag records
            ' that it must be clicked again once loading finishes.
            If BTN_ONLINE.Text.ToUpper.Equals("OFFLINE") Then
                BTN_ONLINE_Click(sender, e)
                Start_After_Loading_File = True
            End If
            ' Make sure TX_Module is stop
            If Not tx_module Is Nothing Then
                ' Transmission is stopped before the reference is dropped, so the old message
                ' schedule does not keep running while the new database is built.
                tx_module.Stop_TX_Routine()
                tx_module = Nothing
            End If
            ' Initialize_GUI runs here, before the new file is parsed, and again once the file has
            ' passed all three checks.
            Initialize_GUI()
            data_module = Nothing
            ' The three flags read next are tested in the order FileValidation, VersionValidation,
            ' Database_Ready, and the first one that is False ends the load.
            data_module = New Data_Module(OPEN_Data_DIALOG.FileName)
            ' Check File Validataion
            If Not data_module.FileValidation Then
                MessageBox.Show("Incorrect Parameter (INI) file", "File Validation", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' On any of these failures data_module becomes Nothing and tx_module is already
                ' Nothing, so no messages are loaded and the online state is not switched back on.
                data_module = Nothing
                Exit Sub
            End If
            ' Check File Version Validation
            If Not data_module.VersionValidation Then
                MessageBox.Show("Invalid Parameter (INI) file Version", "Parameter (INI) File Version Validataion", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                data_module = Nothing
                Exit Sub
            End If
            ' Check Syntax Error
            If Not data_module.Database_Ready Then
                Dim x As ArrayList, outstring As String, i As Integer
                ' Get_Syntax_Error returns the offending entries, and each is printed after "Line:
                ' " on its own row. When the list is empty no dialog appears, but the load still
                ' ends below.
                x = data_module.Get_Syntax_Error
                outstring = "Parameter File Syntax Error on:" + vbNewLine
                If x.Count > 0 Then
                    For i = 0 To x.Count - 1
                        outstring = outstring + "Line: " + x(i).ToString + vbNewLine
                    Next
                    MessageBox.Show(outstring, "Syntax Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                data_module = Nothing
                Exit Sub
            End If
            ' A fresh CAN_TX is created only after every check has passed; messages are registered
            ' with it inside the loop below.
            tx_module = New CAN_TX
            ' With a title of Demo the caption becomes "CAN3 Simulator - Demo". An empty title
            ' leaves the caption unchanged.
            If Not data_module.Project_Title.Equals("") Then
                Me.Text = "CAN3 Simulator - " + data_module.Project_Title
            End If
            Initialize_GUI()
            Dim j As Integer, k As Integer
            Dim Error_Collection As String
            ' Outer loop, one pass per message. The message is registered with tx_module, and its
            ' name, tab page and signal table are added in CAN_Database order, so entry j of
            ' Check_List_Box corresponds to message j.
            For j = 0 To data_module.CAN_Database.Count - 1
                '------------ Add Checklist ---------------
                tx_module.Add_Message(data_module.CAN_Database(j).CAN_ID, data_module.CAN_Database(j).CAN_DLC, data_module.CAN_Database(j).CAN_INTERVAL, data_module.CAN_Database(j).CAN_REPEAT, data_module.CAN_Database(j).CAN_EXTENSION, data_module.CAN_Database(j).CAN_TYPE)
                ' Set MessageBox
                Check_List_Box.Items.Add(data_module.CAN_Database(j).CAN_NAME)
                ' ------------- Add Tab Page & Set ListView-----------------
                ' Add Tab Page
                TC_CAN_Message.TabPages.Add(data_module.CAN_Database(j).CAN_TAB_PAGE)
                ' Set Listview in each tab page
                ' listview refers to the signal table stored with this message, so the selection
                ' handler and tooltip attach to that table.
                listview = data_module.CAN_Database(j).CAN_SIGNAL_TABLE
                ' The shared listview field is reassigned on every pass, but AddHandler binds to
                ' the object it holds at that moment, so each message's table gets its own
                ' selection handler and tooltip.
                AddHandler listview.SelectedIndexChanged, AddressOf listview_handle
                ToolTip1.SetToolTip(listview, "Choose a Signal to adjust value below")
                ' Populate ListView of each CAN Message Tab Page
                Dim Temp_Cal_Value As Double
                Dim Temp_Signal As Data_Module.CAN_SIGNAL
                ' Initialize the ListView
                For k = 0 To data_module.CAN_Database(j).CAN_SIGNALS.Count - 1
                    Temp_Signal = data_module.CAN_Database(j).CAN_SIGNALS(k)
                    Temp_Signal.CAN_SIGNAL_OBJECT = data_module.CAN_Database(j).CAN_SIGNALS(k).CAN_SIGNAL_OBJECT
                    ' A type string that matches none of these cases gets no control setup and no
                    ' encoding, so its bits stay as CAN_DATA already holds them.
                    Select Case Temp_Signal.CAN_SIGNAL_TYPE
                        Case "RC"   ' Rolling Counter
                            'Each rolling counter signal holds its timer object at index 9
                            timer1 = Temp_Signal.CAN_SIGNAL_OBJECT(9)
                            ' A zero interval is replaced with 100 ms before the timer can be
                            ' enabled further down.
                            If timer1.Interval = 0 Then     ' if 0, default is 100ms
                                Error_Collection = "Err: Signal (" + Temp_Signal.CAN_SIGNAL_NAME + ")" + vbNewLine
                                Error_Collection = Error_Collection + "  Interval cannot be 0; set to default 100ms !"
                                timer1.Interval = 100
                            End If
                            ' The rolling counter copies its formula default description and value
                            ' into the general fields, so code that reads the general fields sees
                            ' the formula defaults.
                            Temp_Signal.CAN_GENERAL_DEFAULT_DESCRIPTION = Temp_Signal.CAN_FORMULA_DEFAULT_DESCRIPTION
                            Temp_Signal.CAN_GENERAL_DEFAULT_VALUE = Temp_Signal.CAN_FORMULA_DEFAULT_VALUE
                            ' The tick handler is attached for every rolling counter; whether it
                            ' actually fires depends on the Enabled value set below.
                            AddHandler timer1.Tick, AddressOf rolling_counter_handle
                            scrollbar = Temp_Signal.CAN_SIGNAL_OBJECT(1)
                            numbox = Temp_Signal.CAN_SIGNAL_OBJECT(4)
                            Temp_Signal.CAN_SIGNAL_OBJECT(1) = scrollbar
                            Temp_Signal.CAN_SIGNAL_OBJECT(4) = numbox
                            numbox.Value = Convert.ToDecimal(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE)
                            ' The number box is set first. Convert.ToInt32 on a Decimal rounds to
                            ' the nearest integer with midpoints going to even, so a startup of
                            ' 2.5 puts the scrollbar at 2 and 3.5 puts it at 4.
                            scrollbar.Value = Convert.ToInt32(Convert.ToDecimal(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE))
                            ' The physical value comes from the number box's decimal value through
                            ' the signal's formula, and object 8 shows it followed by the unit.
                            Temp_Cal_Value = data_module.Get_Calculated_Value(Temp_Signal.CAN_SIGNAL_Formula, numbox.Value)
                            Temp_Signal.CAN_SIGNAL_OBJECT(8).Text = "Change Value: " + Temp_Cal_Value.ToString + " " + Temp_Signal.CAN_SIGNAL_UNIT
                            data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(4).Text = "--"
                            ' When the startup value is the signal's default, the table row and
                            ' label show the formula default description and the counter timer
                            ' stays off. Otherwise the calculated value with its unit is shown and
                            ' the timer is switched on.
                            If Temp_Signal.CAN_SIGNAL_Check_Default_Value(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE) Then
                                data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(5).Text = Temp_Signal.CAN_FORMULA_DEFAULT_DESCRIPTION
                                Temp_Signal.CAN_SIGNAL_OBJECT(8).Text = "Change Value: " + Temp_Signal.CAN_FORMULA_DEFAULT_DESCRIPTION
                                timer1.Enabled = False
                            Else
                                data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(5).Text = Temp_Cal_Value.ToString() + " " + Temp_Signal.CAN_SIGNAL_UNIT
                                timer1.Enabled = True
                            End If
                            Dim Temp_CAN_DATA() As Byte
                            Temp_CAN_DATA = data_module.CAN_Database(j).CAN_DATA
                            ' Set_Raw_Data_value is given the startup value, the LSB position, the
                            ' bit count, the message's byte array and its DLC, and places the
                            ' value into the message's data bytes.
                            data_module.Set_Raw_Data_value(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE, Temp_Signal.CAN_SIGNAL_LSB, Temp_Signal.CAN_SIGNAL_BITS, Temp_CAN_DATA, data_module.CAN_Database(j).CAN_DLC)
                            ' Create Event handler
                            AddHandler scrollbar.ValueChanged, AddressOf General_Scrollbar_Handle
                            ' Both handlers are attached only after the startup values were
                            ' assigned above, so those assignments do not trigger the handlers
                            ' added on this pass.
                            AddHandler numbox.ValueChanged, AddressOf General_Numbox_Handle
                        Case "AC"   ' Alive Counter
                            scrollbar = Temp_Signal.CAN_SIGNAL_OBJECT(1)
                            numbox = Temp_Signal.CAN_SIGNAL_OBJECT(4)
                            Temp_Signal.CAN_SIGNAL_OBJECT(1) = scrollbar
                            Temp_Signal.CAN_SIGNAL_OBJECT(4) = numbox
                            numbox.Value = Convert.ToDecimal(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE)
                            scrollbar.Value = Convert.ToInt32(Convert.ToDecimal(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE))
                            ' The label shows the value in decimal and hex: 26 gives "Change
                            ' Value: 26 (1Ah)".
                            Temp_Signal.CAN_SIGNAL_OBJECT(8).Text = "Change Value: " + Temp_Signal.CAN_SIGNAL_OBJECT(4).Value.ToString + " (" + Hex(Temp_Signal.CAN_SIGNAL_OBJECT(4).Value) + "h)"
                            data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(4).Text = "--"
                            ' Column 5 follows this precedence. The default description is used
                            ' when the startup value is the default. "--" is used when no
                            ' other-default description exists. Otherwise the startup value is
                            ' shown followed by a space.
                            If Temp_Signal.CAN_SIGNAL_Check_Default_Value(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE) Then
                                data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(5).Text = Temp_Signal.CAN_GENERAL_DEFAULT_DESCRIPTION
                            ElseIf Temp_Signal.CAN_GENERAL_OTHER_DEFAULT_DESCRIPTION Is Nothing Then
                                data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(5).Text = "--"
                            Else
                                data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(5).Text = Temp_Signal.CAN_SIGNAL_STARTUP_VALUE.ToString + " "
                            End If
                            Dim Temp_CAN_DATA() As Byte
                            Temp_CAN_DATA = data_module.CAN_Database(j).CAN_DATA
                            data_module.Set_Raw_Data_value(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE, Temp_Signal.CAN_SIGNAL_LSB, Temp_Signal.CAN_SIGNAL_BITS, Temp_CAN_DATA, data_module.CAN_Database(j).CAN_DLC)
                            ' Create Event handler
                            AddHandler scrollbar.ValueChanged, AddressOf General_Scrollbar_Handle
                            AddHandler numbox.ValueChanged, AddressOf General_Numbox_Handle
                        Case "CS"   ' Constant Signal
                            scrollbar = Temp_Signal.CAN_SIGNAL_OBJECT(1)
                            numbox = Temp_Signal.CAN_SIGNAL_OBJECT(4)
                            Temp_Signal.CAN_SIGNAL_OBJECT(1) = scrollbar
                            Temp_Signal.CAN_SIGNAL_OBJECT(4) = numbox
                            numbox.Value = Convert.ToDecimal(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE)
                            scrollbar.Value = Convert.ToInt32(Convert.ToDecimal(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE))
                            ' Set TEXTBOX for Scrollbar & Set data into CAN_DATA
                            data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(4).Text = "--"
                            ' A constant signal shows "--" for the raw value and "(Live Update)"
                            ' as its description. No label text is set for it here.
                            data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(5).Text = "(Live Update)"
                            Dim Temp_CAN_DATA() As Byte
                            Temp_CAN_DATA = data_module.CAN_Database(j).CAN_DATA
                            data_module.Set_Raw_Data_value(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE, Temp_Signal.CAN_SIGNAL_LSB, Temp_Signal.CAN_SIGNAL_BITS, Temp_CAN_DATA, data_module.CAN_Database(j).CAN_DLC)
                            ' Create Event handler
                            AddHandler scrollbar.ValueChanged, AddressOf General_Scrollbar_Handle
                            AddHandler numbox.ValueChanged, AddressOf General_Numbox_Handle
                        Case "S"   ' Special Signal
                            scrollbar = Temp_Signal.CAN_SIGNAL_OBJECT(1)
                            numbox = Temp_Signal.CAN_SIGNAL_OBJECT(4)
                            Temp_Signal.CAN_SIGNAL_OBJECT(1) = scrollbar
                            Temp_Signal.CAN_SIGNAL_OBJECT(4) = numbox
                            numbox.Value = Convert.ToDecimal(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE)
                            scrollbar.Value = Convert.ToInt32(Convert.ToDecimal(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE))
                            Temp_Signal.CAN_SIGNAL_OBJECT(8).Text = "Tx Data: " + Temp_Signal.CAN_SIGNAL_OBJECT(4).Value.ToString + " (" + Hex(Temp_Signal.CAN_SIGNAL_OBJECT(4).Value) + "h)"
                            ' The raw column has no space before the parenthesis: a startup value
                            ' of 26 gives "26(1Ah)".
                            data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(4).Text = Temp_Signal.CAN_SIGNAL_STARTUP_VALUE.ToString + "(" + Hex(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE) + "h)"
                            ' Unlike the alive counter, a non-default startup with an
                            ' other-default description shows that description text instead of the
                            ' number.
                            If Temp_Signal.CAN_SIGNAL_Check_Default_Value(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE) Then
                                data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(5).Text = Temp_Signal.CAN_GENERAL_DEFAULT_DESCRIPTION
                            ElseIf Temp_Signal.CAN_GENERAL_OTHER_DEFAULT_DESCRIPTION Is Nothing Then
                                data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(5).Text = "--"
                            Else
                                data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(5).Text = Temp_Signal.CAN_GENERAL_OTHER_DEFAULT_DESCRIPTION
                            End If
                            Dim Temp_CAN_DATA() As Byte
                            Temp_CAN_DATA = data_module.CAN_Database(j).CAN_DATA
                            data_module.Set_Raw_Data_value(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE, Temp_Signal.CAN_SIGNAL_LSB, Temp_Signal.CAN_SIGNAL_BITS, Temp_CAN_DATA, data_module.CAN_Database(j).CAN_DLC)
                            ' Create Event handler
                            AddHandler scrollbar.ValueChanged, AddressOf General_Scrollbar_Handle
                            AddHandler numbox.ValueChanged, AddressOf General_Numbox_Handle
                        ' General signals are set up the same way as special signals in this
                        ' routine.
                        Case "G"   ' General Signal
                            scrollbar = Temp_Signal.CAN_SIGNAL_OBJECT(1)
                            numbox = Temp_Signal.CAN_SIGNAL_OBJECT(4)
                            Temp_Signal.CAN_SIGNAL_OBJECT(1) = scrollbar
                            Temp_Signal.CAN_SIGNAL_OBJECT(4) = numbox
                            numbox.Value = Convert.ToDecimal(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE)
                            scrollbar.Value = Convert.ToInt32(Convert.ToDecimal(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE))
                            Temp_Signal.CAN_SIGNAL_OBJECT(8).Text = "Tx Data: " + Temp_Signal.CAN_SIGNAL_OBJECT(4).Value.ToString + " (" + Hex(Temp_Signal.CAN_SIGNAL_OBJECT(4).Value) + "h)"
                            data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(4).Text = Temp_Signal.CAN_SIGNAL_STARTUP_VALUE.ToString + "(" + Hex(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE) + "h)"
                            If Temp_Signal.CAN_SIGNAL_Check_Default_Value(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE) Then
                                data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(5).Text = Temp_Signal.CAN_GENERAL_DEFAULT_DESCRIPTION
                            ElseIf Temp_Signal.CAN_GENERAL_OTHER_DEFAULT_DESCRIPTION Is Nothing Then
                                data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(5).Text = "--"
                            Else
                                data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(5).Text = Temp_Signal.CAN_GENERAL_OTHER_DEFAULT_DESCRIPTION
                            End If
                            Dim Temp_CAN_DATA() As Byte
                            Temp_CAN_DATA = data_module.CAN_Database(j).CAN_DATA
                            data_module.Set_Raw_Data_value(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE, Temp_Signal.CAN_SIGNAL_LSB, Temp_Signal.CAN_SIGNAL_BITS, Temp_CAN_DATA, data_module.CAN_Database(j).CAN_DLC)
                            ' Create Event handler
                            AddHandler scrollbar.ValueChanged, AddressOf General_Scrollbar_Handle
                            AddHandler numbox.ValueChanged, AddressOf General_Numbox_Handle
                        Case "F"   ' Formula Signal
                            scrollbar = Temp_Signal.CAN_SIGNAL_OBJECT(1)
                            numbox = Temp_Signal.CAN_SIGNAL_OBJECT(4)
                            Temp_Signal.CAN_SIGNAL_OBJECT(1) = scrollbar
                            Temp_Signal.CAN_SIGNAL_OBJECT(4) = numbox
                            numbox.Value = Convert.ToDecimal(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE)
                            scrollbar.Value = Convert.ToInt32(Convert.ToDecimal(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE))
                            ' Set VALUE and Position of Value
                            Temp_Signal.CAN_SIGNAL_OBJECT(5).Text = data_module.Get_Calculated_Value(Temp_Signal.CAN_SIGNAL_Formula, Temp_Signal.CAN_SIGNAL_STARTUP_VALUE).ToString
                            ' Object 5 is placed just right of label 8 using 8's PreferredWidth,
                            ' and object 6 just right of object 5, giving the chain label, value,
                            ' cross-check.
                            Temp_Signal.CAN_SIGNAL_OBJECT(5).Location = New Point(Temp_Signal.CAN_SIGNAL_OBJECT(8).Location.X + Temp_Signal.CAN_SIGNAL_OBJECT(8).PreferredWidth, Temp_Signal.CAN_SIGNAL_OBJECT(8).Location.Y)
                            ' Set CROSS CHECK Value location
                            Temp_Signal.CAN_SIGNAL_OBJECT(6).Location = New Point(Temp_Signal.CAN_SIGNAL_OBJECT(5).Location.X + Temp_Signal.CAN_SIGNAL_OBJECT(5).PreferredWidth, Temp_Signal.CAN_SIGNAL_OBJECT(5).Location.Y)
                            ' Set Scrollbar Change Value Text
                            Temp_Signal.CAN_SIGNAL_OBJECT(11).Text = "Tx Data: " + Temp_Signal.CAN_SIGNAL_OBJECT(4).Value.ToString + " (" + Hex(Temp_Signal.CAN_SIGNAL_OBJECT(4).Value) + "h)"
                            data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(4).Text = Temp_Signal.CAN_SIGNAL_STARTUP_VALUE.ToString + "(" + Hex(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE) + "h)"
                            ' Column 5 first receives the calculated value and unit. If the
                            ' startup value is the default, the branch below overwrites it with
                            ' the default description.
                            data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(5).Text = data_module.Get_Calculated_Value(Temp_Signal.CAN_SIGNAL_Formula, Temp_Signal.CAN_SIGNAL_STARTUP_VALUE).ToString + " " + Temp_Signal.CAN_SIGNAL_UNIT
                            If Temp_Signal.CAN_SIGNAL_Check_Default_Value(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE) Then
                                data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(5).Text = Temp_Signal.CAN_FORMULA_DEFAULT_DESCRIPTION
                                ' For a default value specified in INI file, its description replaces the calculated value.
                                Temp_Signal.CAN_SIGNAL_OBJECT(5).Text = Temp_Signal.CAN_FORMULA_DEFAULT_DESCRIPTION
                                ' With the description text in place, object 6 is re-anchored
                                ' using object 5's current Width and then hidden.
                                Temp_Signal.CAN_SIGNAL_OBJECT(6).Location = New Point(Temp_Signal.CAN_SIGNAL_OBJECT(5).Location.X + Temp_Signal.CAN_SIGNAL_OBJECT(5).Width, Temp_Signal.CAN_SIGNAL_OBJECT(5).Location.Y)
                                Temp_Signal.CAN_SIGNAL_OBJECT(6).Visible = False
                            End If
                            Dim Temp_CAN_DATA() As Byte
                            Temp_CAN_DATA = data_module.CAN_Database(j).CAN_DATA
                            data_module.Set_Raw_Data_value(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE, Temp_Signal.CAN_SIGNAL_LSB, Temp_Signal.CAN_SIGNAL_BITS, Temp_CAN_DATA, data_module.CAN_Database(j).CAN_DLC)
                            ' Create Event handler
                            AddHandler scrollbar.ValueChanged, AddressOf scrollbar_handle
                            ' Formula signals use scrollbar_handle and numbox_handle rather than
                            ' the general handlers shared by the other numeric types.
                            AddHandler numbox.ValueChanged, AddressOf numbox_handle
                        Case "V"   ' Value Signal
                            listbox = Temp_Signal.CAN_SIGNAL_OBJECT(1)
                            Temp_Signal.CAN_SIGNAL_OBJECT(1) = listbox
                            ' Set Combobox Default item
                            ' Added for Custom Value on 190517
                            ' if value cannot be found in inidatabase, use it anyway.
                            If Temp_Signal.CAN_SIGNAL_VALUE Is Nothing Then
                                ' The first list item is selected, and its text is parsed with Hex
                                ' and Convert.ToInt64, so that item must be a plain number: an
                                ' item "7" gives a raw column of "7(7h)" and encodes 7.
                                Temp_Signal.CAN_SIGNAL_OBJECT(1).SelectedIndex = 0
                                data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(4).Text = listbox.Text.ToString + "(" + Hex(listbox.Text) + "h)"
                                data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(5).Text = "Reserved/Undefined Signal"
                                Dim Temp_CAN_DATA() As Byte
                                Temp_CAN_DATA = data_module.CAN_Database(j).CAN_DATA
                                data_module.Set_Raw_Data_value(Convert.ToInt64(listbox.Text), Temp_Signal.CAN_SIGNAL_LSB, Temp_Signal.CAN_SIGNAL_BITS, Temp_CAN_DATA, data_module.CAN_Database(j).CAN_DLC)
                                Temp_Signal.CAN_SIGNAL_OBJECT(5).Text = "Tx Data: " + listbox.Text + " (" + Hex(Convert.ToInt64(listbox.Text)) + "h)"
                            Else
                                ' The startup value is used directly as the item index, so startup
                                ' 3 selects the fourth item.
                                Temp_Signal.CAN_SIGNAL_OBJECT(1).SelectedIndex = Temp_Signal.CAN_SIGNAL_STARTUP_VALUE
                                data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(4).Text = Temp_Signal.CAN_SIGNAL_STARTUP_VALUE.ToString + "(" + Hex(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE) + "h)"
                                If Temp_Signal.CAN_SIGNAL_Check_Default_Value(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE) Then
                                    data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(5).Text = Temp_Signal.CAN_FORMULA_DEFAULT_DESCRIPTION
                                Else
                                    ' The description is the text after the first "=" of the
                                    ' selected item: "3=Active" gives "Active".
                                    data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(5).Text = Temp_Signal.CAN_SIGNAL_OBJECT(1).SelectedItem.ToString.Split("="c)(1)
                                End If
                                Dim Temp_CAN_DATA() As Byte
                                Temp_CAN_DATA = data_module.CAN_Database(j).CAN_DATA
                                ' The encoded value here is SelectedIndex, not the item text.
                                data_module.Set_Raw_Data_value(Temp_Signal.CAN_SIGNAL_OBJECT(1).SelectedIndex, Temp_Signal.CAN_SIGNAL_LSB, Temp_Signal.CAN_SIGNAL_BITS, Temp_CAN_DATA, data_module.CAN_Database(j).CAN_DLC)
                                Temp_Signal.CAN_SIGNAL_OBJECT(5).Text = "Tx Data: " + Temp_Signal.CAN_SIGNAL_STARTUP_VALUE.ToString + " (" + Hex(Convert.ToInt64(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE)) + "h)"
                            End If
                            ' TextChanged is attached after the selection is made, so the initial
                            ' selection does not reach listbox_handle.
                            AddHandler listbox.TextChanged, AddressOf listbox_handle
                        Case "B"   ' Bit Matrix Signal
                            '***** Changed in Version 1.3 about Bit Matrix Controls ****
                            ' Anytime User click the control, the CHECKLIST will simply be read. (Don't care what default value is).
                            checklist = Temp_Signal.CAN_SIGNAL_OBJECT(1)
                            Temp_Signal.CAN_SIGNAL_OBJECT(1) = checklist
                            Dim Sum_Temp_Value As Long = 0
                            ' Bit x of the startup value decides item x. A startup of 5 with 4
                            ' bits checks items 0 and 2 and clears items 1 and 3. The list needs
                            ' an item for each bit up to CAN_SIGNAL_BITS - 1.
                            For x As Integer = 0 To Temp_Signal.CAN_SIGNAL_BITS - 1
                                If (Temp_Signal.CAN_SIGNAL_STARTUP_VALUE And CLng(Math.Pow(2, x))) > 0 Then
                                    checklist.SetItemChecked(x, True)
                                Else
                                    checklist.SetItemChecked(x, False)
                                End If
                            Next
                            data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(4).Text = Temp_Signal.CAN_SIGNAL_STARTUP_VALUE.ToString + "(" + Hex(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE) + "h)"
                            ' This startup value text is replaced just below by either the default
                            ' description or an empty string.
                            data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(5).Text = Temp_Signal.CAN_SIGNAL_STARTUP_VALUE.ToString()
                            Dim Temp_CAN_DATA() As Byte
                            Temp_CAN_DATA = data_module.CAN_Database(j).CAN_DATA
                            data_module.Set_Raw_Data_value(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE, Temp_Signal.CAN_SIGNAL_LSB, Temp_Signal.CAN_SIGNAL_BITS, Temp_CAN_DATA, data_module.CAN_Database(j).CAN_DLC)
                            If Temp_Signal.CAN_SIGNAL_Check_Default_Value(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE) Then
                                data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(5).Text = Temp_Signal.CAN_FORMULA_DEFAULT_DESCRIPTION
                            Else
                                data_module.CAN_Database(j).CAN_SIGNAL_TABLE.Items(k).SubItems(5).Text = ""
                            End If
                            Temp_Signal.CAN_SIGNAL_OBJECT(5).Text = "Tx Data: " + Temp_Signal.CAN_SIGNAL_STARTUP_VALUE.ToString + " (" + Hex(Temp_Signal.CAN_SIGNAL_STARTUP_VALUE) + "h)"
                            ' The checklist handler is attached after the items were set, so the
                            ' initial checks above do not trigger it.
                            AddHandler checklist.SelectedIndexChanged, AddressOf checklist_handle
                    End Select
                Next
                ' Only after every signal of the message has been encoded are its bytes pushed to
                ' the transmit buffer, and only when CAN_TYPE is True.
                If data_module.CAN_Database(j).CAN_TYPE Then
                    tx_module.Update_TX_Buffer(data_module.CAN_Database(j).CAN_ID, data_module.CAN_Database(j).CAN_DATA)
                End If
            Next
            ' Invoked directly so that whatever depends on the selected tab is refreshed for the
            ' newly loaded pages.
            TC_CAN_Message_SelectedIndexChanged(sender, e)
            ' "Enable all" is re-applied only when it is ticked, so the newly added checklist
            ' entries follow it.
            If cb_EnableAll.Checked Then cb_EnableAll_CheckedChanged(sender, e)
            ' Start online if it is previously online
            If Start_After_Loading_File Then
                ' A second click restores the online state that was switched off before loading,
                ' and the flag is cleared.
                BTN_ONLINE_Click(sender, e)
                Start_After_Loading_File = False
            End If
        End If
    End Sub

End Class
