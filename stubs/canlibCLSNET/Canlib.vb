' Stand-in for canlibCLSNET, the CAN interface library of the interface's maker, which drives a
' device this machine lacks. It holds only the members CAN3 Simulator calls. It shows one Leaf
' device (EAN and serial number from CANLIB_EAN and CANLIB_SERIAL, by default a Leaf Light HS with
' serial 12345) and after it the two virtual channels. Frames written on an open channel are
' appended, one line each, to the file CANLIB_BUS_LOG names. It receives nothing and its device
' holds no access key.
Imports System.IO

Public Class Canlib

    Public Enum canStatus As Integer
        canOK = 0
        canERR_PARAM = -1
        canERR_NOMSG = -2
        canERR_NOTFOUND = -3
        canERR_INVHANDLE = -10
    End Enum

    Public Const canBITRATE_1M As Integer = -1
    Public Const canBITRATE_500K As Integer = -2
    Public Const canBITRATE_250K As Integer = -3
    Public Const canBITRATE_125K As Integer = -4
    Public Const canBITRATE_100K As Integer = -5
    Public Const canBITRATE_62K As Integer = -6
    Public Const canBITRATE_50K As Integer = -7
    Public Const canBITRATE_83K As Integer = -8

    Public Const canMSG_RTR As Integer = 1
    Public Const canMSG_STD As Integer = 2
    Public Const canMSG_EXT As Integer = 4
    Public Const canMSG_WAKEUP As Integer = 8

    Private Const canCHANNELDATA_CARD_TYPE As Integer = 4
    Private Const canCHANNELDATA_CARD_NUMBER As Integer = 5
    Public Const canCHANNELDATA_CARD_SERIAL_NO As Integer = 7
    Public Const canCHANNELDATA_CARD_UPC_NO As Integer = 11

    ' Channel 0 is the device, channels 1 and 2 the virtual ones.
    Private Const NoOfChannels As Integer = 3
    Private Shared ChannelOpen(NoOfChannels - 1) As Boolean
    Private Shared ChannelOnBus(NoOfChannels - 1) As Boolean
    Private Shared BusOnClock(NoOfChannels - 1) As Stopwatch
    Private Shared BusLogLock As New Object

    ''' <summary>
    ''' Does nothing here, while the real library initializes its driver and must be called before
    ''' any other canlib call.
    ''' </summary>
    Public Shared Sub canInitializeLibrary()
    End Sub

    Public Shared Sub canUnloadLibrary()
    End Sub

    Public Shared Function canGetNumberOfChannels(ByRef channelCount As Integer) As canStatus
        channelCount = NoOfChannels
        Return canStatus.canOK
    End Function

    Public Shared Function canGetChannelData(ByVal channel As Integer, ByVal item As Integer, ByRef buffer As Object) As canStatus
        If channel < 0 Or channel >= NoOfChannels Then Return canStatus.canERR_PARAM
        Dim isDevice As Boolean = (channel = 0)
        Select Case item
            Case canCHANNELDATA_CARD_TYPE
                ' 48 is a Leaf, 1 a virtual channel
                buffer = If(isDevice, 48, 1)
            Case canCHANNELDATA_CARD_NUMBER
                buffer = 0
            Case canCHANNELDATA_CARD_SERIAL_NO
                buffer = If(isDevice, CLng(Setting("CANLIB_SERIAL", "12345")), 0L)
            Case canCHANNELDATA_CARD_UPC_NO
                ' The EAN digits read as hexadecimal, so that Hex() of the value gives them back.
                buffer = If(isDevice, Convert.ToInt64(Setting("CANLIB_EAN", "7330130002418"), 16), 0L)
            Case Else
                Return canStatus.canERR_PARAM
        End Select
        Return canStatus.canOK
    End Function

    ''' <summary>
    ''' The flags are ignored, so a virtual channel opens even without canOPEN_ACCEPT_VIRTUAL. The
    ''' real library refuses to open a virtual channel unless that flag is given.
    ''' </summary>
    Public Shared Function canOpenChannel(ByVal channel As Integer, ByVal flags As Integer) As Integer
        If channel < 0 Or channel >= NoOfChannels Then Return canStatus.canERR_NOTFOUND
        ChannelOpen(channel) = True
        Return channel
    End Function

    ''' <summary>
    ''' Only the freq range is checked here. Nothing is configured on any bus, and the timing
    ''' arguments are never read.
    ''' </summary>
    Public Shared Function canSetBusParams(ByVal handle As Integer, ByVal freq As Integer, ByVal tseg1 As Integer, ByVal tseg2 As Integer, ByVal sjw As Integer, ByVal noSamp As Integer, ByVal syncmode As Integer) As canStatus
        If Not IsOpen(handle) Then Return canStatus.canERR_INVHANDLE
        If freq = 0 Or freq < canBITRATE_83K Then Return canStatus.canERR_PARAM
        Return canStatus.canOK
    End Function

    Public Shared Function canBusOn(ByVal handle As Integer) As canStatus
        If Not IsOpen(handle) Then Return canStatus.canERR_INVHANDLE
        ChannelOnBus(handle) = True
        BusOnClock(handle) = Stopwatch.StartNew()
        Return canStatus.canOK
    End Function

    Public Shared Function canBusOff(ByVal handle As Integer) As canStatus
        If Not IsOpen(handle) Then Return canStatus.canERR_INVHANDLE
        ChannelOnBus(handle) = False
        Return canStatus.canOK
    End Function

    Public Shared Function canClose(ByVal handle As Integer) As canStatus
        If Not IsOpen(handle) Then Return canStatus.canERR_INVHANDLE
        ChannelOnBus(handle) = False
        ChannelOpen(handle) = False
        Return canStatus.canOK
    End Function

    Public Shared Function canResetBus(ByVal handle As Integer) As canStatus
        If Not IsOpen(handle) Then Return canStatus.canERR_INVHANDLE
        Return canStatus.canOK
    End Function

    Public Shared Function canSetAcceptanceFilter(ByVal handle As Integer, ByVal code As Integer, ByVal mask As Integer, ByVal is_extended As Integer) As canStatus
        If Not IsOpen(handle) Then Return canStatus.canERR_INVHANDLE
        Return canStatus.canOK
    End Function

    Public Shared Function canSetNotify(ByVal handle As Integer, ByVal win_handle As IntPtr, ByVal flags As Integer) As canStatus
        If Not IsOpen(handle) Then Return canStatus.canERR_INVHANDLE
        Return canStatus.canOK
    End Function

    Public Shared Function canWrite(ByVal handle As Integer, ByVal id As Integer, ByVal msg() As Byte, ByVal dlc As Integer, ByVal flag As Integer) As canStatus
        If Not IsOpen(handle) Then Return canStatus.canERR_INVHANDLE
        If msg Is Nothing Or dlc < 0 Or dlc > 8 Then Return canStatus.canERR_PARAM
        Dim busLog As String = Environment.GetEnvironmentVariable("CANLIB_BUS_LOG")
        If String.IsNullOrEmpty(busLog) Then Return canStatus.canOK

        Dim clock As Stopwatch = BusOnClock(handle)
        Dim line As String = If(clock Is Nothing, 0L, clock.ElapsedMilliseconds).ToString() & " " & Hex(id) & " " & dlc.ToString() & " " & flag.ToString()
        For i As Integer = 0 To Math.Min(dlc, msg.Length) - 1
            line &= " " & msg(i).ToString("X2")
        Next
        SyncLock BusLogLock
            File.AppendAllText(busLog, line & Environment.NewLine)
        End SyncLock
        Return canStatus.canOK
    End Function

    ''' <summary>
    ''' The handle is not checked, so a closed or invalid handle gets canERR_NOMSG here. The real
    ''' library reports canERR_INVHANDLE in that case.
    ''' </summary>
    Public Shared Function canRead(ByVal handle As Integer, ByRef id As Integer, ByVal msg() As Byte, ByRef dlc As Integer, ByRef flag As Integer, ByRef time As Integer) As canStatus
        Return canStatus.canERR_NOMSG
    End Function

    Public Shared Function canReadSpecific(ByVal handle As Integer, ByVal id As Integer, ByVal msg() As Byte, ByRef dlc As Integer, ByRef flag As Integer, ByRef time As Integer) As canStatus
        Return canStatus.canERR_NOMSG
    End Function

    Public Shared Function canFlushReceiveQueue(ByVal handle As Integer) As canStatus
        Return canStatus.canOK
    End Function

    Public Shared Function canFlushTransmitQueue(ByVal handle As Integer) As canStatus
        Return canStatus.canOK
    End Function

    ' The stand-in device holds no access key.
    Public Shared Function kvReadDeviceCustomerData(ByVal handle As Integer, ByVal userNumber As Integer, ByVal itemNumber As Integer, ByVal data() As Byte, ByVal bufsiz As Integer) As canStatus
        Return canStatus.canERR_NOTFOUND
    End Function

    Private Shared Function IsOpen(ByVal handle As Integer) As Boolean
        Return handle >= 0 And handle < NoOfChannels AndAlso ChannelOpen(handle)
    End Function

    Private Shared Function Setting(ByVal name As String, ByVal defaultValue As String) As String
        Dim value As String = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(value), defaultValue, value)
    End Function

End Class
