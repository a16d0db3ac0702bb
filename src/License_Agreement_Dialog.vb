''' <summary>
''' Shows the end user license agreement from an RTF file in the program's root directory, loading
''' it into RichTextBox1 when the form loads. OK sets DialogResult to OK and then closes, so a
''' ShowDialog caller can act on acceptance. If the file is missing, a message is shown and the form
''' closes at once.
''' </summary>
Public Class License_Agreement_Dialog


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub License_Agreement_Dialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim file_path As String
        ' Built from CAN3_Simulator.RootDir, so the file must sit directly in that folder.
        file_path = CAN3_Simulator.RootDir & IO.Path.DirectorySeparatorChar & "EULA Full 101101 General.rtf" 'Full Version

        Me.Text = "End User License Agreement"
        If System.IO.File.Exists(file_path) Then
            RichTextBox1.LoadFile(file_path)
        Else
            file_path = "End User License Agreement not found on your computer" & vbNewLine & vbNewLine & "Please reinstall this program or contact Solnolor at www.solnolor.example for details"
            MsgBox(file_path, MsgBoxStyle.Critical, "Information")
            Me.Close()
        End If

    End Sub


End Class
