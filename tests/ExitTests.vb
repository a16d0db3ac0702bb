Imports App = CAN3_Simulator

Public Class ExitTests

    <Fact>
    Public Sub Exit_AsksThenStopsSendingAndCloses()
        ' Answers for one caption are used in the order its boxes open, so the first Exit prompt
        ' gets No and the second gets Yes.
        Dim dialogs As New DialogCloser
        dialogs.Answer("CAN3 Simulator", Press("No"))
        dialogs.Answer("CAN3 Simulator", Press("Yes"))
        Dim afterNo, afterYes As Boolean
        Dim sentAtExit As Integer
        ' BusFrames points CANLIB_BUS_LOG at a fresh temp file for the whole program run and
        ' returns its lines split into fields once the run is over.
        Dim frames As List(Of String()) = BusFrames(
            Sub()
                StartProgram(Sub(main)
                                 LoadParameterFile(main, dialogs, BenchParameterFile())
                                 main.cb_EnableAll.Checked = True
                                 ' Enabling every message and going online starts sending, and
                                 ' Pump(200) gives the periodic messages time to reach the bus log
                                 ' before Exit is pressed.
                                 main.BTN_ONLINE.PerformClick()
                                 Pump(200)
                                 main.MI_Exit.PerformClick()
                                 afterNo = main.IsDisposed
                                 main.MI_Exit.PerformClick()
                                 afterYes = main.IsDisposed
                                 ' The bus log's length at the moment of exit; comparing it with
                                 ' the final frame count shows whether anything was sent after
                                 ' closing.
                                 sentAtExit = IO.File.ReadAllLines(Environment.GetEnvironmentVariable("CANLIB_BUS_LOG")).Length
                             End Sub, dialogs)
                ' This wait comes after the program has ended, so any sending that outlived the
                ' form would add frames and break the equality below.
                Threading.Thread.Sleep(300)
            End Sub)
        Assert.False(afterNo)
        Assert.True(afterYes)
        Assert.True(sentAtExit > 0)
        Assert.Equal(sentAtExit, frames.Count)
    End Sub

    <Fact>
    Public Sub DemoMode_CountsDownInTheTitleThenStopsAndCloses()
        Dim dialogs As New DialogCloser
        Dim title As String = Nothing
        Dim closed As Boolean
        StartProgram(Sub(main)
                         main.demo_count = 3
                         ' A count of 3 makes the title count down; the wait returns once the
                         ' title shows 2 remaining.
                         WaitFor(Function() main.Text.Contains("00:00:02"), 3000)
                         title = main.Text
                         closed = WaitFor(Function() main.IsDisposed, 5000)
                     End Sub, dialogs)
        Assert.Equal("(DEMO)CAN3 Simulator - Parameter File(INI) Not Loaded - 00:00:02 Remaining", title)
        Assert.True(closed)
        ' No answer is queued for the closing box, so DialogCloser just closes it, and it is the
        ' last one to open.
        Assert.Equal("Demo time's up", dialogs.Captions.Last())
    End Sub

End Class
