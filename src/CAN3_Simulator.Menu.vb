' Handles the form's menu commands and two file helpers. Data replay pauses the refresh timer and
' the transmit routine while the modal replay dialog is open. Afterwards it restarts transmission,
' re-enables every entry collected in Rolling_Counter and empties that list. The folder helper
' sets CAN3WorkFolder, and the settings writer stores three device indices as text lines in
' CAN3DatFileName.
Imports System.Runtime.InteropServices
Imports System.Math
Imports System.IO

Partial Public Class CAN3_Simulator

#Region "Internal variable definition"

    '**********************************************************************************************************
    '**********************************************************************************************************
    '
    '    Internal Variables
    '
    '**********************************************************************************************************
    '**********************************************************************************************************

    ' structure for CAN3 data message format
    Structure CAN3Format

        ''' <summary>
        ''' Layout codes 0 to 5, each name pairing an ordering with lsb or msb.
        ''' </summary>
        Const IntelForwardlsb As Integer = 0
        Const IntelForwardmsb As Integer = 1
        Const MotorolaForwardlsb As Integer = 2
        Const MotorolaForwardmsb As Integer = 3
        Const MotorolaBackwardlsb As Integer = 4
        Const MotorolaBackwardmsb As Integer = 5

        ''' <summary>
        ''' Notation codes start at 200, so they are kept apart from the layout codes 0 to 5.
        ''' </summary>
        Const NotationIntel As Integer = 200
        Const NotationMotorola As Integer = 201
        Const NotationUndefined As Integer = 255

        Dim FormatType As String

    End Structure     ' CAN3Format


#End Region

    Private Delegate Sub ListBoxInvoke(ByVal id As Integer, ByVal index As Integer)


#Region "Menu"
    Private Sub MenuItem4_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem4.Click
        License_Agreement_Dialog.ShowDialog()
    End Sub


    Private Sub MenuItem5_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem5.Click

        About.ShowDialog()

    End Sub


    Private Sub MI_Data_Replay_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MI_Data_Replay.Click

        Dim cnt As Integer

        ' first stop actual communication


        If deviceOnOff = True Then
            ' Pausing happens only when deviceOnOff is set; otherwise the dialog opens with
            ' nothing stopped.
            Me.Update_Data_Timer.Enabled = False
            tx_module.Stop_TX_Routine()
        Else

        End If

        ' ShowDialog blocks until the replay dialog closes, so the restart below runs only after
        ' that.
        CAN3_Log_Replay.ShowDialog()


        If deviceOnOff = True Then
            tx_module.Start_TX_Routine()

            ' Each entry is re-enabled and the list is then cleared, so the next replay starts
            ' from an empty list; an empty list skips the loop.
            For cnt = 0 To Rolling_Counter.Count - 1
                Rolling_Counter.Item(cnt).Enabled = True
            Next
            Rolling_Counter.Clear()


            Application.DoEvents()
        Else

        End If

    End Sub


#End Region


    Private Sub CAN3_Simulator_FormClosed(ByVal sender As Object, _
               ByVal e As FormClosedEventArgs) Handles Me.FormClosed
    End Sub


    Private Sub CAN3Sim_GetWTWorkFolder()

        Dim folder As String = "C:\ProgramData\WT"

        ' create work folder if it does not exist yet
        If Dir(folder, FileAttribute.Directory) = "" Then
            ' The folder is created only when Dir finds no directory at the fixed path.
            MkDir(folder)
        End If

        CAN3WorkFolder = folder

    End Sub


    Public Sub CAN3Sim_SaveDeviceSetting()

        ' FileMode.Create replaces any existing file, so each save rewrites all three lines; Str
        ' puts a leading space before non-negative numbers, which Trim removes, giving lines like
        ' "DeviceSJWIdx: 2".
        Dim fs As New FileStream(CAN3DatFileName, FileMode.Create)
        Dim sw As New StreamWriter(fs)

        sw.Write("DeviceBaudrateIdx: " & Trim(Str(BaudrateIdx)) & vbCrLf)
        sw.Write("DeviceSamplingPointIdx: " & Trim(Str(SamplingPointIdx)) & vbCrLf)
        sw.Write("DeviceSJWIdx: " & Trim(Str(SJWIdx)) & vbCrLf)
        ' Closing the writer flushes the text and closes the underlying FileStream.
        sw.Close()

    End Sub

End Class
