Imports App = CAN3_Simulator

''' <summary>
''' Loads the bench parameter file, goes online, then checks the frames captured on the bus for
''' period, counters, checksum and event repeats.
''' </summary>
Public Class TransmitTests

    <Fact>
    Public Sub Online_SendsEnabledMessagesWithCountersChecksumAndEventRepeat()
        Dim dialogs As New DialogCloser
        Dim eventUnchecked As Boolean
        Dim offlineText As String = Nothing
        ' Each captured frame is read below as a string array: time, id, two header fields, then
        ' data bytes from index 4.
        Dim frames As List(Of String()) = BusFrames(
            Sub() StartProgram(Sub(main)
                                   LoadParameterFile(main, dialogs, BenchParameterFile())
                                   main.cb_EnableAll.Checked = True
                                   ' An event message goes out once its data is set, then stops after its repeat
                                   main.TC_CAN_Message.SelectedIndex = 1
                                   ' The 7 set here is what each event frame carries as its first
                                   ' data byte, 07.
                                   Signal(main.data_module, 1, 0).CAN_SIGNAL_OBJECT(4).Value = 7
                                   main.BTN_ONLINE.PerformClick()
                                   ' Starting again while sending changes nothing
                                   main.tx_module.Start_TX_Routine()
                                   ' The event message's list item is unchecked once its repeats
                                   ' are done; this waits at most 3000 for that.
                                   eventUnchecked = WaitFor(Function() Not main.Check_List_Box.GetItemChecked(1), 3000)
                                   Pump(1000)
                                   main.BTN_ONLINE.PerformClick()
                                   offlineText = main.TSSL_Status.Text
                               End Sub, dialogs))

        Assert.Equal("Connection status : OFF-LINE", offlineText)
        Dim periodic As List(Of String()) = frames.Where(Function(f) f(1) = "100").ToList()
        ' Mean period from first to last timestamp, e.g. 18 frames spanning 425 give 425 / 17 =
        ' 25.
        Dim gaps As Double = (CLng(periodic.Last()(0)) - CLng(periodic.First()(0))) / (periodic.Count - 1)
        Assert.InRange(gaps, 15.0, 40.0)
        Assert.All(periodic, Sub(f) Assert.Equal({"8", "2"}, f.Skip(2).Take(2)))

        ' Alive counter: one step a frame, wrapping in its 4 bits
        Dim alive As Integer() = periodic.Select(Function(f) Convert.ToInt32(f(8), 16) And 15).ToArray()
        Assert.Equal(1, alive(0))
        ' Starting at 1, more than 17 frames must pass 15 and wrap to 0, so the wrap is tested.
        Assert.True(alive.Length > 17)
        For i As Integer = 1 To alive.Length - 1
            Assert.Equal((alive(i - 1) + 1) Mod 16, alive(i))
        Next
        ' Checksum: B0^B1^B2 in byte 7 of every frame
        Assert.All(periodic, Sub(f) Assert.Equal(Convert.ToInt32(f(4), 16) Xor Convert.ToInt32(f(5), 16) Xor Convert.ToInt32(f(6), 16), Convert.ToInt32(f(11), 16)))
        ' Pins the first frame's checksum value, not just the XOR rule.
        Assert.Equal("E9", periodic(0)(11))
        ' Rolling counter: step 4, wrapping at its value 15
        Dim rolling As Integer() = periodic.Select(Function(f) Convert.ToInt32(f(9), 16) And 15).Distinct().ToArray()
        Assert.Equal({4, 8, 12, 1, 5}, rolling.Take(5))

        Dim events As List(Of String()) = frames.Where(Function(f) f(1) = "200").ToList()
        Assert.True(eventUnchecked)
        ' The range leaves slack around the exact repeat count.
        Assert.InRange(events.Count, 4, 6)
        Assert.All(events, Sub(f) Assert.Equal({"2", "2", "07", "00"}, f.Skip(2)))
    End Sub

End Class
