Imports App = CAN3_Simulator

Public Class KeyCheckTests

    ''' <summary>
    ''' Sets the two CANLIB_ variables before the program starts and clears them in Finally so later
    ''' tests start without them. The result starts as True, so a check that never reached
    ''' Check_Device makes the callers' Assert.False fail. If keyFileLine is given, it is written
    ''' into a key file for the run.
    ''' </summary>
    Private Shared Function CheckDevice(ByVal ean As String, ByVal serial As String, ByVal dialogs As DialogCloser, Optional ByVal keyFileLine As String = Nothing) As Boolean
        Dim result As Boolean = True
        Environment.SetEnvironmentVariable("CANLIB_EAN", ean)
        Environment.SetEnvironmentVariable("CANLIB_SERIAL", serial)
        Try
            StartProgram(Sub(main)
                             Dim keyFile As String = Nothing
                             If keyFileLine IsNot Nothing Then
                                 ' where the key import copies a key file to
                                 keyFile = main.fileDeviceDataDir & "\004252-" & serial & ".txt"
                                 IO.File.WriteAllText(keyFile, keyFileLine)
                             End If
                             ' Clearing here drops the start's "Device Configuration", so only
                             ' boxes shown by Check_Device are counted.
                             dialogs.Captions.Clear()
                             Try
                                 result = App.Module_DeviceKey.Check_Device()
                             Finally
                                 ' The key file is removed even when the check throws, so the next
                                 ' case with the same serial starts without it.
                                 If keyFile IsNot Nothing Then IO.File.Delete(keyFile)
                             End Try
                         End Sub, dialogs)
        Finally
            Environment.SetEnvironmentVariable("CANLIB_EAN", Nothing)
            Environment.SetEnvironmentVariable("CANLIB_SERIAL", Nothing)
        End Try
        Return result
    End Function

    <Fact>
    Public Sub KeyCheck_RefusesEachWayWithoutAValidKey()
        ' A Leaf whose device holds no key
        Dim dialogs As New DialogCloser
        ' With neither variable set, the check fails without showing any box.
        Assert.False(CheckDevice(Nothing, Nothing, dialogs))
        Assert.Empty(dialogs.Captions)

        ' No serial number
        dialogs = New DialogCloser
        Assert.False(CheckDevice(Nothing, "0", dialogs))
        Assert.Equal({"Warning"}, dialogs.Captions)

        ' A PCI card with no key file, whose import is declined
        dialogs = New DialogCloser
        ' Declining the import question ends the check with that single box.
        dialogs.Answer("CAN3 Simulator", Press("No"))
        Assert.False(CheckDevice("7330130004252", "12345", dialogs))
        Assert.Equal({"CAN3 Simulator"}, dialogs.Captions)

        ' A PCI card whose key file holds a key that does not verify
        dialogs = New DialogCloser
        ' The key file has the expected name but holds bytes that do not verify, and the refusal
        ' shows no box.
        Assert.False(CheckDevice("7330130004252", "12345", dialogs, "004252-12345 01 02 03 04 05 06 07 08"))
        Assert.Empty(dialogs.Captions)
    End Sub

End Class
