Public Class StartTests

    <Fact>
    Public Sub Start_ShowsStandInDeviceDefaultsAndDemoMode()
        Dim main As CAN3_Simulator.CAN3_Simulator = Nothing
        Dim dialogClosed As Boolean = False
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                        If TypeOf f Is CAN3_Simulator.DeviceConfig Then
                                            f.Close()
                                            dialogClosed = True
                                            Return
                                        End If
                                    Next
                                    If dialogClosed Then
                                        main = CAN3_Simulator.My.MyProject.Forms.CAN3_Simulator
                                        main.Close()
                                    End If
                                End Sub
        closer.Start()
        CAN3_Simulator.My.MyProject.Application.Run(New String() {})
        closer.Stop()
        Assert.True(dialogClosed)
        Assert.Equal("H/W: 1 - Leaf : Leaf Light HS - 002418-12345  (Ch1)", main.TSSL_Hardware_Type.Text)
    End Sub

End Class
