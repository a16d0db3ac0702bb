' Loads a CAN message definition file into a list of CAN_MESSAGE structures, each holding
' CAN_SIGNAL structures and ready-made Windows Forms controls to show and edit them, and converts
' signal values to and from raw frame bytes. The constructor calls New_IC, which decodes the file
' one character at a time through DM_sReadUnicodeChar, cuts it into lines and hands each line to
' Process_Line. Process_Line sends title lines to its own branch, '@' message headers to
' Process_CAN_ID_Header and all other lines to Process_CAN_Signal. A message header must come
' before the signals that name its ID, and the title line sets DataNotation, which the tab labels
' and both Set_Raw_Data_value and Get_Raw_Data_Value read. Rejected lines are kept for
' Get_Syntax_Error and leave Database_Ready False, while Get_Calculated_Value and Get_CS_Value
' evaluate formula text through the Formula_Parser calls.
Imports System.Text

''' <summary>
''' Each instance is tied to one file name and parses it inside the constructor. Callers therefore
''' read CAN_Database, Project_Title, DataNotation and the flags right after New, and check
''' Database_Ready or Get_Syntax_Error to learn whether any line was rejected.
''' </summary>
Public Class Data_Module
    Dim FileName As String
    Public Project_Title As String
    ''' <summary>
    ''' Holds boxed CAN_MESSAGE structures in header order. Because the elements are value types,
    ''' changing a field of a copy taken from this list has no effect until the copy is written back
    ''' with Item(index) = copy, which Process_CAN_Signal does for the counter resets. Members that
    ''' are references, such as CAN_SIGNALS, CAN_DATA and the controls, are shared by every copy.
    ''' </summary>
    Public CAN_Database As ArrayList
    ''' <summary>
    ''' Selects the bit layout used by Set_Raw_Data_value and Get_Raw_Data_Value and the notation
    ''' text on each message tab. It starts as Intel forward lsb and only the title line changes it,
    ''' so headers read before the title line get the Intel label.
    ''' </summary>
    Public DataNotation As Integer = CAN3_Simulator.CAN3Format.IntelForwardlsb
    Public FileValidation As Boolean
    Public VersionValidation As Boolean
    ''' <summary>
    ''' Set to True only at the end of New_IC, after the whole file was read and no line was
    ''' rejected. It stays False when the signature check stops the load early.
    ''' </summary>
    Public Database_Ready As Boolean
    ''' <summary>
    ''' Collects the raw text of every line that Process_Line rejected, in file order. New_IC clears
    ''' it at the start of each load, and Get_Syntax_Error hands out this same list.
    ''' </summary>
    Dim syntaxError As New ArrayList
    ''' <summary>
    ''' Maps a Motorola forward lsb number to the right shift that Get_Raw_Data_Value applies to the
    ''' 64-bit value in which data(0) is the most significant byte. lsb 0 to 7 give shifts 56 to 63,
    ''' which are the bits of data(0), and lsb 8 gives 48, which is bit 0 of data(1). The table
    ''' keeps the bit number within a byte and reverses the byte order. lsb must be 0 to 63 or the
    ''' lookup throws.
    ''' </summary>
    Dim motorola_forward_lsb() As Integer = {56, 57, 58, 59, 60, 61, 62, 63, _
                                             48, 49, 50, 51, 52, 53, 54, 55, _
                                             40, 41, 42, 43, 44, 45, 46, 47, _
                                             32, 33, 34, 35, 36, 37, 38, 39, _
                                             24, 25, 26, 27, 28, 29, 30, 31, _
                                             16, 17, 18, 19, 20, 21, 22, 23, _
                                             8, 9, 10, 11, 12, 13, 14, 15, _
                                             0, 1, 2, 3, 4, 5, 6, 7}
    ''' <summary>
    ''' Identity table: Intel lsb n shifts by n, because in Get_Raw_Data_Value data(0) is already
    ''' the least significant byte. The lookup still limits lsb to 0 to 63.
    ''' </summary>
    Dim intel_standard_lsb() As Integer = {0, 1, 2, 3, 4, 5, 6, 7, _
                                           8, 9, 10, 11, 12, 13, 14, 15, _
                                           16, 17, 18, 19, 20, 21, 22, 23, _
                                           24, 25, 26, 27, 28, 29, 30, 31, _
                                           32, 33, 34, 35, 36, 37, 38, 39, _
                                           40, 41, 42, 43, 44, 45, 46, 47, _
                                           48, 49, 50, 51, 52, 53, 54, 55, _
                                           56, 57, 58, 59, 60, 61, 62, 63}
    ''' <summary>
    ''' New_IC chooses this from the first two bytes and DM_sReadUnicodeChar reads it. True means
    ''' each character is a pair of bytes; False means one byte per character.
    ''' </summary>
    Dim boIniFileUnicodeFormat As Boolean
    ''' <summary>
    ''' In one-byte mode this flag toggles on every byte, so DM_sReadUnicodeChar alternates between
    ''' XOR with 123 and XOR with 255. It must be cleared whenever file 1 is reopened, so that the
    ''' first byte is again taken with 123.
    ''' </summary>
    Dim boFileRdOddChar As Boolean

    ''' <summary>
    ''' Resets the public state and parses the file at once. There is no separate load call, so an
    ''' object built here reflects one finished or aborted pass over file_name.
    ''' </summary>
    Public Sub New(ByVal file_name As String)
        MyBase.New()

        FileName = file_name
        Database_Ready = False
        FileValidation = False
        DataNotation = CAN3_Simulator.CAN3Format.IntelForwardlsb
        Project_Title = ""

        ' Load all the Data
        New_IC()
    End Sub

    ''' <summary>
    ''' Parses the file in two passes over file number 1. The first pass reads just enough to choose
    ''' between one-byte and two-byte characters and to check the 'WT' signature. The second reopens
    ''' the file from the start, builds lines and sends each one to Process_Line. It ends by filling
    ''' each message's signal table and setting Database_Ready. Calling it again replaces
    ''' CAN_Database but keeps the current DataNotation, Project_Title and flags until the title
    ''' line is met again.
    ''' </summary>
    Public Sub New_IC()
        ' This procedure utilized the most fastest algorithmn in Processing Data File

        CAN_Database = New ArrayList

        ' Initialize Variables
        Dim index As Integer
        Dim input_char As String

        ' File number 1 is fixed here and is also the number DM_sReadUnicodeChar reads from. That
        ' method therefore works only between this method's FileOpen and FileClose calls.
        FileOpen(1, FileName, OpenMode.Binary, OpenAccess.Read)

        ' 1.要先開啟檔案,檢查編碼模式是何種
        '---------------------------------------------------------------------------
        ' check first 2 byte of Inifile, if "WT" it is not Unicode.
        Dim bytTempA As Byte
        Dim bytTempB As Byte
        ' In one-byte mode the first byte is taken with XOR 123 and the second with XOR 255, the
        ' same alternation DM_sReadUnicodeChar applies later. If the two results spell 'WT' in any
        ' letter case, the file is read as one byte per character.
        FileGet(1, bytTempA)
        bytTempA = bytTempA Xor 123     '= value of first char 
        FileGet(1, bytTempB)            '= value of second char
        bytTempB = bytTempB Xor 255
        Dim strNewLine1 As String = Chr(bytTempA) + Chr(bytTempB)
        If strNewLine1.ToUpper.Equals("WT") Then
            boIniFileUnicodeFormat = False
        Else
            ' Otherwise the file is taken as two bytes per character. It is reopened so that
            ' reading starts again at byte 0, and the first two characters are decoded through
            ' DM_sReadUnicodeChar with the two-byte flag set, which gives the signature text
            ' checked below.
            FileClose(1)
            boIniFileUnicodeFormat = True
            strNewLine1 = ""
            FileOpen(1, FileName, OpenMode.Binary, OpenAccess.Read)
            strNewLine1 += DM_sReadUnicodeChar()
            strNewLine1 += DM_sReadUnicodeChar()
        End If
        '---------------------------------------------------------------------------

        ' 2.要重新開啟檔案去讀檔和處理
        '---------------------------------------------------------------------------
        FileClose(1)                       'Reset File start Position
        boFileRdOddChar = False            'Reset Unicode char 
        Dim strNewLine As String = ""      'carriage return or linefeed char
        index = 0
        ' The error list is cleared before the signature check, so a file that fails the check
        ' leaves the list empty.
        syntaxError.Clear()

        'File signature validation ("WT")
        If Not (strNewLine1.ToUpper.Equals("WT")) Then
            ' A bad signature ends the load with CAN_Database empty and Database_Ready still False
            ' from the constructor. Nothing is added to syntaxError in this case, so callers must
            ' test Database_Ready and not only the error list.
            MessageBox.Show("Invalid Parameter (INI) file,", "Parameter (INI) File Validataion", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        '--------------------------------------------------------------------------
        'End of signature validation

        '-------------------------------------------------------------------------
        ' Read all configuration in a loop
        '-------------------------------------------------------------------------
        ' Open *.ini file 
        FileOpen(1, FileName, OpenMode.Binary, OpenAccess.Read)

        ' The reread starts at byte 0, which in one-byte mode must be taken with XOR 123, so the
        ' alternation flag is cleared right before the loop. A stale True would put every byte on
        ' the wrong XOR value.
        boFileRdOddChar = False            'Reset Unicode char 
        input_char = ""

        ' Read the buffer and process buffer in a loop
        Do While Not EOF(1)
            ' Each call returns one character, or the text 'NewLine' when the decoded byte
            ' (one-byte mode) or byte pair (two-byte mode) is zero. A line is the text gathered
            ' between such markers, or from the start of the file up to the first one.
            input_char = DM_sReadUnicodeChar()
            If input_char = "NewLine" Then
                ' Lines of six characters or fewer are dropped without a check, so short fragments
                ' never reach Process_Line or the error list. Text after the last marker is never
                ' processed, because the loop ends at end of file without handing over what is
                ' left in strNewLine. The file's last line must therefore also end with a marker.
                If Len(strNewLine) > 6 Then
                    index += 1
                    ' index only counts the lines passed on. A rejected line is stored as it
                    ' stands and parsing goes on with the next line, so one bad line does not stop
                    ' the load.
                    If Not Process_Line(strNewLine) Then syntaxError.Add(strNewLine)
                    strNewLine = ""
                Else
                    strNewLine = ""
                End If
                ' Clearing input_char keeps the word 'NewLine' from being appended to the next
                ' line by the statement below.
                input_char = ""
            End If

            strNewLine += input_char
        Loop

        ' Perform general Check
        FileClose(1)

        ' A second pass over the finished database adds one row per signal to the message's
        ' ListView, in signal order. The first four columns get name, lsb, bits and type, and the
        ' remaining array entries are left unset.
        For i As Integer = 0 To CAN_Database.Count - 1
            Dim temparray(6) As String
            For k As Integer = 0 To CAN_Database(i).CAN_SIGNALS.Count - 1
                temparray(0) = CAN_Database(i).CAN_SIGNALS(k).CAN_SIGNAL_NAME
                temparray(1) = CAN_Database(i).CAN_SIGNALS(k).CAN_SIGNAL_LSB
                temparray(2) = CAN_Database(i).CAN_SIGNALS(k).CAN_SIGNAL_BITS
                temparray(3) = CAN_Database(i).CAN_SIGNALS(k).CAN_SIGNAL_TYPE

                Dim item As ListViewItem
                item = New ListViewItem(temparray)
                CAN_Database(i).CAN_SIGNAL_TABLE.Items.Add(item)
            Next
        Next

        ' Any rejected line makes the database not ready, even though the messages and signals
        ' that were accepted stay in CAN_Database.
        If syntaxError.Count <= 0 Then
            Database_Ready = True
        Else
            Database_Ready = False
        End If
    End Sub

    ''' <summary>
    ''' Routes one line by its content: a line containing the file title text anywhere, in any case,
    ''' is the title line; a line starting with '@' is a message header, and every '@' in it is
    ''' removed before the comma split; any other non-blank line is a signal. It returns False only
    ''' when the chosen branch fails. The title line should come first, because
    ''' Process_CAN_ID_Header reads DataNotation when it builds each tab label.
    ''' </summary>
    Public Function Process_Line(ByVal line As String) As Boolean
        Dim executed As Boolean = True

        ' The title test runs on the whole line before the '@' test, so an '@' header or a signal
        ' line that contains the title text is handled as a title line.
        If line.ToUpper.IndexOf("WT CAN MESSAGE DATA INITIALISATION FILE") >= 0 Then
            ' The title must be in the first comma field for the file to count as valid. A line
            ' that mentions it only in a later field sets FileValidation to False and is rejected.
            Try
                'Validate File
                If line.Split(",")(0).TrimStart.TrimEnd.ToUpper.IndexOf("WT CAN MESSAGE DATA INITIALISATION FILE") >= 0 Then
                    FileValidation = True
                    executed = True
                Else
                    FileValidation = False
                    executed = False
                    Return executed
                End If

                'Validate the data version
                If line.Split(",")(1).TrimStart.TrimEnd.ToUpper.IndexOf("11060901") >= 0 Then
                    VersionValidation = True
                    executed = True
                Else
                    ' A missing version code only clears this flag; executed stays True and the
                    ' line is still accepted.
                    VersionValidation = False
                End If

                ' The title is the third comma field, trimmed. A title that contains commas keeps
                ' only its first part, and the next part is taken as the notation code. Fields are
                ' read in order, so with fewer than four fields an index throws and the line is
                ' rejected, while the flags and title set before the throw keep their values.
                Project_Title = line.Split(",")(2).TrimStart.TrimEnd

                Dim notation As String = line.Split(",")(3).TrimStart.TrimEnd
                ' Only these three codes change DataNotation; any other text leaves it unchanged.
                ' These three are also the only notations Set_Raw_Data_value and
                ' Get_Raw_Data_Value act on.
                If notation = "MN_FLSB" Then
                    DataNotation = CAN3_Simulator.CAN3Format.MotorolaForwardlsb
                ElseIf notation = "MN_BLSB" Then
                    DataNotation = CAN3_Simulator.CAN3Format.MotorolaBackwardlsb
                ElseIf notation = "IN_FLSB" Then
                    DataNotation = CAN3_Simulator.CAN3Format.IntelForwardlsb
                End If
            Catch ex As Exception
                executed = False
                Return executed
            End Try
        ElseIf line.StartsWith("@") Then
            'CAN ID Header found
            Dim buffer() As String = line.Replace("@", "").Split(",")

            ' Process Line
            If Process_CAN_ID_Header(buffer) Then
                executed = True
            Else
                executed = False
                Return executed
            End If
        Else
            ' Every other line is a signal definition. New_IC passes on only lines longer than six
            ' characters, so the blank case here is reached only by a line made of whitespace,
            ' which succeeds without changing anything.
            If Not line.Trim.Equals("") Then
                ' Process Data Signal
                If Process_CAN_Signal(line) Then
                    executed = True
                Else
                    executed = False
                    Return executed
                End If
            End If
        End If

        Return executed
    End Function

    ''' <summary>
    ''' Parses one signal line, attaches the signal to the message whose ID is in the first field,
    ''' and builds the display controls for its type. The fields are id, name, lsb, bits and startup
    ''' value, then an optional type code with type-specific fields from index 5 on, optionally
    ''' followed by a {comment}. The ID must match a header read earlier; otherwise message_index is
    ''' -1, indexing CAN_Database with it throws, and the line is rejected. A missing field or a
    ''' number that does not parse also returns False.
    ''' </summary>
    Public Function Process_CAN_Signal(ByVal line As String) As Boolean
        Dim executed As Boolean
        Dim CanSignalComment As String

        Try
            'Process Data Signal Here
            Dim pos3, pos4 As Integer
            ' InStr counts from 1 and returns 0 when the character is absent, so the comment is
            ' split off only when both braces are present. Example:
            ' '256,Speed,0,16,0,F,(D)*0.1,km/h{wheel speed}' gives refer_line
            ' '256,Speed,0,16,0,F,(D)*0.1,km/h' and temp_line 'wheel speed'.
            pos3 = InStr(line, "{", CompareMethod.Binary)
            pos4 = InStr(line, "}", CompareMethod.Binary)

            ' Get Signal Description
            Dim temp_line As String
            Dim refer_line As String
            Dim buffer() As String
            If pos3 <> 0 And pos4 <> 0 Then
                refer_line = Mid(line, 1, pos3 - 1) & ""
                temp_line = Mid(line, pos3 + 1, pos4 - pos3 - 1)
                buffer = refer_line.Split(",")
            Else
                buffer = line.Split(",")
                temp_line = ""
            End If

            ' Prepare the CAN Signal
            Dim can_id As Integer = Convert.ToInt32(buffer(0))
            ' can_message is a copy of the stored structure, or a value with every field at its
            ' default when no message has this ID. Its counter fields are therefore written back
            ' into CAN_Database below. Its CAN_SIGNALS list is a shared reference, so signals are
            ' added through CAN_Database(message_index) and reach the stored message.
            Dim can_message As CAN_MESSAGE = Get_CAN_Message(can_id)
            Dim message_index As Integer = CAN_Database.IndexOf(can_message)

            ' The signal is built as a local structure value. Initialize sets lsb and bits to -1
            ' and the conditional value to Int64.MaxValue, which later code reads as 'no
            ' conditional value set'.
            Dim signal As New CAN_SIGNAL
            signal.Initialize()
            signal.CAN_SIGNAL_NAME = buffer(1)
            signal.CAN_SIGNAL_LSB = Convert.ToInt32(buffer(2))
            signal.CAN_SIGNAL_BITS = Convert.ToInt32(buffer(3))
            signal.CAN_SIGNAL_STARTUP_VALUE = Convert.ToInt64(buffer(4))
            ' Check Signal Type & Formula
            If buffer.Length - 1 > 4 Then
                ' Reached only when there is a sixth field. The type code is compared after
                ' trimming and upper-casing, so ' rc ' counts as RC. With only five fields this
                ' block is skipped: the type stays empty, no comment is attached, and the control
                ' Select below matches no case, so the signal gets no controls.
                Dim type As String = buffer(5).ToUpper.TrimStart.TrimEnd
                Select Case type
                    Case "S"
                        signal.CAN_SIGNAL_TYPE = "S"  ' Spare Signal - no formula needed
                        executed = True
                    Case "RC"
                        Dim FormulaDefaultValue As String
                        Dim formulaDefaultDescription As String
                        ' Rolling Counter
                        signal.CAN_SIGNAL_TYPE = "RC" ' Rolling Counter
                        signal.Counter_Update = False           ' Inital must set a false value
                        ' can_message is a value copy, so this counter reset reaches the stored
                        ' message only through the assignment on the next line. Every RC, AC or CS
                        ' signal of the message repeats the reset.
                        can_message.CAN_CounterRC = 0        ' Inital Value at 0 
                        CAN_Database.Item(message_index) = can_message
                        ' Rolling counter fields are 6 formula, 7 unit and 8 interval in
                        ' milliseconds, all required, and an optional 9 'value=description'. A
                        ' missing required field throws and the line is rejected.
                        signal.CAN_SIGNAL_Formula = buffer(6).TrimStart.TrimEnd
                        signal.CAN_SIGNAL_UNIT = signal.CAN_SIGNAL_UNIT + buffer(7).TrimStart.TrimEnd
                        signal.ROLLING_COUNTER_INTERVAL = Convert.ToInt64(buffer(8).TrimStart.TrimEnd)
                        ' Check the presence of Default Value (added 18 Oct 2003)#2
                        If buffer.Length - 1 >= 9 Then
                            ' Only a field containing '=' counts. '15 = Error' gives value 15 and
                            ' description 'Error' after trimming. A left side that is not a number
                            ' makes Convert.ToInt64 throw and rejects the whole line.
                            If buffer(9).IndexOf("=") >= 0 Then
                                FormulaDefaultValue = buffer(9).Split("=")(0).TrimStart.TrimEnd
                                formulaDefaultDescription = buffer(9).Split("=")(1).TrimStart.TrimEnd
                                signal.CAN_FORMULA_DEFAULT_DESCRIPTION = formulaDefaultDescription
                                signal.CAN_FORMULA_DEFAULT_VALUE = Convert.ToInt64(FormulaDefaultValue)
                            End If
                        End If
                        ' End of changes add(18 Oct 2003)#2
                        ' should check the roller_counter_interval
                        If signal.ROLLING_COUNTER_INTERVAL = 0 Then
                            ' A zero interval is reported in a message box and replaced by 100 ms,
                            ' and the line is still accepted.
                            Dim ErrMsg As String = "Error: Roller Counter: " + signal.CAN_SIGNAL_NAME + vbCrLf
                            ErrMsg = ErrMsg + "     -> Interval cannot be 0; using 100ms as default"
                            MsgBox(ErrMsg)
                            signal.ROLLING_COUNTER_INTERVAL = 100
                        End If
                        executed = True
                    Case "AC"
                        ' Auto Counter
                        signal.CAN_SIGNAL_TYPE = "AC" ' Auto Counter
                        signal.Counter_Update = False           ' Inital must set a false value
                        ' The auto counter needs no further fields; only the message's AC counter
                        ' is reset on the copy and written back.
                        can_message.CAN_CounterAC = 0        ' Inital Value at 0 
                        CAN_Database.Item(message_index) = can_message
                        executed = True
                    Case "F"
                        signal.CAN_SIGNAL_TYPE = "F"
                        ' Formula fields are 6 formula text and 7 unit, both required, and an
                        ' optional 8 'value=description'. The formula text is what
                        ' Get_Calculated_Value takes, with '(D)' replaced by the raw value.
                        signal.CAN_SIGNAL_Formula = buffer(6).TrimStart.TrimEnd
                        signal.CAN_SIGNAL_UNIT = buffer(7).TrimStart.TrimEnd
                        ' Check the presence of Default Value (added 18 Oct 2003)#1 
                        Dim formulaDefaultValue As String
                        Dim formulaDefaultDescription As String
                        If buffer.Length - 1 >= 8 Then
                            If buffer(8).IndexOf("=") >= 0 Then
                                formulaDefaultValue = buffer(8).Split("=")(0).TrimStart.TrimEnd
                                formulaDefaultDescription = buffer(8).Split("=")(1).TrimStart.TrimEnd
                                signal.CAN_FORMULA_DEFAULT_DESCRIPTION = formulaDefaultDescription
                                signal.CAN_FORMULA_DEFAULT_VALUE = Convert.ToInt64(formulaDefaultValue)
                            End If
                        End If
                        ' End of changes add(18 Oct 2003)#1
                        executed = True
                    Case "V"
                        ' The value table has one entry per raw value. bits is capped at 8 so the
                        ' table has at most 256 entries; a 3-bit signal gets entries 0 to 7. Each
                        ' entry starts as its own number with 'Undefined Value', and fields from
                        ' index 6 on fill in descriptions. The cap changes CAN_SIGNAL_BITS itself,
                        ' so the lsb/bits label and the combo box built later use the capped
                        ' width.
                        signal.CAN_SIGNAL_TYPE = "V"

                        ' Verify value 
                        If signal.CAN_SIGNAL_BITS > 8 Then signal.CAN_SIGNAL_BITS = 8

                        ' Math.Pow returns a Double, and ReDim takes 2^bits - 1 as the upper
                        ' bound: 255 for 8 bits, giving 256 slots, and 0 for 0 bits, giving one
                        ' slot.
                        ReDim signal.CAN_SIGNAL_VALUE(Math.Pow(2, signal.CAN_SIGNAL_BITS) - 1)
                        ReDim signal.CAN_SIGNAL_VALUE_DESCRIPTION(Math.Pow(2, signal.CAN_SIGNAL_BITS) - 1)
                        Dim index As Integer

                        For index = 0 To signal.CAN_SIGNAL_VALUE.Length - 1
                            signal.CAN_SIGNAL_VALUE(index) = index
                            signal.CAN_SIGNAL_VALUE_DESCRIPTION(index) = "Undefined Value"
                        Next

                        Dim count As Integer = buffer.Length - 1
                        Dim temp, temp2 As String
                        For index = 6 To count

                            If buffer(index).Trim.Equals("") Then Continue For

                            ' Bracketed fields set defaults. '[Default=Reserved]', with the word
                            ' in any case anywhere before '=', sets the catch-all text for values
                            ' without their own description; '[3=Fault]' sets the conditional
                            ' value 3 with the text 'Fault'. The key is the text from the second
                            ' character up to '=', and the last character is dropped from the
                            ' description, so the brackets must be the first and last characters.
                            ' A bracketed field without '=' rejects the line.
                            If buffer(index).IndexOf("[") >= 0 And buffer(index).IndexOf("]") >= 0 Then
                                If buffer(index).IndexOf("=") >= 0 Then

                                    temp = buffer(index).Substring(1, buffer(index).IndexOf("=") - 1)

                                    If temp.ToUpper.IndexOf("DEFAULT") >= 0 Then
                                        signal.CAN_GENERAL_OTHER_DEFAULT_DESCRIPTION = buffer(index).Remove(0, buffer(index).IndexOf("=") + 1)
                                        signal.CAN_GENERAL_OTHER_DEFAULT_DESCRIPTION = signal.CAN_GENERAL_OTHER_DEFAULT_DESCRIPTION.Substring(0, signal.CAN_GENERAL_OTHER_DEFAULT_DESCRIPTION.Length - 1)
                                        Continue For
                                    End If

                                    signal.CAN_FORMULA_DEFAULT_DESCRIPTION = buffer(index).Remove(0, buffer(index).IndexOf("=") + 1)
                                    signal.CAN_FORMULA_DEFAULT_DESCRIPTION = signal.CAN_FORMULA_DEFAULT_DESCRIPTION.Substring(0, signal.CAN_FORMULA_DEFAULT_DESCRIPTION.Length - 1)
                                    signal.CAN_FORMULA_DEFAULT_VALUE = Convert.ToInt64(temp)
                                Else
                                    Return False
                                End If

                            ElseIf buffer(index).IndexOf("{") >= 0 Or buffer(index).IndexOf("}") >= 0 Then
                                ' A single brace can remain here only when the line had one brace
                                ' but not both, because a complete {comment} was cut off before
                                ' the split. Such fields are ignored.
                                Continue For
                            Else
                                ' A plain field must have the form 'number=description';
                                ' '2=Neutral' sets entry 2. A field with no '=', a key that is not
                                ' a number, or a negative key throws and rejects the whole line.
                                temp = buffer(index)
                                temp2 = temp.Split("=")(0)
                                Dim position As Integer = Convert.ToInt32(temp2)

                                ' A number above the table's upper bound is reported and skipped
                                ' without rejecting the line. With 2 bits the upper bound is 3, so
                                ' '5=Open' raises the warning, which names a range of 3.
                                If position > UBound(signal.CAN_SIGNAL_VALUE) Then
                                    Dim ErrMsg As String = "Value signal name: " + signal.CAN_SIGNAL_NAME + vbCrLf
                                    ErrMsg += "Value bit length is " & Str(signal.CAN_SIGNAL_BITS)
                                    ErrMsg += ", which has maximum range of " & Str(Math.Pow(2, signal.CAN_SIGNAL_BITS) - 1) & vbCrLf & vbCrLf
                                    ErrMsg += "The value of this condition <" & buffer(index) & "> is out of range & will be ignored !"
                                    MsgBox(ErrMsg, MsgBoxStyle.Critical, "Warning")
                                Else
                                    signal.CAN_SIGNAL_VALUE(position) = position
                                    signal.CAN_SIGNAL_VALUE_DESCRIPTION(position) = temp.Split("=")(1)
                                End If
                            End If
                        Next

                        ' Further processing those unknown signal tag
                        For index = 0 To signal.CAN_SIGNAL_VALUE.Length - 1
                            ' Entries still marked 'Undefined Value' are filled from the defaults.
                            ' The entry whose number equals the conditional value takes the
                            ' conditional description, and any other entry takes the catch-all
                            ' text when one was given. Each entry's value equals its index, so
                            ' with '[3=Fault]' and '[Default=Reserved]' on a 2-bit signal with no
                            ' plain fields, entry 3 becomes 'Fault' and entries 0 to 2 become
                            ' 'Reserved'.
                            If signal.CAN_SIGNAL_VALUE_DESCRIPTION(index).Equals("Undefined Value") Then
                                If signal.CAN_SIGNAL_VALUE(index) = signal.CAN_FORMULA_DEFAULT_VALUE Then
                                    signal.CAN_SIGNAL_VALUE_DESCRIPTION(index) = signal.CAN_FORMULA_DEFAULT_DESCRIPTION
                                ElseIf Not signal.CAN_GENERAL_OTHER_DEFAULT_DESCRIPTION.Equals("") Then
                                    signal.CAN_SIGNAL_VALUE_DESCRIPTION(index) = signal.CAN_GENERAL_OTHER_DEFAULT_DESCRIPTION
                                End If
                            End If
                        Next

                        ' A second sweep gives the catch-all text to any entry that still reads
                        ' 'Undefined Value' after the loop above.
                        If signal.CAN_GENERAL_OTHER_DEFAULT_DESCRIPTION <> "" Then
                            For index = 0 To signal.CAN_SIGNAL_VALUE.Length - 1
                                If signal.CAN_SIGNAL_VALUE_DESCRIPTION(index) = "Undefined Value" Then
                                    signal.CAN_SIGNAL_VALUE_DESCRIPTION(index) = signal.CAN_GENERAL_OTHER_DEFAULT_DESCRIPTION
                                End If
                            Next
                        End If
                        executed = True
                    Case "B"
                        ' Bit Signal
                        signal.CAN_SIGNAL_TYPE = "B"
                        ' Bit fields start at index 6. '[value=description]' sets the conditional
                        ' value, and 'Bn:description' names bit n, so 'B3:Door open' gives
                        ' position 3 and text 'Door open'. Only the first character before the
                        ' number is dropped, so the prefix must be one character. A position that
                        ' is not a number rejects the line, and a field without ':' uses the whole
                        ' field as its description.
                        Dim count As Integer = buffer.Length - 1
                        For index As Integer = 6 To count
                            If buffer(index).Trim.Equals("") Then Continue For
                            If buffer(index).IndexOf("[") >= 0 And buffer(index).IndexOf("]") >= 0 Then
                                'Default Statement
                                signal.CAN_FORMULA_DEFAULT_DESCRIPTION = buffer(index).Remove(0, buffer(index).IndexOf("=") + 1)
                                signal.CAN_FORMULA_DEFAULT_DESCRIPTION = signal.CAN_FORMULA_DEFAULT_DESCRIPTION.Substring(0, signal.CAN_FORMULA_DEFAULT_DESCRIPTION.Length - 1)
                                Dim temp As String = buffer(index).Substring(1, buffer(index).IndexOf("=") - 1)
                                signal.CAN_FORMULA_DEFAULT_VALUE = Convert.ToInt64(temp)
                            ElseIf buffer(index).IndexOf("{") >= 0 Or buffer(index).IndexOf("}") >= 0 Then
                                Continue For
                            Else
                                Dim pos As Integer = Convert.ToInt32(buffer(index).Split(":")(0).Remove(0, 1))
                                Dim desc As String = buffer(index).Remove(0, buffer(index).IndexOf(":") + 1)
                                ' Adding Into Signal Bit Position & Bit Description
                                If signal.CAN_SIGNAL_BIT_POSITION Is Nothing Then
                                    Dim p(0) As Integer
                                    signal.CAN_SIGNAL_BIT_POSITION = p
                                    Dim s(0)() As String
                                    signal.CAN_SIGNAL_BIT_DESCRIPTION = s
                                    Dim temp(1) As String
                                    signal.CAN_SIGNAL_BIT_DESCRIPTION(0) = temp
                                    ' Resize the Bit Description String
                                    signal.CAN_SIGNAL_BIT_POSITION(0) = Convert.ToInt32(pos)
                                    signal.CAN_SIGNAL_BIT_DESCRIPTION(0)(0) = desc
                                Else
                                    ' Resize Bit Position Integer Array
                                    Dim p() As Integer = signal.CAN_SIGNAL_BIT_POSITION
                                    ' ReDim Preserve to the current Length adds exactly one slot
                                    ' at the end, for example from 2 entries to 3, and keeps the
                                    ' earlier values.
                                    ReDim Preserve p(signal.CAN_SIGNAL_BIT_POSITION.Length)
                                    signal.CAN_SIGNAL_BIT_POSITION = p
                                    ' Resize Bit Description String Array
                                    Dim s()() As String = signal.CAN_SIGNAL_BIT_DESCRIPTION
                                    ReDim Preserve s(signal.CAN_SIGNAL_BIT_DESCRIPTION.Length)
                                    signal.CAN_SIGNAL_BIT_DESCRIPTION = s
                                    Dim temp() As String = signal.CAN_SIGNAL_BIT_DESCRIPTION(signal.CAN_SIGNAL_BIT_DESCRIPTION.Length - 1)
                                    ReDim Preserve temp(1)
                                    signal.CAN_SIGNAL_BIT_DESCRIPTION(signal.CAN_SIGNAL_BIT_DESCRIPTION.Length - 1) = temp
                                    ' Assign the value into it
                                    signal.CAN_SIGNAL_BIT_POSITION(signal.CAN_SIGNAL_BIT_POSITION.Length - 1) = pos
                                    signal.CAN_SIGNAL_BIT_DESCRIPTION(signal.CAN_SIGNAL_BIT_DESCRIPTION.Length - 1)(0) = desc
                                End If
                            End If
                        Next
                        executed = True
                    Case "CS"
                        ' CheckSum Signal
                        signal.CAN_SIGNAL_TYPE = "CS"
                        signal.Counter_Update = False           'Inital must set a false value
                        ' Checksum fields are 6 formula and an optional 8 'value=description'.
                        ' Field 7 is not read here and no unit is set, so the unit label built
                        ' later shows the empty unit from Initialize.
                        signal.CAN_SIGNAL_Formula = buffer(6).TrimStart.TrimEnd
                        Dim defaultvalue As String
                        Dim description As String
                        If buffer.Length - 1 >= 8 Then
                            If buffer(8).IndexOf("=") >= 0 Then
                                defaultvalue = buffer(8).Split("=")(0).TrimStart.TrimEnd
                                description = buffer(8).Split("=")(1).TrimStart.TrimEnd
                                signal.CAN_FORMULA_DEFAULT_DESCRIPTION = description
                                signal.CAN_FORMULA_DEFAULT_VALUE = Convert.ToInt64(defaultvalue)
                            End If
                        End If
                        ' Resets the message's CS counter on the copy, which the next line writes
                        ' back into the list.
                        can_message.CAN_CounterCS = 0
                        CAN_Database.Item(message_index) = can_message
                        executed = True
                    Case "G"
                        ' General Default Statement
                        ' Added feature was added (25-May-2006)
                        signal.CAN_SIGNAL_TYPE = "G"
                        ' Each non-blank field from index 6 that contains no brace is appended,
                        ' with a line break, to the general description. Because the line was
                        ' split on commas, a sentence with commas is stored as several lines. The
                        ' string starts as Nothing, which VB concatenation treats as empty.
                        Dim count As Integer = buffer.Length - 1
                        For index As Integer = 6 To count
                            If buffer(index).Trim.Equals("") Then Continue For
                            If buffer(index).IndexOf("{") >= 0 Or buffer(index).IndexOf("}") >= 0 Then
                                Continue For
                            Else
                                signal.CAN_GENERAL_DEFAULT_DESCRIPTION += buffer(index) + vbCrLf
                            End If
                        Next
                        executed = True
                    Case Else
                        ' An unknown type code leaves the type empty and jumps past the comment
                        ' step. The signal is then stored without a comment or controls, and the
                        ' line still counts as accepted.
                        executed = True
                        GoTo Add_Into_Database
                End Select

                ' Added Comments + Information
                If line.IndexOf("{") >= 0 And line.IndexOf("}") >= 0 Then
                    ' The comment is attached only for a recognised type, because the GoTo above
                    ' skips this step.
                    signal.Signal_Comment = temp_line
                End If
            End If

' Every path that gets here adds the signal at the end of the message's shared list, so indx is
' the last index, which lets each case below put the finished copy back at the same place. An
' exception after this Add leaves this first entry in the list while the line is still reported as
' rejected.
Add_Into_Database:
            ' Add Into Data Base
            Dim indx As Integer = CAN_Database(message_index).CAN_SIGNALS.Add(signal)

            ' Add CAN Signal Object Here
            Dim SignalNamePosition As New Point(8, 4)
            Dim SignalNameSize As New Size(300, 17)

            Dim SignalNameColor As Color = Color.Black
            Dim SignalNameFont As Font = New Font("Comic Sans MS", 8, FontStyle.Bold)

            Dim lsbPosition As New Point(8, 24)
            Dim lsbSize As New Size(100, 17)
            Dim lsbColor As Color = Color.Black
            Dim lsbFont As Font = New Font("Comic Sans MS", 8, FontStyle.Regular)

            Dim signalRadioGrpPos As New Point(110, 24)
            Dim signalRadioGrpSize As New Size(200, 20)
            Dim signalRadioBtnFont As Font = New Font("Comic Sans MS", 8, FontStyle.Regular)

            Dim lblPosition As New Point(400, 4)

            Dim TextPosition As New Point(8, 68)
            Dim TextSize As New Size(350, 90)
            Dim textcolor As Color = SystemColors.ControlLight

            ' Every type gets two text boxes. tbComment on the left receives text generated from
            ' the parsed fields, such as conditional values and value tables; rtbSignalComment on
            ' the right shows the {comment} from the file. Both start as '( blank )'.
            Dim rtbSignalComment As New RichTextBox
            rtbSignalComment.Font = New Font("Comic Sans MS", 8, FontStyle.Regular)
            rtbSignalComment.BackColor = SystemColors.ControlLight
            rtbSignalComment.Location = New Point(lblPosition.X, 93)
            rtbSignalComment.AutoSize = False
            rtbSignalComment.ReadOnly = True
            rtbSignalComment.BorderStyle = BorderStyle.None
            rtbSignalComment.Size = New Size(336 - 18, 77)
            rtbSignalComment.Multiline = True
            rtbSignalComment.ScrollBars = RichTextBoxScrollBars.Vertical
            rtbSignalComment.WordWrap = True
            rtbSignalComment.Text = "( blank )"

            Dim commentLabel As New Label
            commentLabel.Font = signalRadioBtnFont
            commentLabel.BackColor = Color.LightGray
            commentLabel.Text = "Supplementary Info:"
            commentLabel.Location = New Point(8, 65)

            Dim supplementLabel As New Label
            supplementLabel.Font = signalRadioBtnFont
            supplementLabel.BackColor = Color.LightGray
            supplementLabel.Text = "Comment:"
            supplementLabel.Location = New Point(lblPosition.X, 80)

            Dim tbComment As New TextBox
            tbComment.Size = TextSize
            tbComment.Location = New Point(8, 80)
            tbComment.Font = New Font("Comic Sans MS", 7.5, FontStyle.Regular)
            tbComment.ReadOnly = True
            tbComment.BorderStyle = BorderStyle.None
            tbComment.BackColor = textcolor
            tbComment.WordWrap = False
            tbComment.Multiline = True
            tbComment.ScrollBars = ScrollBars.Vertical
            tbComment.Text = "( blank )"

            ' Builds the controls for the signal's type and stores them in CAN_SIGNAL_OBJECT; this
            ' code creates them without adding them to any container. The slot layout depends on
            ' the type. RC, S, AC and G put the scroll bar in slot 1 and the up-down box in slot
            ' 4. F and CS use the same two slots and add labels in slots 5, 6 and 8. RC alone adds
            ' its Timer in slot 9. V and B put their ComboBox or CheckedListBox in slot 1.
            Select Case signal.CAN_SIGNAL_TYPE
                Case "RC"
                    Dim q_radiobtngrp As New Label
                    Dim q_btn1 As Label
                    Dim q_btn2 As Label

                    q_radiobtngrp.Location = signalRadioGrpPos
                    q_radiobtngrp.Size = signalRadioGrpSize
                    q_radiobtngrp.Font = signalRadioBtnFont

                    q_btn1 = New Label
                    q_btn1.Font = SignalNameFont
                    q_btn1.Size = SignalNameSize
                    q_btn1.ForeColor = SignalNameColor
                    q_btn1.Location = SignalNamePosition
                    If (signal.CAN_SIGNAL_NAME.Length > 1000) Then
                        q_btn1.Text = signal.CAN_SIGNAL_NAME.Substring(0, 100)
                    Else
                        q_btn1.Text = signal.CAN_SIGNAL_NAME
                    End If

                    q_btn2 = New Label
                    q_btn2.Font = lsbFont
                    q_btn2.ForeColor = lsbColor
                    q_btn2.Size = lsbSize
                    q_btn2.Location = lsbPosition
                    q_btn2.Text = "lsb:" + signal.CAN_SIGNAL_LSB.ToString + "    bits:" + signal.CAN_SIGNAL_BITS.ToString

                    If (signal.Signal_Comment.Equals("") = False) Then
                        rtbSignalComment.Text = signal.Signal_Comment & vbCrLf
                    End If

                    ' RC copies its conditional value into the general default fields, and the
                    ' left box shows the interval and that value. Example: interval 100 and
                    ' '15=Error' give 'Interval =  100 ms', then '- Description: Error' and '-
                    ' Value:  15 (0xF)', because Str puts a leading space before numbers that are
                    ' not negative. With no conditional description the box keeps '( blank )'.
                    signal.CAN_GENERAL_DEFAULT_DESCRIPTION = signal.CAN_FORMULA_DEFAULT_DESCRIPTION
                    signal.CAN_GENERAL_DEFAULT_VALUE = signal.CAN_FORMULA_DEFAULT_VALUE

                    If Not (signal.CAN_GENERAL_DEFAULT_DESCRIPTION Is Nothing) Then
                        If (signal.CAN_GENERAL_DEFAULT_DESCRIPTION.TrimEnd.TrimStart.Equals("") = False) Then
                            CanSignalComment = "Interval = " & Str(signal.ROLLING_COUNTER_INTERVAL) & " ms" & vbCrLf & vbCrLf
                            CanSignalComment += "Conditional Value:" & vbCrLf
                            CanSignalComment += "- Description: " + signal.CAN_GENERAL_DEFAULT_DESCRIPTION + vbCrLf
                            CanSignalComment += "- Value: " + Str(signal.CAN_GENERAL_DEFAULT_VALUE) & " (0x"
                            CanSignalComment += Hex(signal.CAN_GENERAL_DEFAULT_VALUE) & ")"
                            tbComment.Text = CanSignalComment
                        End If
                    End If

                    ' Adding Bit Value Label into Form
                    Dim q_lblBitValue As New Label
                    q_lblBitValue.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_lblBitValue.Size = New Size(336, 20)
                    q_lblBitValue.Location = lblPosition
                    q_lblBitValue.TextAlign = ContentAlignment.MiddleLeft
                    q_lblBitValue.Text = "Data Selection/Adjustment:"

                    ' Adding Selected Bit Position Value on the Form
                    Dim q_lblBitValueNo As New Label
                    q_lblBitValueNo.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_lblBitValueNo.Size = New Size(80, 20)
                    q_lblBitValueNo.Location = New Point(q_lblBitValue.Location.X, q_lblBitValue.Location.Y + 25)
                    q_lblBitValueNo.TextAlign = ContentAlignment.MiddleLeft
                    q_lblBitValueNo.Text = 0

                    ' Adding the Horizontal Scroll Bar for Selecting the Bit Position 
                    Dim q_scrollBar As New HScrollBar
                    q_scrollBar.Size = New Size(240, 12)
                    q_scrollBar.Location = New Point(q_lblBitValueNo.Location.X, q_lblBitValueNo.Location.Y + q_lblBitValueNo.Height)
                    q_scrollBar.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_scrollBar.Cursor = Cursors.Hand

                    ' SmallChange and LargeChange of 1 make Maximum itself reachable, since a
                    ' scroll bar's highest user value is Maximum - LargeChange + 1.
                    q_scrollBar.SmallChange = 1
                    q_scrollBar.LargeChange = 1

                    Try
                        ' The scroll range is 0 to 2^bits - 1, for example 0 to 4095 for 12 bits.
                        ' From 32 bits on that number no longer fits an Integer, so CInt throws
                        ' OverflowException and the bar stops at Int32.MaxValue. The up-down box
                        ' below has Decimal limits and keeps the full range.
                        q_scrollBar.Maximum = CInt(Math.Pow(2, signal.CAN_SIGNAL_BITS) - 1)
                    Catch ex As System.OverflowException
                        q_scrollBar.Maximum = Int32.MaxValue
                    End Try

                    q_scrollBar.Minimum = 0

                    ' Adding the Maximum Value for the ScrollBar position 
                    Dim q_lblScrollBarMax As New Label
                    q_lblScrollBarMax.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_lblScrollBarMax.Size = New Size(80, 20)
                    q_lblScrollBarMax.Location = New Point(q_scrollBar.Location.X + q_scrollBar.Width - q_lblScrollBarMax.Width, q_scrollBar.Location.Y - q_lblScrollBarMax.Height)
                    q_lblScrollBarMax.TextAlign = ContentAlignment.MiddleRight
                    ' The caption shows the bar's Maximum after any clamping, so for a 32-bit
                    ' signal it reads 2147483647.
                    q_lblScrollBarMax.Text = q_scrollBar.Maximum.ToString

                    Dim q_numValue As New NumericUpDown
                    ' Set the Maximum Value for the NumeriUpDown menu
                    q_numValue.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_numValue.Size = New Size(74, 20)
                    q_numValue.Location = New Point(q_scrollBar.Location.X + q_scrollBar.Width + 2, q_scrollBar.Location.Y - 10)
                    q_numValue.TextAlign = HorizontalAlignment.Center
                    q_numValue.Maximum = Math.Pow(2, signal.CAN_SIGNAL_BITS) - 1
                    q_numValue.Minimum = 0

                    ' Counter Parameters : to determine counter interval in update
                    Dim counterTimer As New Timer
                    ' The counter timer only receives its interval here, which is 100 when the
                    ' file gave 0. A new Timer does not run until it is started.
                    counterTimer.Interval = signal.ROLLING_COUNTER_INTERVAL

                    ReDim signal.CAN_SIGNAL_OBJECT(12)
                    signal.CAN_SIGNAL_OBJECT(0) = q_btn1
                    signal.CAN_SIGNAL_OBJECT(1) = q_scrollBar
                    signal.CAN_SIGNAL_OBJECT(2) = q_lblBitValueNo
                    signal.CAN_SIGNAL_OBJECT(3) = q_lblScrollBarMax
                    signal.CAN_SIGNAL_OBJECT(4) = q_numValue
                    signal.CAN_SIGNAL_OBJECT(5) = q_btn2
                    signal.CAN_SIGNAL_OBJECT(6) = tbComment
                    signal.CAN_SIGNAL_OBJECT(7) = q_lblBitValue
                    signal.CAN_SIGNAL_OBJECT(8) = q_radiobtngrp
                    signal.CAN_SIGNAL_OBJECT(9) = counterTimer
                    signal.CAN_SIGNAL_OBJECT(10) = rtbSignalComment
                    signal.CAN_SIGNAL_OBJECT(11) = supplementLabel
                    signal.CAN_SIGNAL_OBJECT(12) = commentLabel

                    ' The ArrayList holds the boxed copy made at the Add above, so it does not see
                    ' the controls just stored in the local structure. Removing entry indx and
                    ' adding the updated value puts the signal back in the same last position.
                    CAN_Database.Item(message_index).CAN_SIGNALS.RemoveAt(indx)
                    CAN_Database.Item(message_index).CAN_SIGNALS.Add(signal)

                Case "S"

                    Dim q_radiobtngrp As New Label
                    Dim q_btn1 As Label
                    Dim q_btn2 As Label

                    q_radiobtngrp.Location = signalRadioGrpPos
                    q_radiobtngrp.Size = signalRadioGrpSize
                    q_radiobtngrp.Font = signalRadioBtnFont

                    ' ---------- Spare Signal ----------
                    q_btn1 = New Label
                    q_btn1.Font = SignalNameFont
                    q_btn1.Size = SignalNameSize
                    q_btn1.ForeColor = SignalNameColor
                    q_btn1.Location = SignalNamePosition
                    If signal.CAN_SIGNAL_NAME.Length > 1000 Then
                        q_btn1.Text = signal.CAN_SIGNAL_NAME.Substring(0, 100)
                    Else
                        q_btn1.Text = signal.CAN_SIGNAL_NAME
                    End If
                    q_btn2 = New Label
                    q_btn2.Font = lsbFont
                    q_btn2.ForeColor = lsbColor
                    q_btn2.Size = lsbSize
                    q_btn2.Location = lsbPosition
                    q_btn2.Text = "lsb:" + signal.CAN_SIGNAL_LSB.ToString + "    bits:" + signal.CAN_SIGNAL_BITS.ToString

                    If Not (signal.Signal_Comment.Equals("")) Then
                        rtbSignalComment.Text = signal.Signal_Comment & vbCrLf
                    End If

                    ' S, AC and G show their general description in the left box. Parsing never
                    ' sets it for S or AC, so for those types it stays Nothing and the box keeps
                    ' '( blank )'; for G it holds the lines gathered from the fields.
                    If Not (signal.CAN_GENERAL_DEFAULT_DESCRIPTION Is Nothing) Then
                        If (signal.CAN_GENERAL_DEFAULT_DESCRIPTION.TrimEnd.TrimStart.Equals("") = False) Then
                            tbComment.Text = signal.CAN_GENERAL_DEFAULT_DESCRIPTION
                        End If
                    End If
                    '=========================
                    ' Adding Bit Value Label into Form
                    Dim q_lblBitValue As New Label
                    q_lblBitValue.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_lblBitValue.Size = New Size(336, 20)
                    q_lblBitValue.Location = lblPosition
                    q_lblBitValue.TextAlign = ContentAlignment.MiddleLeft
                    q_lblBitValue.Text = "Data Selection/Adjustment:"

                    ' Adding Selected Bit Position Value on the Form
                    Dim q_lblBitValueNo As New Label
                    q_lblBitValueNo.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_lblBitValueNo.Size = New Size(80, 20)
                    q_lblBitValueNo.Location = New Point(q_lblBitValue.Location.X, q_lblBitValue.Location.Y + 25)
                    q_lblBitValueNo.TextAlign = ContentAlignment.MiddleLeft
                    q_lblBitValueNo.Text = 0

                    ' Adding the Horizontal Scroll Bar for Selecting the Bit Position 
                    Dim q_scrollBar As New HScrollBar
                    q_scrollBar.Size = New Size(240, 12)
                    q_scrollBar.Location = New Point(q_lblBitValueNo.Location.X, q_lblBitValueNo.Location.Y + q_lblBitValueNo.Height)
                    q_scrollBar.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_scrollBar.Cursor = Cursors.Hand

                    q_scrollBar.SmallChange = 1
                    q_scrollBar.LargeChange = 1

                    Try
                        q_scrollBar.Maximum = CInt(Math.Pow(2, signal.CAN_SIGNAL_BITS) - 1)
                    Catch ex As System.OverflowException
                        q_scrollBar.Maximum = Int32.MaxValue
                    End Try

                    q_scrollBar.Minimum = 0

                    ' Adding the Maximum Value for the ScrollBar position 
                    Dim q_lblScrollBarMax As New Label
                    q_lblScrollBarMax.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_lblScrollBarMax.Size = New Size(80, 20)
                    q_lblScrollBarMax.Location = New Point(q_scrollBar.Location.X + q_scrollBar.Width - q_lblScrollBarMax.Width, q_scrollBar.Location.Y - q_lblScrollBarMax.Height)
                    q_lblScrollBarMax.TextAlign = ContentAlignment.MiddleRight
                    q_lblScrollBarMax.Text = q_scrollBar.Maximum.ToString

                    Dim q_numValue As New NumericUpDown
                    ' Set the Maximum Value for the NumeriUpDown menu
                    q_numValue.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_numValue.Size = New Size(74, 20)
                    q_numValue.Location = New Point(q_scrollBar.Location.X + q_scrollBar.Width + 2, q_scrollBar.Location.Y - 10)
                    q_numValue.TextAlign = HorizontalAlignment.Center
                    q_numValue.Maximum = Math.Pow(2, signal.CAN_SIGNAL_BITS) - 1
                    q_numValue.Minimum = 0

                    ReDim signal.CAN_SIGNAL_OBJECT(11)
                    signal.CAN_SIGNAL_OBJECT(0) = q_btn1
                    signal.CAN_SIGNAL_OBJECT(1) = q_scrollBar
                    signal.CAN_SIGNAL_OBJECT(2) = q_lblBitValueNo
                    signal.CAN_SIGNAL_OBJECT(3) = q_lblScrollBarMax
                    signal.CAN_SIGNAL_OBJECT(4) = q_numValue
                    signal.CAN_SIGNAL_OBJECT(5) = q_btn2
                    signal.CAN_SIGNAL_OBJECT(6) = tbComment
                    signal.CAN_SIGNAL_OBJECT(7) = q_lblBitValue
                    signal.CAN_SIGNAL_OBJECT(8) = q_radiobtngrp
                    signal.CAN_SIGNAL_OBJECT(9) = rtbSignalComment
                    signal.CAN_SIGNAL_OBJECT(10) = supplementLabel
                    signal.CAN_SIGNAL_OBJECT(11) = commentLabel

                    CAN_Database.Item(message_index).CAN_SIGNALS.RemoveAt(indx)
                    CAN_Database.Item(message_index).CAN_SIGNALS.Add(signal)

                    ' Processes pending window messages before the next line is parsed. Within
                    ' this Select, only the S and CS cases call it.
                    Application.DoEvents()
                Case "AC"
                    Dim q_radiobtngrp As New Label
                    Dim q_btn1 As Label
                    Dim q_btn2 As Label

                    q_radiobtngrp.Location = signalRadioGrpPos
                    q_radiobtngrp.Size = signalRadioGrpSize
                    q_radiobtngrp.Font = signalRadioBtnFont

                    q_btn1 = New Label
                    q_btn1.Font = SignalNameFont
                    q_btn1.Size = SignalNameSize
                    q_btn1.ForeColor = SignalNameColor
                    q_btn1.Location = SignalNamePosition
                    If signal.CAN_SIGNAL_NAME.Length > 1000 Then
                        q_btn1.Text = signal.CAN_SIGNAL_NAME.Substring(0, 100)
                    Else
                        q_btn1.Text = signal.CAN_SIGNAL_NAME
                    End If
                    q_btn2 = New Label
                    q_btn2.Font = lsbFont
                    q_btn2.ForeColor = lsbColor
                    q_btn2.Size = lsbSize
                    q_btn2.Location = lsbPosition
                    q_btn2.Text = "lsb:" + signal.CAN_SIGNAL_LSB.ToString + "    bits:" + signal.CAN_SIGNAL_BITS.ToString

                    If (signal.Signal_Comment.Equals("") = False) Then
                        rtbSignalComment.Text = signal.Signal_Comment & vbCrLf
                    End If

                    ' Static Value
                    If Not (signal.CAN_GENERAL_DEFAULT_DESCRIPTION Is Nothing) Then
                        If (signal.CAN_GENERAL_DEFAULT_DESCRIPTION.TrimEnd.TrimStart.Equals("") = False) Then
                            tbComment.Text = signal.CAN_GENERAL_DEFAULT_DESCRIPTION
                        End If
                    End If
                    '=========================
                    ' Adding Bit Value Label into Form
                    Dim q_lblBitValue As New Label
                    q_lblBitValue.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_lblBitValue.Size = New Size(336, 20)
                    q_lblBitValue.Location = lblPosition
                    q_lblBitValue.TextAlign = ContentAlignment.MiddleLeft
                    q_lblBitValue.Text = "Data Selection/Adjustment:"


                    ' Adding Selected Bit Position Value on the Form
                    Dim q_lblBitValueNo As New Label
                    q_lblBitValueNo.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_lblBitValueNo.Size = New Size(80, 20)
                    q_lblBitValueNo.Location = New Point(q_lblBitValue.Location.X, q_lblBitValue.Location.Y + 25)
                    q_lblBitValueNo.TextAlign = ContentAlignment.MiddleLeft
                    q_lblBitValueNo.Text = 0

                    ' Adding the Horizontal Scroll Bar for Selecting the Bit Position 
                    Dim q_scrollBar As New HScrollBar
                    q_scrollBar.Size = New Size(240, 12)
                    q_scrollBar.Location = New Point(q_lblBitValueNo.Location.X, q_lblBitValueNo.Location.Y + q_lblBitValueNo.Height)
                    q_scrollBar.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_scrollBar.Cursor = Cursors.Hand

                    q_scrollBar.SmallChange = 1
                    q_scrollBar.LargeChange = 1

                    Try
                        q_scrollBar.Maximum = CInt(Math.Pow(2, signal.CAN_SIGNAL_BITS) - 1)
                    Catch ex As System.OverflowException
                        q_scrollBar.Maximum = Int32.MaxValue
                    End Try

                    q_scrollBar.Minimum = 0

                    ' Adding the Maximum Value for the ScrollBar position 
                    Dim q_lblScrollBarMax As New Label
                    q_lblScrollBarMax.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_lblScrollBarMax.Size = New Size(80, 20)
                    q_lblScrollBarMax.Location = New Point(q_scrollBar.Location.X + q_scrollBar.Width - q_lblScrollBarMax.Width, q_scrollBar.Location.Y - q_lblScrollBarMax.Height)
                    q_lblScrollBarMax.TextAlign = ContentAlignment.MiddleRight
                    q_lblScrollBarMax.Text = q_scrollBar.Maximum.ToString

                    Dim q_numValue As New NumericUpDown
                    ' Set the Maximum Value for the NumeriUpDown menu
                    q_numValue.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_numValue.Size = New Size(74, 20)
                    q_numValue.Location = New Point(q_scrollBar.Location.X + q_scrollBar.Width + 2, q_scrollBar.Location.Y - 10)
                    q_numValue.TextAlign = HorizontalAlignment.Center
                    q_numValue.Maximum = Math.Pow(2, signal.CAN_SIGNAL_BITS) - 1
                    q_numValue.Minimum = 0

                    ' AC, S and G share the same twelve-slot layout, 0 to 11. RC uses the same
                    ' slots up to 8, puts its Timer in slot 9 and moves the last three controls to
                    ' slots 10 to 12.
                    ReDim signal.CAN_SIGNAL_OBJECT(11)
                    signal.CAN_SIGNAL_OBJECT(0) = q_btn1
                    signal.CAN_SIGNAL_OBJECT(1) = q_scrollBar
                    signal.CAN_SIGNAL_OBJECT(2) = q_lblBitValueNo
                    signal.CAN_SIGNAL_OBJECT(3) = q_lblScrollBarMax
                    signal.CAN_SIGNAL_OBJECT(4) = q_numValue
                    signal.CAN_SIGNAL_OBJECT(5) = q_btn2
                    signal.CAN_SIGNAL_OBJECT(6) = tbComment
                    signal.CAN_SIGNAL_OBJECT(7) = q_lblBitValue
                    signal.CAN_SIGNAL_OBJECT(8) = q_radiobtngrp
                    signal.CAN_SIGNAL_OBJECT(9) = rtbSignalComment
                    signal.CAN_SIGNAL_OBJECT(10) = supplementLabel
                    signal.CAN_SIGNAL_OBJECT(11) = commentLabel

                    CAN_Database.Item(message_index).CAN_SIGNALS.RemoveAt(indx)
                    CAN_Database.Item(message_index).CAN_SIGNALS.Add(signal)
                Case "G"

                    Dim q_radiobtngrp As New Label
                    Dim q_btn1 As Label
                    Dim q_btn2 As Label

                    q_radiobtngrp.Location = signalRadioGrpPos
                    q_radiobtngrp.Size = signalRadioGrpSize
                    q_radiobtngrp.Font = signalRadioBtnFont

                    q_btn1 = New Label
                    q_btn1.Font = SignalNameFont
                    q_btn1.Size = SignalNameSize
                    q_btn1.ForeColor = SignalNameColor
                    q_btn1.Location = SignalNamePosition
                    If signal.CAN_SIGNAL_NAME.Length > 1000 Then
                        q_btn1.Text = signal.CAN_SIGNAL_NAME.Substring(0, 100)
                    Else
                        q_btn1.Text = signal.CAN_SIGNAL_NAME
                    End If
                    q_btn2 = New Label
                    q_btn2.Font = lsbFont
                    q_btn2.ForeColor = lsbColor
                    q_btn2.Size = lsbSize
                    q_btn2.Location = lsbPosition
                    q_btn2.Text = "lsb:" + signal.CAN_SIGNAL_LSB.ToString + "    bits:" + signal.CAN_SIGNAL_BITS.ToString

                    If Not (signal.Signal_Comment.Equals("")) Then
                        rtbSignalComment.Text = signal.Signal_Comment & vbCrLf
                    End If

                    ' Static Value
                    If Not (signal.CAN_GENERAL_DEFAULT_DESCRIPTION Is Nothing) Then
                        If (signal.CAN_GENERAL_DEFAULT_DESCRIPTION.TrimEnd.TrimStart.Equals("") = False) Then
                            tbComment.Text = signal.CAN_GENERAL_DEFAULT_DESCRIPTION
                        End If
                    End If
                    '=========================
                    ' Adding Bit Value Label into Form
                    Dim q_lblBitValue As New Label
                    q_lblBitValue.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_lblBitValue.Size = New Size(336, 20)
                    q_lblBitValue.Location = lblPosition
                    q_lblBitValue.TextAlign = ContentAlignment.MiddleLeft
                    q_lblBitValue.Text = "Data Selection/Adjustment:"

                    ' Adding Selected Bit Position Value on the Form
                    Dim q_lblBitValueNo As New Label
                    q_lblBitValueNo.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_lblBitValueNo.Size = New Size(80, 20)
                    q_lblBitValueNo.Location = New Point(q_lblBitValue.Location.X, q_lblBitValue.Location.Y + 25)
                    q_lblBitValueNo.TextAlign = ContentAlignment.MiddleLeft
                    q_lblBitValueNo.Text = 0

                    ' Adding the Horizontal Scroll Bar for Selecting the Bit Position 
                    Dim q_scrollBar As New HScrollBar
                    q_scrollBar.Size = New Size(240, 12)
                    q_scrollBar.Location = New Point(q_lblBitValueNo.Location.X, q_lblBitValueNo.Location.Y + q_lblBitValueNo.Height)
                    q_scrollBar.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_scrollBar.Cursor = Cursors.Hand

                    q_scrollBar.SmallChange = 1
                    q_scrollBar.LargeChange = 1

                    Try
                        q_scrollBar.Maximum = CInt(Math.Pow(2, signal.CAN_SIGNAL_BITS) - 1)
                    Catch ex As System.OverflowException
                        q_scrollBar.Maximum = Int32.MaxValue
                    End Try

                    q_scrollBar.Minimum = 0

                    ' Adding the Maximum Value for the ScrollBar position 
                    Dim q_lblScrollBarMax As New Label
                    q_lblScrollBarMax.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_lblScrollBarMax.Size = New Size(80, 20)
                    q_lblScrollBarMax.Location = New Point(q_scrollBar.Location.X + q_scrollBar.Width - q_lblScrollBarMax.Width, q_scrollBar.Location.Y - q_lblScrollBarMax.Height)
                    q_lblScrollBarMax.TextAlign = ContentAlignment.MiddleRight
                    q_lblScrollBarMax.Text = q_scrollBar.Maximum.ToString

                    Dim q_numValue As New NumericUpDown
                    ' Set the Maximum Value for the NumeriUpDown menu
                    q_numValue.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_numValue.Size = New Size(74, 20)
                    q_numValue.Location = New Point(q_scrollBar.Location.X + q_scrollBar.Width + 2, q_scrollBar.Location.Y - 10)
                    q_numValue.TextAlign = HorizontalAlignment.Center
                    q_numValue.Maximum = Math.Pow(2, signal.CAN_SIGNAL_BITS) - 1
                    q_numValue.Minimum = 0

                    ReDim signal.CAN_SIGNAL_OBJECT(11)
                    signal.CAN_SIGNAL_OBJECT(0) = q_btn1
                    signal.CAN_SIGNAL_OBJECT(1) = q_scrollBar
                    signal.CAN_SIGNAL_OBJECT(2) = q_lblBitValueNo
                    signal.CAN_SIGNAL_OBJECT(3) = q_lblScrollBarMax
                    signal.CAN_SIGNAL_OBJECT(4) = q_numValue
                    signal.CAN_SIGNAL_OBJECT(5) = q_btn2
                    signal.CAN_SIGNAL_OBJECT(6) = tbComment
                    signal.CAN_SIGNAL_OBJECT(7) = q_lblBitValue
                    signal.CAN_SIGNAL_OBJECT(8) = q_radiobtngrp
                    signal.CAN_SIGNAL_OBJECT(9) = rtbSignalComment
                    signal.CAN_SIGNAL_OBJECT(10) = supplementLabel
                    signal.CAN_SIGNAL_OBJECT(11) = commentLabel

                    CAN_Database.Item(message_index).CAN_SIGNALS.RemoveAt(indx)
                    CAN_Database.Item(message_index).CAN_SIGNALS.Add(signal)
                Case "F"

                    Dim q_radiobtngrp As New Label
                    Dim q_btn1 As Label
                    Dim q_btn2 As Label

                    q_radiobtngrp.Location = signalRadioGrpPos
                    q_radiobtngrp.Size = signalRadioGrpSize
                    q_radiobtngrp.Font = signalRadioBtnFont

                    q_btn1 = New Label
                    q_btn1.Font = SignalNameFont
                    q_btn1.Size = SignalNameSize
                    q_btn1.ForeColor = SignalNameColor
                    q_btn1.Location = SignalNamePosition
                    If signal.CAN_SIGNAL_NAME.Length > 1000 Then
                        q_btn1.Text = signal.CAN_SIGNAL_NAME.Substring(0, 100)
                    Else
                        q_btn1.Text = signal.CAN_SIGNAL_NAME
                    End If
                    q_btn2 = New Label
                    q_btn2.Font = lsbFont
                    q_btn2.ForeColor = lsbColor
                    q_btn2.Size = lsbSize
                    q_btn2.Location = lsbPosition
                    q_btn2.Text = "lsb:" + signal.CAN_SIGNAL_LSB.ToString + "    bits:" + signal.CAN_SIGNAL_BITS.ToString

                    If (signal.Signal_Comment.Equals("") = False) Then
                        rtbSignalComment.Text = signal.Signal_Comment & vbCrLf
                    End If

                    ' The left box lists the conditional value and its description, showing
                    ' '(Nil)' for whichever part is unset; Int64.MaxValue is the 'not set' value
                    ' from Initialize. Example: '0=Off' gives ' - Value: 0 (0x0)' and ' -
                    ' Description: Off'.
                    CanSignalComment = "Conditional Value:" & vbCrLf
                    If signal.CAN_FORMULA_DEFAULT_VALUE.Equals(Int64.MaxValue) Then
                        CanSignalComment += " - Value: (Nil)" + vbCrLf
                    Else
                        CanSignalComment += " - Value: " & signal.CAN_FORMULA_DEFAULT_VALUE.ToString
                        CanSignalComment += " (0x" & Hex(signal.CAN_FORMULA_DEFAULT_VALUE) & ")" + vbCrLf
                    End If
                    If (signal.CAN_FORMULA_DEFAULT_DESCRIPTION.Equals("") = True) Then
                        CanSignalComment += " - Description: (Nil)" + vbCrLf
                    Else
                        CanSignalComment += " - Description: " + signal.CAN_FORMULA_DEFAULT_DESCRIPTION & vbCrLf
                    End If
                    tbComment.Text = CanSignalComment

                    ' Adding Bit Value Label into Form
                    Dim q_lblBitValue As New Label
                    q_lblBitValue.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_lblBitValue.Size = New Size(336, 20)
                    q_lblBitValue.Location = lblPosition
                    q_lblBitValue.TextAlign = ContentAlignment.MiddleLeft
                    q_lblBitValue.Text = "Data Selection/Adjustment:"
                    ' Adding Selected Bit Position Value on the Form
                    Dim q_lblBitValueNo As New Label
                    q_lblBitValueNo.Font = New Font("Comic Sans MS", 8, FontStyle.Regular)
                    q_lblBitValueNo.Size = New Size(80, 20)
                    q_lblBitValueNo.Location = New Point(q_lblBitValue.Location.X, q_lblBitValue.Location.Y + 25)
                    q_lblBitValueNo.TextAlign = ContentAlignment.MiddleLeft
                    q_lblBitValueNo.Text = 0

                    ' Adding the Horizontal Scroll Bar for Selecting the Bit Position 
                    Dim q_scrollBar As New HScrollBar
                    q_scrollBar.Size = New Size(240, 12)
                    q_scrollBar.Location = New Point(q_lblBitValueNo.Location.X, q_lblBitValueNo.Location.Y + q_lblBitValueNo.Height)
                    q_scrollBar.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_scrollBar.Cursor = Cursors.Hand

                    q_scrollBar.SmallChange = 1
                    q_scrollBar.LargeChange = 1

                    Try
                        q_scrollBar.Maximum = CInt(Math.Pow(2, signal.CAN_SIGNAL_BITS) - 1)
                    Catch ex As Exception
                        q_scrollBar.Maximum = Int32.MaxValue
                    End Try

                    q_scrollBar.Minimum = 0

                    ' Adding the Maximum Value for the ScrollBar position 
                    Dim q_lblScrollBarMax As New Label
                    q_lblScrollBarMax.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_lblScrollBarMax.Size = New Size(80, 20)
                    q_lblScrollBarMax.Location = New Point(q_scrollBar.Location.X + q_scrollBar.Width - q_lblScrollBarMax.Width, q_scrollBar.Location.Y - q_lblScrollBarMax.Height)
                    q_lblScrollBarMax.TextAlign = ContentAlignment.MiddleRight
                    q_lblScrollBarMax.Text = q_scrollBar.Maximum.ToString

                    Dim q_numValue As New NumericUpDown
                    ' Set the Maximum Value for the NumeriUpDown menu
                    q_numValue.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_numValue.Size = New Size(74, 20)
                    q_numValue.Location = New Point(q_scrollBar.Location.X + q_scrollBar.Width + 2, q_scrollBar.Location.Y - 10)
                    q_numValue.TextAlign = HorizontalAlignment.Center
                    q_numValue.Maximum = Math.Pow(2, signal.CAN_SIGNAL_BITS) - 1
                    q_numValue.Minimum = 0


                    ' The formula line reads 'Formula: <text> = ', followed by the value label and
                    ' then the unit label. The value label starts empty, and each label's x
                    ' position is taken from the Width of the label before it at this point.
                    Dim q_lblFormula As New Label
                    q_lblFormula.Font = New Font("Comic Sans MS", 8, FontStyle.Regular)
                    q_lblFormula.Location = New Point(q_btn2.Location.X, q_btn2.Location.Y + q_btn2.Height + 2)
                    q_lblFormula.Text = "Formula: " + signal.CAN_SIGNAL_Formula + " = "
                    q_lblFormula.AutoSize = True
                    q_lblFormula.Refresh()

                    Dim q_lblFormula_Value As New Label
                    q_lblFormula_Value.Font = New Font("Comic Sans MS", 8, FontStyle.Regular)
                    q_lblFormula_Value.AutoSize = True
                    q_lblFormula_Value.Location = New Point(q_lblFormula.Location.X + q_lblFormula.Width, q_lblFormula.Location.Y)
                    q_lblFormula_Value.TextAlign = ContentAlignment.TopRight

                    Dim q_lblFormula_unitValue As New Label
                    q_lblFormula_unitValue.Font = New Font("Comic Sans MS", 8, FontStyle.Regular)
                    q_lblFormula_unitValue.AutoSize = True
                    q_lblFormula_unitValue.Location = New Point(q_lblFormula_Value.Location.X + q_lblFormula_Value.Width + 2, q_lblFormula_Value.Location.Y)
                    q_lblFormula_unitValue.Text = signal.CAN_SIGNAL_UNIT
                    q_lblFormula_unitValue.TextAlign = ContentAlignment.TopLeft

                    ' F uses fifteen slots. The up-down box is in 4, the value label in 5 and the
                    ' unit label in 6, all before the lsb label in 7, so F's slot numbers from 5
                    ' on differ from the S, AC and G layout.
                    ReDim signal.CAN_SIGNAL_OBJECT(14)

                    signal.CAN_SIGNAL_OBJECT(0) = q_btn1
                    signal.CAN_SIGNAL_OBJECT(1) = q_scrollBar
                    signal.CAN_SIGNAL_OBJECT(2) = q_lblBitValueNo
                    signal.CAN_SIGNAL_OBJECT(3) = q_lblScrollBarMax
                    signal.CAN_SIGNAL_OBJECT(4) = q_numValue
                    signal.CAN_SIGNAL_OBJECT(5) = q_lblFormula_Value
                    signal.CAN_SIGNAL_OBJECT(6) = q_lblFormula_unitValue
                    signal.CAN_SIGNAL_OBJECT(7) = q_btn2
                    signal.CAN_SIGNAL_OBJECT(8) = q_lblFormula
                    signal.CAN_SIGNAL_OBJECT(9) = tbComment
                    signal.CAN_SIGNAL_OBJECT(10) = q_lblBitValue
                    signal.CAN_SIGNAL_OBJECT(11) = q_radiobtngrp
                    signal.CAN_SIGNAL_OBJECT(12) = rtbSignalComment
                    signal.CAN_SIGNAL_OBJECT(13) = supplementLabel
                    signal.CAN_SIGNAL_OBJECT(14) = commentLabel

                    CAN_Database.Item(message_index).CAN_SIGNALS.RemoveAt(indx)
                    CAN_Database.Item(message_index).CAN_SIGNALS.Add(signal)
                Case "V"

                    ' ---------- Variable Signal ----------
                    If Not (signal.CAN_SIGNAL_VALUE Is Nothing) Then
                        ' Value signals show a ComboBox with one item per table entry instead of a
                        ' scroll bar. The Else branch, taken when there is no value table, offers
                        ' only the startup value as its single item.
                        Dim q_radiobtngrp As New Label
                        Dim q_btn1 As Label
                        Dim q_btn2 As Label

                        q_radiobtngrp.Location = signalRadioGrpPos
                        q_radiobtngrp.Size = signalRadioGrpSize
                        q_radiobtngrp.Font = signalRadioBtnFont

                        Dim q_lblBitValue As New Label
                        q_lblBitValue.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                        q_lblBitValue.Size = New Size(336, 20)
                        q_lblBitValue.Location = lblPosition
                        q_lblBitValue.TextAlign = ContentAlignment.MiddleLeft
                        q_lblBitValue.Text = "Data Selection/Adjustment:"
                        '********************************************************
                        q_btn1 = New Label
                        q_btn1.Font = SignalNameFont
                        q_btn1.Size = SignalNameSize
                        q_btn1.Location = SignalNamePosition
                        q_btn1.ForeColor = SignalNameColor
                        If signal.CAN_SIGNAL_NAME.Length > 100 Then
                            q_btn1.Text = signal.CAN_SIGNAL_NAME.Substring(0, 100)
                        Else
                            q_btn1.Text = signal.CAN_SIGNAL_NAME
                        End If

                        q_btn2 = New Label
                        q_btn2.Font = lsbFont
                        q_btn2.ForeColor = lsbColor
                        q_btn2.Size = lsbSize
                        q_btn2.Location = lsbPosition
                        q_btn2.Text = "lsb:" + signal.CAN_SIGNAL_LSB.ToString + "    bits:" + signal.CAN_SIGNAL_BITS.ToString

                        Dim q_cmbBox As New ComboBox
                        q_cmbBox.Size = New Size(318, 23)
                        q_cmbBox.Location = New Point(lblPosition.X, lblPosition.Y + q_lblBitValue.Height)
                        q_cmbBox.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                        q_cmbBox.Cursor = Cursors.Hand

                        Dim Combodata() As String
                        ' Combodata has 2^bits items, the same count as the table built during
                        ' parsing because bits was capped to 8 there. A 2-bit signal with '0=Off'
                        ' and '1=On' and no defaults gives '0 = Off', '1 = On', '2 = Undefined
                        ' Value' and '3 = Undefined Value'.
                        ReDim Combodata(Math.Pow(2, signal.CAN_SIGNAL_BITS) - 1)

                        ' reserve collects the left box text: the conditional value first, shown
                        ' when its description or its number was set, then the 'n = description'
                        ' line of every entry, each indented four spaces.
                        Dim reserve As String = ""
                        ' - min 
                        If Not (signal.CAN_FORMULA_DEFAULT_DESCRIPTION.Equals("") And signal.CAN_FORMULA_DEFAULT_VALUE.Equals(Int64.MaxValue)) Then
                            reserve = "  Conditional Value: " & vbCrLf & "    " + signal.CAN_FORMULA_DEFAULT_VALUE.ToString + " = " + signal.CAN_FORMULA_DEFAULT_DESCRIPTION & vbCrLf
                        End If

                        CanSignalComment = "  Data Value Description: " & vbCrLf
                        Dim count As Integer
                        For count = 0 To Combodata.Length - 1
                            Combodata(count) = signal.CAN_SIGNAL_VALUE(count).ToString + " = " + signal.CAN_SIGNAL_VALUE_DESCRIPTION(count)
                            CanSignalComment += Space(4) & Combodata(count) & vbCrLf
                        Next
                        reserve += CanSignalComment
                        q_cmbBox.Items.AddRange(Combodata)
                        ' The first item is selected, so the box shows entry 0 when it is created.
                        q_cmbBox.SelectedIndex = 0

                        If (signal.Signal_Comment.Equals("") = False) Then
                            rtbSignalComment.Text = signal.Signal_Comment & vbCrLf
                        End If

                        If (reserve.TrimStart.TrimEnd.Equals("") = False) Then
                            tbComment.Text = reserve
                        End If

                        tbComment.WordWrap = False

                        ReDim signal.CAN_SIGNAL_OBJECT(8)

                        signal.CAN_SIGNAL_OBJECT(0) = q_btn1
                        signal.CAN_SIGNAL_OBJECT(1) = q_cmbBox
                        signal.CAN_SIGNAL_OBJECT(2) = tbComment
                        signal.CAN_SIGNAL_OBJECT(3) = q_btn2
                        signal.CAN_SIGNAL_OBJECT(4) = q_lblBitValue
                        signal.CAN_SIGNAL_OBJECT(5) = q_radiobtngrp
                        signal.CAN_SIGNAL_OBJECT(6) = rtbSignalComment
                        signal.CAN_SIGNAL_OBJECT(7) = supplementLabel
                        signal.CAN_SIGNAL_OBJECT(8) = commentLabel

                        CAN_Database.Item(message_index).CAN_SIGNALS.RemoveAt(indx)
                        CAN_Database.Item(message_index).CAN_SIGNALS.Add(signal)
                    Else

                        Dim q_radiobtngrp As New Label
                        Dim q_btn1 As Label
                        Dim q_btn2 As Label

                        q_radiobtngrp.Location = signalRadioGrpPos
                        q_radiobtngrp.Size = signalRadioGrpSize
                        q_radiobtngrp.Font = signalRadioBtnFont

                        Dim lblBitTitle As New Label
                        lblBitTitle.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                        lblBitTitle.Size = New Size(336, 20)
                        lblBitTitle.Location = lblPosition
                        lblBitTitle.TextAlign = ContentAlignment.MiddleLeft
                        lblBitTitle.Text = "Data Selection/Adjustment:"
                        '********************************************************
                        q_btn1 = New Label
                        q_btn1.Font = SignalNameFont
                        q_btn1.Size = SignalNameSize
                        q_btn1.Location = SignalNamePosition
                        q_btn1.ForeColor = SignalNameColor
                        If signal.CAN_SIGNAL_NAME.Length > 100 Then
                            q_btn1.Text = signal.CAN_SIGNAL_NAME.Substring(0, 100)
                        Else
                            q_btn1.Text = signal.CAN_SIGNAL_NAME
                        End If

                        q_btn2 = New Label
                        q_btn2.Font = lsbFont
                        q_btn2.ForeColor = lsbColor
                        q_btn2.Size = lsbSize
                        q_btn2.Location = lsbPosition
                        q_btn2.Text = "lsb:" + signal.CAN_SIGNAL_LSB.ToString + "    bits:" + signal.CAN_SIGNAL_BITS.ToString

                        Dim q_cmbBox As New ComboBox
                        q_cmbBox.Size = New Size(318, 23)
                        q_cmbBox.Location = New Point(lblPosition.X, lblPosition.Y + lblBitTitle.Height)
                        q_cmbBox.Font = New Font("Comic Sans MS", 8, FontStyle.Regular)
                        q_cmbBox.Cursor = Cursors.Hand

                        Dim ComboData() As String
                        ReDim ComboData(0)
                        ' With no value table only the startup value is offered, as text, and the
                        ' left box says the signal is reserved or undefined.
                        ComboData(0) = signal.CAN_SIGNAL_STARTUP_VALUE.ToString

                        Dim reserve As String = "  Reserved/Undefined Signal" & vbCrLf

                        q_cmbBox.Items.AddRange(ComboData)
                        q_cmbBox.SelectedIndex = 0

                        If (signal.Signal_Comment.Equals("") = False) Then
                            rtbSignalComment.Text = signal.Signal_Comment & vbCrLf
                        End If

                        If (reserve.TrimEnd.TrimStart.Equals("") = False) Then
                            tbComment.Text = reserve
                        End If

                        tbComment.WordWrap = False

                        ReDim signal.CAN_SIGNAL_OBJECT(8)

                        signal.CAN_SIGNAL_OBJECT(0) = q_btn1
                        signal.CAN_SIGNAL_OBJECT(1) = q_cmbBox
                        signal.CAN_SIGNAL_OBJECT(2) = tbComment
                        signal.CAN_SIGNAL_OBJECT(3) = q_btn2
                        signal.CAN_SIGNAL_OBJECT(4) = lblBitTitle
                        signal.CAN_SIGNAL_OBJECT(5) = q_radiobtngrp
                        signal.CAN_SIGNAL_OBJECT(6) = rtbSignalComment
                        signal.CAN_SIGNAL_OBJECT(7) = supplementLabel
                        signal.CAN_SIGNAL_OBJECT(8) = commentLabel

                        CAN_Database.Item(message_index).CAN_SIGNALS.RemoveAt(indx)
                        CAN_Database.Item(message_index).CAN_SIGNALS.Add(signal)
                    End If

                    ' For V the left box gets a further block after the value list. The bit
                    ' default description is never set during parsing, and VB's '=' treats Nothing
                    ' as equal to an empty string, so for signals read from the file this line
                    ' reads '(Nil)'.
                    If signal.CAN_SIGNAL_BIT_DEFAULT_DESCRIPTION = "" Then
                        CanSignalComment = "Default description (value): (Nil)" & vbCrLf
                    Else
                        CanSignalComment = "Default description (value): " & signal.CAN_SIGNAL_BIT_DEFAULT_DESCRIPTION & vbCrLf
                    End If

                    CanSignalComment += "Conditional Value:" & vbCrLf
                    If signal.CAN_FORMULA_DEFAULT_VALUE.Equals(Int64.MaxValue) Then
                        CanSignalComment += " - Value: (Nil)" + vbCrLf
                    Else
                        CanSignalComment += " - Value: " & signal.CAN_FORMULA_DEFAULT_VALUE.ToString
                        CanSignalComment += " (0x" & Hex(signal.CAN_FORMULA_DEFAULT_VALUE) & ")" + vbCrLf
                    End If
                    If (signal.CAN_FORMULA_DEFAULT_DESCRIPTION.Equals("") = True) Then
                        CanSignalComment += " - Description: (Nil)" + vbCrLf
                    Else
                        CanSignalComment += " - Description: " + signal.CAN_FORMULA_DEFAULT_DESCRIPTION + vbCrLf
                    End If

                    tbComment.Text += vbCrLf & CanSignalComment

                Case "B"

                    ' Initilize Variables
                    Dim q_radiobtngrp As New Label
                    Dim q_btn1 As Label
                    Dim q_btn2 As Label

                    q_radiobtngrp.Location = signalRadioGrpPos
                    q_radiobtngrp.Size = signalRadioGrpSize
                    q_radiobtngrp.Font = signalRadioBtnFont

                    q_btn1 = New Label
                    q_btn1.Font = SignalNameFont
                    q_btn1.Size = SignalNameSize
                    q_btn1.Location = SignalNamePosition
                    q_btn1.ForeColor = SignalNameColor
                    If signal.CAN_SIGNAL_NAME.Length > 100 Then
                        q_btn1.Text = signal.CAN_SIGNAL_NAME.Substring(0, 100)
                    Else
                        q_btn1.Text = signal.CAN_SIGNAL_NAME
                    End If

                    q_btn2 = New Label
                    q_btn2.Font = lsbFont
                    q_btn2.Size = lsbSize
                    q_btn2.Location = lsbPosition
                    q_btn2.ForeColor = lsbColor
                    q_btn2.Text = "lsb:" + signal.CAN_SIGNAL_LSB.ToString + "    bits:" + signal.CAN_SIGNAL_BITS.ToString

                    Dim lblBitTitle As New Label
                    lblBitTitle.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    lblBitTitle.Size = New Size(336, 20)
                    lblBitTitle.Location = lblPosition
                    lblBitTitle.TextAlign = ContentAlignment.MiddleLeft
                    lblBitTitle.Text = "Data Selection/Adjustment:"

                    Dim checkbox As New CheckedListBox
                    checkbox.Size = New Size(318, 90)
                    checkbox.Location = New Point(lblBitTitle.Location.X, lblBitTitle.Location.Y + lblBitTitle.Height)
                    checkbox.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    ' CheckOnClick lets one click toggle a bit, and the list starts with every bit
                    ' unchecked.
                    checkbox.CheckOnClick = True
                    checkbox.ScrollAlwaysVisible = True
                    checkbox.Cursor = Cursors.Hand

                    Dim reserve As String = ""
                    If Not (signal.CAN_FORMULA_DEFAULT_DESCRIPTION.Equals("") And signal.CAN_FORMULA_DEFAULT_VALUE.Equals(Int64.MaxValue)) Then
                        reserve += "  Conditional Value: " & vbCrLf & "    " + signal.CAN_FORMULA_DEFAULT_VALUE.ToString + " = " + signal.CAN_FORMULA_DEFAULT_DESCRIPTION & vbCrLf
                    End If
                    reserve += "  Data Value Description: " & vbCrLf

                    ' One checkbox line per bit from 0 to bits - 1, labelled 'Bn:' plus the bit's
                    ' description or 'Undefined Value'. With bits 4, 'B0:On' and 'B2:Fault' give
                    ' B0:On, B1:Undefined Value, B2:Fault and B3:Undefined Value, and the same
                    ' lines are listed in the left box. Bit fields numbered at or above bits stay
                    ' in the arrays but are not shown.
                    For countBits As Integer = 0 To signal.CAN_SIGNAL_BITS - 1
                        ' Checking the bit position is within the range of CAN_SIGNAL_BIT_POSTION
                        Dim index As Integer = Array.IndexOf(signal.CAN_SIGNAL_BIT_POSITION, countBits)
                        ' Array.IndexOf throws when the position array is Nothing, so a B signal
                        ' with no 'Bn:' field and bits above 0 has its line rejected here.
                        If index >= 0 Then
                            Dim temp As String
                            temp = "B" + countBits.ToString + ":" + signal.CAN_SIGNAL_BIT_DESCRIPTION(index)(0)
                            checkbox.Items.Add(temp)
                            reserve += "    " & temp & vbCrLf
                        Else
                            Dim temp As String
                            temp = "B" + countBits.ToString + ":Undefined Value"
                            checkbox.Items.Add(temp)
                            reserve += "    " & temp & vbCrLf
                        End If
                    Next

                    If (signal.Signal_Comment.Equals("") = False) Then
                        rtbSignalComment.Text = signal.Signal_Comment & vbCrLf
                    End If

                    If (reserve.TrimStart.TrimEnd.Equals("") = False) Then
                        tbComment.Text = reserve
                    End If

                    ' B uses nine slots, with the CheckedListBox in slot 1. The lsb label is in
                    ' slot 2 and the left box in slot 3, the reverse of V's order.
                    ReDim signal.CAN_SIGNAL_OBJECT(8)

                    signal.CAN_SIGNAL_OBJECT(0) = q_btn1
                    signal.CAN_SIGNAL_OBJECT(1) = checkbox
                    signal.CAN_SIGNAL_OBJECT(2) = q_btn2
                    signal.CAN_SIGNAL_OBJECT(3) = tbComment
                    signal.CAN_SIGNAL_OBJECT(4) = lblBitTitle
                    signal.CAN_SIGNAL_OBJECT(5) = q_radiobtngrp
                    signal.CAN_SIGNAL_OBJECT(6) = rtbSignalComment
                    signal.CAN_SIGNAL_OBJECT(7) = supplementLabel
                    signal.CAN_SIGNAL_OBJECT(8) = commentLabel

                    CAN_Database.Item(message_index).CAN_SIGNALS.RemoveAt(indx)
                    CAN_Database.Item(message_index).CAN_SIGNALS.Add(signal)

                Case "CS"

                    ' ----------- CheckSum Signal ----------
                    Dim q_radiobtngrp As New Label
                    Dim q_btn1 As Label
                    Dim q_btn2 As Label

                    q_radiobtngrp.Location = signalRadioGrpPos
                    q_radiobtngrp.Size = signalRadioGrpSize
                    q_radiobtngrp.Font = signalRadioBtnFont

                    q_btn1 = New Label
                    q_btn1.Font = SignalNameFont
                    q_btn1.Size = SignalNameSize
                    q_btn1.ForeColor = SignalNameColor
                    q_btn1.Location = SignalNamePosition
                    If (signal.CAN_SIGNAL_NAME.Length > 1000) Then
                        q_btn1.Text = signal.CAN_SIGNAL_NAME.Substring(0, 100)
                    Else
                        q_btn1.Text = signal.CAN_SIGNAL_NAME
                    End If

                    q_btn2 = New Label
                    q_btn2.Font = lsbFont
                    q_btn2.ForeColor = lsbColor
                    q_btn2.Size = lsbSize
                    q_btn2.Location = lsbPosition

                    q_btn2.Text = "lsb:" + signal.CAN_SIGNAL_LSB.ToString + "    bits:" + signal.CAN_SIGNAL_BITS.ToString

                    If Not (signal.Signal_Comment.Equals("")) Then
                        rtbSignalComment.Text = signal.Signal_Comment & vbCrLf
                    End If

                    tbComment.Text = CanSignalComment
                    ' Static Value
                    If Not (signal.CAN_GENERAL_DEFAULT_DESCRIPTION Is Nothing) Then
                        If (signal.CAN_GENERAL_DEFAULT_DESCRIPTION.TrimEnd.TrimStart.Equals("") = False) Then
                            tbComment.Text = signal.CAN_GENERAL_DEFAULT_DESCRIPTION
                        End If
                    End If
                    '==========================
                    Dim q_lblBitValue As New Label
                    q_lblBitValue.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_lblBitValue.Size = New Size(336, 20)
                    q_lblBitValue.Location = lblPosition
                    q_lblBitValue.TextAlign = ContentAlignment.MiddleLeft
                    q_lblBitValue.Text = "Data Selection/Adjustment:"
                    q_lblBitValue.Visible = False

                    Dim q_lblBitValueNo As New Label
                    q_lblBitValueNo.Font = New Font("Comic Sans MS", 8, FontStyle.Regular)
                    q_lblBitValueNo.Size = New Size(80, 20)
                    q_lblBitValueNo.Location = New Point(q_lblBitValue.Location.X, q_lblBitValue.Location.Y + 25)
                    q_lblBitValueNo.TextAlign = ContentAlignment.MiddleLeft
                    q_lblBitValueNo.Text = 0
                    q_lblBitValueNo.Visible = False

                    ' Adding the Horizontal Scroll Bar for Selecting the Bit Position 
                    Dim q_scrollBar As New HScrollBar
                    q_scrollBar.Size = New Size(240, 12)
                    q_scrollBar.Location = New Point(q_lblBitValueNo.Location.X, q_lblBitValueNo.Location.Y + q_lblBitValueNo.Height)
                    q_scrollBar.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_scrollBar.Cursor = Cursors.Hand

                    q_scrollBar.SmallChange = 1
                    q_scrollBar.LargeChange = 1

                    Try
                        q_scrollBar.Maximum = CInt(Math.Pow(2, signal.CAN_SIGNAL_BITS) - 1)
                    Catch ex As Exception
                        q_scrollBar.Maximum = Int32.MaxValue
                    End Try

                    q_scrollBar.Minimum = 0
                    q_scrollBar.Visible = False

                    Dim q_lblScrollBarMax As New Label
                    q_lblScrollBarMax.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_lblScrollBarMax.Size = New Size(80, 20)
                    q_lblScrollBarMax.Location = New Point(q_scrollBar.Location.X + q_scrollBar.Width - q_lblScrollBarMax.Width, q_scrollBar.Location.Y - q_lblScrollBarMax.Height)
                    q_lblScrollBarMax.TextAlign = ContentAlignment.MiddleRight
                    q_lblScrollBarMax.Text = q_scrollBar.Maximum.ToString
                    q_lblScrollBarMax.Visible = False


                    Dim q_numValue As New NumericUpDown
                    q_numValue.Font = New Font("Comic Sans MS", 6.75, FontStyle.Regular)
                    q_numValue.Size = New Size(74, 20)
                    q_numValue.Location = New Point(q_scrollBar.Location.X + q_scrollBar.Width + 2, q_scrollBar.Location.Y - 10)
                    q_numValue.TextAlign = HorizontalAlignment.Center
                    q_numValue.Maximum = Math.Pow(2, signal.CAN_SIGNAL_BITS) - 1
                    q_numValue.Minimum = 0
                    q_numValue.Visible = False

                    Dim q_lblFormula As New Label
                    q_lblFormula.Font = New Font("Comic Sans MS", 8, FontStyle.Regular)

                    q_lblFormula.Location = New Point(q_btn2.Location.X, q_btn2.Location.Y + q_btn2.Height + 2)
                    q_lblFormula.Text = "Checksums = " & signal.CAN_SIGNAL_Formula

                    CanSignalComment = q_lblFormula.Text

                    q_lblFormula.AutoSize = True
                    q_lblFormula.Refresh()
                    Application.DoEvents()

                    ' MeasureText gives the caption's drawn size in this font, so the next label
                    ' starts 5 pixels after the text. With Left 8 and a measured width of 120, it
                    ' is placed at x 133.
                    Dim fsize As System.Drawing.Size = TextRenderer.MeasureText(q_lblFormula.Text, q_lblFormula.Font)

                    Dim extra_size As Integer = q_lblFormula.Left + fsize.Width + 5

                    Dim q_lblNeedRefresh As New Label
                    q_lblNeedRefresh.Font = New Font("Comic Sans MS", 8, FontStyle.Regular)
                    q_lblNeedRefresh.AutoSize = True
                    q_lblNeedRefresh.Location = New Point(extra_size, q_lblFormula.Location.Y)
                    q_lblNeedRefresh.TextAlign = ContentAlignment.TopRight
                    q_lblNeedRefresh.Text = "( Live Update )"

                    Dim ulbSignalUnit As New Label
                    ulbSignalUnit.Font = New Font("Comic Sans MS", 8, FontStyle.Regular)
                    ulbSignalUnit.AutoSize = True
                    ulbSignalUnit.Location = New Point(q_lblNeedRefresh.Location.X + q_lblNeedRefresh.Width + 2, q_lblNeedRefresh.Location.Y)
                    ulbSignalUnit.Text = signal.CAN_SIGNAL_UNIT
                    ulbSignalUnit.TextAlign = ContentAlignment.TopLeft
                    ulbSignalUnit.Visible = False

                    ' CS keeps F's fifteen-slot numbering, with the '( Live Update )' label in
                    ' slot 5, where F has its value label, and the hidden unit label in slot 6.
                    ReDim signal.CAN_SIGNAL_OBJECT(14)

                    signal.CAN_SIGNAL_OBJECT(0) = q_btn1
                    signal.CAN_SIGNAL_OBJECT(1) = q_scrollBar
                    signal.CAN_SIGNAL_OBJECT(2) = q_lblBitValueNo
                    signal.CAN_SIGNAL_OBJECT(3) = q_lblScrollBarMax
                    signal.CAN_SIGNAL_OBJECT(4) = q_numValue
                    signal.CAN_SIGNAL_OBJECT(5) = q_lblNeedRefresh
                    signal.CAN_SIGNAL_OBJECT(6) = ulbSignalUnit
                    signal.CAN_SIGNAL_OBJECT(7) = q_btn2
                    signal.CAN_SIGNAL_OBJECT(8) = q_lblFormula
                    signal.CAN_SIGNAL_OBJECT(9) = tbComment
                    signal.CAN_SIGNAL_OBJECT(10) = q_lblBitValue
                    signal.CAN_SIGNAL_OBJECT(11) = q_radiobtngrp
                    signal.CAN_SIGNAL_OBJECT(12) = rtbSignalComment
                    signal.CAN_SIGNAL_OBJECT(13) = supplementLabel
                    signal.CAN_SIGNAL_OBJECT(14) = commentLabel

                    CAN_Database.Item(message_index).CAN_SIGNALS.RemoveAt(indx)
                    CAN_Database.Item(message_index).CAN_SIGNALS.Add(signal)
            End Select

            Return executed
        Catch err As Exception
            executed = False
            Return executed
        End Try

    End Function

    ''' <summary>
    ''' Reads the fields of an '@' header, with the '@' already removed, by position: 0 type, 1 ID,
    ''' 2 name, 3 DLC, 4 standard or extended, 5 interval, 6 repeat count. Later fields are ignored
    ''' and missing ones keep the defaults below. Only ID and DLC must parse as non-negative
    ''' integers; then a new CAN_MESSAGE with its tab page, signal table and labels is appended. An
    ''' ID that is already present is not checked for, and Get_CAN_Message returns the first match.
    ''' </summary>
    Private Function Process_CAN_ID_Header(ByVal buffer() As String) As Boolean
        Try
            Dim PROT_TYPE As Boolean = True
            Dim CAN_ID As Integer = -1
            Dim CAN_NAME As String = ""
            Dim CAN_DLC As Integer = -1
            Dim CAN_EXTENSION As Integer = 2
            Dim CAN_INTERVAL As Integer = 0
            Dim CAN_REPEAT As Integer = 1

            For index As Integer = 0 To buffer.Length - 1
                Select Case index
                    ' The type text is matched as a substring in any case: text containing
                    ' PERIODIC is periodic, otherwise text containing EVENT is event-driven, and
                    ' any other text keeps the periodic default.
                    Case 0
                        ' CAN Message Type
                        If buffer(index).ToUpper.IndexOf("PERIODIC") >= 0 Then
                            PROT_TYPE = True
                        ElseIf buffer(index).ToUpper.IndexOf("EVENT") >= 0 Then
                            PROT_TYPE = False
                        End If
                    Case 1
                        ' CAN ID
                        Try
                            ' The ID is read as a decimal number and shown in hex on the tab
                            ' label. Text that does not parse leaves -1, which rejects the header.
                            CAN_ID = Convert.ToInt32(buffer(index))
                        Catch ex As Exception
                            CAN_ID = -1
                        End Try

                    Case 2
                        CAN_NAME = buffer(index).TrimStart.TrimEnd
                    Case 3
                        Try
                            ' DLC only has to be a non-negative integer here; it is not compared
                            ' with the eight-byte data buffer that Initialize gives each message.
                            CAN_DLC = Convert.ToInt32(buffer(index))
                        Catch ex As Exception
                            CAN_DLC = -1
                        End Try
                    Case 4
                        ' S is tested first, so any field containing S counts as standard
                        ' (CAN_EXTENSION 2, shown as 11 bits) even if it also contains E. A field
                        ' containing E alone gives 4, shown as 29 bits, and any other text keeps
                        ' 2.
                        If buffer(index).TrimStart.TrimEnd.ToUpper.IndexOf("S") >= 0 Then
                            CAN_EXTENSION = 2
                        ElseIf buffer(index).TrimStart.TrimEnd.ToUpper.IndexOf("E") >= 0 Then
                            CAN_EXTENSION = 4
                        End If
                    Case 5
                        Try
                            ' An interval that does not parse becomes 0 ms and does not reject the
                            ' header.
                            CAN_INTERVAL = Convert.ToInt32(buffer(index))
                        Catch ex As Exception
                            CAN_INTERVAL = 0
                        End Try
                    Case 6
                        Try
                            ' The repeat count is parsed as a Long and then stored in an Integer.
                            ' A value outside the Integer range throws inside the Try and falls
                            ' back to 1, as does text that does not parse.
                            CAN_REPEAT = Convert.ToInt64(buffer(index))
                        Catch ex As Exception
                            CAN_REPEAT = 1
                        End Try
                End Select
            Next

            ' A negative ID or DLC, including the -1 left by a parse failure, rejects the header.
            ' The signal lines under it are then rejected too, unless another header has the same
            ' ID.
            If (CAN_ID >= 0) And (CAN_DLC >= 0) Then
                ' Create CAN_Message Struct Object 
                Dim can_message As New CAN_MESSAGE
                ' Initialize must run first: it creates the tab page, the labels and the signal
                ' list that the lines below and Process_CAN_Signal write into, and it gives data
                ' its eight bytes.
                can_message.Initialize()
                can_message.CAN_ID = CAN_ID
                can_message.CAN_DLC = CAN_DLC
                can_message.CAN_NAME = CAN_NAME
                can_message.CAN_TYPE = PROT_TYPE
                can_message.CAN_EXTENSION = CAN_EXTENSION
                can_message.CAN_INTERVAL = CAN_INTERVAL
                can_message.CAN_REPEAT = CAN_REPEAT

                ' Process can_message object
                Dim temp_str As String
                can_message.CAN_TAB_PAGE.Text = can_message.CAN_NAME

                ' Example: '@Periodic,256,Engine,8,S,100' gives 'ID: 100h (11bits)  DLC: 8
                ' Type: Periodic    Interval:100 ms'. Event messages also show the repeat count.
                temp_str = "ID: " + Hex(can_message.CAN_ID) + "h"
                Select Case CAN_EXTENSION
                    Case 2
                        temp_str += " (11bits)"
                    Case 4
                        temp_str += " (29bits)"
                End Select
                temp_str += "  DLC: " + can_message.CAN_DLC.ToString
                If can_message.CAN_TYPE = True Then
                    temp_str += "    Type: Periodic    Interval:" + can_message.CAN_INTERVAL.ToString + " ms"
                Else
                    temp_str += "    Type: Event    Interval:" + can_message.CAN_INTERVAL.ToString + " ms   No.of Repeat:" + can_message.CAN_REPEAT.ToString
                End If

                ' The label reflects DataNotation at the moment the header is read, so headers
                ' that come before the title line keep the Intel text even if the title line later
                ' selects another notation.
                Select Case DataNotation
                    Case CAN3_Simulator.CAN3Format.MotorolaForwardlsb
                        can_message.CAN_NOTATION_LABEL.Text = "Data Notation: Motorola Forward lsb"
                    Case CAN3_Simulator.CAN3Format.MotorolaBackwardlsb
                        can_message.CAN_NOTATION_LABEL.Text = "Data Notation: Motorola Backward lsb"
                    Case CAN3_Simulator.CAN3Format.IntelForwardlsb
                        can_message.CAN_NOTATION_LABEL.Text = "Data Notation: Intel Standard (Forward lsb)"
                    Case Else
                        can_message.CAN_NOTATION_LABEL.Text = "Data Notation: Undefined"
                End Select
                can_message.CAN_ID_LABEL.Text = temp_str

                ' Messages are appended in file order. This is the order in which New_IC fills
                ' their signal tables, and it is the index Process_CAN_Signal uses to write
                ' counter resets back.
                CAN_Database.Add(can_message)

                Return True
            Else
                Return False
            End If
        Catch err As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the list itself, so it changes with the next load, and changes the caller makes to
    ''' it are seen by this object.
    ''' </summary>
    Public Function Get_Syntax_Error() As ArrayList
        Return syntaxError
    End Function

    ''' <summary>
    ''' Searches the list in order for the first message with this ID and returns a copy of the
    ''' stored structure. When no message matches, Return Nothing gives a CAN_MESSAGE whose fields
    ''' are all defaults, with CAN_ID 0 and CAN_SIGNALS Nothing.
    ''' </summary>
    Public Function Get_CAN_Message(ByVal id As Integer) As CAN_MESSAGE
        Dim counter As Integer

        For counter = 0 To CAN_Database.Count - 1
            If CAN_Database(counter).CAN_ID.Equals(id) Then
                Dim ret_object As Object = CAN_Database(counter)
                If ret_object Is Nothing Then
                    Return Nothing
                Else
                    Return CType(ret_object, CAN_MESSAGE)
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Writes the low bits of value into data at the signal position and leaves every other bit
    ''' unchanged. data is changed in place. Bits of value above bits are ignored. DataNotation
    ''' picks the bit order, and any value other than the three notations leaves data as it was.
    ''' </summary>
    Public Sub Set_Raw_Data_value(ByVal value As Long, ByVal lsb As Integer, ByVal bits As Integer, ByRef data() As Byte, ByVal dlc As Integer)
        If DataNotation.Equals(CAN3_Simulator.CAN3Format.MotorolaForwardlsb) Then
            ' Motorola Forward lsb
            Dim byte_pos As Integer
            Dim bit_pos As Integer
            ' Motorola forward lsb starts at byte lsb \ 8 and writes upward within the byte. On
            ' reaching bit 0 of a new byte, the walk steps to the previous byte index and pulls
            ' lsb back by 16, so lsb mod 8 counts from bit 0 again. Example: lsb 14, bits 4 writes
            ' value bits 0 and 1 to data(1) bits 6 and 7, then value bits 2 and 3 to data(0) bits
            ' 0 and 1.
            byte_pos = CInt(Math.Floor(lsb / 8))
            Try
                For count As Integer = 0 To bits - 1
                    Math.DivRem(lsb, 8, bit_pos)
                    If bit_pos.Equals(0) And Not count.Equals(0) Then
                        lsb = lsb - 16
                        byte_pos = byte_pos - 1
                    End If
                    ' Each value bit is tested with a mask of 2^count, and the matching data bit
                    ' is set with Or or cleared with And Not, so the other bits of the byte keep
                    ' their values. The Long result fits the Byte because bit_pos is 0 to 7.
                    If (value And CLng(Math.Pow(2, count))) <> 0 Then
                        data(byte_pos) = data(byte_pos) Or CLng(Math.Pow(2, bit_pos))
                    Else
                        data(byte_pos) = data(byte_pos) And Not CLng(Math.Pow(2, bit_pos))
                    End If
                    lsb = lsb + 1
                Next
            Catch ex As Exception
                ' Any exception, such as a byte index outside data, ends the walk and is
                ' swallowed; bits already written stay written.
                Application.DoEvents()
            End Try
        ElseIf DataNotation.Equals(CAN3_Simulator.CAN3Format.MotorolaBackwardlsb) Then
            ' Motorola Backward lsb
            Dim byte_pos As Integer
            Dim bit_pos As Integer
            ' Backward lsb counts bytes from the end of the frame given by dlc. With dlc 4, lsb 0
            ' to 7 are in data(3). With dlc 8, lsb 6 and bits 4 write value bits 0 and 1 to
            ' data(7) bits 6 and 7 and value bits 2 and 3 to data(6) bits 0 and 1.
            byte_pos = CInt(dlc - 1 - Math.Floor(lsb / 8))
            Try
                For count As Integer = 0 To bits - 1
                    Math.DivRem(lsb, 8, bit_pos)
                    ' After bit 7, the walk moves to bit 0 of the next lower byte index while lsb
                    ' keeps counting, as Get_Raw_Data_Value reads it: lsb 8 is bit 0 of data(6).
                    If bit_pos.Equals(0) And Not count.Equals(0) Then
                        byte_pos = byte_pos - 1
                    End If
                    If (value And CLng(Math.Pow(2, count))) <> 0 Then
                        data(byte_pos) = data(byte_pos) Or CLng(Math.Pow(2, bit_pos))
                    Else
                        data(byte_pos) = data(byte_pos) And Not CLng(Math.Pow(2, bit_pos))
                    End If
                    lsb = lsb + 1
                Next
            Catch ex As Exception
                Application.DoEvents()
            End Try
        ElseIf DataNotation.Equals(CAN3_Simulator.CAN3Format.IntelForwardlsb) Then
            ' Intel Standard (Forward lsb)
            Dim byte_pos As Integer
            Dim bit_pos As Integer
            ' Intel bits run upward from lsb and move to the next higher byte at each byte
            ' boundary. Here count is the absolute bit number, so the value bit tested is count -
            ' lsb. Example: lsb 12, bits 8 puts value bits 0 to 3 into data(1) bits 4 to 7 and
            ' value bits 4 to 7 into data(2) bits 0 to 3.
            byte_pos = CInt(Math.Floor(lsb / 8))
            Try
                For count As Integer = lsb To lsb + bits - 1
                    Math.DivRem(count, 8, bit_pos)
                    If bit_pos.Equals(0) And Not count.Equals(lsb) Then
                        byte_pos = byte_pos + 1
                    End If
                    If (value And CLng(Math.Pow(2, count - lsb))) <> 0 Then
                        data(byte_pos) = data(byte_pos) Or CLng(Math.Pow(2, bit_pos))
                    Else
                        data(byte_pos) = data(byte_pos) And Not CLng(Math.Pow(2, bit_pos))
                    End If
                Next
            Catch ex As Exception
                Application.DoEvents()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns the field of bits bits starting at lsb, using the layout DataNotation selects. Each
    ''' branch packs data(0) to data(7) into one 64-bit value through a 16-digit hex string, shifts
    ''' it right and masks it with 2^bits - 1. data needs at least eight elements and lsb must be 0
    ''' to 63; otherwise an exception leaves this method, since nothing here catches it.
    ''' </summary>
    Public Function Get_Raw_Data_Value(ByVal lsb As Integer, ByVal bits As Integer, ByVal data() As Byte) As Long
        If DataNotation.Equals(CAN3_Simulator.CAN3Format.MotorolaForwardlsb) Then
            ' Motorola Forward lsb
            Dim data_str As String = ""
            Dim temp_str As String = ""
            ' The high and low nibbles are converted separately so that every byte gives exactly
            ' two hex digits; Hex(5) alone would give '5' and shift every later byte. Prepending
            ' from data(7) down to data(0) makes data(0) the most significant byte.
            temp_str = Hex((data(7) And 240) >> 4) + Hex(data(7) And 15)
            data_str = temp_str + data_str
            temp_str = Hex((data(6) And 240) >> 4) + Hex(data(6) And 15)
            data_str = temp_str + data_str
            temp_str = Hex((data(5) And 240) >> 4) + Hex(data(5) And 15)
            data_str = temp_str + data_str
            temp_str = Hex((data(4) And 240) >> 4) + Hex(data(4) And 15)
            data_str = temp_str + data_str
            temp_str = Hex((data(3) And 240) >> 4) + Hex(data(3) And 15)
            data_str = temp_str + data_str
            temp_str = Hex((data(2) And 240) >> 4) + Hex(data(2) And 15)
            data_str = temp_str + data_str
            temp_str = Hex((data(1) And 240) >> 4) + Hex(data(1) And 15)
            data_str = temp_str + data_str
            temp_str = Hex((data(0) And 240) >> 4) + Hex(data(0) And 15)
            data_str = temp_str + data_str
            ' Convert.ToInt64 reads a hex string whose top digit is 8 or above as a negative
            ' two's-complement value, and >> then copies the sign bit in from the left. The mask
            ' keeps only the low bits bits, so the copied bits matter only when the field reaches
            ' past bit 63.
            Dim raw_value As Long = Convert.ToInt64(data_str, 16)
            Dim result As Long = 0
            ' Example: lsb 8 takes the shift 48 from the table, so bits 4 returns the low four
            ' bits of data(1).
            raw_value = raw_value >> motorola_forward_lsb(lsb)
            result = raw_value And CLng(Math.Pow(2, bits) - 1)
            Return result
        End If
        If DataNotation.Equals(CAN3_Simulator.CAN3Format.MotorolaBackwardlsb) Then
            ' Motorola Backward lsb
            Dim data_str As String = ""
            Dim temp_str As String = ""
            temp_str = Hex((data(7) And 240) >> 4) + Hex(data(7) And 15)
            data_str = temp_str + data_str
            temp_str = Hex((data(6) And 240) >> 4) + Hex(data(6) And 15)
            data_str = temp_str + data_str
            temp_str = Hex((data(5) And 240) >> 4) + Hex(data(5) And 15)
            data_str = temp_str + data_str
            temp_str = Hex((data(4) And 240) >> 4) + Hex(data(4) And 15)
            data_str = temp_str + data_str
            temp_str = Hex((data(3) And 240) >> 4) + Hex(data(3) And 15)
            data_str = temp_str + data_str
            temp_str = Hex((data(2) And 240) >> 4) + Hex(data(2) And 15)
            data_str = temp_str + data_str
            temp_str = Hex((data(1) And 240) >> 4) + Hex(data(1) And 15)
            data_str = temp_str + data_str
            temp_str = Hex((data(0) And 240) >> 4) + Hex(data(0) And 15)
            data_str = temp_str + data_str
            Dim raw_value As Long = Convert.ToInt64(data_str, 16)
            Dim result As Long = 0
            ' data(7) holds the lowest eight bits here, so lsb is used directly as the shift: lsb
            ' 8, bits 4 returns bits 0 to 3 of data(6).
            raw_value = raw_value >> lsb
            result = raw_value And CLng(Math.Pow(2, bits) - 1)
            Return result
        End If
        If DataNotation.Equals(CAN3_Simulator.CAN3Format.IntelForwardlsb) Then
            ' Intel Standard (Forward lsb)
            Dim data_str As String = ""
            Dim temp_str As String = ""
            ' Intel builds the string the other way round, prepending data(0) first, so data(7)
            ' ends up most significant and data(0) holds bits 0 to 7.
            temp_str = Hex((data(0) And 240) >> 4) + Hex(data(0) And 15)
            data_str = temp_str + data_str
            temp_str = Hex((data(1) And 240) >> 4) + Hex(data(1) And 15)
            data_str = temp_str + data_str
            temp_str = Hex((data(2) And 240) >> 4) + Hex(data(2) And 15)
            data_str = temp_str + data_str
            temp_str = Hex((data(3) And 240) >> 4) + Hex(data(3) And 15)
            data_str = temp_str + data_str
            temp_str = Hex((data(4) And 240) >> 4) + Hex(data(4) And 15)
            data_str = temp_str + data_str
            temp_str = Hex((data(5) And 240) >> 4) + Hex(data(5) And 15)
            data_str = temp_str + data_str
            temp_str = Hex((data(6) And 240) >> 4) + Hex(data(6) And 15)
            data_str = temp_str + data_str
            temp_str = Hex((data(7) And 240) >> 4) + Hex(data(7) And 15)
            data_str = temp_str + data_str
            Dim raw_value As Long = Convert.ToInt64(data_str, 16)
            Dim result As Long = 0
            ' Example: lsb 12, bits 8 shifts by 12 and masks with 255, returning bits 4 to 7 of
            ' data(1) as the low nibble and bits 0 to 3 of data(2) as the high nibble.
            raw_value = raw_value >> intel_standard_lsb(lsb)
            result = raw_value And CLng(Math.Pow(2, bits) - 1)
            Return result
        End If
        ' Reached only when DataNotation is none of the three notations.
        Return 0
    End Function

    ''' <summary>
    ''' Puts the raw value in place of every '(D)' in the formula text, evaluates the result with
    ''' calculation and rounds it to four decimals. Example: '(D)*0.1' with 123 becomes '123*0.1',
    ''' and a computed 12.3 is returned as 12.3. A parser failure, a zero divisor or an exception
    ''' inside calculation also comes back as 0.
    ''' </summary>
    Public Function Get_Calculated_Value(ByVal equation As String, ByVal signal_value As Long) As Double
        Dim formula As String = "0"
        formula = equation.Replace("(D)", signal_value.ToString)
        Dim result As Double = calculation(formula)
        If result.Equals(0.0) Then
            Return 0
        End If
        result = Math.Round(result, 4)
        Return result
    End Function

    ''' <summary>
    ''' Hands the formula to CS_Calculation, where every two-operand result is And-ed with
    ''' BitMasked; a mask of 255 keeps those results within 0 to 255. The text is passed on
    ''' unchanged, with no '(D)' substitution.
    ''' </summary>
    Public Function Get_CS_Value(ByVal equation As String, ByVal BitMasked As Integer) As Integer
        Dim formula As String = "0"
        formula = equation
        Dim result As Integer = CS_Calculation(formula, BitMasked)
        If result.Equals(0) Then
            Return 0
        End If
        Return result
    End Function

    ''' <summary>
    ''' Evaluates formula text with the external Formula_Parser routines. Each setup call must
    ''' return 1; the parsed statements are then read one by one and computed in order into results.
    ''' A statement has two operands and an operator, or a single operand that is copied. An operand
    ''' 'ResultN' reads results(N) from an earlier statement, and the last statement's value is
    ''' returned. A failing call, an unknown statement shape or a zero divisor returns 0, and an
    ''' exception lands in the Catch, so the function returns its default of 0.
    ''' </summary>
    Private Function calculation(ByVal formula As String) As Double
        Dim statement_count As Integer
        Dim operand1, operand2, option_str As String
        Dim index As Integer
        Dim operation, result_str As String
        Dim results() As Double
        Dim value1, value2 As Double

        Try
            If Formula_Parser.FormulaParserLib_SetFormula(formula) <> 1 Then
                Return 0
            End If
            If Formula_Parser.FormulaParserLib_IsValid("") <> 1 Then
                Return 0
            End If
            If Formula_Parser.FormulaParserLib_Parse() <> 1 Then
                Return 0
            End If
            If Formula_Parser.FormulaParserLib_GetStatementNumber(statement_count) <> 1 Then
                Return 0
            End If

            ReDim results(statement_count - 1)
            For index = 0 To statement_count - 1
                ' The strings are preset to 1000 spaces as buffers for GetStatement to fill.
                ' Afterwards trailing spaces are trimmed and one more character is dropped from
                ' each. A buffer left entirely blank makes Left receive a length of -1, which
                ' throws and ends in the Catch.
                operand1 = Space(1000)
                operand2 = Space(1000)
                operation = Space(1000)
                option_str = Space(1000)
                result_str = Space(1000)
                If Formula_Parser.FormulaParserLib_GetStatement(index, operand1, operand2, operation, option_str, result_str) <> 1 Then
                    Return Convert.ToInt32(0)
                End If
                operand1 = Left(operand1, Len(RTrim(operand1)) - 1)
                operand2 = Left(operand2, Len(RTrim(operand2)) - 1)
                operation = Left(operation, Len(RTrim(operation)) - 1)
                option_str = Left(option_str, Len(RTrim(option_str)) - 1)
                result_str = Left(result_str, Len(RTrim(result_str)) - 1)

                If Len(operation) > 0 And Len(operand1) > 0 And Len(operand2) > 0 And Len(result_str) > 0 Then
                    ' Example: if statement 1 has operand1 'Result0', operation '*' and operand2
                    ' '4', and statement 0 produced 5, then 'Result0'.Substring(6) is '0' and
                    ' results(1) = 5 * 4 = 20. An operator other than + - * / leaves
                    ' results(index) at 0.
                    Select Case operation
                        Case "+"
                            If operand1.StartsWith("Result") Then
                                value1 = results(Convert.ToInt32(operand1.Substring(6)))
                            Else
                                value1 = Convert.ToDouble(operand1)
                            End If
                            If operand2.StartsWith("Result") Then
                                value2 = results(Convert.ToInt32(operand2.Substring(6)))
                            Else
                                value2 = Convert.ToDouble(operand2)
                            End If
                            results(index) = value1 + value2
                        Case "-"
                            If operand1.StartsWith("Result") Then
                                value1 = results(Convert.ToInt32(operand1.Substring(6)))
                            Else
                                value1 = Convert.ToDouble(operand1)
                            End If
                            If operand2.StartsWith("Result") Then
                                value2 = results(Convert.ToInt32(operand2.Substring(6)))
                            Else
                                value2 = Convert.ToDouble(operand2)
                            End If
                            results(index) = value1 - value2
                        Case "*"
                            If operand1.StartsWith("Result") Then
                                value1 = results(Convert.ToInt32(operand1.Substring(6)))
                            Else
                                value1 = Convert.ToDouble(operand1)
                            End If
                            If operand2.StartsWith("Result") Then
                                value2 = results(Convert.ToInt32(operand2.Substring(6)))
                            Else
                                value2 = Convert.ToDouble(operand2)
                            End If
                            results(index) = value1 * value2
                        Case "/"
                            If operand1.StartsWith("Result") Then
                                value1 = results(Convert.ToInt32(operand1.Substring(6)))
                            Else
                                value1 = Convert.ToDouble(operand1)
                            End If
                            If operand2.StartsWith("Result") Then
                                value2 = results(Convert.ToInt32(operand2.Substring(6)))
                            Else
                                value2 = Convert.ToDouble(operand2)
                            End If
                            ' A zero divisor makes the whole formula evaluate to 0, not only this
                            ' statement.
                            If value2.Equals(0.0) Then
                                Return 0
                            End If
                            results(index) = value1 / value2
                    End Select
                ElseIf Len(operand1) > 0 And Len(result_str) > 0 Then
                    If operand1.StartsWith("Result") Then
                        results(index) = results(CInt(Convert.ToDouble(operand1.Substring(6))))
                    Else
                        results(index) = Convert.ToDouble(operand1)
                    End If
                Else
                    Return 0
                End If
            Next

            Return results(statement_count - 1)
        Catch ex As Exception
            Application.DoEvents()
        End Try
    End Function

    ''' <summary>
    ''' Integer version of calculation, used for checksums: the same Formula_Parser steps and
    ''' 'ResultN' references, but each two-operand result is And-ed with BitMasked, and '^' is taken
    ''' as bitwise XOR. Example: with mask 255, 200 + 100 gives 300 And 255 = 44, and 90 ^ 15 gives
    ''' 85. Failures return 0, as in calculation.
    ''' </summary>
    Private Function CS_Calculation(ByVal formula As String, ByVal BitMasked As Integer) As Integer
        Dim statement_count As Integer
        Dim operand1, operand2, option_str As String
        Dim index As Integer
        Dim operation, result_str As String
        Dim results() As Integer
        Dim result_ref As String
        Dim value1, value2 As Integer

        Try
            If Formula_Parser.FormulaParserLib_SetFormula(formula) <> 1 Then
                Return 0
            End If
            If Formula_Parser.FormulaParserLib_IsValid("") <> 1 Then
                Return 0
            End If
            If Formula_Parser.FormulaParserLib_Parse() <> 1 Then
                Return 0
            End If
            If Formula_Parser.FormulaParserLib_GetStatementNumber(statement_count) <> 1 Then
                Return 0
            End If

            ReDim results(statement_count - 1)
            For index = 0 To statement_count - 1
                operand1 = Space(1000)
                operand2 = Space(1000)
                operation = Space(1000)
                option_str = Space(1000)
                result_str = Space(1000)
                If Formula_Parser.FormulaParserLib_GetStatement(index, operand1, operand2, operation, option_str, result_str) <> 1 Then
                    Return Convert.ToInt32(0)
                End If
                operand1 = Left(operand1, Len(RTrim(operand1)) - 1)
                operand2 = Left(operand2, Len(RTrim(operand2)) - 1)
                operation = Left(operation, Len(RTrim(operation)) - 1)
                option_str = Left(option_str, Len(RTrim(option_str)) - 1)
                result_str = Left(result_str, Len(RTrim(result_str)) - 1)

                If Len(operation) > 0 And Len(operand1) > 0 And Len(operand2) > 0 And Len(result_str) > 0 Then
                    Select Case operation
                        Case "+"
                            If operand1.StartsWith("Result") Then
                                value1 = results(Convert.ToInt32(operand1.Substring(6)))
                            Else
                                value1 = Convert.ToInt32(operand1)
                            End If
                            If operand2.StartsWith("Result") Then
                                value2 = results(Convert.ToInt32(operand2.Substring(6)))
                            Else
                                value2 = Convert.ToInt32(operand2)
                            End If
                            results(index) = (value1 + value2) And BitMasked
                        Case "-"
                            If operand1.StartsWith("Result") Then
                                value1 = results(Convert.ToInt32(operand1.Substring(6)))
                            Else
                                value1 = Convert.ToInt32(operand1)
                            End If
                            If operand2.StartsWith("Result") Then
                                value2 = results(Convert.ToInt32(operand2.Substring(6)))
                            Else
                                value2 = Convert.ToInt32(operand2)
                            End If
                            results(index) = (value1 - value2) And BitMasked
                        Case "*"
                            If operand1.StartsWith("Result") Then
                                value1 = results(Convert.ToInt32(operand1.Substring(6)))
                            Else
                                value1 = CInt(Convert.ToDouble(operand1))
                            End If
                            If operand2.StartsWith("Result") Then
                                value2 = results(Convert.ToInt32(operand2.Substring(6)))
                            Else
                                value2 = Convert.ToInt32(operand2)
                            End If
                            results(index) = (value1 * value2) And BitMasked
                        Case "/"
                            If operand1.StartsWith("Result") Then
                                value1 = results(Convert.ToInt32(operand1.Substring(6)))
                            Else
                                value1 = CInt(Convert.ToDouble(operand1))
                            End If
                            If operand2.StartsWith("Result") Then
                                value2 = results(Convert.ToInt32(operand2.Substring(6)))
                            Else
                                value2 = Convert.ToInt32(operand2)
                            End If
                            If operand2.Equals(0) Then
                                Return 0
                            End If
                            ' value1 / value2 is a Double division. CLng rounds it to the nearest
                            ' integer, with halves going to the even neighbour, so 7 / 2 gives 4
                            ' and 5 / 2 gives 2 before the mask is applied.
                            results(index) = CInt(CLng(value1 / value2) And BitMasked)
                        Case "^"
                            If operand1.StartsWith("Result") Then
                                result_ref = operand1.Substring(6)
                                value1 = results(Convert.ToInt32(operand1.Substring(6)))
                            Else
                                value1 = Convert.ToInt32(operand1)
                            End If
                            If operand2.StartsWith("Result") Then
                                result_ref = operand2.Substring(6)
                                value2 = results(Convert.ToInt32(operand2.Substring(6)))
                            Else
                                value2 = Convert.ToInt32(operand2)
                            End If
                            If operand2.Equals(0) Then
                                Return 0
                            End If
                            results(index) = (value1 Xor value2) And BitMasked
                    End Select
                ElseIf Len(operand1) > 0 And Len(result_str) > 0 Then
                    If operand1.StartsWith("Result") Then
                        ' Single-operand statements are copied without the mask; a literal such as
                        ' '2.6' becomes 3 through CInt.
                        results(index) = results(CInt(Convert.ToDouble(operand1.Substring(6))))
                    Else
                        results(index) = CInt(Convert.ToDouble(operand1))
                    End If
                Else
                    Return 0
                End If
            Next

            Return results(statement_count - 1)
        Catch ex As Exception
            Application.DoEvents()
        End Try
    End Function

    ''' <summary>
    ''' Reads '@' header fields with the same positions and defaults as Process_CAN_ID_Header. It
    ''' adds a message only when the CAN_ID of the structure Get_CAN_Message returns differs from
    ''' the parsed ID, and returns True in both cases once ID and DLC are non-negative. Its ID label
    ''' has no bit-width text, and its notation label is chosen by the numbers 2, 4 and 0 rather
    ''' than the CAN3Format names.
    ''' </summary>
    Private Function atCommand(ByVal buffer() As String) As Boolean
        Try
            Dim PROT_TYPE As Boolean = True
            Dim CAN_ID As Integer = -1
            Dim CAN_NAME As String = ""
            Dim CAN_DLC As Integer = -1
            Dim CAN_EXTENSION As Integer = 2
            Dim CAN_INTERVAL As Integer = 0
            Dim CAN_REPEAT As Integer = 1

            For index As Integer = 0 To buffer.Length - 1
                Select Case index
                    Case 0
                        ' CAN Message Type
                        If buffer(index).ToUpper.IndexOf("PERIODIC") >= 0 Then
                            PROT_TYPE = True
                        ElseIf buffer(index).ToUpper.IndexOf("EVENT") >= 0 Then
                            PROT_TYPE = False
                        End If
                    Case 1
                        ' CAN ID
                        Try
                            CAN_ID = Convert.ToInt32(buffer(index))
                        Catch ex As Exception
                            CAN_ID = -1
                        End Try
                    Case 2
                        CAN_NAME = buffer(index).TrimStart.TrimEnd
                    Case 3
                        Try
                            CAN_DLC = Convert.ToInt32(buffer(index))
                        Catch ex As Exception
                            CAN_DLC = -1
                        End Try
                    Case 4
                        If buffer(index).TrimStart.TrimEnd.ToUpper.IndexOf("S") >= 0 Then
                            CAN_EXTENSION = 2
                        ElseIf buffer(index).TrimStart.TrimEnd.ToUpper.IndexOf("E") >= 0 Then
                            CAN_EXTENSION = 4
                        End If
                    Case 5
                        Try
                            CAN_INTERVAL = Convert.ToInt32(buffer(index))
                        Catch ex As Exception
                            CAN_INTERVAL = 0
                        End Try
                    Case 6
                        Try
                            CAN_REPEAT = Convert.ToInt64(buffer(index))
                        Catch ex As Exception
                            CAN_REPEAT = 1
                        End Try
                End Select
            Next

            If (CAN_ID >= 0) And (CAN_DLC >= 0) Then
                Dim can_message As CAN_MESSAGE = Get_CAN_Message(CAN_ID)
                ' A miss returns a structure with every field at its default; it is initialized
                ' here and filled in the same way as a new header.
                If Not can_message.CAN_ID.Equals(CAN_ID) Then
                    can_message.Initialize()
                    can_message.CAN_ID = CAN_ID
                    can_message.CAN_DLC = CAN_DLC
                    can_message.CAN_NAME = CAN_NAME
                    can_message.CAN_TYPE = PROT_TYPE
                    can_message.CAN_EXTENSION = CAN_EXTENSION
                    can_message.CAN_INTERVAL = CAN_INTERVAL
                    can_message.CAN_REPEAT = CAN_REPEAT

                    Dim temp_str As String
                    can_message.CAN_TAB_PAGE.Text = can_message.CAN_NAME

                    temp_str = "ID:" + Hex(can_message.CAN_ID) + "h    DLC:" + can_message.CAN_DLC.ToString
                    If can_message.CAN_TYPE = True Then
                        temp_str += "    Message Type:Periodic    Interval:" + can_message.CAN_INTERVAL.ToString + " ms"
                    Else
                        temp_str += "    Message Type:Event    Interval:" + can_message.CAN_INTERVAL.ToString + " ms   No.of Repeat:" + can_message.CAN_REPEAT.ToString
                    End If
                    can_message.CAN_ID_LABEL.Text = temp_str

                    Select Case DataNotation
                        Case 2
                            can_message.CAN_NOTATION_LABEL.Text = "Motorola Forward lsb"
                        Case 4
                            can_message.CAN_NOTATION_LABEL.Text = "Motorola Backward lsb"
                        Case 0
                            can_message.CAN_NOTATION_LABEL.Text = "Intel Standard (Forward lsb)"
                        Case Else
                            can_message.CAN_NOTATION_LABEL.Text = "Format: Undefined"
                    End Select

                    CAN_Database.Add(can_message)
                End If
                Return True
            Else
                Return False
            End If
        Catch err As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the next character from file number 1, which New_IC must have open. In two-byte mode
    ''' it reads a byte pair, takes the first byte with XOR 123 and the second with XOR 255, and
    ''' decodes the pair as one UTF-16 little-endian character. In one-byte mode it reads one byte,
    ''' applies 123 and 255 in turn using boFileRdOddChar, and turns the result into the character
    ''' with that code. A zero result becomes the text 'NewLine'.
    ''' </summary>
    Public Function DM_sReadUnicodeChar() As String
        Dim bytChars() As Byte
        Dim bytTempA, bytTempB As Byte
        Dim unicode As UnicodeEncoding
        Dim strChar As String = ""

        unicode = New UnicodeEncoding
        ReDim bytChars(1)
        bytTempA = 0
        bytTempB = 0

        If boIniFileUnicodeFormat Then
            FileGet(1, bytTempA)
            FileGet(1, bytTempB)
            bytChars(0) = bytTempA Xor 123
            bytChars(1) = bytTempB Xor 255
            ' Only a pair that is zero in both bytes marks the end of a line; a pair with just one
            ' zero byte is an ordinary character.
            If bytChars(0) = 0 And bytChars(1) = 0 Then
                strChar = "NewLine"
            Else
                strChar = unicode.GetString(bytChars)
            End If
        Else
            FileGet(1, bytTempA)
            If boFileRdOddChar Then
                bytChars(0) = bytTempA Xor 255
                boFileRdOddChar = False
            Else
                bytChars(0) = bytTempA Xor 123
                boFileRdOddChar = True
            End If
            bytChars(1) = 0
            If bytChars(0) = 0 Then
                strChar = "NewLine"
            Else
                strChar = unicode.GetString(bytChars)
            End If
        End If

        DM_sReadUnicodeChar = strChar
    End Function

    ''' <summary>
    ''' Record for one signal. As a Structure it is copied on assignment and when added to an
    ''' ArrayList, while its arrays and its CAN_SIGNAL_OBJECT controls are references shared by the
    ''' copies. A New value has Nothing in its strings and arrays. Initialize sets the basic strings
    ''' to empty and the numeric markers, but leaves the general, bit, startup and counter fields as
    ''' they are.
    ''' </summary>
    Public Structure CAN_SIGNAL
        Private name As String
        Private lsb As Integer
        Private bits As Integer
        Private unit As String
        Private type As String
        Private formula As String
        ''' <summary>
        ''' Parallel arrays for V signals: value(i) is the raw value and value_description(i) its
        ''' text. Process_CAN_Signal builds them so that each index equals its value.
        ''' </summary>
        Private value_description() As String
        Private value() As Long

        'Bit Description 
        Private bitPosition() As Integer
        ''' <summary>
        ''' Jagged array with one inner array per bit field, paired by index with bitPosition.
        ''' Process_CAN_Signal fills only slot 0 of each inner array.
        ''' </summary>
        Private bitDescription()() As String
        Private bitDefaultValue As Long
        Private bitDefaultDescription As String

        'Condition Statement
        Private formulaDefaultDescription As String
        ''' <summary>
        ''' Int64.MaxValue, set by Initialize, means no conditional value was given. Display code
        ''' prints '(Nil)' for it, and CAN_SIGNAL_Check_Default_Value treats it, together with an
        ''' empty description, as unset.
        ''' </summary>
        Private formulaDefaultValue As Long

        'Default Statement [Format#2]
        Private generalDefaultDescription As String
        Private generalDefaultValue As Long

        ''' <summary>
        ''' Catch-all text from a '[Default=...]' field of a V signal, given to every table entry
        ''' left without its own description.
        ''' </summary>
        Private generalOtherDefaultDescription As String

        ' CAN Signal Object Interface (external visualisation in simulating form)
        Private signal_object() As Object
        ' CAN interval for sending respective message
        Private startup_value As Long
        ''' <summary>
        ''' Milliseconds for an RC signal's counter Timer; parsing replaces 0 with 100.
        ''' </summary>
        Private counter_interval As Integer
        ' comment from Ex-Cel 18 Oct 2003
        Private comment As String
        Private counter_updated As Boolean

        Public Property Signal_Comment() As String
            Get
                Return comment
            End Get
            Set(ByVal Value As String)
                comment = Value
            End Set
        End Property

        Public Property Counter_Update() As Boolean
            Get
                Return counter_updated
            End Get
            Set(ByVal Value As Boolean)
                counter_updated = Value
            End Set
        End Property

        Public Property ROLLING_COUNTER_INTERVAL() As Integer
            Get
                Return counter_interval
            End Get
            Set(ByVal value As Integer)
                counter_interval = value
            End Set
        End Property

        Public Property CAN_GENERAL_DEFAULT_VALUE() As Long
            Get
                Return generalDefaultValue
            End Get
            Set(ByVal Value As Long)
                generalDefaultValue = Value
            End Set
        End Property

        Public Property CAN_GENERAL_OTHER_DEFAULT_DESCRIPTION() As String
            Get
                Return generalOtherDefaultDescription
            End Get
            Set(ByVal value As String)
                generalOtherDefaultDescription = value
            End Set
        End Property

        Public Property CAN_GENERAL_DEFAULT_DESCRIPTION() As String
            Get
                Return generalDefaultDescription
            End Get
            Set(ByVal value As String)
                generalDefaultDescription = value
            End Set
        End Property

        Public Property CAN_SIGNAL_STARTUP_VALUE() As Long
            Get
                Return startup_value
            End Get
            Set(ByVal value As Long)
                startup_value = value
            End Set
        End Property

        Public Property CAN_FORMULA_DEFAULT_DESCRIPTION() As String
            Get
                Return formulaDefaultDescription
            End Get
            Set(ByVal value As String)
                formulaDefaultDescription = value
            End Set
        End Property

        Public Property CAN_FORMULA_DEFAULT_VALUE() As Long
            Get
                Return formulaDefaultValue
            End Get
            Set(ByVal value As Long)
                formulaDefaultValue = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the array itself, so callers can reach and change the stored controls. Its
        ''' length and the meaning of each slot depend on the signal type, as laid out in
        ''' Process_CAN_Signal.
        ''' </summary>
        Public Property CAN_SIGNAL_OBJECT() As Object()
            Get
                Return signal_object
            End Get
            Set(ByVal value As Object())
                signal_object = value
            End Set
        End Property

        Public Property CAN_SIGNAL_BIT_DEFAULT_VALUE() As Long
            Get
                Return bitDefaultValue
            End Get
            Set(ByVal Value As Long)
                bitDefaultValue = Value
            End Set
        End Property


        Public Property CAN_SIGNAL_BIT_DEFAULT_DESCRIPTION() As String
            Get
                Return bitDefaultDescription
            End Get
            Set(ByVal Value As String)
                bitDefaultDescription = Value
            End Set
        End Property

        Public Property CAN_SIGNAL_BIT_DESCRIPTION() As String()()
            Get
                Return bitDescription
            End Get
            Set(ByVal Value As String()())
                bitDescription = Value
            End Set
        End Property

        Public Property CAN_SIGNAL_BIT_POSITION() As Integer()
            Get
                Return bitPosition
            End Get
            Set(ByVal Value As Integer())
                bitPosition = Value
            End Set
        End Property


        Public Property CAN_SIGNAL_VALUE() As Long()
            Get
                Return value
            End Get
            Set(ByVal Value As Long())
                Me.value = Value
            End Set
        End Property

        Public Property CAN_SIGNAL_VALUE_DESCRIPTION() As String()
            Get
                Return value_description
            End Get
            Set(ByVal Value As String())
                value_description = Value
            End Set
        End Property

        Public Property CAN_SIGNAL_NAME() As String
            Get
                Return name
            End Get
            Set(ByVal value As String)
                name = value
            End Set
        End Property

        Public Property CAN_SIGNAL_LSB() As Integer
            Get
                Return lsb
            End Get
            Set(ByVal value As Integer)
                lsb = value
            End Set
        End Property

        Public Property CAN_SIGNAL_BITS() As Integer
            Get
                Return bits
            End Get
            Set(ByVal value As Integer)
                bits = value
            End Set
        End Property

        Public Property CAN_SIGNAL_TYPE() As String
            Get
                Return type
            End Get
            Set(ByVal value As String)
                type = value
            End Set
        End Property

        Public Property CAN_SIGNAL_UNIT() As String
            Get
                Return unit
            End Get
            Set(ByVal value As String)
                unit = value
            End Set
        End Property

        Public Property CAN_SIGNAL_Formula() As String
            Get
                Return formula
            End Get
            Set(ByVal value As String)
                formula = value
            End Set
        End Property

        ''' <summary>
        ''' Returns False when no conditional value was configured, meaning an empty description and
        ''' the Int64.MaxValue value; otherwise it returns True only for an exact match. With
        ''' '15=Error', 15 gives True and 14 gives False. With a description but no value set, only
        ''' Int64.MaxValue matches.
        ''' </summary>
        Public Function CAN_SIGNAL_Check_Default_Value(ByVal value As Long) As Boolean

            ' Check whether there is any condition set during data file creation
            If (formulaDefaultDescription.Equals("") And formulaDefaultValue.Equals(Int64.MaxValue)) Then
                Return False
            End If

            If value.Equals(formulaDefaultValue) Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' -1 for lsb and bits marks them unset until the line is parsed. Process_CAN_Signal calls
        ''' this right after New, before reading any field.
        ''' </summary>
        Public Sub Initialize()
            name = ""
            lsb = -1
            bits = -1
            type = ""
            unit = ""
            formula = ""
            value_description = Nothing
            value = Nothing
            formulaDefaultDescription = ""
            formulaDefaultValue = Int64.MaxValue
            generalOtherDefaultDescription = ""
            comment = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Record for one message: the frame settings, a zeroed eight-byte data buffer, the list of
    ''' CAN_SIGNAL values and the controls for its tab. id, dlc, the counters and the other value
    ''' fields belong to each copy, but data, signals and the controls are references. A copy taken
    ''' from CAN_Database therefore still adds signals to the stored message, while counter changes
    ''' must be written back.
    ''' </summary>
    Public Structure CAN_MESSAGE
        Private id As Integer
        Private dlc As Integer
        Private name As String
        Private interval As Integer
        Private data() As Byte
        Private signals As ArrayList
        Private tab_page As TabPage
        Private signal_table As ListView
        Private id_label As Label
        Private notation_label As Label
        Private type As Boolean
        Private repeat As Integer
        ''' <summary>
        ''' 2 for standard and 4 for extended IDs, as set by the header parsers; Initialize does not
        ''' set it.
        ''' </summary>
        Private extension As Integer
        ''' <summary>
        ''' Counter state for AC, RC and CS signals. Initialize sets RC and AC to -1 and leaves CS
        ''' at 0, and Process_CAN_Signal resets each one to 0 when it parses a signal of that type.
        ''' </summary>
        Private CounterAC As Integer
        Private CounterRC As Integer
        Private CounterCS As Integer

        Property CAN_EXTENSION() As Integer
            Get
                Return extension
            End Get
            Set(ByVal value As Integer)
                extension = value
            End Set
        End Property

        Property CAN_REPEAT() As Integer
            Get
                Return repeat
            End Get
            Set(ByVal value As Integer)
                repeat = value
            End Set
        End Property

        Property CAN_TYPE() As Boolean
            Get
                Return type
            End Get
            Set(ByVal value As Boolean)
                type = value
            End Set
        End Property

        Property CAN_DATA() As Byte()
            Get
                Return data
            End Get
            Set(ByVal value As Byte())
                data = value
            End Set
        End Property

        Property CAN_ID_LABEL() As Label
            Get
                Return id_label
            End Get
            Set(ByVal value As Label)
                id_label = value
            End Set
        End Property

        Property CAN_NOTATION_LABEL() As Label
            Get
                Return notation_label
            End Get
            Set(ByVal value As Label)
                notation_label = value
            End Set
        End Property

        Property CAN_SIGNALS() As ArrayList
            Get
                Return signals
            End Get
            Set(ByVal value As ArrayList)
                signals = value
            End Set
        End Property

        Property CAN_SIGNAL_TABLE() As ListView
            Get
                Return signal_table
            End Get
            Set(ByVal value As ListView)
                signal_table = value
            End Set
        End Property

        Property CAN_TAB_PAGE() As TabPage
            Get
                Return tab_page
            End Get
            Set(ByVal value As TabPage)
                tab_page = value
            End Set
        End Property

        Property CAN_ID() As Integer
            Get
                Return id
            End Get
            Set(ByVal value As Integer)
                id = value
            End Set
        End Property

        Property CAN_NAME() As String
            Get
                Return name
            End Get
            Set(ByVal value As String)
                name = value
            End Set
        End Property

        Property CAN_DLC() As Integer
            Get
                Return dlc
            End Get
            Set(ByVal value As Integer)
                dlc = value
            End Set
        End Property

        Property CAN_INTERVAL() As Integer
            Get
                Return interval
            End Get
            Set(ByVal value As Integer)
                interval = value
            End Set
        End Property

        Property CAN_CounterRC() As Integer
            Get
                Return CounterRC
            End Get
            Set(ByVal value As Integer)
                CounterRC = value
            End Set
        End Property

        Property CAN_CounterAC() As Integer
            Get
                Return CounterAC
            End Get
            Set(ByVal value As Integer)
                CounterAC = value
            End Set
        End Property

        Property CAN_CounterCS() As Integer
            Get
                Return CounterCS
            End Get
            Set(ByVal value As Integer)
                CounterCS = value
            End Set
        End Property

        ''' <summary>
        ''' Builds a fresh tab page holding the signal ListView, the ID label and the notation
        ''' label, so every message owns its own controls; calling it again replaces them and the
        ''' signal list. data is sized to eight bytes whatever dlc is.
        ''' </summary>
        Public Sub Initialize()
            id = -1
            dlc = -1
            name = ""
            interval = 0
            repeat = 1
            ReDim data(7)
            type = True

            tab_page = New TabPage
            tab_page.Size = New Size(632, 245)
            tab_page.Location = New Point(4, 23)
            tab_page.BackColor = Color.LightGray
            tab_page.Font = New Font("Times New Roman", 6.75, FontStyle.Regular)
            tab_page.Anchor = AnchorStyles.Top + AnchorStyles.Left + AnchorStyles.Bottom + AnchorStyles.Right
            signals = New ArrayList

            ' Six columns: Description, SBP, Bits, Type, Tx Data, Value. New_IC fills the first
            ' four of each row with name, lsb, bits and type, so their order must match that code.
            signal_table = New ListView
            signal_table.Size = New Size(626, 216)
            signal_table.Location = New Point(2, 32)
            signal_table.BackColor = Color.WhiteSmoke
            signal_table.Anchor = AnchorStyles.Top + AnchorStyles.Left + AnchorStyles.Bottom + AnchorStyles.Right
            signal_table.Font = New Font("Comic Sans MS", 7.5, FontStyle.Regular)
            signal_table.HeaderStyle = ColumnHeaderStyle.Nonclickable
            signal_table.View = View.Details
            signal_table.MultiSelect = False
            signal_table.HideSelection = False
            signal_table.FullRowSelect = True
            signal_table.GridLines = True

            ' Adding in Column Header
            signal_table.Columns.Add("Description", 340, HorizontalAlignment.Left)
            signal_table.Columns.Add("SBP", 35, HorizontalAlignment.Left)
            signal_table.Columns.Add("Bits", 40, HorizontalAlignment.Left)
            signal_table.Columns.Add("Type", 40, HorizontalAlignment.Left)
            signal_table.Columns.Add("Tx Data", 120, HorizontalAlignment.Left)
            signal_table.Columns.Add("Value", 180, HorizontalAlignment.Left)

            tab_page.Controls.Add(signal_table)

            id_label = New Label
            id_label.Location = New Point(8, 8)
            id_label.Size = New Size(410, 16)
            id_label.Font = New Font("Comic Sans MS", 8.25, FontStyle.Regular)
            id_label.ForeColor = Color.Black
            tab_page.Controls.Add(id_label)

            notation_label = New Label
            notation_label.Location = New Point(430, 8)
            notation_label.Size = New Size(240, 16)
            notation_label.Font = New Font("Comic Sans MS", 8.25, FontStyle.Regular)
            notation_label.ForeColor = Color.Black
            notation_label.TextAlign = ContentAlignment.MiddleRight
            tab_page.Controls.Add(notation_label)

            ' Initial Counter Setup
            CounterRC = -1
            ' The RC and AC counters stay at -1 until parsing a signal of that type resets them to
            ' 0.
            CounterAC = -1
        End Sub
    End Structure

End Class
