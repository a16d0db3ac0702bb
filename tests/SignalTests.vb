Imports App = CAN3_Simulator

Public Class SignalTests

    <Fact>
    Public Sub ChangingEachKindOfSignal_UpdatesTableLabelsAndMessageBytes()
        Dim dialogs As New DialogCloser
        Dim shown As Boolean
        Dim rows0, rows1 As String()
        Dim data0, data1 As Byte()
        Dim speedLabel As String = Nothing
        StartProgram(Sub(main)
                         LoadParameterFile(main, dialogs, BenchParameterFile())
                         Dim dm As App.Data_Module = main.data_module
                         Dim table As ListView = Message(dm, 0).CAN_SIGNAL_TABLE
                         ' Index 4 of the signal's objects is the control for Speed's value; it is
                         ' checked to be placed in the main form's control panel.
                         shown = main.Panel_Control_Object.Controls.Contains(Signal(dm, 0, 0).CAN_SIGNAL_OBJECT(4))
                         ' Setting the value to 2000 runs the formula (D)*0.25, so the label at
                         ' index 5 shows 500.
                         Signal(dm, 0, 0).CAN_SIGNAL_OBJECT(4).Value = 2000
                         speedLabel = Signal(dm, 0, 0).CAN_SIGNAL_OBJECT(5).Text
                         ' For Mode, index 1 of the combo is "1=Idle", which gives raw value 1.
                         Signal(dm, 0, 1).CAN_SIGNAL_OBJECT(1).SelectedIndex = 1
                         table.Items(2).Selected = True
                         Signal(dm, 0, 2).CAN_SIGNAL_OBJECT(1).SelectedIndex = 1
                         rows0 = TestProgram.Rows(table)
                         data0 = Message(dm, 0).CAN_DATA
                         ' The second tab is selected before its message's signal is changed.
                         main.TC_CAN_Message.SelectedIndex = 1
                         Signal(dm, 1, 0).CAN_SIGNAL_OBJECT(4).Value = 26
                         rows1 = TestProgram.Rows(Message(dm, 1).CAN_SIGNAL_TABLE)
                         data1 = Message(dm, 1).CAN_DATA
                     End Sub, dialogs)
        Assert.True(shown)
        Assert.Equal("500", speedLabel)
        Assert.Equal({"Speed|0|16|F|2000(7D0h)|500 km/h|", "Mode|16|3|V|1(1h)|Idle|", "Flags|24|4|B|7 / 7h||"}, rows0.Take(3))
        ' Speed's 2000 is 07D0h, stored low byte first as D0 07. Mode's 1 lands in byte 2 (lsb
        ' 16), and Flags' 7 lands in byte 3 (lsb 24).
        Assert.Equal(New Byte() {&HD0, &H7, &H1, &H7}, data0.Take(4))
        ' 26 shows as 1Ah, and the G signal's description is not shown in the row.
        Assert.Equal("Cmd|0|8|G|26(1Ah)||", rows1(0))
        Assert.Equal(26, data1(0))
    End Sub

    <Fact>
    Public Sub RawValues_CrossAByteBoundaryAlikeInSetAndGet_ForEachNotation()
        ' A header-only file is enough to get a module whose notation can be set directly.
        Dim dm As New App.Data_Module(WriteParameterFile(Header & "IN_FLSB"))
        ' notation, lsb, where the 4 bits of 1011b land, the signal's bits
        Dim cases As Object()() = {
            New Object() {0, 6, New Byte() {&HC0, &H2, 0, 0, 0, 0, 0, 0}, New Byte() {&HC0, &H3, 0, 0, 0, 0, 0, 0}},
            New Object() {2, 14, New Byte() {&H2, &HC0, 0, 0, 0, 0, 0, 0}, New Byte() {&H3, &HC0, 0, 0, 0, 0, 0, 0}},
            New Object() {4, 6, New Byte() {0, 0, 0, 0, 0, 0, &H2, &HC0}, New Byte() {0, 0, 0, 0, 0, 0, &H3, &HC0}}}
        ' For notation 0, 1011b written at lsb 6 puts its low bits 11 into bits 6–7 of byte 0 (C0)
        ' and its high bits 10 into byte 1 (02). Notation 2 gives the same two bytes in the
        ' reverse order. Notation 4 gives the reversed order in bytes 6 and 7.
        For Each c As Object() In cases
            dm.DataNotation = c(0)
            Dim data(7) As Byte
            ' The arguments are value 11, lsb, length 4 bits, the buffer, and its size of 8 bytes.
            dm.Set_Raw_Data_value(11, c(1), 4, data, 8)
            Assert.Equal(DirectCast(c(2), Byte()), data)
            Assert.Equal(11L, dm.Get_Raw_Data_Value(c(1), 4, data))
            ' Writing 0 clears only the signal's bits
            Dim full As Byte() = Enumerable.Repeat(CByte(&HFF), 8).ToArray()
            dm.Set_Raw_Data_value(0, c(1), 4, full, 8)
            ' The fourth entry of each case marks the signal's bits. XOR with FF turns it into the
            ' expected buffer: every bit still set except those four.
            Assert.Equal(DirectCast(c(3), Byte()).Select(Function(b) CByte(b Xor &HFF)), full)
        Next
    End Sub

    <Fact>
    Public Sub Formulas_AreEvaluatedThroughTheParser()
        Dim dm As New App.Data_Module(WriteParameterFile(Header & "IN_FLSB"))
        ' 1000 × 0.25 gives 250, and (−4 + 2) × 1.5 − 1 gives −4.
        Assert.Equal(250.0, dm.Get_Calculated_Value("(D)*0.25", 1000))
        Assert.Equal(-4.0, dm.Get_Calculated_Value("((D)+2)*1.5-1", -4))
        ' A formula left incomplete gives 0, and so does a division by zero.
        Assert.Equal(0.0, dm.Get_Calculated_Value("(D)*", 3))
        Assert.Equal(0.0, dm.Get_Calculated_Value("(D)/0", 3))
        ' ^ is XOR in a checksum, every step masked
        Assert.Equal(&HE9, dm.Get_CS_Value(" 232^ 3^ 2", 255))
        ' 300 masked with 255 leaves 44.
        Assert.Equal(44, dm.Get_CS_Value(" 200+ 100", 255))
        ' 250 XOR 3 is 249, and masked with 15 that leaves 9.
        Assert.Equal(9, dm.Get_CS_Value("(255- 5)^ 3", 15))
    End Sub

    <Fact>
    Public Sub ValueAndBitSignals_TakeTheirDescriptionsAndDefaults()
        Dim dm As App.Data_Module
        ' A value beyond the signal's bits is only warned of and left out
        Using dialogs As New DialogCloser
            ' The DialogCloser is created before the constructor runs, so its timer closes the
            ' warning box the constructor opens.
            dm = New App.Data_Module(WriteParameterFile(Header & "IN_FLSB",
                                                        "@PERIODIC,256,EngineData,8,S,20,0",
                                                        "256,Mode,0,3,2,V,0=Off,2=Run,[DEFAULT=Reserved],[7=Invalid],9=Far",
                                                        "256,Flags,8,4,5,B,B0:Door,B3:Lock,[0=Closed]"))
            Assert.Equal({"Warning"}, dialogs.Captions)
        End Using
        Dim mode As App.Data_Module.CAN_SIGNAL = Signal(dm, 0, 0)
        ' Eight entries, one for each 3-bit value. Values that are not listed take the DEFAULT
        ' text, and the bracketed 7 keeps its own text.
        Assert.Equal({"Off", "Reserved", "Run", "Reserved", "Reserved", "Reserved", "Reserved", "Invalid"}, mode.CAN_SIGNAL_VALUE_DESCRIPTION)
        ' The bracketed "[7=Invalid]" is what makes 7 count as a default value.
        Assert.True(mode.CAN_SIGNAL_Check_Default_Value(7))
        Dim flags As App.Data_Module.CAN_SIGNAL = Signal(dm, 0, 1)
        ' The positions come from the B0 and B3 entries, in the order they are written.
        Assert.Equal({0, 3}, flags.CAN_SIGNAL_BIT_POSITION)
        Assert.Equal({"Door", "Lock"}, flags.CAN_SIGNAL_BIT_DESCRIPTION.Select(Function(d) d(0)))
        ' For the B signal, the bracketed entry becomes its default description.
        Assert.Equal("Closed", flags.CAN_FORMULA_DEFAULT_DESCRIPTION)
        Assert.True(dm.Database_Ready)
    End Sub

End Class
