Namespace My

    Partial Friend Class MyApplication

        ' The main form is the default instance, which the modules and dialogs also reach.
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.CAN3_Simulator.CAN3_Simulator
        End Sub

    End Class

End Namespace
