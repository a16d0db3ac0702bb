<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CAN3_Log_Replay
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CAN3_Log_Replay))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LoadDataLogFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.LoadDataAscFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripMenuExportAsc = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.btn_PauseResume_datalog = New System.Windows.Forms.Button
        Me.btn_stop_datalog = New System.Windows.Forms.Button
        Me.btn_execute_datalog = New System.Windows.Forms.Button
        Me.lbFileName = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.Progressbar_Timer = New System.Windows.Forms.Timer(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel
        Me.Loading_File_Timer = New System.Windows.Forms.Timer(Me.components)
        Me.SaveLogFileDialog = New System.Windows.Forms.SaveFileDialog
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(403, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadDataLogFileToolStripMenuItem, Me.ToolStripSeparator1, Me.LoadDataAscFileToolStripMenuItem, Me.ToolStripSeparator3, Me.ToolStripMenuExportAsc, Me.ToolStripSeparator2, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'LoadDataLogFileToolStripMenuItem
        '
        Me.LoadDataLogFileToolStripMenuItem.Name = "LoadDataLogFileToolStripMenuItem"
        Me.LoadDataLogFileToolStripMenuItem.Size = New System.Drawing.Size(258, 22)
        Me.LoadDataLogFileToolStripMenuItem.Text = "Load CAN3 Data Log File"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(255, 6)
        '
        'LoadDataAscFileToolStripMenuItem
        '
        Me.LoadDataAscFileToolStripMenuItem.Name = "LoadDataAscFileToolStripMenuItem"
        Me.LoadDataAscFileToolStripMenuItem.Size = New System.Drawing.Size(258, 22)
        Me.LoadDataAscFileToolStripMenuItem.Text = "Load ASCII (asc) file"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(255, 6)
        '
        'ToolStripMenuExportAsc
        '
        Me.ToolStripMenuExportAsc.Name = "ToolStripMenuExportAsc"
        Me.ToolStripMenuExportAsc.Size = New System.Drawing.Size(258, 22)
        Me.ToolStripMenuExportAsc.Text = "Export log data to ASCII (asc) format"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(255, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(258, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'btn_PauseResume_datalog
        '
        Me.btn_PauseResume_datalog.Image = CType(resources.GetObject("btn_PauseResume_datalog.Image"), System.Drawing.Image)
        Me.btn_PauseResume_datalog.Location = New System.Drawing.Point(44, 41)
        Me.btn_PauseResume_datalog.Name = "btn_PauseResume_datalog"
        Me.btn_PauseResume_datalog.Size = New System.Drawing.Size(40, 28)
        Me.btn_PauseResume_datalog.TabIndex = 6
        Me.btn_PauseResume_datalog.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btn_stop_datalog
        '
        Me.btn_stop_datalog.Image = CType(resources.GetObject("btn_stop_datalog.Image"), System.Drawing.Image)
        Me.btn_stop_datalog.Location = New System.Drawing.Point(84, 41)
        Me.btn_stop_datalog.Name = "btn_stop_datalog"
        Me.btn_stop_datalog.Size = New System.Drawing.Size(40, 28)
        Me.btn_stop_datalog.TabIndex = 5
        Me.btn_stop_datalog.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btn_execute_datalog
        '
        Me.btn_execute_datalog.Image = CType(resources.GetObject("btn_execute_datalog.Image"), System.Drawing.Image)
        Me.btn_execute_datalog.Location = New System.Drawing.Point(4, 41)
        Me.btn_execute_datalog.Name = "btn_execute_datalog"
        Me.btn_execute_datalog.Size = New System.Drawing.Size(40, 28)
        Me.btn_execute_datalog.TabIndex = 4
        Me.btn_execute_datalog.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbFileName
        '
        Me.lbFileName.BackColor = System.Drawing.SystemColors.ControlLight
        Me.lbFileName.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbFileName.Location = New System.Drawing.Point(130, 43)
        Me.lbFileName.Name = "lbFileName"
        Me.lbFileName.Size = New System.Drawing.Size(273, 20)
        Me.lbFileName.TabIndex = 7
        Me.lbFileName.Text = "File Not Loaded"
        Me.lbFileName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(0, 27)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(401, 10)
        Me.ProgressBar1.Step = 1
        Me.ProgressBar1.TabIndex = 8
        Me.ProgressBar1.Value = 100
        '
        'Progressbar_Timer
        '
        Me.Progressbar_Timer.Interval = 300
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripStatusLabel2})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 74)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(403, 22)
        Me.StatusStrip1.TabIndex = 9
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.AutoSize = False
        Me.ToolStripStatusLabel1.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.ToolStripStatusLabel1.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(150, 17)
        Me.ToolStripStatusLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.AutoSize = False
        Me.ToolStripStatusLabel2.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(150, 17)
        Me.ToolStripStatusLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Loading_File_Timer
        '
        Me.Loading_File_Timer.Interval = 300
        '
        'CAN3_Log_Replay
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(403, 96)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.lbFileName)
        Me.Controls.Add(Me.btn_PauseResume_datalog)
        Me.Controls.Add(Me.btn_stop_datalog)
        Me.Controls.Add(Me.btn_execute_datalog)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CAN3_Log_Replay"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "CAN3 Data Log Replay"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadDataLogFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents btn_PauseResume_datalog As System.Windows.Forms.Button
    Public WithEvents btn_stop_datalog As System.Windows.Forms.Button
    Public WithEvents btn_execute_datalog As System.Windows.Forms.Button
    Public WithEvents lbFileName As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Progressbar_Timer As System.Windows.Forms.Timer
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Loading_File_Timer As System.Windows.Forms.Timer
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripMenuExportAsc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveLogFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents LoadDataAscFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
End Class
