Option Strict Off
Option Explicit On
Imports System
Imports Microsoft.VisualBasic
Imports System.IO
''' <summary>
''' Decides whether the connected CAN interface card is licensed to run the simulator. Check_Device
''' opens the simulator's CAN channel only long enough to read the card's EAN, serial number and
''' customer data, then closes it and clears KF_ACTIVATED. For EANs listed in its Select Case, the
''' key bytes are taken from a key text file found by GetAccessKeyFromFile instead of from the card.
''' If no such file exists, the user may pick one, which is copied into the key folder before the
''' application restarts. The 8 key bytes are then checked by Verify_Device.Verify_Data against the
''' EAN and serial.
''' </summary>
Module Module_DeviceKey
    Public Function Check_Device() As Boolean
        Dim v_obj As Verify_Device = New Verify_Device()
        Dim customerData() As Byte
        Dim Path_and_Name As String
        Dim file_exists, lowPos As Integer
        Dim ean As ULong
        Dim serial As Long
        Dim sourceFilename As String
        Dim Header_Value As String
        Check_Device = False

        ' The channel may already be open from earlier use, so it is closed first; ActivateCAN is
        ' then called with the settings held on the CAN3_Simulator form.
        If KF_ACTIVATED = True Then
            DeActivateCAN()
        End If
        ActivateCAN(CAN3_Simulator.hardwareChannel, CAN3_Simulator.baudrate, CAN3_Simulator.tseg1, CAN3_Simulator.tseg2, CAN3_Simulator.sjw, CAN3_Simulator.noOfSample) 'initialize CAN before checking connection to PC Device

        'get EAN number from PC Device
        ean = Get_EAN_Number(CAN3_Simulator.hardwareChannel)
        serial = Get_Serial_Number(CAN3_Simulator.hardwareChannel)
        customerData = Get_Customer_Data()
        ' The channel is released as soon as the three reads are done, and KF_ACTIVATED is cleared
        ' to match, so the test at the top of this function sees it as closed.
        DeActivateCAN()

        KF_ACTIVATED = False
        'if can not get any number from the PC device family
        If ean.Equals(0UL) Or serial.Equals(0) Or ean.Equals(0) Or serial.Equals(0) Then
            Dim errorMessage As String
            errorMessage = "Unidentified EAN or Serial number found!" + vbCrLf + vbCrLf
            errorMessage = errorMessage + "Please contact supplier for details."
            MsgBox(errorMessage, CType(MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, MsgBoxStyle), "Warning")
            Return False
        End If

        Header_Value = ""
        ' Header_Value works as a flag: it stays empty for an EAN not listed here, and otherwise
        ' holds the label shown in the import prompt.
        Select Case ean
            Case 2026405030291510UL
                Check_Device = True
                Header_Value = "PCIEcan 4xHS"

            Case 2026405030281810UL
                Header_Value = "PCIEcan HS"

            Case 2026405030281300UL
                Header_Value = "PCIEcan HS/HS"

            Case 2026405030281797UL
                Header_Value = "PCI104 HS/HS IDC"

            Case 2026405030282114UL
                Header_Value = "PCI104 HS/HS"

            Case 2026405030278433UL
                Header_Value = "PCI104+ HS/HS"

            Case 2026405030277985UL
                Header_Value = "PCI104 + HS/HS IDC"

            Case 2026405030277897UL
                Header_Value = "PCIcanx 4xHS"

            Case 2026405030277923UL
                Header_Value = "PCIcanx HS"

            Case 2026405030277910UL
                Header_Value = "PCIcanx HS/HS"

            Case 2026405030278214UL
                Header_Value = "PCIcanx II HS"

            Case 2026405030278201UL
                Header_Value = "PCIcanx II HS/HS"

            Case 2026405030291585UL
                Header_Value = "Mini PCI Express HS"

            Case 2026405030294583UL
                Header_Value = "Mini PCI Express 2xHS"

        End Select

        ' For a listed EAN the data read from the card is discarded, so its key must come from a
        ' file; for an unlisted EAN the card's own data is kept and checked directly.
        If Not Header_Value = "" Then
            customerData = Nothing
        End If
        'if cannot get any key from the PC device then try to retrieve key from file
        If customerData Is Nothing Then
            If Not Header_Value = "" Then
                If Not GetAccessKeyFromFile(ean, serial, customerData) Then 'not key in file inside txt file
                    Dim errorMessage As String
                    errorMessage = "EAN: " + Trim(Hex(ean)) + vbCrLf
                    errorMessage = errorMessage + "Serial No: " + Trim(Str(serial)) + vbCrLf + vbCrLf
                    errorMessage = errorMessage + "Access Key for device- " + Header_Value + " not found!" + vbCrLf + vbCrLf
                    errorMessage = errorMessage + "Import Access Key file for the PCI card?"
                    file_exists = MsgBox(errorMessage, MsgBoxStyle.YesNo, "CAN3 Simulator")
                    If file_exists = vbYes Then
                        CAN3_Simulator.OpenFileDialog1.Title = "PCI Access Key (Import)"
                        CAN3_Simulator.OpenFileDialog1.Filter = "Data file (*.txt)|*.TXT|All file (*.*)|*.*"
                        CAN3_Simulator.OpenFileDialog1.DefaultExt = "txt"
                        ' FileName is cleared before the dialog opens, so a cancelled dialog
                        ' leaves it empty and the function returns False.
                        CAN3_Simulator.OpenFileDialog1.FileName = ""
                        Path_and_Name = CAN3_Simulator.OpenFileDialog1.ShowDialog
                        If Path_and_Name = "" Or CAN3_Simulator.OpenFileDialog1.FileName = "" Then
                            Return False
                        Else
                            sourceFilename = CAN3_Simulator.OpenFileDialog1.FileName
                            'get filename only from path and name
                            For lowPos = Len(sourceFilename) To 1 Step -1
                                If Mid(sourceFilename, lowPos, 1) = IO.Path.DirectorySeparatorChar Then
                                    Path_and_Name = Mid(sourceFilename, lowPos + 1, Len(sourceFilename) - lowPos)
                                    Exit For
                                End If
                            Next lowPos
                            'Copy file to access key folder
                            FileCopy(sourceFilename, CAN3_Simulator.fileDeviceDataDir & "\" & Path_and_Name)
                            ' The copy has just been placed in fileDeviceDataDir, the folder
                            ' GetAccessKeyFromFile searches, before the application is restarted.
                            System.Windows.Forms.Application.Restart()
                        End If
                    Else
                        Return False
                    End If
                End If
            Else
                Return False
            End If
        End If

        ' The result rests only on Verify_Data and the 8 key bytes, whether they came from the
        ' card or from a key file.
        If v_obj.Verify_Data(ean, serial, customerData) Then
            Check_Device = True
        Else
            Check_Device = False
        End If
    End Function

    ''' <summary>
    ''' Looks for a key file whose name contains a token built from the EAN and serial, then parses
    ''' 8 hex key bytes from its first line; CustomerKey is assigned only on success. Example: an
    ''' EAN whose low 24 bits are 0A1B2C with serial 12345 gives the token "0A1B2C-12345". The
    ''' serial is masked to 28 bits and written in decimal, and Trim removes the leading space that
    ''' Str adds.
    ''' </summary>
    Private Function GetAccessKeyFromFile(ByVal EANNum As ULong, ByVal SerialNum As Long, ByRef CustomerKey() As Byte) As Boolean
        Dim Customer_Key(7) As Byte
        Dim ean_num_40Bit, filename, ourEANserial, File_contents, Key_string As String
        Dim serial_num_string As String
        Dim lowPos, i As Integer

        'Try to read Access Key from file in Access Key Directory
        ean_num_40Bit = "000000" + Trim(Hex(EANNum And (&HFFFFFF)))
        ean_num_40Bit = Right(ean_num_40Bit, 6) + "-" 'load string with EAN number max 6 digit
        serial_num_string = Trim(Str(SerialNum And (&HFFFFFFF)))
        ourEANserial = ean_num_40Bit & serial_num_string

        'Get contents of first file in access key folder    
        filename = Dir(CAN3_Simulator.fileDeviceDataDir & "\*.txt")
        Do While Not filename = ""
            If InStr(1, filename, ourEANserial, CompareMethod.Text) Then
                ' Dir gives the name relative to the folder of its pattern, as the platform splits it
                Dim filepath As String = IO.Path.Combine(IO.Path.GetDirectoryName(CAN3_Simulator.fileDeviceDataDir & "\*.txt"), filename)
                ' Only the first line is read, through file number 2, which is closed again before
                ' parsing.
                FileOpen(2, filepath, OpenMode.Input, OpenAccess.Read)
                File_contents = LineInput(2)
                FileClose(2)
                'get position of serial number in file
                lowPos = InStr(1, File_contents, serial_num_string, CompareMethod.Text)
                ' The first file whose name matches decides the result: if its first line is empty
                ' or lacks the serial text, the search stops and False is returned without trying
                ' other files.
                If (Not File_contents = "") And Not lowPos = 0 Then
                    'the 8 key bytes follow the serial number as hex pairs, each 3 characters apart
                    File_contents = Mid(File_contents, lowPos + Len(serial_num_string) + 1, 24)
                    File_contents = Trim(File_contents)
                    Dim char1To2 As Integer = 1
                    ' Example: in a line "... 12345 A1 B2 C3 D4 E5 F6 07 18", the 24 characters
                    ' after the serial and one separator are taken. The pairs start at 1, 4, 7 up
                    ' to 22, and Val("&HA1") gives 161, stored as that byte.
                    For i = 1 To 8
                        Key_string = "&H" & Mid(File_contents, char1To2, 2)
                        Customer_Key(i - 1) = CDbl(Val(Key_string))
                        char1To2 += 3
                    Next
                    ' The array holds the bytes in the order they appear left to right, index 0
                    ' first.
                    CustomerKey = Customer_Key
                    Return True
                Else
                    Exit Do
                End If
            End If
            filename = Dir()
        Loop
        Return False
    End Function


End Module
