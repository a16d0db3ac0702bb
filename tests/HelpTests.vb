Imports App = CAN3_Simulator

Public Class HelpTests

    <Fact>
    Public Sub Eula_ShowsTheAgreementFileOrSaysItIsMissing()
        Dim dialogs As New DialogCloser
        Dim agreement As String = Nothing
        ' This answer is used once, for the first click; a second agreement window would simply be
        ' closed.
        dialogs.Answer("End User License Agreement", Sub(f)
                                                         agreement = DirectCast(f, App.License_Agreement_Dialog).RichTextBox1.Text
                                                         Press("OK")(f)
                                                     End Sub)
        Const eula As String = "EULA Full 101101 General.rtf"
        StartProgram(Sub(main)
                         main.MenuItem4.PerformClick()
                         ' With the agreement file moved away, the second click opens an
                         ' "Information" box instead, which is closed by default. Finally puts the
                         ' file back even if the click throws, so later tests still find it.
                         IO.File.Move(eula, eula & ".away")
                         Try
                             main.MenuItem4.PerformClick()
                         Finally
                             IO.File.Move(eula & ".away", eula)
                         End Try
                     End Sub, dialogs)
        Assert.Contains("End User License Agreement", agreement)
        ' "Device Configuration" comes from the program's own start, which StartProgram waits for
        ' before it runs the check.
        Assert.Equal({"Device Configuration", "End User License Agreement", "Information"}, dialogs.Captions)
    End Sub

    <Fact>
    Public Sub About_ShowsNameAndVersionAndClosesOnOK()
        Dim dialogs As New DialogCloser
        Dim text As String = Nothing
        Dim result As DialogResult
        dialogs.Answer("About CAN3 Simulator", Sub(f)
                                                   text = DirectCast(f, App.About).Label1.Text
                                                   Press("OK")(f)
                                                   ' The result is read after OK is pressed, so it
                                                   ' shows what that button sets.
                                                   result = f.DialogResult
                                               End Sub)
        StartProgram(Sub(main) main.MenuItem5.PerformClick(), dialogs)
        ' Name and version sit on separate lines, joined by vbNewLine.
        Assert.Equal("CAN3 Simulator" & vbNewLine & "Version 1.0.0.0", text)
        Assert.Equal(DialogResult.OK, result)
    End Sub

End Class
