Imports App = CAN3_Simulator

Public Class ReplayTests

    ''' <summary>
    ''' Opens Data Replay from the main window and runs script in it; the replay window is closed
    ''' afterwards, as its Exit does.
    ''' </summary>
    Private Shared Function WithReplay(ByVal dialogs As DialogCloser, ByVal script As Action(Of App.CAN3_Log_Replay)) As List(Of String())
        ' The script runs inside a BeginInvoke callback on the message loop, so its exception is
        ' stored here and thrown again once the program has ended.
        Dim failure As Exception = Nothing
        ' The replay window opens modally, which is what lets DialogCloser find it by its caption
        ' and hand it this answer.
        dialogs.Answer("CAN3 Data Log Replay", Sub(f)
                                                   Try
                                                       script(DirectCast(f, App.CAN3_Log_Replay))
                                                   Catch ex As Exception
                                                       failure = ex
                                                   End Try
                                                   ' Exit is pressed even after a failure, so the modal
                                                   ' window returns and StartProgram can close the main
                                                   ' form and end the run.
                                                   DirectCast(f, App.CAN3_Log_Replay).ExitToolStripMenuItem.PerformClick()
                                               End Sub)
        ' The bus log covers the whole run, from the program's start until it ends.
        Dim frames As List(Of String()) = BusFrames(Sub() StartProgram(Sub(main)
                                                                           main.MI_Data_Replay.PerformClick()
                                                                       End Sub, dialogs))
        If failure IsNot Nothing Then Throw New Exception("replay script failed", failure)
        Return frames
    End Function

    Private Shared Function WriteLog(ByVal ParamArray lines() As String) As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".log")
        ' Each line is given with spaces and turned into tab-separated fields: ID, DLC, eight data
        ' bytes, then the time in ms. Two header lines come first.
        IO.File.WriteAllLines(path, {"CAN3 Monitor data log", "ID" & vbTab & "DLC" & vbTab & "Time"}.Concat(lines.Select(Function(l) l.Replace(" ", vbTab))))
        Return path
    End Function

    <Fact>
    Public Sub LogFile_IsReplayedInOrderWithItsGapsAndExportedAsAsc()
        Dim dialogs As New DialogCloser
        ' The times 1000, 1060 and 1120 put 60 ms between frames. The second ID has eight hex
        ' digits.
        Dim logFile As String = WriteLog("100 8 11 22 33 44 55 66 77 88 1000",
                                         "1FFFFFFF 2 AA BB 0 0 0 0 0 0 1060",
                                         "200 1 1 0 0 0 0 0 0 0 1120")
        ' GetTempFileName creates a .tmp file; ChangeExtension only gives a new path ending in
        ' .asc, and the export creates it.
        Dim ascFile As String = IO.Path.ChangeExtension(IO.Path.GetTempFileName(), ".asc")
        Dim shown, status As String
        ' The file dialogs get these answers in this order: the first "Open" loads the log, and
        ' "Create/Save As" names the export.
        dialogs.Answer("Open", ChooseFile(logFile))
        dialogs.Answer("Create/Save As", ChooseFile(ascFile))
        Dim frames As List(Of String()) = WithReplay(dialogs, Sub(replay)
                                                                  replay.LoadDataLogFileToolStripMenuItem.PerformClick()
                                                                  shown = replay.lbFileName.Text
                                                                  replay.btn_execute_datalog.PerformClick()
                                                                  ' Execute is clicked before the status is read, and
                                                                  ' at that point the status already reports the
                                                                  ' finished run.
                                                                  status = replay.ToolStripStatusLabel2.Text
                                                                  replay.ToolStripMenuExportAsc.PerformClick()
                                                              End Sub)
        Assert.Equal(IO.Path.GetFileName(logFile), shown)
        Assert.Equal("Completed", status)
        ' A bus frame's fields are time, id, dlc, flags and data, and Skip(1) drops the time. Only
        ' the dlc count of bytes is sent, as two-digit hex, so "1" becomes "01". The extended ID
        ' gets flags 4 where the standard IDs get 2.
        Assert.Equal({"100 8 2 11 22 33 44 55 66 77 88", "1FFFFFFF 2 4 AA BB", "200 1 2 01"}, frames.Select(Function(f) String.Join(" ", f.Skip(1))))
        ' The logged gap is 1060 − 1000 = 60 ms, and the range allows for timer slack.
        Assert.InRange(CLng(frames(1)(0)) - CLng(frames(0)(0)), 55, 150)
        ' Log times in ms become seconds with six decimals, so 1060 becomes 1.060000. Each line
        ' ends with the ID in decimal, for example 1FFFFFFF gives 536870911. The first frame's
        ' time also stamps "Start of measurement".
        Assert.Equal({"date", "base hex  timestamps absolute", "internal events logged",
                      "// This Ascii formatted file is converted from CAN3 Log data", "Begin Triggerblock",
                      "   1.000000 Start of measurement",
                      "   1.000000 1 100             Rx   d 8 11 22 33 44 55 66 77 88  ID = 256",
                      "   1.060000 1 1FFFFFFF        Rx   d 2 AA BB                    ID = 536870911",
                      "   1.120000 1 200             Rx   d 1 01                       ID = 512",
                      "End Triggerblock"}, IO.File.ReadAllLines(ascFile))
        ' A box captioned "Warning" opens during this run and is closed because no answer is
        ' queued for it.
        Assert.Contains("Warning", dialogs.Captions)
    End Sub

    <Fact>
    Public Sub AscFile_LoadsItsRxFramesOnly()
        Dim dialogs As New DialogCloser
        Dim ascFile As String = IO.Path.ChangeExtension(IO.Path.GetTempFileName(), ".asc")
        ' Three kinds of line: a standard Rx frame with trailing fields, an extended Tx frame
        ' marked by the "x" suffix, and an Rx frame whose fields are split by tabs and spaces.
        IO.File.WriteAllLines(ascFile, {"date Tue Dec 15 10:11:12 am 2026", "base hex  timestamps absolute",
                                        "   2.000000 1  100             Rx   d 2 01 02  Length = 0 BitCount = 0 ID = 256",
                                        "   2.020000 1  7FFx            Tx   d 1 05",
                                        "   2.045000" & vbTab & " 1" & vbTab & "300" & vbTab & " Rx   " & vbTab & "d 1" & vbTab & "0A"})
        dialogs.Answer("Open", ChooseFile(ascFile))
        Dim frames As List(Of String()) = WithReplay(dialogs, Sub(replay)
                                                                  replay.LoadDataAscFileToolStripMenuItem.PerformClick()
                                                                  replay.btn_execute_datalog.PerformClick()
                                                              End Sub)
        ' The Tx line is skipped, and the tab-split line is read like the spaced one.
        Assert.Equal({"100 2 2 01 02", "300 1 2 0A"}, frames.Select(Function(f) String.Join(" ", f.Skip(1))))
        ' 2.045 − 2.000 s gives a 45 ms gap, so the lower bound is 40.
        Assert.InRange(CLng(frames(1)(0)) - CLng(frames(0)(0)), 40, 150)
    End Sub

    <Fact>
    Public Sub AscFile_LoadsAfterAMalformedLog_AndExportsItsOwnHeader()
        Dim dialogs As New DialogCloser
        Dim ascFile As String = IO.Path.ChangeExtension(IO.Path.GetTempFileName(), ".asc")
        Dim exported As String = IO.Path.ChangeExtension(IO.Path.GetTempFileName(), ".asc")
        ' The file has no "base" line. An extended Rx ID is followed by a frame whose time is
        ' earlier than the one before it.
        IO.File.WriteAllLines(ascFile, {"date Tue Dec 15 10:11:12 am 2026",
                                        "   2.000000 1  18FEF100x       Rx   d 1 01",
                                        "   1.000000 1  100             Rx   d 1 02"})
        Dim failed As String = Nothing
        ' Both "Open" answers go to the same caption's queue, so the malformed log ("ZZ" is not
        ' hex) is chosen first and the .asc file second.
        dialogs.Answer("Open", ChooseFile(WriteLog("100 8 ZZ 0 0 0 0 0 0 0 0")))
        dialogs.Answer("Open", ChooseFile(ascFile))
        dialogs.Answer("Create/Save As", ChooseFile(exported))
        Dim frames As List(Of String()) = WithReplay(dialogs, Sub(replay)
                                                                  replay.LoadDataLogFileToolStripMenuItem.PerformClick()
                                                                  failed = replay.lbFileName.Text
                                                                  replay.LoadDataAscFileToolStripMenuItem.PerformClick()
                                                                  replay.btn_execute_datalog.PerformClick()
                                                                  replay.ToolStripMenuExportAsc.PerformClick()
                                                              End Sub)
        Assert.Equal("File Not Loaded", failed)
        ' The "x" suffix is dropped from the ID and the frame is sent with flags 4, as an extended
        ' ID.
        Assert.Equal({"18FEF100 1 4 01", "100 1 2 02"}, frames.Select(Function(f) String.Join(" ", f.Skip(1))))
        ' A time earlier than the one before gives no wait
        Assert.InRange(CLng(frames(1)(0)) - CLng(frames(0)(0)), 0, 500)
        ' The header is the .asc file's own, with none of the failed .log load's lines
        Assert.Equal({"date Tue Dec 15 10:11:12 am 2026", "// Note: Data is conveted from an ASCii file with accurancy of 1ms",
                      "   2.000000 1 18FEF100        Rx   d 1 01                       ID = 419361024",
                      "   1.000000 1 100             Rx   d 1 02                       ID = 256",
                      "End Triggerblock"}, IO.File.ReadAllLines(exported))
    End Sub

    <Fact>
    Public Sub Replay_PausesResumesAndStops()
        Dim dialogs As New DialogCloser
        ' Four one-byte frames, 300 ms apart, with data bytes 1 to 4.
        dialogs.Answer("Open", ChooseFile(WriteLog("101 1 1 0 0 0 0 0 0 0 0", "102 1 2 0 0 0 0 0 0 0 300",
                                                   "103 1 3 0 0 0 0 0 0 0 600", "104 1 4 0 0 0 0 0 0 0 900")))
        Dim statuses As New List(Of String)
        Dim frames As List(Of String()) = WithReplay(dialogs, Sub(replay)
                                                                  replay.LoadDataLogFileToolStripMenuItem.PerformClick()
                                                                  ' Three runs: the first is paused, the second gets
                                                                  ' no press and so resumes to the end, and the third
                                                                  ' is stopped. A Nothing entry means no button is
                                                                  ' pressed.
                                                                  For Each button As Button In {replay.btn_PauseResume_datalog, Nothing, replay.btn_stop_datalog}
                                                                      ' The timer is started before Execute is clicked. It
                                                                      ' can only tick 150 ms into the run if the run keeps
                                                                      ' the message loop turning while the click is in
                                                                      ' progress.
                                                                      Dim press As New Timer With {.Interval = 150}
                                                                      AddHandler press.Tick, Sub()
                                                                                                 ' Stopping first makes each timer press its button
                                                                                                 ' only once.
                                                                                                 press.Stop()
                                                                                                 If button IsNot Nothing Then button.PerformClick()
                                                                                             End Sub
                                                                      press.Start()
                                                                      replay.btn_execute_datalog.PerformClick()
                                                                      statuses.Add(replay.ToolStripStatusLabel2.Text)
                                                                  Next
                                                              End Sub)
        ' paused after the first frame, resumed from the second, then a new run stopped after its first
        Assert.Equal({"Paused", "Completed", "Stop"}, statuses)
        ' The pause comes after 101, the resume sends 102 to 104, and the stopped third run starts
        ' again at 101 and sends nothing more.
        Assert.Equal({"101", "102", "103", "104", "101"}, frames.Select(Function(f) f(1)))
    End Sub

End Class
