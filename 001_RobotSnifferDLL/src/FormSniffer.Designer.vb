<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSniffer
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSniffer))
        Me.labSerialPort1 = New System.Windows.Forms.Label()
        Me.cbSerialPort1 = New System.Windows.Forms.ComboBox()
        Me.cbSerialPort2 = New System.Windows.Forms.ComboBox()
        Me.panelPortConfig = New System.Windows.Forms.Panel()
        Me.butStart = New System.Windows.Forms.Button()
        Me.butStop = New System.Windows.Forms.Button()
        Me.panelLog = New System.Windows.Forms.Panel()
        Me.labSerialPort2 = New System.Windows.Forms.Label()
        Me.butClearLog = New System.Windows.Forms.Button()
        Me.cbLogWithColors = New System.Windows.Forms.CheckBox()
        Me.cbRelay = New System.Windows.Forms.CheckBox()
        Me.labSnifferStatus = New System.Windows.Forms.Label()
        Me.butCopyLog = New System.Windows.Forms.Button()
        Me.cbShowNotValidData = New System.Windows.Forms.CheckBox()
        Me.rbShowRawInByte = New System.Windows.Forms.RadioButton()
        Me.rbShowRawInHexa = New System.Windows.Forms.RadioButton()
        Me.timerDetectCOMs = New System.Windows.Forms.Timer(Me.components)
        Me.labSearchingCOMs = New System.Windows.Forms.Label()
        Me.labConnectCables = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'labSerialPort1
        '
        Me.labSerialPort1.AutoSize = True
        Me.labSerialPort1.ForeColor = System.Drawing.Color.White
        Me.labSerialPort1.Location = New System.Drawing.Point(12, 9)
        Me.labSerialPort1.Name = "labSerialPort1"
        Me.labSerialPort1.Size = New System.Drawing.Size(64, 13)
        Me.labSerialPort1.TabIndex = 28
        Me.labSerialPort1.Text = "Serial Port 1"
        '
        'cbSerialPort1
        '
        Me.cbSerialPort1.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.cbSerialPort1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbSerialPort1.ForeColor = System.Drawing.Color.White
        Me.cbSerialPort1.FormattingEnabled = True
        Me.cbSerialPort1.Location = New System.Drawing.Point(82, 6)
        Me.cbSerialPort1.Margin = New System.Windows.Forms.Padding(4)
        Me.cbSerialPort1.Name = "cbSerialPort1"
        Me.cbSerialPort1.Size = New System.Drawing.Size(124, 21)
        Me.cbSerialPort1.TabIndex = 27
        '
        'cbSerialPort2
        '
        Me.cbSerialPort2.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.cbSerialPort2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbSerialPort2.ForeColor = System.Drawing.Color.White
        Me.cbSerialPort2.FormattingEnabled = True
        Me.cbSerialPort2.Location = New System.Drawing.Point(82, 35)
        Me.cbSerialPort2.Margin = New System.Windows.Forms.Padding(4)
        Me.cbSerialPort2.Name = "cbSerialPort2"
        Me.cbSerialPort2.Size = New System.Drawing.Size(124, 21)
        Me.cbSerialPort2.TabIndex = 29
        '
        'panelPortConfig
        '
        Me.panelPortConfig.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelPortConfig.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.panelPortConfig.ForeColor = System.Drawing.Color.White
        Me.panelPortConfig.Location = New System.Drawing.Point(529, 9)
        Me.panelPortConfig.Name = "panelPortConfig"
        Me.panelPortConfig.Size = New System.Drawing.Size(363, 105)
        Me.panelPortConfig.TabIndex = 39
        '
        'butStart
        '
        Me.butStart.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.butStart.ForeColor = System.Drawing.Color.White
        Me.butStart.Location = New System.Drawing.Point(15, 63)
        Me.butStart.Name = "butStart"
        Me.butStart.Size = New System.Drawing.Size(49, 23)
        Me.butStart.TabIndex = 40
        Me.butStart.Text = "Start"
        '
        'butStop
        '
        Me.butStop.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.butStop.ForeColor = System.Drawing.Color.White
        Me.butStop.Location = New System.Drawing.Point(70, 63)
        Me.butStop.Name = "butStop"
        Me.butStop.Size = New System.Drawing.Size(52, 23)
        Me.butStop.TabIndex = 41
        Me.butStop.Text = "Stop"
        '
        'panelLog
        '
        Me.panelLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelLog.ForeColor = System.Drawing.Color.White
        Me.panelLog.Location = New System.Drawing.Point(15, 140)
        Me.panelLog.Name = "panelLog"
        Me.panelLog.Size = New System.Drawing.Size(879, 214)
        Me.panelLog.TabIndex = 42
        '
        'labSerialPort2
        '
        Me.labSerialPort2.AutoSize = True
        Me.labSerialPort2.ForeColor = System.Drawing.Color.White
        Me.labSerialPort2.Location = New System.Drawing.Point(12, 38)
        Me.labSerialPort2.Name = "labSerialPort2"
        Me.labSerialPort2.Size = New System.Drawing.Size(64, 13)
        Me.labSerialPort2.TabIndex = 43
        Me.labSerialPort2.Text = "Serial Port 2"
        '
        'butClearLog
        '
        Me.butClearLog.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.butClearLog.ForeColor = System.Drawing.Color.White
        Me.butClearLog.Location = New System.Drawing.Point(221, 84)
        Me.butClearLog.Name = "butClearLog"
        Me.butClearLog.Size = New System.Drawing.Size(140, 23)
        Me.butClearLog.TabIndex = 44
        Me.butClearLog.Text = "Clear Log"
        Me.butClearLog.UseVisualStyleBackColor = True
        '
        'cbLogWithColors
        '
        Me.cbLogWithColors.AutoSize = True
        Me.cbLogWithColors.Checked = True
        Me.cbLogWithColors.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbLogWithColors.ForeColor = System.Drawing.Color.White
        Me.cbLogWithColors.Location = New System.Drawing.Point(15, 115)
        Me.cbLogWithColors.Name = "cbLogWithColors"
        Me.cbLogWithColors.Size = New System.Drawing.Size(86, 17)
        Me.cbLogWithColors.TabIndex = 45
        Me.cbLogWithColors.Text = "With Colours"
        Me.cbLogWithColors.UseVisualStyleBackColor = True
        '
        'cbRelay
        '
        Me.cbRelay.AutoSize = True
        Me.cbRelay.ForeColor = System.Drawing.Color.White
        Me.cbRelay.Location = New System.Drawing.Point(140, 92)
        Me.cbRelay.Name = "cbRelay"
        Me.cbRelay.Size = New System.Drawing.Size(53, 17)
        Me.cbRelay.TabIndex = 46
        Me.cbRelay.Text = "Relay"
        Me.cbRelay.UseVisualStyleBackColor = True
        Me.cbRelay.Visible = False
        '
        'labSnifferStatus
        '
        Me.labSnifferStatus.AutoSize = True
        Me.labSnifferStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labSnifferStatus.ForeColor = System.Drawing.Color.White
        Me.labSnifferStatus.Location = New System.Drawing.Point(12, 92)
        Me.labSnifferStatus.Name = "labSnifferStatus"
        Me.labSnifferStatus.Size = New System.Drawing.Size(51, 15)
        Me.labSnifferStatus.TabIndex = 47
        Me.labSnifferStatus.Text = "Status:"
        '
        'butCopyLog
        '
        Me.butCopyLog.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.butCopyLog.ForeColor = System.Drawing.Color.White
        Me.butCopyLog.Location = New System.Drawing.Point(221, 55)
        Me.butCopyLog.Name = "butCopyLog"
        Me.butCopyLog.Size = New System.Drawing.Size(140, 23)
        Me.butCopyLog.TabIndex = 48
        Me.butCopyLog.Text = "Copy Log To Clipboard"
        Me.butCopyLog.UseVisualStyleBackColor = True
        '
        'cbShowNotValidData
        '
        Me.cbShowNotValidData.AutoSize = True
        Me.cbShowNotValidData.Checked = True
        Me.cbShowNotValidData.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbShowNotValidData.ForeColor = System.Drawing.Color.White
        Me.cbShowNotValidData.Location = New System.Drawing.Point(113, 115)
        Me.cbShowNotValidData.Name = "cbShowNotValidData"
        Me.cbShowNotValidData.Size = New System.Drawing.Size(146, 17)
        Me.cbShowNotValidData.TabIndex = 49
        Me.cbShowNotValidData.Text = "Show Not Decoded Data"
        Me.cbShowNotValidData.UseVisualStyleBackColor = True
        '
        'rbShowRawInByte
        '
        Me.rbShowRawInByte.AutoSize = True
        Me.rbShowRawInByte.ForeColor = System.Drawing.Color.White
        Me.rbShowRawInByte.Location = New System.Drawing.Point(265, 116)
        Me.rbShowRawInByte.Name = "rbShowRawInByte"
        Me.rbShowRawInByte.Size = New System.Drawing.Size(202, 17)
        Me.rbShowRawInByte.TabIndex = 51
        Me.rbShowRawInByte.Text = "Show raw data in ascii decimal codes"
        Me.rbShowRawInByte.UseVisualStyleBackColor = True
        '
        'rbShowRawInHexa
        '
        Me.rbShowRawInHexa.AutoSize = True
        Me.rbShowRawInHexa.Checked = True
        Me.rbShowRawInHexa.ForeColor = System.Drawing.Color.White
        Me.rbShowRawInHexa.Location = New System.Drawing.Point(491, 117)
        Me.rbShowRawInHexa.Name = "rbShowRawInHexa"
        Me.rbShowRawInHexa.Size = New System.Drawing.Size(203, 17)
        Me.rbShowRawInHexa.TabIndex = 50
        Me.rbShowRawInHexa.TabStop = True
        Me.rbShowRawInHexa.Text = "Show raw data in hexadecimal values"
        Me.rbShowRawInHexa.UseVisualStyleBackColor = True
        '
        'timerDetectCOMs
        '
        Me.timerDetectCOMs.Interval = 1000
        '
        'labSearchingCOMs
        '
        Me.labSearchingCOMs.AutoSize = True
        Me.labSearchingCOMs.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labSearchingCOMs.ForeColor = System.Drawing.Color.White
        Me.labSearchingCOMs.Location = New System.Drawing.Point(218, 26)
        Me.labSearchingCOMs.Name = "labSearchingCOMs"
        Me.labSearchingCOMs.Size = New System.Drawing.Size(163, 15)
        Me.labSearchingCOMs.TabIndex = 52
        Me.labSearchingCOMs.Text = "Searching Serial Ports..."
        '
        'labConnectCables
        '
        Me.labConnectCables.AutoSize = True
        Me.labConnectCables.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labConnectCables.ForeColor = System.Drawing.Color.White
        Me.labConnectCables.Location = New System.Drawing.Point(218, 7)
        Me.labConnectCables.Name = "labConnectCables"
        Me.labConnectCables.Size = New System.Drawing.Size(155, 15)
        Me.labConnectCables.TabIndex = 53
        Me.labConnectCables.Text = "Please, connect cables"
        '
        'FormSniffer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(904, 366)
        Me.Controls.Add(Me.labConnectCables)
        Me.Controls.Add(Me.labSearchingCOMs)
        Me.Controls.Add(Me.rbShowRawInByte)
        Me.Controls.Add(Me.rbShowRawInHexa)
        Me.Controls.Add(Me.cbShowNotValidData)
        Me.Controls.Add(Me.butCopyLog)
        Me.Controls.Add(Me.cbLogWithColors)
        Me.Controls.Add(Me.labSnifferStatus)
        Me.Controls.Add(Me.cbRelay)
        Me.Controls.Add(Me.butClearLog)
        Me.Controls.Add(Me.labSerialPort2)
        Me.Controls.Add(Me.panelLog)
        Me.Controls.Add(Me.butStop)
        Me.Controls.Add(Me.butStart)
        Me.Controls.Add(Me.panelPortConfig)
        Me.Controls.Add(Me.cbSerialPort2)
        Me.Controls.Add(Me.labSerialPort1)
        Me.Controls.Add(Me.cbSerialPort1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormSniffer"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Sniffer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents labSerialPort1 As Label
    Friend WithEvents cbSerialPort1 As ComboBox
    Friend WithEvents cbSerialPort2 As ComboBox
    Friend WithEvents panelPortConfig As Panel
    Friend WithEvents butStart As Button
    Friend WithEvents butStop As Button
    Friend WithEvents panelLog As Panel
    Friend WithEvents labSerialPort2 As Label
    Friend WithEvents butClearLog As Button
    Friend WithEvents cbLogWithColors As CheckBox
    Friend WithEvents cbRelay As CheckBox
    Friend WithEvents labSnifferStatus As Label
    Friend WithEvents butCopyLog As Button
    Friend WithEvents cbShowNotValidData As CheckBox
    Friend WithEvents rbShowRawInByte As RadioButton
    Friend WithEvents rbShowRawInHexa As RadioButton
    Friend WithEvents timerDetectCOMs As Timer
    Friend WithEvents labSearchingCOMs As Label
    Friend WithEvents labConnectCables As Label
End Class
