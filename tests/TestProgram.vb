Imports App = CAN3_Simulator

''' <summary>
''' Runs the program's own start on the test's thread: My.Application with the default instance of
''' the main form. The Device Config dialog it opens is closed; then check runs from the message
''' loop with the main form, which is closed afterwards unless check closed it; what check throws
''' is thrown again once the program has ended.
''' </summary>
Friend Module TestProgram

    Friend Function StartProgram(ByVal check As Action(Of App.CAN3_Simulator), Optional ByVal dialogs As DialogCloser = Nothing) As DialogCloser
        If dialogs Is Nothing Then dialogs = New DialogCloser
        Dim main As App.CAN3_Simulator = App.My.MyProject.Forms.CAN3_Simulator
        Dim started As Boolean = False
        Dim failure As Exception = Nothing
        Using dialogs
            AddHandler dialogs.Idle, Sub()
                                         If Not started And main.Visible And dialogs.Captions.Contains("Device Configuration") Then
                                             started = True
                                             main.BeginInvoke(New Action(Sub()
                                                                             Try
                                                                                 check(main)
                                                                             Catch ex As Exception
                                                                                 failure = ex
                                                                             End Try
                                                                             If Not main.IsDisposed Then main.Close()
                                                                         End Sub))
                                         End If
                                     End Sub
            App.My.MyProject.Application.Run(New String() {})
        End Using
        If failure IsNot Nothing Then Throw New Exception("check failed", failure)
        Return dialogs
    End Function

    ''' <summary>
    ''' Keeps the message loop going until condition holds or the time is over.
    ''' </summary>
    Friend Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal milliseconds As Integer = 10000) As Boolean
        Dim clock As Stopwatch = Stopwatch.StartNew()
        While Not condition() And clock.ElapsedMilliseconds < milliseconds
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        End While
        Return condition()
    End Function

    Friend Sub Pump(ByVal milliseconds As Integer)
        WaitFor(Function() False, milliseconds)
    End Sub

    ''' <summary>
    ''' Writes a parameter file in the program's format: one byte per character, each line ended by
    ''' a NUL, the bytes XOR-ed with 123 at even and 255 at odd positions.
    ''' </summary>
    Friend Function WriteParameterFile(ByVal ParamArray lines() As String) As String
        Dim bytes As New List(Of Byte)
        For Each ch As Char In String.Join(ChrW(0), lines) & ChrW(0)
            bytes.Add(CByte(AscW(ch) Xor If(bytes.Count Mod 2 = 0, 123, 255)))
        Next
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".ini")
        IO.File.WriteAllBytes(path, bytes.ToArray())
        Return path
    End Function

    Friend Const Header As String = "WT CAN MESSAGE DATA INITIALISATION FILE, 11060901, Test Bench, "

    ''' <summary>
    ''' A periodic message with one signal of each kind and an event message with a repeat of 2.
    ''' </summary>
    Friend Function BenchParameterFile() As String
        Return WriteParameterFile(Header & "IN_FLSB",
                                  "@PERIODIC,256,EngineData,8,S,20,0",
                                  "256,Speed,0,16,1000,F,(D)*0.25,km/h",
                                  "256,Mode,16,3,2,V,0=Off,1=Idle,2=Run,[7=Invalid]",
                                  "256,Flags,24,4,5,B,B0:Door,B1:Light,B2:Belt,B3:Lock",
                                  "256,Alive,32,4,1,AC",
                                  "256,Count,40,4,4,RC,(D),cnt,50,15=Stop",
                                  "256,Check,56,8,0,CS,B0^B1^B2",
                                  "@EVENT,512,Request,2,S,20,2",
                                  "512,Cmd,0,8,1,G,General command",
                                  "512,Spare,8,8,0,S")
    End Function

    ''' <summary>
    ''' Loads a parameter file through File > Load Parameter File, choosing it in the file dialog.
    ''' </summary>
    Friend Sub LoadParameterFile(ByVal main As App.CAN3_Simulator, ByVal dialogs As DialogCloser, ByVal path As String)
        dialogs.Answer("Open", ChooseFile(path))
        main.LoadDataFileToolStripMenuItem.PerformClick()
    End Sub

    Friend Function Message(ByVal dataModule As App.Data_Module, ByVal index As Integer) As App.Data_Module.CAN_MESSAGE
        Return DirectCast(dataModule.CAN_Database(index), App.Data_Module.CAN_MESSAGE)
    End Function

    Friend Function Signal(ByVal dataModule As App.Data_Module, ByVal messageIndex As Integer, ByVal index As Integer) As App.Data_Module.CAN_SIGNAL
        Return DirectCast(Message(dataModule, messageIndex).CAN_SIGNALS(index), App.Data_Module.CAN_SIGNAL)
    End Function

    ''' <summary>
    ''' The texts of a signal table, one "a|b|c" per row.
    ''' </summary>
    Friend Function Rows(ByVal table As ListView) As String()
        Return table.Items.Cast(Of ListViewItem).Select(Function(r) String.Join("|", r.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))).ToArray()
    End Function

    Friend Function Descendants(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(Descendants(c)))
    End Function

    ''' <summary>
    ''' Answers a file dialog: types the path into its file name box and presses Open or Save.
    ''' </summary>
    Friend Function ChooseFile(ByVal path As String) As Action(Of Form)
        Return Sub(dialog)
                   Dim controls As Control() = Descendants(dialog).ToArray()
                   controls.OfType(Of ComboBox).First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                   controls.OfType(Of Button).First(Function(b) b.Text = "Open" Or b.Text = "Save").PerformClick()
               End Sub
    End Function

    ''' <summary>
    ''' Answers a message box by pressing the button with this text.
    ''' </summary>
    Friend Function Press(ByVal buttonText As String) As Action(Of Form)
        Return Sub(box) Descendants(box).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = buttonText).PerformClick()
    End Function

    ''' <summary>
    ''' The frames the canlibCLSNET stand-in wrote to its bus log while action ran, each as
    ''' {milliseconds, id, dlc, flags, data bytes...}.
    ''' </summary>
    Friend Function BusFrames(ByVal action As Action) As List(Of String())
        Dim busLog As String = IO.Path.GetTempFileName()
        Environment.SetEnvironmentVariable("CANLIB_BUS_LOG", busLog)
        Try
            action()
        Finally
            Environment.SetEnvironmentVariable("CANLIB_BUS_LOG", Nothing)
        End Try
        Dim frames As List(Of String()) = IO.File.ReadAllLines(busLog).Select(Function(l) l.Split(" "c)).ToList()
        IO.File.Delete(busLog)
        Return frames
    End Function

End Module

''' <summary>
''' While it lives, each modal form that opens on this thread gets the next answer queued for its
''' caption, or is closed when there is none; the captions are kept in order.
''' </summary>
Friend Class DialogCloser
    Implements IDisposable

    ''' <summary>Raised on a tick that found no modal form open.</summary>
    Public Event Idle()
    Public ReadOnly Captions As New List(Of String)
    Private ReadOnly Answers As New Dictionary(Of String, Queue(Of Action(Of Form)))
    Private ReadOnly Seen As New HashSet(Of Form)
    Private WithEvents Ticker As New Timer With {.Interval = 50}

    Public Sub New()
        Ticker.Start()
    End Sub

    Public Sub Answer(ByVal caption As String, ByVal action As Action(Of Form))
        If Not Answers.ContainsKey(caption) Then Answers(caption) = New Queue(Of Action(Of Form))
        Answers(caption).Enqueue(action)
    End Sub

    Private Sub Ticker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Ticker.Tick
        Dim anyOpen As Boolean = False
        ' The newest first: an older one may still be opening beneath it
        For Each f As Form In Application.OpenForms.Cast(Of Form).Reverse().ToArray()
            If f.Modal AndAlso f.Visible Then
                anyOpen = True
                If Seen.Add(f) Then
                    Captions.Add(f.Text)
                    Dim action As Action(Of Form) = Sub(d) d.Close()
                    If Answers.ContainsKey(f.Text) AndAlso Answers(f.Text).Count > 0 Then action = Answers(f.Text).Dequeue()
                    f.BeginInvoke(action, f)
                    Return
                End If
            End If
        Next
        If Not anyOpen Then RaiseEvent Idle()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Dispose()
    End Sub

End Class
