''' <summary>
''' Wraps the canlib .NET library for one CAN channel. ActivateCAN opens a channel and puts it on
''' the bus. The write and transmit routines send frames through the shared handle tx_hnd0, and the
''' read, filter and flush routines work on rx_hnd0. Module fields hold these handles, the last
''' library status for each direction, and KF_ACTIVATED, which DeActivateCAN clears and the hardware
''' enumeration routines check before unloading the library. Enumeration groups channels into
''' devices by comparing a per-channel value with the previous channel's, and labels each channel
''' from the parallel EAN and Product_Name tables.
''' </summary>
Module Kvaser_Functions


    ''' <summary>
    ''' Holds one CAN frame. Only id, data, dlc, flag and timestamp are passed by reference into the
    ''' library read calls; name, isTrigger, indexOfTrigger and isNewData are never filled by them.
    ''' </summary>
    Public Structure KF_CAN_MESSAGE_TYPE
        Public name As String
        Public timestamp As Integer
        Public id As Integer
        Public dlc As Integer
        ''' <summary>
        ''' Stays Nothing until Redim_Data runs, so a structure created with New has no buffer for a
        ''' read to fill.
        ''' </summary>
        Public data() As Byte
        Public flag As Integer
        Public isTrigger As Boolean
        Public indexOfTrigger As Integer
        Public isNewData As Boolean

        ''' <summary>
        ''' Allocates an eight-byte buffer with indices 0 to 7 and clears the descriptive fields;
        ''' timestamp, flag and indexOfTrigger keep their previous values.
        ''' </summary>
        Public Sub Redim_Data()
            ReDim data(7)
            name = ""
            id = 0
            dlc = 0
            isTrigger = False
            isNewData = False
        End Sub
    End Structure

    ''' <summary>
    ''' Parallel to EAN: Hardware_Type finds a channel's code in EAN and shows the entry at the same
    ''' index here, so both arrays must be edited together.
    ''' </summary>
    Public Product_Name() As String = {"Leaf Light HS", "Leaf Light HS GI", "Leaf Light HS OBDII", "Leaf Light HS Rugged", "Leaf Light Professional HS", "Leaf Professional HS OBDII", "Leaf Professional LS", "Leaf Professional Rugged HS", "Leaf Professional SWC", "Leaf SemiPro HS", _
    "Leaf SemiPro LS", "Leaf SemiPro Rugged HS", "Leaf SemiPro SWC", "Leaf Light V2", "Leaf Light HS V2 J1939-13", "Kvaser Leaf Pro HS v2", "Kvaser Leaf Pro HS v2 OBDII", "Leaf Light HS V2 OBDII", "Leaf Professional LIN", "USBcan II HS/HS", _
    "USBcan II HS/LS", "USBcan II HS/SWC", "USBcan Professional", "USBcan Professional RJ45", "USBcan R", "USBcan Rugged HS", "USBcan Rugged HS/HS", "USBcan Light 2xHS", "USBcan Pro 2xHS V2", "USBcan Pro 5xHS", _
    "USBcan Pro 4xHS", "BlackBird SemiPro 3xHS", "BlackBird SemiPro HS", "BlackBird SemiPro HS/HS", "BlackBird V2", "Eagle", "Memorator HS/HS", "Memorator HS/LS", "Memorator HS/SWC", "Memorator Light HS", "Memorator Professional HS/HS", "Memorator Professional HS/LS", "Memorator R SemiPro", "Memorator Professional 5xHS", _
    "PC104+ HS/HS", "PC104+ HS/HS IDC", "PCI104 HS/HS", "PCI104 HS/HS IDC", "PCIcan HS", "PCIcanx 4xHS", "PCIcanx HS", "PCIcanx HS/HS", "PCIcanx II HS", "PCIcanx II HS/HS", "PCIEcan HS", "PCIEcan HS/HS", "PCIEcan 4xHS", "Mini PCI Express HS", "Mini PCI Express 2xHS", "Á¢¸»L"}

    ''' <summary>
    ''' Matched against the hexadecimal text of each channel's Get_EAN_Number value, so entries must
    ''' be written exactly as that text appears.
    ''' </summary>
    Public EAN() As String = {"7330130002418", "7330130004115", "7330130004023", "7330130004276", "7330130002432", "7330130004047", "7330130002616", "7330130005099", "7330130002647", "7330130002425", _
    "7330130002609", "7330130005068", "7330130002630", "7330130006850", "7330130007871", "7330130008434", "7330130008496", "7330130007321", "7330130002692", "7330130001596", _
    "7330130001749", "7330130002319", "7330130003576", "7330130004139", "7330130005792", "7330130001800", "7330130001817", "7330130007147", "7330130007529", "7330130007796", _
    "7330130008311", "7330130004467", "7330130004412", "7330130004535", "7330130006713", "7330130005679", "7330130001756", "7330130001701", "7330130002340", "7330130005136", _
    "7330130003514", "7330130004177", "7330130004900", "7330130007789", "7330130003521", "7330130003361", "7330130004382", "7330130004245", "7330130000827", "7330130003309", _
    "7330130003323", "7330130003316", "7330130003446", "7330130003439", "7330130004252", "7330130004054", "7330130006836", "7330130006881", "7330130007437", "7330130004351"}

    ''' <summary>
    ''' Polled by Transmit_With_Interval_Manual_Stop during its wait; an event handler that runs
    ''' inside Application.DoEvents can set it True to end the wait early.
    ''' </summary>
    Public manual_stop As Boolean
    ''' <summary>
    ''' Counter ticks per second, filled by QueryPerformanceFrequency in the transmit routines to
    ''' convert millisecond intervals into ticks.
    ''' </summary>
    Public lfrequency As Long
    ''' <summary>
    ''' Set True only after a successful ActivateCAN and cleared on failure or by a successful
    ''' DeActivateCAN; the enumeration routines skip unloading the library while it is True so the
    ''' open handle survives.
    ''' </summary>
    Public KF_ACTIVATED As Boolean = False
    ''' <summary>
    ''' tx_hnd0 is assigned by ActivateCAN and used by write, reset, transmit-flush and bus-off
    ''' calls; rx_hnd0 is used by read, filter, notify, receive-flush and customer-data calls.
    ''' </summary>
    Public tx_hnd0, rx_hnd0 As Integer
    ''' <summary>
    ''' Last status of transmit-side and enumeration calls, left here so a caller seeing False can
    ''' inspect the library's reason.
    ''' </summary>
    Public tx_can_status As canlibCLSNET.Canlib.canStatus
    Public rx_can_status As canlibCLSNET.Canlib.canStatus


    ''' <summary>
    ''' The performance counter functions below supply the high-resolution ticks used for the
    ''' transmit intervals.
    ''' </summary>
    Public Declare Function GetTickCount Lib "kernel32" () As Integer
    Public Declare Function QueryPerformanceCounter Lib "kernel32.dll" (ByRef lpPerformanceCount As Long) As Boolean
    Public Declare Function QueryPerformanceFrequency Lib "kernel32.dll" (ByRef lpFrequency As Long) As Boolean
    'If in Visual Studio, click Project>Add Reference, select .NET tab, and double click canlibCLSNET

    Public Function ActivateCAN(ByVal hwChan As Integer, ByVal bRate As Integer, ByVal tseg1 As Integer, ByVal tseg2 As Integer, ByVal sjw As Integer, ByVal noOfSample As Integer) As Boolean
        'return true if activate KF_CAN sucessfully
        Try
            ' The library is initialized on every activation because DeActivateCAN and the
            ' enumeration routines unload it.
            canlibCLSNET.Canlib.canInitializeLibrary()

            ' Opens hwChan with no extra open flags; the returned handle replaces any earlier
            ' tx_hnd0 value.
            tx_hnd0 = canlibCLSNET.Canlib.canOpenChannel(hwChan, 0)

            ' Bit rate and explicit bit timing are passed through unchanged: tseg1, tseg2, sjw and
            ' the sample count.
            tx_can_status = canlibCLSNET.Canlib.canSetBusParams(tx_hnd0, bRate, tseg1, tseg2, sjw, noOfSample, 0)

            ' On failure the handle is closed so no half-opened channel is left behind; Return 0
            ' converts to False.
            If tx_can_status <> canlibCLSNET.Canlib.canStatus.canOK Then
                canlibCLSNET.Canlib.canClose(tx_hnd0)
                KF_ACTIVATED = False
                Return 0
            End If

            ' The channel goes on the bus only after the bus parameters were accepted; a failure
            ' here takes the same close-and-clear path.
            tx_can_status = canlibCLSNET.Canlib.canBusOn(tx_hnd0)
            If tx_can_status <> canlibCLSNET.Canlib.canStatus.canOK Then
                canlibCLSNET.Canlib.canClose(tx_hnd0)
                KF_ACTIVATED = False
                Return 0
            End If

            KF_ACTIVATED = True
            Return 1
        Catch ex As Exception
            ' Any exception from the library calls lands here. After the message the function ends
            ' without a Return, so it yields False, and KF_ACTIVATED keeps whatever value it had.
            MessageBox.Show("Invalid Device Firmware/Driver Version:" & vbNewLine & "- Device Firmware must be version 2.0 or above" & vbNewLine & "- Driver must be version 4.2 or above", "Check Firmware/Driver Version", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Function


    ''' <summary>
    ''' Same sequence as the six-argument overload, but zeros are passed for every timing value, so
    ''' bRate alone sets the bus speed.
    ''' </summary>
    Public Function ActivateCAN(ByVal hwChan As Integer, ByVal bRate As Integer) As Boolean
        'return true if activate KF_CAN sucessfully
        Try
            canlibCLSNET.Canlib.canInitializeLibrary()

            tx_hnd0 = canlibCLSNET.Canlib.canOpenChannel(hwChan, 0)
            tx_can_status = canlibCLSNET.Canlib.canSetBusParams(tx_hnd0, bRate, 0, 0, 0, 0, 0)

            If tx_can_status <> canlibCLSNET.Canlib.canStatus.canOK Then
                canlibCLSNET.Canlib.canClose(tx_hnd0)
                KF_ACTIVATED = False
                Return 0
            End If

            tx_can_status = canlibCLSNET.Canlib.canBusOn(tx_hnd0)  'makes a CAN root available - puts the interface on the CAN bus.
            If tx_can_status <> canlibCLSNET.Canlib.canStatus.canOK Then
                canlibCLSNET.Canlib.canClose(tx_hnd0)
                KF_ACTIVATED = False
                Return 0
            End If

            KF_ACTIVATED = True
            Return 1
        Catch ex As Exception
            MessageBox.Show("Invalid Device Firmware/Driver Version:" & vbNewLine & "- Device Firmware must be version 2.0 or above" & vbNewLine & "- Driver must be version 4.2 or above", "Check Firmware/Driver Version", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Function


    ''' <summary>
    ''' The handle is closed and the library unloaded only when bus-off succeeds. On failure the
    ''' channel stays open and KF_ACTIVATED stays True.
    ''' </summary>
    Public Function DeActivateCAN() As Boolean
        tx_can_status = canlibCLSNET.Canlib.canBusOff(tx_hnd0)  'takes the interface off the CAN bus.
        If tx_can_status <> canlibCLSNET.Canlib.canStatus.canOK Then
            Return 0 'False
        End If

        canlibCLSNET.Canlib.canClose(tx_hnd0)
        ' Because the library is unloaded here, ActivateCAN has to initialize it again.
        canlibCLSNET.Canlib.canUnloadLibrary()
        KF_ACTIVATED = False
        Return 1 'True
    End Function


    ''' <summary>
    ''' Applies code and mask to rx_hnd0; the trailing 0 applies the filter to standard identifiers.
    ''' </summary>
    Public Function setAcceptFilter(ByVal code As Integer, ByVal mask As Integer) As Boolean
        rx_can_status = canlibCLSNET.Canlib.canSetAcceptanceFilter(rx_hnd0, code, mask, 0)
        If rx_can_status = canlibCLSNET.Canlib.canStatus.canOK Then Return 1 'Return True
        Return 0 'False
    End Function
    ''' <summary>
    ''' Registers win_handle so that window receives the library's notification messages for
    ''' rx_hnd0, keeping the status in rx_can_status.
    ''' </summary>
    Public Function setNotify(ByVal win_handle As IntPtr) As Boolean
        rx_can_status = canlibCLSNET.Canlib.canSetNotify(rx_hnd0, win_handle, 1)
    End Function

    ''' <summary>
    ''' Resets the bus on tx_hnd0 and returns True only when the library reports canOK.
    ''' </summary>
    Public Function resetCANBUS() As Boolean
        tx_can_status = canlibCLSNET.Canlib.canResetBus(tx_hnd0)
        If tx_can_status = canlibCLSNET.Canlib.canStatus.canOK Then
            Return 1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Always sends 8 bytes with the standard-identifier flag, so msg must hold at least 8 bytes.
    ''' </summary>
    Public Function CAN_Write(ByVal id As Integer, ByVal msg() As Byte) As Boolean
        ' The status stays in tx_can_status, so a caller seeing False can read the reason.
        tx_can_status = canlibCLSNET.Canlib.canWrite(tx_hnd0, id, msg, 8, canlibCLSNET.Canlib.canMSG_STD)
        If tx_can_status <> canlibCLSNET.Canlib.canStatus.canOK Then
            Return 0 'Return False 
        End If
        Return 1 'Return True 
    End Function

    ''' <summary>
    ''' dlc and flag go to the library unchanged, so msg should hold at least dlc bytes.
    ''' </summary>
    Public Function CAN_Write(ByVal id As Integer, ByVal dlc As Integer, ByVal msg() As Byte, flag As Integer) As Boolean
        'Return msg to check what is uninitialized
        If msg Is Nothing Then
            Return 0 'Return False
        End If

        tx_can_status = canlibCLSNET.Canlib.canWrite(tx_hnd0, id, msg, dlc, flag)
        If tx_can_status <> canlibCLSNET.Canlib.canStatus.canOK Then
            Return 0 'Return False
        End If
        Return 1 ' Return True 
    End Function


    ''' <summary>
    ''' Sends the same frame noOfMessage times, busy-waiting Interval milliseconds after each
    ''' successful send. It returns False at the first failed write, and frames sent before it stay
    ''' sent.
    ''' </summary>
    Public Function Transmit_With_Interval(ByVal id As Integer, ByVal dlc As Integer, ByVal data() As Byte, ByVal Interval As Integer, ByVal noOfMessage As Integer, ByVal messageFlag As Integer) As Boolean
        Dim noOfTransmittedMessage As Integer = 0
        Dim initialTime As Long
        QueryPerformanceFrequency(lfrequency)
        Dim intervalCounter As Long
        ' Converts milliseconds to counter ticks: Interval 10 with 10,000,000 ticks per second
        ' gives 10 * 10,000,000 / 1000 = 100,000 ticks.
        intervalCounter = Interval * lfrequency / 1000

        Dim currentTime As Long = 0


        ' A noOfMessage of zero or less sends nothing and returns True.
        While (noOfTransmittedMessage < noOfMessage)
            If CAN_Write(id, dlc, data, messageFlag) Then
                QueryPerformanceCounter(currentTime)
                ' The deadline is taken just after the write, so each period is the write time
                ' plus the interval.
                initialTime = currentTime + intervalCounter
                While (True)
                    If currentTime > initialTime Then
                        Exit While
                    Else
                        QueryPerformanceCounter(currentTime)
                        ' Pumping messages keeps the window responsive during the wait, but other
                        ' event handlers also run inside this loop.
                        Application.DoEvents()
                    End If
                End While
                noOfTransmittedMessage += 1
            Else
                Return 0 'False
            End If
        End While

        Return 1 'True
    End Function

    ''' <summary>
    ''' Sends the frame once, then waits Interval milliseconds, returning True early if manual_stop
    ''' becomes True during the wait.
    ''' </summary>
    Public Function Transmit_With_Interval_Manual_Stop(ByVal id As Integer, ByVal dlc As Integer, ByVal data() As Byte, ByVal Interval As Integer, ByVal noOfMessage As Integer, ByVal messageFlag As Integer) As Boolean
        Dim noOfTransmittedMessage As Integer = 0
        Dim initialTime As Long
        QueryPerformanceFrequency(lfrequency)
        Dim intervalCounter As Long
        intervalCounter = Interval * lfrequency / 1000

        Dim currentTime As Long = 0


        If CAN_Write(id, dlc, data, messageFlag) Then
            QueryPerformanceCounter(currentTime)
            initialTime = currentTime + intervalCounter
            ' manual_stop is checked right after each DoEvents, so a handler that sets it during
            ' the pump ends the wait at once.
            While (currentTime <= initialTime)
                Application.DoEvents()
                If (manual_stop = True) Then
                    Return True
                End If
                QueryPerformanceCounter(currentTime)
            End While
        Else
            Return 0 'False
        End If


        Return 1 'True
    End Function

    Public Function CAN_Read() As KF_CAN_MESSAGE_TYPE
        ' Redim_Data gives the library an eight-byte buffer to fill; without it msg.data would be
        ' Nothing.
        Dim msg As New KF_CAN_MESSAGE_TYPE 'Return the default values of each data type under KF_CAN_MESSAGE_TYPE structure
        msg.Redim_Data()

        rx_can_status = canlibCLSNET.Canlib.canRead(rx_hnd0, msg.id, msg.data, msg.dlc, msg.flag, msg.timestamp)
        If rx_can_status = canlibCLSNET.Canlib.canStatus.canOK Then
            Return msg
        End If
        ' Any status other than canOK, such as an empty receive queue, returns a fresh structure
        ' with id 0 and data Nothing, which the caller can test with data Is Nothing.
        Return New KF_CAN_MESSAGE_TYPE
    End Function


    ''' <summary>
    ''' Fills the caller's structure in place and passes msg.data as it is, so the caller sizes the
    ''' buffer first, for example with Redim_Data.
    ''' </summary>
    Public Function CAN_Read(ByRef msg As KF_CAN_MESSAGE_TYPE) As Boolean
        rx_can_status = canlibCLSNET.Canlib.canRead(rx_hnd0, msg.id, msg.data, msg.dlc, msg.flag, msg.timestamp)
        If rx_can_status = canlibCLSNET.Canlib.canStatus.canOK Then
            Return 1 'True
        End If
        Return 0 'False
    End Function


    Public Function CAN_Read_Specific(ByVal id As Integer) As KF_CAN_MESSAGE_TYPE
        Dim msg As New KF_CAN_MESSAGE_TYPE 'Return the default values of each data type under KF_CAN_MESSAGE_TYPE structure
        msg.Redim_Data()
        ' msg.id is passed as the identifier to look for, so the library reads only a frame with
        ' this identifier.
        msg.id = id
        rx_can_status = canlibCLSNET.Canlib.canReadSpecific(rx_hnd0, msg.id, msg.data, msg.dlc, msg.flag, msg.timestamp)

        If rx_can_status = canlibCLSNET.Canlib.canStatus.canOK Then
            Return msg  'True
        End If

        Return New KF_CAN_MESSAGE_TYPE
    End Function


    ''' <summary>
    ''' Uses msg.id as the identifier to read, so the caller sets it and sizes msg.data beforehand.
    ''' </summary>
    Public Function CAN_Read_Specific(ByRef msg As KF_CAN_MESSAGE_TYPE) As Boolean
        rx_can_status = canlibCLSNET.Canlib.canReadSpecific(rx_hnd0, msg.id, msg.data, msg.dlc, msg.flag, msg.timestamp)
        If rx_can_status = canlibCLSNET.Canlib.canStatus.canOK Then
            Return 1 'True
        End If
        Return 0 'False
    End Function

    ''' <summary>
    ''' Counts devices by walking channels and adding one whenever the value read into eanHi differs
    ''' from the previous channel's. For example, channels 0 and 1 with the same value and channel 2
    ''' with another give 2.
    ''' </summary>
    Public Function No_Of_Hardware() As Integer
        Dim Value As Object
        Dim noOfChannels As Integer = 0
        Dim hardware_count As Integer = 0

        canlibCLSNET.Canlib.canInitializeLibrary()
        canlibCLSNET.Canlib.canGetNumberOfChannels(noOfChannels)


        ' Uses the same upper bound as Hardware_Type, so both walk the same channels. When
        ' noOfChannels is below 3 the loop does not run and 0 is returned.
        For i = 0 To noOfChannels - 3
            Dim i_eanHi As Integer = 0
            Dim eanHi As Integer = 0

            tx_can_status = canlibCLSNET.Canlib.canGetChannelData(i, 4, Value)
            tx_can_status = canlibCLSNET.Canlib.canGetChannelData(i, 5, eanHi)

            ' Channel 0 has no predecessor, so it always starts the first device.
            If i > 0 Then
                tx_can_status = canlibCLSNET.Canlib.canGetChannelData(i - 1, 5, i_eanHi)
                If i_eanHi.Equals(eanHi) Then
                    ' Same value as the previous channel, so the channel belongs to the device
                    ' already counted.
                    Application.DoEvents()

                Else
                    hardware_count += 1
                End If
            Else
                hardware_count += 1
            End If

        Next

        ' The library is unloaded here, so it is not left initialized after this call, unless a
        ' channel is active: unloading would close its handle.
        If Not KF_ACTIVATED Then canlibCLSNET.Canlib.canUnloadLibrary()

        Return hardware_count
    End Function

    ''' <summary>
    ''' Returns one label per walked channel, shaped as family, then " : product" when known, then "
    ''' - " and the last six hex digits of the EAN, then "-serial" and "  (ChN)", where N numbers
    ''' the channels within one device starting at 1.
    ''' </summary>
    Public Function Hardware_Type() As String()
        Dim hardware_str As String
        canlibCLSNET.Canlib.canInitializeLibrary()

        Dim noOfChannels As Integer
        Dim Value As Object
        canlibCLSNET.Canlib.canGetNumberOfChannels(noOfChannels)

        ' The upper bound matches the loop, so hardware_info(i) lines up with channel i.
        Dim hardware_info(noOfChannels - 3) As String
        Dim c As Integer

        c = 0
        For i = 0 To noOfChannels - 3
            Dim eanHi As Integer = 0
            Dim i_eanHi As Integer = 0
            Dim num_hardware As String = ""
            tx_can_status = canlibCLSNET.Canlib.canGetChannelData(i, 4, Value)
            tx_can_status = canlibCLSNET.Canlib.canGetChannelData(i, 5, eanHi)
            tx_can_status = canlibCLSNET.Canlib.canGetChannelData(i - 1, 5, i_eanHi)
            ' c restarts whenever the value differs from the previous channel's, so two channels
            ' of one device become "(Ch1)" and "(Ch2)", and the next device starts again at
            ' "(Ch1)".
            If i_eanHi <> eanHi Then
                c = 0
            End If
            c += 1
            num_hardware = "(Ch" + Trim(Str(c)) + ")"

            ' Value picks the family label; codes not listed fall to Case Else.
            Select Case Value
                Case 0
                    hardware_str = "Kvaser"
                Case 1
                Case 2
                    hardware_str = "LAPcan"
                Case 3
                    hardware_str = "CANPARI"
                Case 8
                    hardware_str = "PCcan"
                Case 9
                    hardware_str = "PCIcan"
                Case 11
                    hardware_str = "USBcan"
                Case 40
                    hardware_str = "PCIcanII"
                Case 42
                    hardware_str = "USBcanII"
                Case 44
                    hardware_str = "Simulated"
                Case 46
                    hardware_str = "Acquisitor"
                Case 48
                    hardware_str = "Leaf"
                Case 50
                    hardware_str = "PC104+"
                Case 52
                    hardware_str = "PCIcanX"
                Case 54
                    hardware_str = "Memorator"
                Case 54
                    hardware_str = "Memorator"
                Case 56
                    hardware_str = "USBcan"
                Case 58
                    hardware_str = "Iris"
                Case 58
                    hardware_str = "Blackbird"
                Case 60
                    hardware_str = "Memorator"
                Case 62
                    hardware_str = "Minihydra"
                Case 62
                    hardware_str = "Eagle"
                Case Else
                    hardware_str = "Kvaser"
            End Select

            Dim eanLo As UInt64
            ' When Get_EAN_Number fails it returns Nothing, which converts to 0 here, so eanStr
            ' becomes "0" and no product name matches.
            eanLo = Get_EAN_Number(i)

            Dim serialnumber As UInt64
            serialnumber = Get_Serial_Number(i)

            Dim eanStr As String
            eanStr = eanLo.ToString("X")

            Dim rtn_index As Integer
            ' IndexOf returns -1 when nothing matches, and then only the family label is kept.
            rtn_index = Array.IndexOf(EAN, eanStr)

            If rtn_index >= 0 Then
                hardware_str += " : " & Product_Name(rtn_index)
            End If

            ' Right returns the whole string when eanStr is shorter than six characters.
            hardware_str += " - " + Right(eanStr, 6)
            ' Str puts a leading space before a non-negative number, which Trim removes.
            hardware_str += "-" + Trim(Str(serialnumber))

            hardware_str += "  " & num_hardware
            hardware_info(i) = hardware_str

        Next

        ' Follows the same rule as No_Of_Hardware, so an active channel's handle is not closed by
        ' the unload.
        If Not KF_ACTIVATED Then canlibCLSNET.Canlib.canUnloadLibrary()

        Return hardware_info
    End Function

    ''' <summary>
    ''' Compares the whole flag value with single canMSG_ constants, so a value combining several
    ''' flags returns an empty string.
    ''' </summary>
    Public Function Message_Flag(ByVal flag As Integer) As String
        Dim msg_flag_str As String = ""
        Select Case flag
            Case canlibCLSNET.Canlib.canMSG_RTR
                msg_flag_str = "remote request"
            Case canlibCLSNET.Canlib.canMSG_STD
                msg_flag_str = "Standard"
            Case canlibCLSNET.Canlib.canMSG_EXT
                msg_flag_str = "Extended"
            Case canlibCLSNET.Canlib.canMSG_WAKEUP
                msg_flag_str = "WAKEUP"

            Case Else
                msg_flag_str = ""
        End Select

        Return msg_flag_str
    End Function

    ''' <summary>
    ''' Any index other than the listed canBITRATE_ constants also returns "50K", so this text
    ''' cannot tell those values from the 50K constant.
    ''' </summary>
    Public Function Baudrate_Type(ByVal index As Integer) As String
        Dim baudrate_str As String = ""
        Select Case index

            Case canlibCLSNET.Canlib.canBITRATE_50K
                baudrate_str = "50K"
            Case canlibCLSNET.Canlib.canBITRATE_62K
                baudrate_str = "62K"
            Case canlibCLSNET.Canlib.canBITRATE_83K
                baudrate_str = "83K"
            Case canlibCLSNET.Canlib.canBITRATE_100K
                baudrate_str = "100K"
            Case canlibCLSNET.Canlib.canBITRATE_125K
                baudrate_str = "125K"
            Case canlibCLSNET.Canlib.canBITRATE_250K
                baudrate_str = "250K"
            Case canlibCLSNET.Canlib.canBITRATE_500K
                baudrate_str = "500K"
            Case canlibCLSNET.Canlib.canBITRATE_1M
                baudrate_str = "1M"
            Case Else
                baudrate_str = "50K"
        End Select

        Return baudrate_str
    End Function

    Public Sub Flush_Receive_Queue()
        ' Discards frames still waiting in the receive queue of rx_hnd0.
        canlibCLSNET.Canlib.canFlushReceiveQueue(rx_hnd0)
    End Sub

    Public Sub Flush_Transmit_Queue()
        ' Discards frames still waiting in the transmit queue of tx_hnd0.
        canlibCLSNET.Canlib.canFlushTransmitQueue(tx_hnd0)
    End Sub

    ''' <summary>
    ''' The library returns the serial through an Object, which is converted to Long on return; the
    ''' call status is not checked.
    ''' </summary>
    Public Function Get_Serial_Number(hardware_channel As Integer) As Long
        Dim Value As Object
        canlibCLSNET.Canlib.canGetChannelData(hardware_channel, canlibCLSNET.Canlib.canCHANNELDATA_CARD_SERIAL_NO, Value)
        Return Value
    End Function

    ''' <summary>
    ''' Returns the value as an Object on canOK and Nothing for any other status, leaving the status
    ''' in tx_can_status.
    ''' </summary>
    Public Function Get_EAN_Number(hardware_channel As Integer) As Object
        Dim Value As Object
        tx_can_status = canlibCLSNET.Canlib.canGetChannelData(hardware_channel, canlibCLSNET.Canlib.canCHANNELDATA_CARD_UPC_NO, Value)

        If tx_can_status = canlibCLSNET.Canlib.canStatus.canOK Then
            Return Value
        End If

        Return Nothing
    End Function

    Public Function Get_Customer_Data() As Byte()
        Dim cust_data(7) As Byte
        ' Reads eight bytes of device customer data through rx_hnd0, returning the buffer only on
        ' canOK and Nothing otherwise.
        tx_can_status = canlibCLSNET.Canlib.kvReadDeviceCustomerData(rx_hnd0, 100, 0, cust_data, cust_data.Length)

        If tx_can_status = canlibCLSNET.Canlib.canStatus.canOK Then
            Return cust_data
        End If

        Return Nothing
    End Function

End Module
