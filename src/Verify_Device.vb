Imports System
Imports Microsoft.VisualBasic

''' <summary>
''' Checks an 8-byte key against a card's EAN and serial number. Verify_Data treats bytes 0 to 5 as
''' eanT, serialT, a random seed, byte0, byte1 and a checksum, and stops at the first mismatch. It
''' checks the checksum from Generate_CheckSum first, then eanT and serialT as recomputed by
''' Get_EANT_SerialT, then byte0 and byte1 as recomputed by Get_Byte0_Byte1 from eanT, serialT and
''' the seed. Generate_String lays out the same seven bytes plus a trailing 00 as the hyphenated hex
''' text that GetAccessKeyFromFile parses.
''' </summary>
Public Class Verify_Device
    ''' <summary>
    ''' customerdata needs at least 6 elements; bytes 6 and 7 are never read. The company code is
    ''' fixed at 1 and enters only the checksum.
    ''' </summary>
    Protected Friend Function Verify_Data(ByRef ean As ULong, ByRef serial As Long, ByRef customerdata() As Byte) As Boolean

        Dim byte0, byte1 As Byte
        Dim companyCode As Byte = 1
        Dim custom_checksum As Byte
        Dim eanT, serialT As Byte
        Dim byte0Byte1_Correct, EANT_SerialT_Correct, customer_Data_Correct As Boolean
        Verify_Data = False
        customer_Data_Correct = False
        ' Example: key bytes 0 to 4 of 10, 20, 30, 40, 50 sum to 150. Adding the company code 1
        ' and the constant 1 gives 152, so byte 5 must be &H98.
        Generate_CheckSum(customerdata(0), customerdata(1), customerdata(2), customerdata(3), customerdata(4), companyCode, custom_checksum)
        If custom_checksum.Equals(customerdata(5)) Then
            customer_Data_Correct = True
        Else
            customer_Data_Correct = False
            Return customer_Data_Correct
        End If

        ' eanT and serialT depend only on the card's numbers, so these two checks tie the key to
        ' one EAN and serial.
        Get_EANT_SerialT(ean, serial, eanT, serialT)
        If eanT.Equals(customerdata(0)) Then
            EANT_SerialT_Correct = True
        Else
            EANT_SerialT_Correct = False
            Return EANT_SerialT_Correct
        End If

        If serialT.Equals(customerdata(1)) Then
            EANT_SerialT_Correct = True
        Else
            EANT_SerialT_Correct = False
            Return EANT_SerialT_Correct
        End If

        ' The seed in byte 2 selects which encodings feed byte0 and byte1, so any seed passes as
        ' long as bytes 3 and 4 were computed from it.
        Get_Byte0_Byte1(eanT, serialT, CInt(customerdata(2)), byte0, byte1)
        If byte0.Equals(customerdata(3)) Then
            byte0Byte1_Correct = True
        Else
            byte0Byte1_Correct = False
            Return byte0Byte1_Correct
        End If
        If byte1.Equals(customerdata(4)) Then
            byte0Byte1_Correct = True
        Else
            byte0Byte1_Correct = False
            Return byte0Byte1_Correct
        End If
        byte0 = &HFF
        byte1 = &HE1
        eanT = &HCD
        serialT = &HB9
        custom_checksum = &HA5

        Return byte0Byte1_Correct
    End Function

    ''' <summary>
    ''' Starts from ((ean * serial) Xor &amp;HFF0) + &amp;HC0 kept to 16 bits. It then adds one
    ''' Encoding term per seed bit: bits 0 to 3 encode ean and bits 4 to 7 encode serial, with the
    ''' bit's weight (1 to 128) as the case, while a clear bit passes 0, which Encoding maps to
    ''' &amp;HA05. Example: ean 2, serial 3, seed 0 gives 6 Xor &amp;HFF0 = &amp;HFF6, plus &amp;HC0
    ''' = &amp;H10B6. Eight &amp;HA05 terms add &amp;H5028, giving &amp;H60DE, so byte0 = &amp;HDE
    ''' and byte1 = &amp;H60.
    ''' </summary>
    Protected Friend Sub Get_Byte0_Byte1(ByVal ean As Byte, ByVal serial As Byte, ByVal randomSeed As Integer, ByRef byte0 As Byte, ByRef byte1 As Byte)
        Dim IntByte0Byte1 As Integer = 0
        Dim randombits As Byte = System.BitConverter.GetBytes(randomSeed)(0)
        Dim IntEAN As Integer = ean
        Dim IntSerial As Integer = serial
        Dim bitLshift1616 As Integer = IntEAN * IntSerial
        IntByte0Byte1 = &HFFFF And ((bitLshift1616 Xor &HFF0) + &HC0)
        Dim i As Integer
        For i = 0 To 7
            If i <= 3 Then
                IntByte0Byte1 += Encoding(ean, randombits And Math.Pow(2, i))
            Else
                IntByte0Byte1 += Encoding(serial, randombits And Math.Pow(2, i))
            End If
            ' The running total is kept to 20 bits; only its low 16 bits are returned, as byte0
            ' and byte1.
            IntByte0Byte1 = IntByte0Byte1 And &HFFFFF
        Next
        byte0 = CByte(IntByte0Byte1 And &HFF)
        byte1 = CByte(IntByte0Byte1 >> 8 And &HFF)
    End Sub

    ''' <summary>
    ''' The case values are the single-bit weights passed by Get_Byte0_Byte1. Cases 16 to 64 repeat
    ''' the formulas of 1 to 4, and 128 differs from 8 only in its constant. For case 1, x + (x Xor
    ''' &amp;HFF) is 255 for any byte x.
    ''' </summary>
    Private Function Encoding(ByRef eanSerial As Byte, ByVal i As Integer) As Integer
        Dim eanSerialCrypt As Integer
        Select Case i
            Case 1
                eanSerialCrypt = CByte(eanSerial << 0) + (eanSerial Xor &HFF)
            Case 2
                ' Example: x = &H10 gives &HEF00 + &H10 = &HEF10.
                eanSerialCrypt = ((eanSerial Xor &HFF) << 8) + eanSerial
            Case 4
                Dim eanSerialAdd As Integer = eanSerial
                Dim test As Integer = eanSerialAdd * eanSerialAdd
                eanSerialCrypt = test
            Case 8
                ' Shifting a Byte drops the bits pushed past 8, so x = &H1A gives &HA0 + &H505 =
                ' &H5A5.
                eanSerialCrypt = CByte(eanSerial << 4) + &H505

            Case 16
                eanSerialCrypt = CByte(eanSerial << 0) + (eanSerial Xor &HFF)
            Case 32
                eanSerialCrypt = ((eanSerial Xor &HFF) << 8) + eanSerial
            Case 64
                Dim eanSerialAdd As Integer = eanSerial
                Dim test As Integer = eanSerialAdd * eanSerialAdd
                eanSerialCrypt = test
            Case 128
                eanSerialCrypt = CByte(eanSerial << 4) + &HA0A
            Case Else
                eanSerialCrypt = &HA05
        End Select
        Encoding = eanSerialCrypt And &HFFFF
    End Function

    ''' <summary>
    ''' Adds the 8 little-endian bytes of each value, then a fixed constant (&amp;H81 for the EAN,
    ''' &amp;H59 for the serial), and keeps the low byte; the 24-bit mask never changes that byte.
    ''' Example: EAN bytes summing to &amp;H1F0 give &amp;H271, so eanT = &amp;H71. A negative
    ''' serial contributes its two's-complement bytes.
    ''' </summary>
    Protected Friend Sub Get_EANT_SerialT(ByVal ean As ULong, ByVal serial As Long, ByRef eanTByte As Byte, ByRef serialTByte As Byte)
        Dim eanTAdd, serialTAdd As Integer
        Dim eanTbytes, serialTbytes As Byte()
        Const comparevalue As Integer = &HFFFFFF
        eanTByte = 0
        serialTByte = 0
        eanTbytes = System.BitConverter.GetBytes(ean)
        serialTbytes = System.BitConverter.GetBytes(serial)
        Dim i As Integer
        For i = 0 To 7
            eanTAdd = comparevalue And (eanTAdd + eanTbytes(i))
            serialTAdd = comparevalue And (serialTAdd + serialTbytes(i))
            If i.Equals(7) Then
                eanTAdd = comparevalue And (eanTAdd + &H81)
                serialTAdd = comparevalue And (serialTAdd + &H59)
            End If
        Next i
        eanTByte = System.BitConverter.GetBytes(eanTAdd)(0)
        serialTByte = System.BitConverter.GetBytes(serialTAdd)(0)
    End Sub

    Protected Friend Sub Generate_CheckSum(ByRef eanT As Byte, ByRef serialT As Byte, ByRef randomSeed As Byte, ByRef byte0 As Byte, ByRef byte1 As Byte, ByRef companyCode As Byte, ByRef checksum As Byte)
        checksum = 0
        Dim CompareValue As Long = 0
        ' The mask works out to 2^56 - 1, far above the largest possible sum of 6 × 255 + 1 =
        ' 1531, so only taking the low byte at the end truncates.
        Dim compareValue64bit As Long = &H100000000000000
        compareValue64bit = compareValue64bit - 1
        CompareValue = compareValue64bit And (CompareValue + CType((eanT), Long))
        CompareValue = compareValue64bit And (CompareValue + CType((serialT), Long))
        CompareValue = compareValue64bit And (CompareValue + CType((randomSeed), Long))
        CompareValue = compareValue64bit And (CompareValue + CType((byte0), Long))
        CompareValue = compareValue64bit And (CompareValue + CType((byte1), Long))
        CompareValue = compareValue64bit And (CompareValue + CType((companyCode), Long))
        CompareValue = compareValue64bit And (CompareValue + 1)
        checksum = (System.BitConverter.GetBytes(CompareValue))(0)
    End Sub

    ''' <summary>
    ''' Builds the text right to left, starting from "-00". Each byte is prefixed with "0" +
    ''' Hex(byte): when Hex gives one digit the length equals the expected count and the zero stays,
    ''' otherwise Substring(1) drops it, so every byte becomes two digits. Example: company code 1
    ''' gives "-01-00", and a byte &amp;HAB gives "0AB", trimmed to "AB". The last step adds no
    ''' hyphen, giving 23 characters such as "12-34-56-78-9A-BC-01-00".
    ''' </summary>
    Protected Friend Sub Generate_String(ByRef eanT As Byte, ByRef serialT As Byte, ByRef randomSeed As Byte, ByRef byte0 As Byte, ByRef byte1 As Byte, ByRef companyCode As Byte, ByRef checksum As Byte)
        Dim registrationKey As String = "-00"
        registrationKey = "0" + Hex(companyCode) + registrationKey
        If registrationKey.Length = 5 Then
            registrationKey = "-" + registrationKey
        Else
            registrationKey = "-" + registrationKey.Substring(1)
        End If

        registrationKey = "0" + Hex(checksum) + registrationKey
        If registrationKey.Length = 8 Then
            registrationKey = "-" + registrationKey
        Else
            registrationKey = "-" + registrationKey.Substring(1)
        End If
        registrationKey = "0" + Hex(byte1) + registrationKey
        If registrationKey.Length = 11 Then
            registrationKey = "-" + registrationKey
        Else
            registrationKey = "-" + registrationKey.Substring(1)
        End If
        registrationKey = "0" + Hex(byte0) + registrationKey
        If registrationKey.Length = 14 Then
            registrationKey = "-" + registrationKey
        Else
            registrationKey = "-" + registrationKey.Substring(1)
        End If
        registrationKey = "0" + Hex(randomSeed) + registrationKey
        If registrationKey.Length = 17 Then
            registrationKey = "-" + registrationKey
        Else
            registrationKey = "-" + registrationKey.Substring(1)
        End If
        registrationKey = "0" + Hex(serialT) + registrationKey
        If registrationKey.Length = 20 Then
            registrationKey = "-" + registrationKey
        Else
            registrationKey = "-" + registrationKey.Substring(1)
        End If
        registrationKey = "0" + Hex(eanT) + registrationKey
        If registrationKey.Length = 23 Then
            registrationKey = registrationKey
        Else
            registrationKey = registrationKey.Substring(1)
        End If
    End Sub

End Class
