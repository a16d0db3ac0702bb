Partial Class DeviceConfig
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CB_SamplingPoint As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btn_Save As System.Windows.Forms.Button
    Friend WithEvents CB_SJW As System.Windows.Forms.ComboBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DeviceConfig))
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.btn_hardwareScan = New System.Windows.Forms.Button()
        Me.CB_Hardware = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CB_Baudrate = New System.Windows.Forms.ComboBox()
        Me.Label81 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CB_SamplingPoint = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CB_SJW = New System.Windows.Forms.ComboBox()
        Me.btn_Save = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.BackColor = System.Drawing.Color.LightBlue
        Me.OK_Button.FlatAppearance.MouseOverBackColor = System.Drawing.Color.GhostWhite
        Me.OK_Button.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OK_Button.ForeColor = System.Drawing.Color.Navy
        Me.OK_Button.Location = New System.Drawing.Point(376, 93)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(102, 27)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        Me.OK_Button.UseVisualStyleBackColor = False
        '
        'btn_hardwareScan
        '
        Me.btn_hardwareScan.BackColor = System.Drawing.Color.LightSteelBlue
        Me.btn_hardwareScan.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_hardwareScan.Location = New System.Drawing.Point(376, 36)
        Me.btn_hardwareScan.Name = "btn_hardwareScan"
        Me.btn_hardwareScan.Size = New System.Drawing.Size(102, 28)
        Me.btn_hardwareScan.TabIndex = 12
        Me.btn_hardwareScan.Text = "Rescan Device"
        Me.btn_hardwareScan.UseVisualStyleBackColor = False
        '
        'CB_Hardware
        '
        Me.CB_Hardware.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CB_Hardware.ForeColor = System.Drawing.Color.Navy
        Me.CB_Hardware.Location = New System.Drawing.Point(96, 8)
        Me.CB_Hardware.Name = "CB_Hardware"
        Me.CB_Hardware.Size = New System.Drawing.Size(382, 22)
        Me.CB_Hardware.TabIndex = 11
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(53, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(43, 14)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Device:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CB_Baudrate
        '
        Me.CB_Baudrate.Items.AddRange(New Object() {"50K", "62K", "83K", "100K", "125K", "250K", "500K", "1M"})
        Me.CB_Baudrate.Location = New System.Drawing.Point(96, 42)
        Me.CB_Baudrate.Name = "CB_Baudrate"
        Me.CB_Baudrate.Size = New System.Drawing.Size(160, 22)
        Me.CB_Baudrate.TabIndex = 9
        '
        'Label81
        '
        Me.Label81.Location = New System.Drawing.Point(31, 46)
        Me.Label81.Name = "Label81"
        Me.Label81.Size = New System.Drawing.Size(65, 19)
        Me.Label81.TabIndex = 8
        Me.Label81.Text = "Baudrate:"
        Me.Label81.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 72)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(84, 19)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Sampling Point:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CB_SamplingPoint
        '
        Me.CB_SamplingPoint.Items.AddRange(New Object() {"50%", "56.3%", "62.5%", "68.8%", "75%", "81.3%", "87.5%"})
        Me.CB_SamplingPoint.Location = New System.Drawing.Point(96, 71)
        Me.CB_SamplingPoint.Name = "CB_SamplingPoint"
        Me.CB_SamplingPoint.Size = New System.Drawing.Size(160, 22)
        Me.CB_SamplingPoint.TabIndex = 9
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 102)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(84, 19)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "SJW:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CB_SJW
        '
        Me.CB_SJW.Items.AddRange(New Object() {"1", "2", "3", "4"})
        Me.CB_SJW.Location = New System.Drawing.Point(96, 101)
        Me.CB_SJW.Name = "CB_SJW"
        Me.CB_SJW.Size = New System.Drawing.Size(160, 22)
        Me.CB_SJW.TabIndex = 9
        '
        'btn_Save
        '
        Me.btn_Save.BackColor = System.Drawing.Color.PaleGreen
        Me.btn_Save.Enabled = False
        Me.btn_Save.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btn_Save.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_Save.ForeColor = System.Drawing.Color.DarkGreen
        Me.btn_Save.Location = New System.Drawing.Point(262, 93)
        Me.btn_Save.Name = "btn_Save"
        Me.btn_Save.Size = New System.Drawing.Size(96, 27)
        Me.btn_Save.TabIndex = 13
        Me.btn_Save.Text = "Save Setting"
        Me.btn_Save.UseVisualStyleBackColor = False
        '
        'DeviceConfig
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(490, 132)
        Me.Controls.Add(Me.btn_Save)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.btn_hardwareScan)
        Me.Controls.Add(Me.CB_Hardware)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CB_Baudrate)
        Me.Controls.Add(Me.Label81)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CB_SamplingPoint)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CB_SJW)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DeviceConfig"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Device Configuration"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents btn_hardwareScan As System.Windows.Forms.Button
    Friend WithEvents CB_Hardware As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CB_Baudrate As System.Windows.Forms.ComboBox
    Friend WithEvents Label81 As System.Windows.Forms.Label
End Class
