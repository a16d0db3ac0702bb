' Schedules periodic CAN transmissions. A background thread polls a list of per-identifier buffers
' and sends each enabled buffer's data through Transmit_With_Interval once its interval in
' milliseconds has passed on the performance counter. Callers register buffers with Add_Message,
' switch them on with Enable_CAN_Message and feed payloads with Update_TX_Buffer. They then run
' the loop with Start_TX_Routine and end it with Stop_TX_Routine. The loop locks the instance for
' a whole pass, Add_Message and Remove_Message take the same lock to swap in a new array, and
' events are raised on the loop thread while that lock is held.
Option Strict Off
Option Explicit On

Imports System.Threading

Public Class CAN_TX
#Region "   Declaration of Events "
    ''' <summary>
    ''' Raised for an enabled buffer whose interval has not yet elapsed, so it fires on each polling
    ''' pass between sends.
    ''' </summary>
    Public Event Alive_Counter_Check(ByVal id As Integer)
    ''' <summary>
    ''' Raised after each send of a buffer whose Buffer_Type is True.
    ''' </summary>
    Public Event Alive_Counter_Reset(ByVal id As Integer)
    ''' <summary>
    ''' Raised for Buffer_Type False buffers when the repeat countdown has gone below zero;
    ''' TX_Routine shows the count.
    ''' </summary>
    Public Event Repeat_Completed(ByVal id As Integer)
    ''' <summary>
    ''' Raised just before each send on either path, carrying the CAN id.
    ''' </summary>
    Public Event CS_Counter_Check(ByVal id As Integer)
#End Region
#Region "   Declaration of Variables "
    ''' <summary>
    ''' Performance-counter ticks per second, filled once in the constructor and used as the divisor
    ''' that turns tick differences into milliseconds.
    ''' </summary>
    Dim lFrequency As Long
    ''' <summary>
    ''' Counter reading taken at send time and stored as the buffer's new reference point.
    ''' </summary>
    Dim lcurrent As Long
    ''' <summary>
    ''' Ticks in one millisecond; a frequency of 10,000,000 gives 10,000.
    ''' </summary>
    Dim linterval As Long
    ''' <summary>
    ''' Counter reading taken for each elapsed-time check.
    ''' </summary>
    Dim lend As Long
    Public TX_Routine_Thread As Threading.Thread
    ''' <summary>
    ''' Loop condition for TX_Routine; it is set by Start_TX_Routine, cleared by Stop_TX_Routine and
    ''' read without the lock.
    ''' </summary>
    Private TX_Routine_Status As Boolean = False
    Private motorola_forward_lsb() As Integer = {56, 57, 58, 59, 60, 61, 62, 63, _
                48, 49, 50, 51, 52, 53, 54, 55, _
                40, 41, 42, 43, 44, 45, 46, 47, _
                32, 33, 34, 35, 36, 37, 38, 39, _
                24, 25, 26, 27, 28, 29, 30, 31, _
                16, 17, 18, 19, 20, 21, 22, 23, _
                8, 9, 10, 11, 12, 13, 14, 15, _
                0, 1, 2, 3, 4, 5, 6, 7}
#End Region
#Region "   Declaration of Structures "
    ''' <summary>
    ''' Per-identifier transmit state. Because it is a structure, it must be changed through the
    ''' array element, as in Message_List(k).Property = value; changing a copy in a local variable
    ''' would lose the change.
    ''' </summary>
    Structure Buffer_CAN
        Private id As Integer
        Private dlc As Integer
        Private interval As Integer
        ''' <summary>
        ''' Counter reading of the last send. After Initialize it is -1, so the first elapsed-time
        ''' check yields a large value and a new buffer sends on the first pass after it is enabled.
        ''' </summary>
        Private counter As Long
        ''' <summary>
        ''' Payload waiting to be sent; Nothing after Add_Message, and for type True buffers also
        ''' after each send.
        ''' </summary>
        Private current_data() As Byte
        ''' <summary>
        ''' Last payload moved out of current, used when current is Nothing.
        ''' </summary>
        Private previous_data() As Byte
        Private enable As Boolean
        ''' <summary>
        ''' True selects the alive-counter path in TX_Routine, and False selects the checksum and
        ''' repeat path.
        ''' </summary>
        Private type As Boolean
        Private repeat As Integer
        ''' <summary>
        ''' Countdown reloaded from repeat each time Repeat_Completed is raised.
        ''' </summary>
        Private repeat_counter As Integer
        Private extension As Integer

        ''' <summary>
        ''' A DLC of -1 makes TX_Routine skip the buffer. Both data arrays become eight zero bytes,
        ''' so a type True buffer sends zeros until Update_TX_Buffer supplies data.
        ''' </summary>
        Public Sub Initialize()
            Me.id = -1
            Me.dlc = -1
            Me.interval = -1
            Me.counter = -1

            ReDim Me.current_data(7), Me.previous_data(7)
            System.Array.Clear(Me.current_data, 0, Me.current_data.Length)
            System.Array.Clear(Me.previous_data, 0, Me.previous_data.Length)

            Me.enable = False
            Me.type = False
        End Sub
        Property Buffer_Extension() As Integer
            Get
                Return Me.extension
            End Get
            Set(ByVal Value As Integer)
                Me.extension = Value
            End Set
        End Property
        Property Buffer_Repeat_Counter() As Integer
            Get
                Return Me.repeat_counter
            End Get
            Set(ByVal Value As Integer)
                Me.repeat_counter = Value
            End Set
        End Property
        Property Buffer_Repeat() As Integer
            Get
                Return Me.repeat
            End Get
            Set(ByVal Value As Integer)
                Me.repeat = Value
            End Set
        End Property
        Property Buffer_CANID() As Integer
            Get
                Return Me.id
            End Get
            Set(ByVal Value As Integer)
                Me.id = Value
            End Set
        End Property
        Property Buffer_DLC() As Integer
            Get
                Return Me.dlc
            End Get
            Set(ByVal Value As Integer)
                Me.dlc = Value
            End Set
        End Property
        Property Buffer_Interval() As Integer
            Get
                Return Me.interval
            End Get
            Set(ByVal Value As Integer)
                Me.interval = Value
            End Set
        End Property
        Property Buffer_Counter() As Long
            Get
                Return Me.counter
            End Get
            Set(ByVal Value As Long)
                Me.counter = Value
            End Set
        End Property
        Property Buffer_Current_Data() As Byte()
            Get
                Return Me.current_data
            End Get
            Set(ByVal Value As Byte())
                Me.current_data = Value
            End Set
        End Property
        Property Buffer_Previous_Data() As Byte()
            Get
                Return Me.previous_data
            End Get
            Set(ByVal Value As Byte())
                Me.previous_data = Value
            End Set
        End Property
        Property Buffer_Enable() As Boolean
            Get
                Return Me.enable
            End Get
            Set(ByVal Value As Boolean)
                Me.enable = Value
            End Set
        End Property
        Property Buffer_Type() As Boolean
            Get
                Return Me.type
            End Get
            Set(ByVal Value As Boolean)
                Me.type = Value
            End Set
        End Property
    End Structure
#End Region
#Region "   Declaration of Variables "
    ''' <summary>
    ''' Starts with one element, which the constructor sets up as a placeholder with id -1 and DLC
    ''' -1. Add_Message appends after it, so real buffers begin at index 1.
    ''' </summary>
    Public Message_List(0) As Buffer_CAN
    Private CAN_Message_List As ArrayList
#End Region
    ''' <summary>
    ''' The thread built here is left unstarted, and Start_TX_Routine finds it not alive and
    ''' replaces it with a background thread. QueryPerformanceFrequency must run before any elapsed
    ''' time is computed.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'setup new can message list
        Me.Message_List(0).Initialize()

        'setup the frequency of the CPU
        QueryPerformanceFrequency(Me.lFrequency)

        'set the timer to 1 millisecond
        Me.linterval = (1S * (Me.lFrequency / 1000.0))

        'setup the can message thread
        Me.TX_Routine_Thread = New Thread(AddressOf Me.TX_Routine)
    End Sub
#Region "   TX Threads and Routines "
    ''' <summary>
    ''' Polls continuously without waiting; each pass checks every buffer that has a DLC above zero
    ''' and is enabled.
    ''' </summary>
    Public Sub TX_Routine()


        While Me.TX_Routine_Status ' Loops until thread is destroyed 

            ' Add_Message and Remove_Message wait for the pass to end before replacing the list.
            SyncLock Me
                For k As Integer = 0 To Me.Message_List.Length - 1 'Loops through each can message in this class

                    If Me.Message_List(k).Buffer_DLC > 0 Then ' Read values in arraylist (CAN Message List)
                        If Me.Message_List(k).Buffer_Enable Then 'CHECK IF CAN MESSAGE IS ENABLED
                            QueryPerformanceCounter(Me.lend) 'Long (stops Timer) at this point
                            ' With a frequency of 10,000,000 and 1,000,000 ticks since the last
                            ' send, this gives 1,000,000 * 1000 / 10,000,000 = 100 ms, so a buffer
                            ' with interval 100 is sent on this pass.
                            Dim milliseconds As Long = ((Me.lend - Me.Message_List(k).Buffer_Counter) * 1000S) / Me.lFrequency 'used to get elapsed time of each messages

                            'CHECK IF TIME ELAPSED FOR THIS TIME IS SUITABLE TO TRANSMIT (INTERVAL BETWEEN MESSAGES)
                            If milliseconds >= Me.Message_List(k).Buffer_Interval Then

                                QueryPerformanceCounter(Me.lcurrent)
                                ' The reference point is reset before sending, so the next
                                ' interval is measured from the start of this send.
                                Me.Message_List(k).Buffer_Counter = Me.lcurrent 'RESETS TIMER!!! (Counter)
                                If Me.Message_List(k).Buffer_Type Then 'CHECKS FOR ALIVE COUNTER BOOLEAN
                                    '<----- FOR ALIVE COUNTER ---- >
                                    'CHECK FOR LATEST UPDATE OF MESSAGE, IF CURRENT_DATA is EMPTY, IT WILL SEND PREVIOUS_DATA ELSE
                                    RaiseEvent CS_Counter_Check(Me.Message_List(k).Buffer_CANID)
                                    ' Current is Nothing from the last send until Update_TX_Buffer
                                    ' stores new data, so the previous payload is repeated
                                    ' meanwhile.
                                    If Me.Message_List(k).Buffer_Current_Data Is Nothing Then
                                        Transmit_With_Interval(Me.Message_List(k).Buffer_CANID, Me.Message_List(k).Buffer_DLC, _
                                        Me.Message_List(k).Buffer_Previous_Data, 0, 1, Me.Message_List(k).Buffer_Extension)
                                    Else
                                        ' After sending, the payload becomes previous and current
                                        ' is cleared, so the same bytes are resent from previous
                                        ' each interval until new data arrives.
                                        Transmit_With_Interval(Me.Message_List(k).Buffer_CANID, Me.Message_List(k).Buffer_DLC, _
                                        Me.Message_List(k).Buffer_Current_Data, 0, 1, Me.Message_List(k).Buffer_Extension)
                                        'COPY CURRENT DATA TO PREVIOUS DATA
                                        Me.Message_List(k).Buffer_Previous_Data = Me.Message_List(k).Buffer_Current_Data
                                        'CLEAR CURRENT DATA
                                        Me.Message_List(k).Buffer_Current_Data = Nothing
                                    End If
                                    'RESETS ALIVE COUNTER EVERY MSG INTERVAL
                                    RaiseEvent Alive_Counter_Reset(Me.Message_List(k).Buffer_CANID)

                                ElseIf Not Me.Message_List(k).Buffer_Current_Data Is Nothing Then
                                    '<------------ FOR CHECKSUM ------------>
                                    RaiseEvent CS_Counter_Check(Me.Message_List(k).Buffer_CANID)
                                    ' Sent only once current data exists, and current is not
                                    ' cleared, so the same payload goes out every interval until
                                    ' it is replaced. A buffer with no data yet is skipped
                                    ' silently.
                                    Transmit_With_Interval(Me.Message_List(k).Buffer_CANID, Me.Message_List(k).Buffer_DLC, _
                                            Me.Message_List(k).Buffer_Current_Data, 0, 1, Me.Message_List(k).Buffer_Extension)
                                    ' With repeat 2, the first three sends take the counter 2→1,
                                    ' 1→0 and 0→-1. The fourth send finds -1, raises
                                    ' Repeat_Completed and reloads 2, so the event fires every
                                    ' repeat+2 sends.
                                    If Not Me.Message_List(k).Buffer_Repeat_Counter < 0 Then
                                        Me.Message_List(k).Buffer_Repeat_Counter -= 1
                                    Else
                                        RaiseEvent Repeat_Completed(Me.Message_List(k).Buffer_CANID)
                                        Me.Message_List(k).Buffer_Repeat_Counter = Me.Message_List(k).Buffer_Repeat
                                    End If
                                End If
                            Else
                                RaiseEvent Alive_Counter_Check(Me.Message_List(k).Buffer_CANID)
                            End If

                        End If
                    End If
                Next
            End SyncLock


        End While


    End Sub

    ''' <summary>
    ''' Runs without the lock and changes only the first buffer with this id; an unknown id is
    ''' ignored. The array reference is stored, not copied, so later changes the caller makes to
    ''' that array reach the next send.
    ''' </summary>
    Public Sub Update_TX_Buffer(ByVal id As Integer, ByVal data() As Byte)
        For k As Integer = 0 To Me.Message_List.Length - 1
            If Me.Message_List(k).Buffer_CANID.Equals(id) Then
                ' Unsent current data is kept as previous before being overwritten, so an
                ' alive-type buffer falls back to the latest payload.
                If Not Me.Message_List(k).Buffer_Current_Data Is Nothing Then
                    Me.Message_List(k).Buffer_Previous_Data = Me.Message_List(k).Buffer_Current_Data
                End If
                Me.Message_List(k).Buffer_Current_Data = data
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Buffers start disabled, so this must be called with True before the loop sends them. Only
    ''' the first buffer with the id is changed, and no lock is taken.
    ''' </summary>
    Public Sub Enable_CAN_Message(ByVal id As Integer, ByVal enable As Boolean)
        For k As Integer = 0 To Me.Message_List.Length - 1
            If Me.Message_List(k).Buffer_CANID.Equals(id) Then
                Me.Message_List(k).Buffer_Enable = enable
                Exit For
            End If
        Next
    End Sub
#End Region
#Region "   Declaration of Subroutines Functionalities "
    ''' <summary>
    ''' Status is set before branching so the loop keeps running. A suspended thread is resumed
    ''' and a running one is left as it is. Otherwise a new background thread is built, since a
    ''' finished or aborted thread cannot be started again.
    ''' </summary>
    Public Sub Start_TX_Routine()
        Me.TX_Routine_Status = True
        If Me.TX_Routine_Thread Is Nothing Then
            Me.TX_Routine_Thread = New Thread(AddressOf Me.TX_Routine)
            Me.TX_Routine_Thread.IsBackground = True
            Me.TX_Routine_Status = True
            Me.TX_Routine_Thread.Start()
        Else

            If (Me.TX_Routine_Thread.ThreadState And ThreadState.Suspended) <> 0 Then 'THREAD IS SUSPENDED
                Me.TX_Routine_Thread.Resume() 'STARTS THE SUSPENDED THREAD
            ElseIf Not Me.TX_Routine_Thread.IsAlive Or (Me.TX_Routine_Thread.ThreadState And ThreadState.AbortRequested) <> 0 Then
                Me.TX_Routine_Thread = New Thread(AddressOf Me.TX_Routine)
                Me.TX_Routine_Thread.IsBackground = True
                Me.TX_Routine_Status = True
                Me.TX_Routine_Thread.Start()
            End If

        End If
    End Sub
    ''' <summary>
    ''' Abort raises ThreadAbortException in the thread, and clearing the status also ends the loop.
    ''' A later Start_TX_Routine builds a new thread, even while this one is still ending.
    ''' </summary>
    Public Sub Stop_TX_Routine()

        If Not Me.TX_Routine_Thread Is Nothing Then
            Me.TX_Routine_Thread.Abort()
        End If

        Me.TX_Routine_Status = False
    End Sub
    ''' <summary>
    ''' Duplicate ids are not checked; later calls by id reach only the first buffer with that id.
    ''' The new buffer has no data and is disabled until Update_TX_Buffer and Enable_CAN_Message are
    ''' called.
    ''' </summary>
    Public Sub Add_Message(ByVal id As Integer, ByVal dlc As Integer, ByVal interval As Integer, ByVal repeat As Integer, ByVal extension As Integer, ByVal type As Boolean)
        Dim new_buffer As Buffer_CAN
        new_buffer.Initialize()
        new_buffer.Buffer_CANID = id
        new_buffer.Buffer_DLC = dlc
        new_buffer.Buffer_Interval = interval
        new_buffer.Buffer_Repeat = repeat
        new_buffer.Buffer_Repeat_Counter = repeat
        new_buffer.Buffer_Extension = extension
        new_buffer.Buffer_Type = type
        new_buffer.Buffer_Current_Data = Nothing
        SyncLock Me
            ' Passing the old length as the new upper bound grows the array by one, and the new
            ' buffer goes in the last slot. The lock makes this wait for the current polling pass
            ' to end.
            ReDim Preserve Me.Message_List(Me.Message_List.Length)
            Me.Message_List(Me.Message_List.Length - 1) = new_buffer
        End SyncLock

    End Sub
    ''' <summary>
    ''' If no buffer has the id, the array is rebuilt unchanged.
    ''' </summary>
    Public Sub Remove_Message(ByVal id As Integer)
        SyncLock Me
            Dim arr As ArrayList = New ArrayList(Me.Message_List)
            For k As Integer = 0 To arr.Count - 1
                ' Item returns Object, so the property is read late-bound on a boxed copy, which
                ' depends on Option Strict Off.
                If arr.Item(k).Buffer_CANID.Equals(id) Then
                    arr.RemoveAt(k)
                    Exit For
                End If
            Next
            ' ToArray with the structure type unboxes the elements back into a typed array.
            Me.Message_List = CType(arr.ToArray(GetType(Buffer_CAN)), Buffer_CAN())
        End SyncLock
    End Sub
#End Region
End Class
