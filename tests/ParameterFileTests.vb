Imports App = CAN3_Simulator

Public Class ParameterFileTests

    <Fact>
    Public Sub LoadParameterFile_BuildsTabsChecklistAndRemembersTheFolder()
        ' BenchParameterFile writes a new encoded file under the temp folder, so the remembered
        ' folder below is the temp path.
        Dim path As String = BenchParameterFile()
        Dim tabs, entries, rows As String()
        Dim caption, lastFolder As String
        Dim dialogs As New DialogCloser
        StartProgram(Sub(main)
                         LoadParameterFile(main, dialogs, path)
                         ' One tab and one checklist entry per message, in file order: the
                         ' periodic message, then the event message.
                         tabs = main.TC_CAN_Message.TabPages.Cast(Of TabPage).Select(Function(t) t.Text).ToArray()
                         entries = main.Check_List_Box.Items.Cast(Of String).ToArray()
                         rows = TestProgram.Rows(Message(main.data_module, 0).CAN_SIGNAL_TABLE)
                         caption = main.Text
                         ' After a successful load the file named by CAN3SimIniFileName holds only
                         ' the folder of the loaded file.
                         lastFolder = IO.File.ReadAllText(main.CAN3SimIniFileName)
                     End Sub, dialogs)
        Assert.Equal({"EngineData", "Request"}, tabs)
        Assert.Equal({"EngineData", "Request"}, entries)
        ' Each row reads name|lsb|length|kind|default|shown value|. For example, Speed defaults to
        ' 1000, which shows as 3E8h, and (D)*0.25 turns it into 250 km/h. The AC, RC and CS
        ' signals show "--" in place of a default.
        Assert.Equal({"Speed|0|16|F|1000(3E8h)|250 km/h|", "Mode|16|3|V|2(2h)| Run|", "Flags|24|4|B|5(5h)||", "Alive|32|4|AC|--|1 |", "Count|40|4|RC|--|4 cnt|", "Check|56|8|CS|--|(Live Update)|"}, rows)
        Assert.Contains("Test Bench", caption)
        Assert.Equal(IO.Path.GetDirectoryName(path), lastFolder)
    End Sub

    <Fact>
    Public Sub LoadParameterFile_RejectsSignatureVersionAndSyntaxErrors()
        ' The files fail in three ways: a header that does not start with "WT", a header whose
        ' version field is changed, and a file with a bad default and a line missing its formula.
        Dim files As String() = {
            WriteParameterFile("XX CAN MESSAGE DATA INITIALISATION FILE, 11060901, Bad, IN_FLSB"),
            WriteParameterFile(Header.Replace("11060901", "10010101") & "IN_FLSB"),
            WriteParameterFile(Header & "IN_FLSB", "@PERIODIC,256,EngineData,8,S,20,0", "256,Speed,0,16,abc,F,(D),km/h", "256,Gear,16,4,1,F")}
        For Each file As String In files
            Dim dialogs As New DialogCloser
            Dim loaded As Boolean
            StartProgram(Sub(main)
                             LoadParameterFile(main, dialogs, file)
                             ' Pumping lets the error boxes open and be closed before the form is
                             ' inspected.
                             Pump(300)
                             loaded = main.data_module IsNot Nothing Or main.TC_CAN_Message.TabPages.Count > 0
                         End Sub, dialogs)
            Assert.False(loaded)
            ' Only the boxes caused by the bad file are compared; the start's dialog and the file
            ' dialog are removed first.
            dialogs.Captions.RemoveAll(Function(c) c = "Device Configuration" Or c = "Open")
            ' The position of the file in the array chooses which captions are expected.
            Select Case Array.IndexOf(files, file)
                ' A bad signature shows two boxes, in this order.
                Case 0 : Assert.Equal({"Parameter (INI) File Validataion", "File Validation"}, dialogs.Captions)
                Case 1 : Assert.Equal({"Parameter (INI) File Version Validataion"}, dialogs.Captions)
                Case 2 : Assert.Equal({"Syntax Error"}, dialogs.Captions)
            End Select
        Next
    End Sub

    <Fact>
    Public Sub SyntaxErrors_ListTheFailingLinesAsRead()
        ' The header ends in MN_FLSB here, and the asserts below read it back as notation 2.
        Dim file As String = WriteParameterFile(Header & "MN_FLSB",
                                                "@PERIODIC,256,EngineData,8,S,20,0",
                                                "256,Speed,0,16,abc,F,(D),km/h",
                                                "256,Gear,16,4,1,F",
                                                "256,Unknown,20,4,1,Q",
                                                "@EVENT,x,Broken,8,S,20,1",
                                                "999,Orphan,0,8,0,S")
        ' The module is built directly from the file, with no form, so its validation flags and
        ' error list can be read without any dialog.
        Dim module1 As New App.Data_Module(file)
        Assert.True(module1.FileValidation And module1.VersionValidation)
        Assert.False(module1.Database_Ready)
        ' Failing lines come back exactly as written and in file order. The "Q" line is not among
        ' them, so that line is not reported as a syntax error.
        Assert.Equal({"256,Speed,0,16,abc,F,(D),km/h", "256,Gear,16,4,1,F", "@EVENT,x,Broken,8,S,20,1", "999,Orphan,0,8,0,S"}, module1.Get_Syntax_Error().Cast(Of String))
        Assert.Equal(2, module1.DataNotation)
        ' Only the periodic message enters the database; the broken @EVENT line adds none.
        Assert.Equal(1, module1.CAN_Database.Count)
    End Sub

End Class
