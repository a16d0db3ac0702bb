''' <summary>
''' Shows the program name with its assembly version, and closes with an OK result when the button
''' is clicked.
''' </summary>
Public Class About

    Private Sub About_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label1.Text = "CAN3 Simulator" & vbNewLine & "Version " & My.Application.Info.Version.ToString
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' The OK result is what ShowDialog returns to the caller.
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
