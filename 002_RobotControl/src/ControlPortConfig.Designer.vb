<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ControlPortConfig
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.groupPortConf = New System.Windows.Forms.GroupBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.cbPort_StopBits = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cbPort_Parity = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.nudPort_DataBits = New System.Windows.Forms.NumericUpDown()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cbPort_BaudRate = New System.Windows.Forms.ComboBox()
        Me.labStationAddress = New System.Windows.Forms.Label()
        Me.nudStationAddress = New System.Windows.Forms.NumericUpDown()
        Me.labLocalAddress = New System.Windows.Forms.Label()
        Me.nudLocalAddress = New System.Windows.Forms.NumericUpDown()
        Me.cbWithAddresses = New System.Windows.Forms.CheckBox()
        Me.groupAddresses = New System.Windows.Forms.GroupBox()
        Me.tcPortConfig = New System.Windows.Forms.TabControl()
        Me.tpAddresses = New System.Windows.Forms.TabPage()
        Me.tpPortConfig = New System.Windows.Forms.TabPage()
        Me.groupPortConf.SuspendLayout()
        CType(Me.nudPort_DataBits, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudStationAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLocalAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupAddresses.SuspendLayout()
        Me.tcPortConfig.SuspendLayout()
        Me.tpAddresses.SuspendLayout()
        Me.tpPortConfig.SuspendLayout()
        Me.SuspendLayout()
        '
        'groupPortConf
        '
        Me.groupPortConf.Controls.Add(Me.Label12)
        Me.groupPortConf.Controls.Add(Me.cbPort_StopBits)
        Me.groupPortConf.Controls.Add(Me.Label11)
        Me.groupPortConf.Controls.Add(Me.cbPort_Parity)
        Me.groupPortConf.Controls.Add(Me.Label10)
        Me.groupPortConf.Controls.Add(Me.nudPort_DataBits)
        Me.groupPortConf.Controls.Add(Me.Label9)
        Me.groupPortConf.Controls.Add(Me.cbPort_BaudRate)
        Me.groupPortConf.ForeColor = System.Drawing.Color.White
        Me.groupPortConf.Location = New System.Drawing.Point(6, 3)
        Me.groupPortConf.Name = "groupPortConf"
        Me.groupPortConf.Size = New System.Drawing.Size(309, 70)
        Me.groupPortConf.TabIndex = 41
        Me.groupPortConf.TabStop = False
        Me.groupPortConf.Text = "Serial Port Configuration"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(161, 47)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(49, 13)
        Me.Label12.TabIndex = 41
        Me.Label12.Text = "Stop Bits"
        '
        'cbPort_StopBits
        '
        Me.cbPort_StopBits.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.cbPort_StopBits.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbPort_StopBits.ForeColor = System.Drawing.Color.White
        Me.cbPort_StopBits.FormattingEnabled = True
        Me.cbPort_StopBits.Location = New System.Drawing.Point(216, 44)
        Me.cbPort_StopBits.Name = "cbPort_StopBits"
        Me.cbPort_StopBits.Size = New System.Drawing.Size(76, 21)
        Me.cbPort_StopBits.TabIndex = 40
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 47)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(33, 13)
        Me.Label11.TabIndex = 39
        Me.Label11.Text = "Parity"
        '
        'cbPort_Parity
        '
        Me.cbPort_Parity.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.cbPort_Parity.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbPort_Parity.ForeColor = System.Drawing.Color.White
        Me.cbPort_Parity.FormattingEnabled = True
        Me.cbPort_Parity.Location = New System.Drawing.Point(70, 44)
        Me.cbPort_Parity.Name = "cbPort_Parity"
        Me.cbPort_Parity.Size = New System.Drawing.Size(76, 21)
        Me.cbPort_Parity.TabIndex = 38
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(160, 22)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(50, 13)
        Me.Label10.TabIndex = 37
        Me.Label10.Text = "Data Bits"
        '
        'nudPort_DataBits
        '
        Me.nudPort_DataBits.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.nudPort_DataBits.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.nudPort_DataBits.ForeColor = System.Drawing.Color.White
        Me.nudPort_DataBits.Location = New System.Drawing.Point(216, 19)
        Me.nudPort_DataBits.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.nudPort_DataBits.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.nudPort_DataBits.Name = "nudPort_DataBits"
        Me.nudPort_DataBits.Size = New System.Drawing.Size(39, 20)
        Me.nudPort_DataBits.TabIndex = 36
        Me.nudPort_DataBits.Value = New Decimal(New Integer() {8, 0, 0, 0})
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 22)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(58, 13)
        Me.Label9.TabIndex = 35
        Me.Label9.Text = "Baud Rate"
        '
        'cbPort_BaudRate
        '
        Me.cbPort_BaudRate.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.cbPort_BaudRate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbPort_BaudRate.ForeColor = System.Drawing.Color.White
        Me.cbPort_BaudRate.FormattingEnabled = True
        Me.cbPort_BaudRate.Location = New System.Drawing.Point(70, 19)
        Me.cbPort_BaudRate.Name = "cbPort_BaudRate"
        Me.cbPort_BaudRate.Size = New System.Drawing.Size(76, 21)
        Me.cbPort_BaudRate.TabIndex = 34
        '
        'labStationAddress
        '
        Me.labStationAddress.AutoSize = True
        Me.labStationAddress.Location = New System.Drawing.Point(6, 45)
        Me.labStationAddress.Name = "labStationAddress"
        Me.labStationAddress.Size = New System.Drawing.Size(84, 13)
        Me.labStationAddress.TabIndex = 40
        Me.labStationAddress.Text = "Station Address:"
        '
        'nudStationAddress
        '
        Me.nudStationAddress.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.nudStationAddress.ForeColor = System.Drawing.Color.White
        Me.nudStationAddress.Location = New System.Drawing.Point(124, 43)
        Me.nudStationAddress.Maximum = New Decimal(New Integer() {99, 0, 0, 0})
        Me.nudStationAddress.Name = "nudStationAddress"
        Me.nudStationAddress.Size = New System.Drawing.Size(48, 20)
        Me.nudStationAddress.TabIndex = 39
        Me.nudStationAddress.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'labLocalAddress
        '
        Me.labLocalAddress.AutoSize = True
        Me.labLocalAddress.Location = New System.Drawing.Point(7, 22)
        Me.labLocalAddress.Name = "labLocalAddress"
        Me.labLocalAddress.Size = New System.Drawing.Size(77, 13)
        Me.labLocalAddress.TabIndex = 38
        Me.labLocalAddress.Text = "Local Address:"
        '
        'nudLocalAddress
        '
        Me.nudLocalAddress.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.nudLocalAddress.ForeColor = System.Drawing.Color.White
        Me.nudLocalAddress.Location = New System.Drawing.Point(124, 20)
        Me.nudLocalAddress.Maximum = New Decimal(New Integer() {99, 0, 0, 0})
        Me.nudLocalAddress.Name = "nudLocalAddress"
        Me.nudLocalAddress.Size = New System.Drawing.Size(48, 20)
        Me.nudLocalAddress.TabIndex = 37
        '
        'cbWithAddresses
        '
        Me.cbWithAddresses.AutoSize = True
        Me.cbWithAddresses.Location = New System.Drawing.Point(10, 0)
        Me.cbWithAddresses.Name = "cbWithAddresses"
        Me.cbWithAddresses.Size = New System.Drawing.Size(100, 17)
        Me.cbWithAddresses.TabIndex = 36
        Me.cbWithAddresses.Text = "With Addresses"
        Me.cbWithAddresses.UseVisualStyleBackColor = True
        '
        'groupAddresses
        '
        Me.groupAddresses.Controls.Add(Me.cbWithAddresses)
        Me.groupAddresses.Controls.Add(Me.labStationAddress)
        Me.groupAddresses.Controls.Add(Me.nudLocalAddress)
        Me.groupAddresses.Controls.Add(Me.labLocalAddress)
        Me.groupAddresses.Controls.Add(Me.nudStationAddress)
        Me.groupAddresses.Location = New System.Drawing.Point(6, 3)
        Me.groupAddresses.Name = "groupAddresses"
        Me.groupAddresses.Size = New System.Drawing.Size(200, 70)
        Me.groupAddresses.TabIndex = 42
        Me.groupAddresses.TabStop = False
        '
        'tcPortConfig
        '
        Me.tcPortConfig.Controls.Add(Me.tpAddresses)
        Me.tcPortConfig.Controls.Add(Me.tpPortConfig)
        Me.tcPortConfig.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcPortConfig.Location = New System.Drawing.Point(0, 0)
        Me.tcPortConfig.Name = "tcPortConfig"
        Me.tcPortConfig.SelectedIndex = 0
        Me.tcPortConfig.Size = New System.Drawing.Size(335, 105)
        Me.tcPortConfig.TabIndex = 43
        '
        'tpAddresses
        '
        Me.tpAddresses.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.tpAddresses.Controls.Add(Me.groupAddresses)
        Me.tpAddresses.ForeColor = System.Drawing.Color.White
        Me.tpAddresses.Location = New System.Drawing.Point(4, 22)
        Me.tpAddresses.Name = "tpAddresses"
        Me.tpAddresses.Padding = New System.Windows.Forms.Padding(3)
        Me.tpAddresses.Size = New System.Drawing.Size(327, 79)
        Me.tpAddresses.TabIndex = 0
        Me.tpAddresses.Text = "Addresses"
        '
        'tpPortConfig
        '
        Me.tpPortConfig.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.tpPortConfig.Controls.Add(Me.groupPortConf)
        Me.tpPortConfig.ForeColor = System.Drawing.Color.White
        Me.tpPortConfig.Location = New System.Drawing.Point(4, 22)
        Me.tpPortConfig.Name = "tpPortConfig"
        Me.tpPortConfig.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPortConfig.Size = New System.Drawing.Size(327, 79)
        Me.tpPortConfig.TabIndex = 1
        Me.tpPortConfig.Text = "Port Config."
        '
        'ControlPortConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Controls.Add(Me.tcPortConfig)
        Me.Name = "ControlPortConfig"
        Me.Size = New System.Drawing.Size(335, 105)
        Me.groupPortConf.ResumeLayout(False)
        Me.groupPortConf.PerformLayout()
        CType(Me.nudPort_DataBits, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudStationAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLocalAddress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupAddresses.ResumeLayout(False)
        Me.groupAddresses.PerformLayout()
        Me.tcPortConfig.ResumeLayout(False)
        Me.tpAddresses.ResumeLayout(False)
        Me.tpPortConfig.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents groupPortConf As System.Windows.Forms.GroupBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents cbPort_StopBits As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents cbPort_Parity As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents nudPort_DataBits As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cbPort_BaudRate As System.Windows.Forms.ComboBox
    Friend WithEvents labStationAddress As System.Windows.Forms.Label
    Friend WithEvents nudStationAddress As System.Windows.Forms.NumericUpDown
    Friend WithEvents labLocalAddress As System.Windows.Forms.Label
    Friend WithEvents nudLocalAddress As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbWithAddresses As System.Windows.Forms.CheckBox
    Friend WithEvents groupAddresses As System.Windows.Forms.GroupBox
    Friend WithEvents tcPortConfig As System.Windows.Forms.TabControl
    Friend WithEvents tpAddresses As System.Windows.Forms.TabPage
    Friend WithEvents tpPortConfig As System.Windows.Forms.TabPage
End Class
