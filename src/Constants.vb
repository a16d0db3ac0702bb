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

    ' States of a data log replay, held in DATA_LOG_STATUS
    Public Enum CAN_TX_OBJ
        disable = LogData_Running   'REPLAY IS RUNNING
        enable = LogData_Pause      'REPLAY IS PAUSED
        complete = LogData_Stop     'REPLAY IS STOPPED OR FINISHED
    End Enum

    ' Message flags passed on to canWrite
    Public Enum CAN_FORMAT
        standard_id = 2             '11 BITS IDENTIFIER
        extended_id = 4             '29 BITS IDENTIFIER
    End Enum
End Module
