Imports App = CAN3_Simulator

Public Class StartTests

    <Fact>
    Public Sub Start_ShowsStandInDeviceAtDemoSettingsInDemoMode()
        Dim texts As String() = Nothing
        Dim demoTimer As Boolean
        ' With no DialogCloser passed in, StartProgram makes its own and returns it, so its
        ' captions can be read here.
        Dim captions As List(Of String) = StartProgram(Sub(main)
                                                           texts = {main.TSSL_Hardware_Type.Text, main.TSSL_Baudrate.Text, main.TSSL_Sample.Text, main.TSSL_SJW.Text, main.TSSL_Status.Text}
                                                           demoTimer = main.DEMO_TIMER.Enabled
                                                       End Sub).Captions

        ' The start opens only the Device Configuration dialog, and that dialog is closed by
        ' default.
        Assert.Equal({"Device Configuration"}, captions)
        Assert.Equal({"H/W: 1 - Leaf : Leaf Light HS - 002418-12345  (Ch1)", "Baudrate: 500K", "S/P: 62.5%", "SJW: 1", "Status : OFF-LINE"}, texts)
        Assert.True(demoTimer)
    End Sub

    <Fact>
    Public Sub DeviceSettings_SavedIndicesAreReadBackByTheNextStart()
        Dim datFile As String = Nothing
        StartProgram(Sub(main)
                         ' The three indices are set just before the save, so the file below
                         ' reflects them.
                         main.BaudrateIdx = 3
                         main.SamplingPointIdx = 1
                         main.SJWIdx = 2
                         main.CAN3Sim_SaveDeviceSetting()
                         datFile = main.CAN3DatFileName
                     End Sub)
        ' The file holds one "Name: index" line per setting.
        Assert.Equal({"DeviceBaudrateIdx: 3", "DeviceSamplingPointIdx: 1", "DeviceSJWIdx: 2"}, IO.File.ReadAllLines(datFile))

        ' Load sets the caption just before it opens the Device Config dialog, which in demo mode
        ' puts the settings back to 500K, 62.5% and SJW 1.
        Dim readBack As Integer() = Nothing
        ' The first run disposed the default instance, so this access makes a new form, and the
        ' handler is attached before that form loads.
        Dim main2 As App.CAN3_Simulator = App.My.MyProject.Forms.CAN3_Simulator
        AddHandler main2.TextChanged, Sub()
                                          ' Only the first title change is recorded, which
                                          ' captures the values read from the file before the
                                          ' dialog resets them.
                                          If readBack Is Nothing Then readBack = {main2.BaudrateIdx, main2.SamplingPointIdx, main2.SJWIdx}
                                      End Sub
        Try
            StartProgram(Sub(main) Return)
        Finally
            ' The file is deleted even if the start fails, so later starts do not read these
            ' indices.
            IO.File.Delete(datFile)
        End Try
        Assert.Equal({3, 1, 2}, readBack)
    End Sub

End Class
