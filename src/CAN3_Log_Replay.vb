' Loads CAN frames from a tab-separated CAN3 log or a space-separated ASCII trace into the fixed
' table Buf_LogData. It replays the frames through Kvaser_Functions, taking each frame's gap from
' the recorded times, and can export the table back out as an ASCII trace. Both load handlers fill
' rows through PopulateLogData or PopulateAscData, which always write an nDataEnd marker into the
' ID column of the row after the last record; replay and export stop at that marker rather than at
' a count. Header lines for export are gathered into AscHeader while loading, and replay state is
' shared through DATA_LOG_STATUS and DL_Index, which the execute, pause and stop buttons change
' and Log_Data_Replay checks before each frame. The last-used folder is written to the file named
' by CAN3_Simulator.CAN3SimReplayFileName on each load and read back when the form loads.
Imports System.IO

Public Class CAN3_Log_Replay
    
    ''' <summary>
    ''' Column indexes into the second dimension of Buf_LogData: ID, DLC, the eight data bytes D0 to
    ''' D7, then the time in ms.
    ''' </summary>
    Private Const nPosID As Integer = 0
    Private Const nPosDLC As Integer = 1
    Private Const nPosD0 As Integer = 2
    Private Const nPosD1 As Integer = 3
    Private Const nPosD2 As Integer = 4
    Private Const nPosD3 As Integer = 5
    Private Const nPosD4 As Integer = 6
    Private Const nPosD5 As Integer = 7
    Private Const nPosD6 As Integer = 8
    Private Const nPosD7 As Integer = 9
    Private Const nPosTime As Integer = 10
    ''' <summary>
    ''' Largest row index; VB array bounds are inclusive, so Buf_LogData has nArraySize + 1 rows and
    ''' the extra row can hold the end marker after a full table.
    ''' </summary>
    Private Const nArraySize As Integer = 1000000

    ''' <summary>
    ''' One row per frame with the columns above, all held as UInt32; a row whose ID column equals
    ''' nDataEnd ends the data.
    ''' </summary>
    Dim Buf_LogData(nArraySize, nPosTime) As UInt32
    ''' <summary>
    ''' Folder the open dialogs start in; replaced from the saved settings file on form load and by
    ''' each file chosen in a load dialog.
    ''' </summary>
    Public fileOpenDirectory As String = Application.StartupPath
    Private LogFileDirectory As String = ""
    ''' <summary>
    ''' Header lines written at the top of an exported ASCII file, up to the first empty entry;
    ''' indexes 0 to 50.
    ''' </summary>
    Private AscHeader(50) As String

    Dim dataModule As Data_Module

    ''' <summary>
    ''' Row where a paused replay resumes; reset to 0 on stop, on a fresh start and when a replay
    ''' runs to the end.
    ''' </summary>
    Public DL_Index As Integer = 0
    Public file_ready As Boolean = False
    Public device_ready As Boolean = False

    ''' <summary>
    ''' Set by the closing handler and polled by both load loops, which clear it when they give up
    ''' the load.
    ''' </summary>
    Public abort As Boolean = False
    ''' <summary>
    ''' Sentinel stored in the ID column to mark the row after the last record.
    ''' </summary>
    Const nDataEnd As Integer = 268435455

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reads a tab-separated CAN3 log line by line: header lines are filtered out, the Date: line
    ''' sets the export header's date text, the first data line sets the start-of-measurement time,
    ''' and each data line becomes one Buf_LogData row. A conversion error or reaching the row limit
    ''' ends the load with file_ready left False.
    ''' </summary>
    Private Sub LoadDataLogFileToolStripMenuItem_Click(sender As System.Object, _
                e As System.EventArgs) Handles LoadDataLogFileToolStripMenuItem.Click

        Dim CAN3SimReplayFileName As String
        Dim ii_base As Integer
        Dim strLine, TextStr, s_tab As String
        Dim bFirstLine, bFirstPass_tab As Boolean
        Dim nDataIdx As Integer
        Dim iCount, iSpace, iColon, nHour As Integer
        Dim tDate As Date
        Dim strDate, strTime As String

        CAN3SimReplayFileName = ""
        nDataIdx = 0
        iCount = 0
        ii_base = 0
        strLine = ""
        s_tab = vbTab
        bFirstLine = True
        bFirstPass_tab = True
        iSpace = 0
        iColon = 0
        nHour = 0
        strDate = ""
        strTime = ""

        Application.DoEvents()
        Dim theDialog As OpenFileDialog = New OpenFileDialog()
        theDialog.DefaultExt = "*.log"
        theDialog.Filter = "CAN3 Log File (*.log)|*.log"
        theDialog.InitialDirectory = fileOpenDirectory 'InitialDirectory

        ' Cancelling leaves the folder, the settings file and the loaded table unchanged.
        If (theDialog.ShowDialog <> DialogResult.OK) Or (theDialog.FileName.Length <= 0) Then
            Exit Sub
        End If

        ' Keeps everything before the last separator, so the next dialog opens in this file's
        ' folder.
        fileOpenDirectory = theDialog.FileName.Substring(0, theDialog.FileName.LastIndexOf(IO.Path.DirectorySeparatorChar))

        ' The local first holds the settings file path, and FileMode.Create truncates that file so
        ' it holds only the new folder; later the same variable is reused for the formatted date
        ' text.
        CAN3SimReplayFileName = CAN3_Simulator.CAN3SimReplayFileName
        Dim Fs As New FileStream(CAN3SimReplayFileName, FileMode.Create)
        Dim Sw As New StreamWriter(Fs)
        Sw.Write(fileOpenDirectory)
        Sw.Close()

        strLine = theDialog.FileName
        ' File number 2 is what LineInput and EOF below read, and every exit path closes it.
        FileOpen(2, strLine, OpenMode.Input, OpenAccess.Read)

        If strLine.ToUpper.IndexOf(".LOG") >= 0 Then
            file_ready = False

            lbFileName.Text = "Loading."
            Loading_File_Timer.Enabled = True

            ' Row 0 is marked as the end before reading, so an empty file, or one without data
            ' lines, leaves a table that replays and exports nothing.
            Buf_LogData(0, nPosID) = nDataEnd
            ' An empty file only warns; loading still finishes and marks the file ready with no
            ' records.
            If EOF(2) Then
                MsgBox("The selected file is empty !", MsgBoxStyle.Information, "Warning")
            End If

            bFirstLine = True
            ' Default export header; entries 0, 4 and 5 are overwritten below when the log
            ' supplies a date and a first time, and the empty entry 6 stops the export's header
            ' loop.
            AscHeader(0) = "date"
            AscHeader(1) = "base hex  timestamps absolute"
            AscHeader(2) = "internal events logged"
            AscHeader(3) = "// This Ascii formatted file is converted from CAN3 Log data"
            AscHeader(4) = "Begin Triggerblock"
            AscHeader(5) = "   0.000000 Start of measurement"
            AscHeader(6) = ""
            ii_base = 6

            ' The DoEvents at the bottom of each pass lets the form's closing event run mid-load,
            ' which is how abort gets set.
            Do While (Not EOF(2))
                If abort Then
                    Loading_File_Timer.Enabled = False
                    lbFileName.Text = "File Not Loaded"
                    file_ready = False
                    abort = False
                    FileClose(2)
                    Exit Sub
                End If
                TextStr = LineInput(2)
                ' Blanking error-frame lines makes the filter below skip them.
                If InStr(TextStr, "ErrorFrame") > 0 Then
                    TextStr = ""
                End If

                If bFirstLine Then
                    ' Only the first line containing Date: is parsed; iSpace is moved to the first
                    ' character after the colon so Mid takes the text between Date: and Time: as
                    ' the date.
                    iSpace = InStr(TextStr, "Date:")
                    If iSpace <> 0 Then
                        bFirstLine = False
                        iSpace = iSpace + 5
                        iColon = InStr(TextStr, "Time:")
                        If iColon > iSpace Then
                            strDate = Trim(Mid(TextStr, iSpace, iColon - iSpace))
                            ' Takes from just after Time: to the end of the line.
                            strTime = Trim(Mid(TextStr, iColon + 5, Len(TextStr) - iColon))

                            ' CDate parses with the current culture, so the log's date and time
                            ' text must match it or CDate throws.
                            tDate = CDate(strDate & Space(1) & strTime)
                            ' Builds the date text from pieces that each start with a space, such
                            ' as " Mon" and " Jan", giving weekday, month, day, 12-hour time, am
                            ' or pm, and year.
                            CAN3SimReplayFileName = GetDayOfWeekText(Val(tDate.DayOfWeek))
                            CAN3SimReplayFileName = CAN3SimReplayFileName & GetMonthText(tDate.Month)
                            CAN3SimReplayFileName = CAN3SimReplayFileName & " " & Trim(Str(tDate.Day)) & " "

                            nHour = Val(tDate.Hour)
                            ' Converts to a 12-hour clock: hour 14 becomes 2 with " pm", hour 12
                            ' becomes 0 with " pm", and hour 0 stays 0 with " am".
                            If nHour >= 12 Then
                                strDate = " pm"
                                nHour = nHour - 12
                            Else
                                strDate = " am"
                            End If
                            ' Left-pads to two digits: "00" & "2" gives "002", whose right two
                            ' characters are "02".
                            strTime = "00" & Trim(Str(nHour))
                            CAN3SimReplayFileName = CAN3SimReplayFileName & Strings.Right(strTime, 2) & ":"
                            CAN3SimReplayFileName = CAN3SimReplayFileName & Strings.Right("00" & Trim(tDate.Minute), 2) & ":"
                            CAN3SimReplayFileName = CAN3SimReplayFileName & Strings.Right("00" & Trim(tDate.Second), 2)
                            CAN3SimReplayFileName = CAN3SimReplayFileName & strDate
                            CAN3SimReplayFileName = CAN3SimReplayFileName & " " & Trim(Str(tDate.Year))
                            ' Because the date text starts with a space, these header lines get
                            ' two spaces after "date" and after "Begin Triggerblock".
                            AscHeader(0) = "date " & CAN3SimReplayFileName
                            AscHeader(4) = "Begin Triggerblock " & CAN3SimReplayFileName
                        Else
                            'go on to read the next line
                        End If
                    Else
                        'go on to read the next line
                    End If
                Else
                    'go on to read the next line
                End If

                ' Skips blank lines and any line containing "CAN3 Monitor", "Date", "Project" or
                ' "---"; this also drops the Date: line parsed above.
                If Not TextStr.Equals("") And TextStr.IndexOf("CAN3 Monitor") < 0 And TextStr.IndexOf("Date") < 0 And TextStr.IndexOf("Project") < 0 And TextStr.IndexOf("---") < 0 Then

                    ' Lines starting with ID are the column-title row and are not stored.
                    If Not TextStr.StartsWith("ID") Then
                        If bFirstPass_tab Then
                            'This is the first line with the data
                            nHour = TextStr.LastIndexOf(vbTab) + 2
                            ' Appending "000" turns ms into a six-decimal seconds string: time
                            ' 1250 gives "1250000", shown as "   1.250000". Short values are
                            ' zero-padded to seven digits first, so 5 gives "0005000" and "
                            ' 0.005000".
                            strTime = (Trim(Mid(TextStr, nHour, Len(TextStr) - nHour + 1))) & "000"
                            If Len(strTime) < 6 Then
                                strTime = "0000000" & strTime
                                strTime = Strings.Right(strTime, 7)
                            End If
                            strDate = Space(3) & (Strings.Left(strTime, Len(strTime) - 6)) & "."
                            strDate = strDate & Strings.Right(strTime, 6)
                            ' Keeps at least the rightmost 11 characters, so times under 1000 s
                            ' stay right-aligned to 11 and longer ones lose up to three leading
                            ' spaces: 123456 ms becomes " 123.456000".
                            AscHeader(5) = Strings.Right(strDate, Math.Max(11, Len(strDate) - 3)) & " Start of measurement"
                            bFirstPass_tab = False
                        End If

                        ' A line that fails to convert drops the load, as the limit below does.
                        Try
                            ' nDataIdx goes by reference; PopulateLogData advances it and writes
                            ' the end marker into the following row.
                            PopulateLogData(TextStr, nDataIdx)
                        Catch ex As Exception
                            MsgBox(ex.Message, MsgBoxStyle.Critical, "Warning")
                            Loading_File_Timer.Enabled = False
                            lbFileName.Text = "File Not Loaded"
                            file_ready = False
                            FileClose(2)
                            Exit Sub
                        End Try

                        ' After the 1,000,000th record nDataIdx reaches nArraySize, so a file with
                        ' that many data lines is also refused; the end marker written at row
                        ' nArraySize is still inside the array.
                        If nDataIdx >= nArraySize Then
                            MsgBox("The Replay is limited to 1,000,000 lines, please fix the replay file and try again!", MsgBoxStyle.Critical, "Warning")
                            Loading_File_Timer.Enabled = False
                            lbFileName.Text = "File Not Loaded"
                            file_ready = False
                            abort = False
                            FileClose(2)
                            Exit Sub
                        End If
                    Else
                        'ID DLC D0 D1 D2 D3 D4 D5 D6 D7 Time 
                    End If
                End If
                Application.DoEvents()
            Loop

        End If
        FileClose(2)
        Loading_File_Timer.Enabled = False
        ' The label shows only the file name; LogFileDirectory is the leading path that remains,
        ' trailing separator included, and becomes the export dialog's folder.
        lbFileName.Text = theDialog.FileName.Substring(theDialog.FileName.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
        LogFileDirectory = Mid(strLine, 1, Len(strLine) - Len(lbFileName.Text))
        ' Set only after the whole file is read, which is what lets execute start a replay.
        file_ready = True
    End Sub

    ''' <summary>
    ''' Reads an ASCII trace: lines before the first Rx or Tx frame are copied into AscHeader for
    ''' export, and each line containing Rx becomes one Buf_LogData row with its time truncated to
    ''' whole ms.
    ''' </summary>
    Private Sub LoadDataAscFileToolStripMenuItem_Click(sender As System.Object, _
                e As System.EventArgs) Handles LoadDataAscFileToolStripMenuItem.Click

        Dim CAN3SimReplayFileName As String
        Dim ii_base As Integer
        Dim strLine, TextStr, s_tab As String
        Dim bFirstLine As Boolean
        Dim nDataIdx As Integer

        CAN3SimReplayFileName = ""
        nDataIdx = 0
        ii_base = 0
        strLine = ""
        s_tab = vbTab
        bFirstLine = True

        Application.DoEvents()
        Dim theDialog As OpenFileDialog = New OpenFileDialog()
        theDialog.DefaultExt = "*.log"
        theDialog.Filter = "Ascii File (*.asc)|*.asc"
        theDialog.InitialDirectory = fileOpenDirectory 'InitialDirectory

        If (theDialog.ShowDialog <> DialogResult.OK) Or (theDialog.FileName.Length <= 0) Then
            Exit Sub
        End If

        fileOpenDirectory = theDialog.FileName.Substring(0, theDialog.FileName.LastIndexOf(IO.Path.DirectorySeparatorChar))

        ' Same folder persistence as the log loader.
        CAN3SimReplayFileName = CAN3_Simulator.CAN3SimReplayFileName
        Dim Fs As New FileStream(CAN3SimReplayFileName, FileMode.Create)
        Dim Sw As New StreamWriter(Fs)
        Sw.Write(fileOpenDirectory)
        Sw.Close()

        strLine = theDialog.FileName
        FileOpen(2, strLine, OpenMode.Input, OpenAccess.Read)

        If strLine.ToUpper.IndexOf(".ASC") >= 0 Then
            file_ready = False

            lbFileName.Text = "Loading."
            Loading_File_Timer.Enabled = True

            Buf_LogData(0, nPosID) = nDataEnd
            If EOF(2) Then
                MsgBox("The selected file is empty !", MsgBoxStyle.Information, "Warning")
            End If

            bFirstLine = True
            ' Header collection starts at entry 0, so any header left by the log loader is
            ' replaced.
            AscHeader(0) = ""
            ii_base = 0
            Do While (Not EOF(2))
                If abort Then
                    Loading_File_Timer.Enabled = False
                    lbFileName.Text = "File Not Loaded"
                    file_ready = False
                    abort = False
                    FileClose(2)
                    Exit Sub
                End If
                TextStr = LineInput(2)

                'Special handling is needed for certain files generated by HDDLogger !!!

                'USUAL: "   0.000000 1  245x             Rx d 8 00 00 00 00 08 00 03 00       Length = 1089012 BitCount = 98  ID = 80317670"

                'For HDDLogger exported ASCII file look like:
                '"   0.000000 Start of measurement"
                'Then every line look like:
                '"   0.783400\t 1\t8000 0018\t Rx   \td 8\t00 40 00 00 00 00 00 00\tLength = 0     BitCount = 0", then followed by "------------------begin of next frame------------------" 

                If bFirstLine And ii_base < UBound(AscHeader, 1) - 1 Then
                    ' The first frame line ends header collection, adds a note line and writes an
                    ' empty entry after it so the export stops there; ii_base stays below 49, so
                    ' index ii_base + 1 is within AscHeader's 0 to 50.
                    If InStr(TextStr, "Rx") <> 0 Or InStr(TextStr, "Tx") <> 0 Then
                        bFirstLine = False
                        AscHeader(ii_base) = "// Note: Data is conveted from an ASCii file with accurancy of 1ms"
                        AscHeader(ii_base + 1) = ""
                    Else
                        ' Each copied line is followed by an empty entry that the next line
                        ' overwrites, so the collected header always ends in an empty terminator.
                        AscHeader(ii_base) = TextStr
                        ii_base = ii_base + 1
                        AscHeader(ii_base) = ""
                    End If
                End If

                ' Only received frames are stored; Tx lines end the header but are not replayed.
                If InStr(TextStr, "Rx") <> 0 Then
                    If InStr(TextStr, vbTab) <> 0 Then
                        ' removed the \t, and replace it with the standard Space(1) separator
                        TextStr = Replace(TextStr, s_tab, " ")
                    End If

                    Try
                        ' Tabs are already spaces here, because the token helpers PopulateAscData
                        ' uses split on single spaces.
                        PopulateAscData(TextStr, nDataIdx)
                    Catch ex As Exception
                        MsgBox(ex.Message, MsgBoxStyle.Critical, "Warning")
                        Loading_File_Timer.Enabled = False
                        lbFileName.Text = "File Not Loaded"
                        file_ready = False
                        FileClose(2)
                        Exit Sub
                    End Try

                    If nDataIdx >= nArraySize Then
                        MsgBox("The Replay is limited to 1,000,000 lines, please fix the replay file and try again!", MsgBoxStyle.Critical, "Warning")
                        Loading_File_Timer.Enabled = False
                        lbFileName.Text = "File Not Loaded"
                        file_ready = False
                        abort = False
                        FileClose(2)
                        Exit Sub
                    End If
                Else
                    'ID DLC D0 D1 D2 D3 D4 D5 D6 D7 Time 
                End If
                Application.DoEvents()
            Loop

        End If
        FileClose(2)
        Loading_File_Timer.Enabled = False
        lbFileName.Text = theDialog.FileName.Substring(theDialog.FileName.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
        LogFileDirectory = Mid(strLine, 1, Len(strLine) - Len(lbFileName.Text))
        file_ready = True
    End Sub

    '------------------------------------------------------------------------------------
    ' Populate the data from the log file into the "Buf_LogData" array which will be 
    ' used by the replay. The format SHOULD be:
    '
    ' ID   		DLC		D0		D1		D2		D3		D4		D5		D6		D7		Time
    '(HexValue) (Decimal) (HexValue) etc...
    '
    Private Sub PopulateLogData(ByVal T As String, ByRef Idx As Integer)
        ' T is split on tabs once per field; ID and data bytes are read as hex, DLC and time as
        ' decimal. A line with fewer than 11 fields or a non-numeric field throws, which the
        ' caller turns into a failed load.
        Buf_LogData(Idx, nPosID) = Convert.ToUInt32(T.Split(ControlChars.Tab)(0), 16)
        Buf_LogData(Idx, nPosDLC) = Convert.ToUInt32(T.Split(ControlChars.Tab)(1))
        Buf_LogData(Idx, nPosD0) = Convert.ToUInt32(T.Split(ControlChars.Tab)(2), 16)
        Buf_LogData(Idx, nPosD1) = Convert.ToUInt32(T.Split(ControlChars.Tab)(3), 16)
        Buf_LogData(Idx, nPosD2) = Convert.ToUInt32(T.Split(ControlChars.Tab)(4), 16)
        Buf_LogData(Idx, nPosD3) = Convert.ToUInt32(T.Split(ControlChars.Tab)(5), 16)
        Buf_LogData(Idx, nPosD4) = Convert.ToUInt32(T.Split(ControlChars.Tab)(6), 16)
        Buf_LogData(Idx, nPosD5) = Convert.ToUInt32(T.Split(ControlChars.Tab)(7), 16)
        Buf_LogData(Idx, nPosD6) = Convert.ToUInt32(T.Split(ControlChars.Tab)(8), 16)
        Buf_LogData(Idx, nPosD7) = Convert.ToUInt32(T.Split(ControlChars.Tab)(9), 16)
        Buf_LogData(Idx, nPosTime) = Convert.ToUInt32(T.Split(ControlChars.Tab)(10))
        
        ' Advancing Idx and marking the next row keeps the table terminated after every record.
        Idx = Idx + 1
        Buf_LogData(Idx, nPosID) = nDataEnd 'mark the end        
    End Sub

    '------------------------------------------------------------------------------------
    Private Sub PopulateAscData(ByVal T As String, ByRef Idx As Integer)
        Dim nID As Integer = 0
        Dim nLoop As Integer
        Dim idx_d As Integer = 0
        Dim nPos As Integer = 0
        Dim nLen As Integer = 0

        Buf_LogData(Idx, nPosTime) = GetAscTimeStamp(T)
        ' On a line like the sample "   0.000000 1  245x  Rx d 8 ...", this first call reads the
        ' "1" after the time, and the next call reads "245x" as ID 0x245.
        nID = GetHexValue(T)
        Buf_LogData(Idx, nPosID) = GetHexValue(T)
        ' Cuts T after the first "d", so what remains begins with the DLC and then the data bytes.
        nPos = InStr(T, "d")
        T = Strings.Right(T, Len(T) - nPos)
        nLen = GetHexValue(T)
        Buf_LogData(Idx, nPosDLC) = nLen

        ' DLC 3 fills D0 to D2 here and the next loop zeroes D3 to D7; with DLC 8 the second loop
        ' runs no times, and with DLC 0 the first one runs no times.
        For nLoop = nPosD0 To (nPosD0 + nLen - 1)
            Buf_LogData(Idx, nLoop) = GetHexValue(T)
        Next
        For nLoop = (nPosD0 + nLen) To nPosD7
            Buf_LogData(Idx, nLoop) = 0
        Next

        Idx = Idx + 1
        Buf_LogData(Idx, nPosID) = nDataEnd 'mark the end        
    End Sub

    'Get the hex value, if no value is provided, return 0
    Private Function GetHexValue(ByRef T As String) As UInt32
        GetHexValue = 0
        Dim iCount, iSpace As Integer
        Dim strLine As String = ""
        iCount = 0
        iSpace = 0
        T = Trim(T)
        If T = "" Then
            GetHexValue = 0
            Exit Function
        End If
        For iCount = 1 To Len(T)
            If Mid(T, iCount, 1) = " " Then
                Exit For
            End If
        Next
        ' When fewer than three characters remain, the whole remainder is the token and T is
        ' emptied, which covers a last one- or two-digit field such as "8" or "00".
        If iCount = Len(T) Or Len(T) < 3 Then
            strLine = T
            T = ""
        Else
            strLine = Mid(T, 1, iCount - 1)
            ' Drops the token and the space after it.
            T = Strings.Right(T, Len(T) - iCount)
        End If
        ' An extended ID is written with a trailing "x", as in "18FEF100x"; the hex digits are read.
        GetHexValue = Convert.ToUInt32(strLine.TrimEnd("x"c), 16)
    End Function

    ''' <summary>
    ''' Reads the leading seconds.fraction token of T as whole milliseconds and removes it from T;
    ''' text with no "." gives 0 and leaves T only trimmed.
    ''' </summary>
    Private Function GetAscTimeStamp(ByRef T As String) As UInt32
        ' First look for the presense of the decimal point
        '   if not found, no need to search further, Return 0
        '   if found, look foward to the character space
        Dim iCount, ilocDot As Integer
        Dim strLine As String = ""
        Dim strTime As String = ""
        GetAscTimeStamp = 0
        iCount = 0
        ilocDot = 0
        T = Trim(T)
        If T = "" Then
            GetAscTimeStamp = 0
            Exit Function
        End If
        ' Get the decimal point first
        ilocDot = InStr(T, ".")
        If ilocDot = 0 Then
            GetAscTimeStamp = 0
        Else
            ' Whole seconds go into strLine; the text after the point is cut at the next space
            ' below.
            strLine = Mid(T, 1, ilocDot - 1)
            strTime = Strings.Right(T, Len(T) - ilocDot)
            ' Now process the time string
            T = strTime
            For iCount = 1 To Len(T)
                If Mid(T, iCount, 1) = " " Then
                    Exit For
                End If
            Next
            If iCount = Len(T) Then
                strTime = T
                T = ""
            Else
                strTime = Mid(T, 1, iCount - 1)
                T = Strings.Right(T, Len(T) - iCount)
            End If
            ' add the three zero so it makes use of the Millisecond. userup if it is less than 3 chars long
            strTime = strTime & "0000"
            ' The fraction is padded and then cut to three digits, truncating rather than
            ' rounding: "0.783400" gives "0" & "783" = 783 ms, and "12.5" gives "500" and 12500
            ' ms.
            strTime = Mid(strTime, 1, 3)
            strLine = strLine & strTime
            GetAscTimeStamp = Convert.ToUInt32(strLine, 10)
        End If
    End Function

    ''' <summary>
    ''' Opens the CAN channel if form load or an earlier click could not, then starts or resumes the
    ''' replay; nothing happens until a file has loaded.
    ''' </summary>
    Private Sub btn_execute_datalog_Click(sender As Object, e As EventArgs) Handles btn_execute_datalog.Click
        'if file NOT ready, simply return
        ToolStripStatusLabel2.Text = ""
        If file_ready = False Then
            Exit Sub
        End If
        If device_ready = False Then
            ' Channel settings come from CAN3_Simulator; the receive queue is flushed once the
            ' channel opens.
            If Kvaser_Functions.ActivateCAN(CAN3_Simulator.hardwareChannel, CAN3_Simulator.baudrate, CAN3_Simulator.tseg1, CAN3_Simulator.tseg2, CAN3_Simulator.sjw, CAN3_Simulator.noOfSample) Then
                Kvaser_Functions.Flush_Receive_Queue()
                device_ready = True
                ToolStripStatusLabel1.Text = "Device ready"
            Else
                device_ready = False
                ToolStripStatusLabel1.Text = "Device not ready"
                Exit Sub
            End If
        End If
        ' Paused continues from DL_Index. Any other state except running, such as stopped, starts
        ' over at row 0. While running, the click does nothing.
        If (DATA_LOG_STATUS = LogData_Pause) Then
            Kvaser_Functions.manual_stop = False
            ToolStripStatusLabel2.Text = "Replay continue"
            ' Resuming re-enables the pause button and gives it focus.
            btn_PauseResume_datalog.Enabled = True
            btn_PauseResume_datalog.Select()
            Log_Data_Replay(Buf_LogData)
        ElseIf (DATA_LOG_STATUS <> LogData_Running) Then
            'Need to start the replay
            Kvaser_Functions.manual_stop = False
            ToolStripStatusLabel2.Text = "Replay start"
            btn_stop_datalog.Select()

            ' A fresh start rewinds to row 0 before the status goes to running.
            DL_Index = 0
            DATA_LOG_STATUS = LogData_Running
            Log_Data_Replay(Buf_LogData)
        End If
    End Sub
    ''' <summary>
    ''' Sends rows from DL_Index onward, one transmit call per frame, until it reaches the end
    ''' marker or finds the status changed to stop or pause before a frame.
    ''' </summary>
    Public Sub Log_Data_Replay(ByRef data_log As Array)

        'start replay
        Dim Data_Log_Transmit_Duration, temp_duration As UInt32
        Dim tx_data As Byte()
        Dim extend_message As Integer

        Progressbar_Timer.Enabled = True
        ReDim tx_data(7)
        ' Setting running here is also what lets a paused replay resume; left at paused, the loop
        ' would save DL_Index and exit on its first pass.
        DATA_LOG_STATUS = LogData_Running
        Application.DoEvents()
        ' Fills Kvaser_Functions.lfrequency with the performance counter frequency, then empties
        ' the transmit queue before the first frame.
        Kvaser_Functions.QueryPerformanceFrequency(Kvaser_Functions.lfrequency)
        Kvaser_Functions.Flush_Transmit_Queue()


        ' Length counts every cell of the 2-D array, not rows, so the loop ends at the end marker
        ' rather than at this bound.
        For iLoop As Integer = DL_Index To data_log.Length - 1
            If (data_log(iLoop, nPosID) = nDataEnd) Then
                Exit For
            End If

            If (DATA_LOG_STATUS.Equals(LogData_Stop)) Then
                DL_Index = 0 'ready to replay from beginning
                Exit Sub
            End If

            If (DATA_LOG_STATUS.Equals(LogData_Pause)) Then
                DL_Index = iLoop
                Exit Sub
            End If

            ' Work out what kind of message we have to send:
            ' - Standard (2DTypeID = 2)
            ' - Extended (2DTypeID = 4)

            If data_log(iLoop, nPosID) > 2047 Then 'Then message is extended
                extend_message = CAN_FORMAT.extended_id
            Else
                extend_message = CAN_FORMAT.standard_id
            End If
            ' All eight bytes are copied whatever the DLC; for ASCII loads the bytes past the DLC
            ' are 0.
            tx_data(0) = data_log(iLoop, nPosD0)
            tx_data(1) = data_log(iLoop, nPosD1)
            tx_data(2) = data_log(iLoop, nPosD2)
            tx_data(3) = data_log(iLoop, nPosD3)
            tx_data(4) = data_log(iLoop, nPosD4)
            tx_data(5) = data_log(iLoop, nPosD5)
            tx_data(6) = data_log(iLoop, nPosD6)
            tx_data(7) = data_log(iLoop, nPosD7)

            Data_Log_Transmit_Duration = data_log(iLoop, nPosTime)
            ' The interval passed on is the gap from this record's time to the next record's time,
            ' both in ms: times 1200 then 1250 give 50. The last record, with nothing after it,
            ' and a record followed by an earlier time get a gap of 0.
            If (iLoop < nArraySize) And data_log(iLoop + 1, nPosID) <> nDataEnd Then
                temp_duration = data_log(iLoop + 1, nPosTime)
            Else
                temp_duration = Data_Log_Transmit_Duration
            End If
            If (temp_duration < Data_Log_Transmit_Duration) Then
                Data_Log_Transmit_Duration = 0
            Else
                Data_Log_Transmit_Duration = temp_duration - Data_Log_Transmit_Duration
            End If

            ' Passes ID, DLC, the bytes, the gap in ms, 1 and the frame format.
            Transmit_With_Interval_Manual_Stop(data_log(iLoop, nPosID), data_log(iLoop, nPosDLC), tx_data, Data_Log_Transmit_Duration, 1, extend_message)

        Next
        ' Reaching the end marker resets the index and the status, so the next execute starts at
        ' row 0.
        DL_Index = 0
        DATA_LOG_STATUS = LogData_Stop
        ToolStripStatusLabel2.Text = "Completed"
        Progressbar_Timer.Enabled = False
        ProgressBar1.Value = 0
    End Sub

    ''' <summary>
    ''' Steps the bar to its maximum and wraps to 0, as an activity indicator unrelated to how far
    ''' the replay has got.
    ''' </summary>
    Private Sub Progressbar_Timer_Tick(sender As System.Object, _
                    e As System.EventArgs) Handles Progressbar_Timer.Tick

        If ProgressBar1.Value = ProgressBar1.Maximum Then
            ProgressBar1.Value = 0
        Else
            ProgressBar1.PerformStep()

        End If
    End Sub

    Private Sub btn_PauseResume_datalog_Click(sender As System.Object, _
            e As System.EventArgs) Handles btn_PauseResume_datalog.Click

        ' Acts only while a replay is running; the loop sees the pause on its next pass and saves
        ' its position.
        If (DATA_LOG_STATUS.Equals(LogData_Running)) Then
            ' Stopping the timer leaves the bar where it is until resume.
            DATA_LOG_STATUS = LogData_Pause
            ToolStripStatusLabel2.Text = "Paused"
            Progressbar_Timer.Enabled = False
        End If
    End Sub

    Private Sub btn_stop_datalog_Click(sender As System.Object, _
            e As System.EventArgs) Handles btn_stop_datalog.Click
        ' Stopping while paused also drops the resume point, because the next start sees the stop
        ' and begins at row 0.
        If DATA_LOG_STATUS <> LogData_Stop Then
            ' Sets manual_stop and moves the status to stop, which Log_Data_Replay checks before
            ' its next frame.
            manual_stop = True
            ToolStripStatusLabel2.Text = ""
            btn_PauseResume_datalog.Enabled = True
            DATA_LOG_STATUS = LogData_Stop
            ToolStripStatusLabel2.Text = "Stop"
            Progressbar_Timer.Enabled = False
            ProgressBar1.Value = 0
        End If
    End Sub

    ''' <summary>
    ''' Restores the saved folder from the first line of the settings file, falling back to C:\ when
    ''' that file is absent, then tries to open the CAN channel; a failure here is retried by
    ''' execute.
    ''' </summary>
    Private Sub CAN3_Log_Replay_Load(sender As System.Object, _
        e As System.EventArgs) Handles MyBase.Load

        ProgressBar1.Value = 0
        ' The window is hidden, not destroyed, when it closes, so the abort its closing set is
        ' cleared here; otherwise the next load would stop at its first line.
        abort = False
        Dim strFile As String = CAN3_Simulator.CAN3SimReplayFileName
        If (Not System.IO.File.Exists(strFile)) Then
            fileOpenDirectory = "C:\"
        Else
            Dim objReader As New System.IO.StreamReader(strFile)
            fileOpenDirectory = objReader.ReadLine()
            objReader.Close()
        End If

        If Kvaser_Functions.ActivateCAN(CAN3_Simulator.hardwareChannel, CAN3_Simulator.baudrate, CAN3_Simulator.tseg1, CAN3_Simulator.tseg2, CAN3_Simulator.sjw, CAN3_Simulator.noOfSample) Then
            Kvaser_Functions.Flush_Receive_Queue()
            device_ready = True
            ToolStripStatusLabel1.Text = "Device ready"
        Else
            device_ready = False
            ToolStripStatusLabel1.Text = "Device not ready"
        End If

    End Sub

    Private Sub Dialogue_Closing(sender As System.Object, _
        e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        ' Raises both stop flags, then reuses the stop handler for the status and UI reset; abort
        ' ends a load in progress on its next pass.
        manual_stop = True
        abort = True
        Call btn_stop_datalog_Click(sender, e)
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As System.Object, _
            e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub Loading_File_Timer_Tick(sender As System.Object, _
            e As System.EventArgs) Handles Loading_File_Timer.Tick
        ' Cycles the label from one to six dots.
        If lbFileName.Text.Equals("Loading......") Then
            lbFileName.Text = "Loading."
        Else
            lbFileName.Text &= "."
        End If
    End Sub

    Private Sub FileToolStripMenuItem_Click(sender As System.Object, _
            e As System.EventArgs) Handles FileToolStripMenuItem.Click

    End Sub

    ''' <summary>
    ''' Proposes the loaded file's name with its extension replaced by .asc, asks for a destination,
    ''' writes the table with SaveDataToAscFile and reports the saved name.
    ''' </summary>
    Private Sub ToolStripMenuExportAsc_Click(sender As System.Object, _
            e As System.EventArgs) Handles ToolStripMenuExportAsc.Click
        Dim tempStr, fileName As String
        Dim nLoc As Integer
        tempStr = ""
        fileName = ""
        tempStr = lbFileName.Text
        If tempStr = "File Not Loaded" Then
            fileName = "No Log file has been loaded" & vbNewLine & vbNewLine & "Operation aborted!"
            MsgBox(fileName, vbOKOnly + vbCritical, "Warning")
            Exit Sub
        End If

        nLoc = tempStr.LastIndexOf(".")
        ' LastIndexOf is zero-based, so Mid(1, nLoc) keeps the characters before the last dot:
        ' "run.log" gives "run".
        tempStr = Mid(tempStr, 1, nLoc)
        tempStr = tempStr & ".asc"

        SaveLogFileDialog.DefaultExt = "*.asc"
        SaveLogFileDialog.Title = "Create/Save As"
        SaveLogFileDialog.Filter = "ASC File (*.asc)|*.asc"
        SaveLogFileDialog.FileName = tempStr
        SaveLogFileDialog.InitialDirectory = LogFileDirectory

        fileName = ""
        If (SaveLogFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK And
           SaveLogFileDialog.FileName.Length > 0) Then
            fileName = SaveLogFileDialog.FileName
        End If

        'Exit if it did not save a file
        tempStr = fileName
        ' An empty name means the dialog was cancelled.
        If tempStr = "" Then
            Exit Sub
        End If

        SaveDataToAscFile(tempStr)

        'file saved.....
        nLoc = tempStr.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1
        ' nLoc is the one-based position of the last separator, so Mid from nLoc + 1 is just the
        ' file name.
        fileName = Mid(tempStr, nLoc + 1, Len(tempStr) - nLoc)
        fileName = "Sucessfully exported the data to File: " & fileName & vbNewLine & vbNewLine
        fileName = fileName & "Please note that due to the Windows OS limitation; "
        fileName = fileName & "the saved TIME data is limited to the accuracy of 1ms !"
        MsgBox(fileName, vbOKOnly + vbInformation, "Warning")

    End Sub

    ''' <summary>
    ''' Writes the AscHeader lines, then one text line per row up to the end marker, then "End
    ''' Triggerblock".
    ''' </summary>
    Private Sub SaveDataToAscFile(ByVal SaveFN As String)
        Dim ii As Integer
        Dim buf, tempStr, tmpTimeStr As String
        Dim nLoop As Integer
        Dim ii_tmp As Integer
        Dim ii_NLengthTime As Integer
        Dim ii_NDataLength As Integer
        ii = 0
        buf = ""
        tempStr = ""
        tmpTimeStr = ""
        ii_tmp = 0
        ii_NLengthTime = 0
        ii_NDataLength = 0
        nLoop = 0
        ' Opening for Output empties any existing file, so the Binary open below writes from
        ' position 0 with no old bytes left past the new end.
        FileOpen(1, SaveFN, OpenMode.Output, OpenAccess.Write, OpenShare.LockWrite)
        ' This will create the file with 0 length
        FileClose(1)
        ' Need to be opened as BINARY so the file pointer will be set to 0
        FileOpen(1, SaveFN, OpenMode.Binary, OpenAccess.Write, OpenShare.LockWrite)

        ' first save the header info into the file
        nLoop = 0
        ' Stops at the first empty entry or at index 50, whichever comes first.
        Do While (AscHeader(nLoop) <> "" And nLoop < UBound(AscHeader, 1))
            buf = AscHeader(nLoop) & vbCrLf
            FilePut(1, buf)
            nLoop = nLoop + 1
        Loop

        For ii = 0 To nArraySize
            'check for the end of the file
            If Buf_LogData(ii, nPosID) = nDataEnd Then
                Exit For
            End If

            ' Same seconds formatting as the log loader's header line: 5 ms gives "5000", padded
            ' to "0005000", then "   0.005000"; 1250 ms gives "   1.250000".
            tempStr = Trim(Str(Buf_LogData(ii, nPosTime))) & "000"
            If Len(tempStr) < 6 Then
                tempStr = "0000" & tempStr
                tempStr = Strings.Right(tempStr, 7)
            End If
            tempStr = Space(3) & tempStr
            tempStr = Strings.Right(tempStr, Math.Max(10, Len(tempStr) - 3))
            tmpTimeStr = Strings.Right(tempStr, 6)

            tempStr = Strings.Left(tempStr, Len(tempStr) - 6) & "." & tmpTimeStr
            ' " 1" is written as the channel column for every frame.
            buf = tempStr & " 1"
            ' The hex ID is padded with spaces into a 15-character field after a leading space, so
            ' the Rx column lines up.
            tempStr = Trim(Hex(Convert.ToInt32(Buf_LogData(ii, nPosID)))) & Space(13)
            tempStr = Space(1) & Strings.Left(tempStr, 15)
            buf = buf & tempStr & " Rx" & Space(3) & "d"
            ' The DLC is written as one hex digit, and each data byte as a space and two hex
            ' digits.
            buf = buf & GetHexStrLead0(Buf_LogData(ii, nPosDLC), 1)
            For nLoop = nPosD0 To nPosD0 + Buf_LogData(ii, nPosDLC) - 1
                buf = buf & GetHexStrLead0(Buf_LogData(ii, nLoop), 2)
            Next
            ' Pads each missing byte with three spaces so the ID column lines up: DLC 2 leaves (9
            ' - 3) * 3 = 18 spaces.
            buf = buf & Space((nPosD7 - ((nPosD0 + Buf_LogData(ii, nPosDLC) - 1))) * 3)
            buf = buf & "  ID ="
            ' Str gives the decimal ID with a leading space.
            buf = buf & Str(Buf_LogData(ii, nPosID)) & vbNewLine
            FilePut(1, buf)
        Next
        FilePut(1, "End Triggerblock" & vbNewLine)
        FileClose(1)


    End Sub

    ''' <summary>
    ''' Left-pads Hex(V) with zeros and keeps the rightmost L digits after a space: V 10 with L 2
    ''' gives " 0A", and V 300 gives " 2C" because only two digits are kept.
    ''' </summary>
    Private Function GetHexStrLead0(ByVal V As Integer, ByVal L As Integer) As String
        Dim tempStr As String
        tempStr = "000000000" & Trim(Hex(V))
        GetHexStrLead0 = Space(1) & Strings.Right(tempStr, L)

    End Function
    ''' <summary>
    ''' Builds a date line from the current date and time, reading two characters at position 1, the
    ''' month at 4 and the year at 7 of the text of Today(), so it depends on the culture's short
    ''' date format.
    ''' </summary>
    Private Function GetDateLineStr() As String

        Dim tempStr, strDate, strTime As String
        Dim tmpDate As DayOfWeek

        tempStr = ""
        strDate = ""
        strTime = ""
        Dim year, strClock As String
        year = ""
        strClock = ""

        tempStr = Today() & Space(6)
        If Mid(tempStr, 1, 2) = "0" Then
            strDate = Space(2) & Mid(tempStr, 2, 1)
        Else
            strDate = Space(1) & Mid(tempStr, 1, 2)
        End If

        strTime = GetMonthText(Mid(tempStr, 4, 2))
        year = Space(1) & Mid(tempStr, 7, 4)
        tmpDate = Today().DayOfWeek
        'Wed Aug 22  4:32:10 pm 2001"
        strClock = Trim(LCase(TimeOfDay))

        ' A one-digit hour gets a leading zero, so "4:32:10 pm" becomes "04:32:10 pm".
        If Mid(strClock, 2, 1) = ":" Then
            strClock = "0" & strClock
        End If

        tempStr = "Date  " + GetDayOfWeekText(tmpDate) + " " + strTime + strDate + "  " + strClock + year
        GetDateLineStr = tempStr & vbCrLf

    End Function
    ''' <summary>
    ''' Each name carries a leading space, so callers concatenate without adding one.
    ''' </summary>
    Private Function GetDayOfWeekText(ByVal DOW As DayOfWeek) As Object
        Select Case DOW
            Case DayOfWeek.Sunday
                GetDayOfWeekText = " Sun"
            Case DayOfWeek.Monday
                GetDayOfWeekText = " Mon"
            Case DayOfWeek.Tuesday
                GetDayOfWeekText = " Tue"
            Case DayOfWeek.Wednesday
                GetDayOfWeekText = " Wed"
            Case DayOfWeek.Thursday
                GetDayOfWeekText = " Thu"
            Case DayOfWeek.Friday
                GetDayOfWeekText = " Fri"
            Case DayOfWeek.Saturday
                GetDayOfWeekText = " Sat"
            Case Else
                GetDayOfWeekText = "???"
        End Select
    End Function
    ''' <summary>
    ''' Accepts "1" to "12" with or without one leading zero, so "03" and "3" both give " Mar"; a
    ''' month passed as a number is converted to its text first, and anything else gives " ???".
    ''' </summary>
    Private Function GetMonthText(ByVal M As String) As String
        M = Trim(M)
        If Mid(M, 1, 1) = "0" Then
            M = Mid(M, 2, Len(M) - 1)
        End If
        Select Case M
            Case "1"
                GetMonthText = " Jan"
            Case "2"
                GetMonthText = " Feb"
            Case "3"
                GetMonthText = " Mar"
            Case "4"
                GetMonthText = " Apr"
            Case "5"
                GetMonthText = " May"
            Case "6"
                GetMonthText = " Jun"
            Case "7"
                GetMonthText = " Jul"
            Case "8"
                GetMonthText = " Aug"
            Case "9"
                GetMonthText = " Sep"
            Case "10"
                GetMonthText = " Oct"
            Case "11"
                GetMonthText = " Nov"
            Case "12"
                GetMonthText = " Dec"
            Case Else
                GetMonthText = " ???"
        End Select
    End Function

End Class
