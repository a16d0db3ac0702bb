Module Constants
    ''' <summary>
    ''' Starts at LogData_Stop, so logging is off until set to one of the states below.
    ''' </summary>
    Public DATA_LOG_STATUS As Integer = LogData_Stop

    Public Const LogData_Running As Integer = 0 'LOGDATA IS RUNNING
    Public Const LogData_Pause As Integer = 1   'LOGDATA IS PAUSED
    Public Const LogData_Stop As Integer = 2    'LOGDATA IS STOPPED

    Public Const INI_File As Integer = 0        'LOADING IS DONE THROUGH INI FILE
    Public Const LOG_File As Integer = 1        'LOADING IS DONE THROUGH BOOT LOG

    ' Message flags passed on to canWrite
    Public Enum CAN_FORMAT
        standard_id = canlibCLSNET.Canlib.canMSG_STD   '11 BITS IDENTIFIER
        extended_id = canlibCLSNET.Canlib.canMSG_EXT   '29 BITS IDENTIFIER
    End Enum
End Module
