<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormTestLibrary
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormTestLibrary))
        Me.butClearLog = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cbCommands = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.label1 = New System.Windows.Forms.Label()
        Me.butLogWrite = New System.Windows.Forms.Button()
        Me.tbCommand = New System.Windows.Forms.TextBox()
        Me.butLogRead = New System.Windows.Forms.Button()
        Me.lbLogOrders = New System.Windows.Forms.ListBox()
        Me.tbLogData = New System.Windows.Forms.TextBox()
        Me.cbLogPort = New System.Windows.Forms.ComboBox()
        Me.cbLogTool = New System.Windows.Forms.ComboBox()
        Me.rbShowRawInByte = New System.Windows.Forms.RadioButton()
        Me.rbShowRawInHexa = New System.Windows.Forms.RadioButton()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.butRepeat = New System.Windows.Forms.Button()
        Me.numPorts = New System.Windows.Forms.NumericUpDown()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cbSerialPorts = New System.Windows.Forms.ComboBox()
        Me.ButConnect = New System.Windows.Forms.Button()
        Me.ImageListStatus = New System.Windows.Forms.ImageList(Me.components)
        Me.labStationModel = New System.Windows.Forms.Label()
        Me.TimerQueryModel = New System.Windows.Forms.Timer(Me.components)
        Me.butSearchStations = New System.Windows.Forms.Button()
        Me.panelPortConfig = New System.Windows.Forms.Panel()
        Me.butSniffer = New System.Windows.Forms.Button()
        Me.butSendDataToSniffer = New System.Windows.Forms.Button()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.numPorts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'butClearLog
        '
        Me.butClearLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butClearLog.Location = New System.Drawing.Point(487, 605)
        Me.butClearLog.Name = "butClearLog"
        Me.butClearLog.Size = New System.Drawing.Size(75, 23)
        Me.butClearLog.TabIndex = 7
        Me.butClearLog.Text = "Clear Log"
        Me.butClearLog.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 120)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label8)
        Me.SplitContainer1.Panel1.Controls.Add(Me.cbCommands)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label4)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label3)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label2)
        Me.SplitContainer1.Panel1.Controls.Add(Me.label1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.butLogWrite)
        Me.SplitContainer1.Panel1.Controls.Add(Me.tbCommand)
        Me.SplitContainer1.Panel1.Controls.Add(Me.butLogRead)
        Me.SplitContainer1.Panel1.Controls.Add(Me.lbLogOrders)
        Me.SplitContainer1.Panel1.Controls.Add(Me.tbLogData)
        Me.SplitContainer1.Panel1.Controls.Add(Me.cbLogPort)
        Me.SplitContainer1.Panel1.Controls.Add(Me.cbLogTool)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.rbShowRawInByte)
        Me.SplitContainer1.Panel2.Controls.Add(Me.rbShowRawInHexa)
        Me.SplitContainer1.Panel2.Controls.Add(Me.TextBox1)
        Me.SplitContainer1.Size = New System.Drawing.Size(936, 473)
        Me.SplitContainer1.SplitterDistance = 306
        Me.SplitContainer1.TabIndex = 8
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(16, 14)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(59, 13)
        Me.Label8.TabIndex = 27
        Me.Label8.Text = "Commands"
        '
        'cbCommands
        '
        Me.cbCommands.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbCommands.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCommands.FormattingEnabled = True
        Me.cbCommands.Items.AddRange(New Object() {"", "SOLD", "JT", "SF", "FA"})
        Me.cbCommands.Location = New System.Drawing.Point(81, 9)
        Me.cbCommands.Name = "cbCommands"
        Me.cbCommands.Size = New System.Drawing.Size(208, 21)
        Me.cbCommands.TabIndex = 17
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(15, 328)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(54, 13)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "Command"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(15, 354)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(26, 13)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "Port"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 381)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(28, 13)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "Tool"
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(15, 408)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(34, 13)
        Me.label1.TabIndex = 13
        Me.label1.Text = "Value"
        '
        'butLogWrite
        '
        Me.butLogWrite.Location = New System.Drawing.Point(115, 440)
        Me.butLogWrite.Name = "butLogWrite"
        Me.butLogWrite.Size = New System.Drawing.Size(75, 23)
        Me.butLogWrite.TabIndex = 12
        Me.butLogWrite.Text = "Write"
        Me.butLogWrite.UseVisualStyleBackColor = True
        '
        'tbCommand
        '
        Me.tbCommand.Location = New System.Drawing.Point(77, 325)
        Me.tbCommand.MaxLength = 5
        Me.tbCommand.Name = "tbCommand"
        Me.tbCommand.Size = New System.Drawing.Size(75, 20)
        Me.tbCommand.TabIndex = 11
        '
        'butLogRead
        '
        Me.butLogRead.Location = New System.Drawing.Point(18, 440)
        Me.butLogRead.Name = "butLogRead"
        Me.butLogRead.Size = New System.Drawing.Size(75, 23)
        Me.butLogRead.TabIndex = 10
        Me.butLogRead.Text = "Read"
        Me.butLogRead.UseVisualStyleBackColor = True
        '
        'lbLogOrders
        '
        Me.lbLogOrders.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbLogOrders.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbLogOrders.FormattingEnabled = True
        Me.lbLogOrders.ItemHeight = 15
        Me.lbLogOrders.Location = New System.Drawing.Point(18, 41)
        Me.lbLogOrders.Name = "lbLogOrders"
        Me.lbLogOrders.Size = New System.Drawing.Size(271, 259)
        Me.lbLogOrders.TabIndex = 3
        '
        'tbLogData
        '
        Me.tbLogData.Location = New System.Drawing.Point(77, 405)
        Me.tbLogData.MaxLength = 5
        Me.tbLogData.Name = "tbLogData"
        Me.tbLogData.Size = New System.Drawing.Size(100, 20)
        Me.tbLogData.TabIndex = 2
        '
        'cbLogPort
        '
        Me.cbLogPort.FormattingEnabled = True
        Me.cbLogPort.Items.AddRange(New Object() {"1", "2", "3", "4"})
        Me.cbLogPort.Location = New System.Drawing.Point(77, 351)
        Me.cbLogPort.Name = "cbLogPort"
        Me.cbLogPort.Size = New System.Drawing.Size(82, 21)
        Me.cbLogPort.TabIndex = 1
        '
        'cbLogTool
        '
        Me.cbLogTool.FormattingEnabled = True
        Me.cbLogTool.Items.AddRange(New Object() {"T210", "T245", "PA", "HT", "DS", "DR"})
        Me.cbLogTool.Location = New System.Drawing.Point(77, 378)
        Me.cbLogTool.Name = "cbLogTool"
        Me.cbLogTool.Size = New System.Drawing.Size(141, 21)
        Me.cbLogTool.TabIndex = 0
        '
        'rbShowRawInByte
        '
        Me.rbShowRawInByte.AutoSize = True
        Me.rbShowRawInByte.Checked = True
        Me.rbShowRawInByte.Location = New System.Drawing.Point(66, 9)
        Me.rbShowRawInByte.Name = "rbShowRawInByte"
        Me.rbShowRawInByte.Size = New System.Drawing.Size(202, 17)
        Me.rbShowRawInByte.TabIndex = 8
        Me.rbShowRawInByte.TabStop = True
        Me.rbShowRawInByte.Text = "Show raw data in ascii decimal codes"
        Me.rbShowRawInByte.UseVisualStyleBackColor = True
        '
        'rbShowRawInHexa
        '
        Me.rbShowRawInHexa.AutoSize = True
        Me.rbShowRawInHexa.Location = New System.Drawing.Point(292, 10)
        Me.rbShowRawInHexa.Name = "rbShowRawInHexa"
        Me.rbShowRawInHexa.Size = New System.Drawing.Size(203, 17)
        Me.rbShowRawInHexa.TabIndex = 7
        Me.rbShowRawInHexa.Text = "Show raw data in hexadecimal values"
        Me.rbShowRawInHexa.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(4, 33)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBox1.Size = New System.Drawing.Size(618, 437)
        Me.TextBox1.TabIndex = 6
        '
        'butRepeat
        '
        Me.butRepeat.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butRepeat.Location = New System.Drawing.Point(581, 605)
        Me.butRepeat.Name = "butRepeat"
        Me.butRepeat.Size = New System.Drawing.Size(212, 23)
        Me.butRepeat.TabIndex = 9
        Me.butRepeat.Text = "Repeat All Commands (Read)"
        Me.butRepeat.UseVisualStyleBackColor = True
        '
        'numPorts
        '
        Me.numPorts.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.numPorts.Location = New System.Drawing.Point(854, 608)
        Me.numPorts.Maximum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.numPorts.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numPorts.Name = "numPorts"
        Me.numPorts.Size = New System.Drawing.Size(39, 20)
        Me.numPorts.TabIndex = 10
        Me.numPorts.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(817, 610)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(31, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Ports"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(19, 42)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(75, 13)
        Me.Label6.TabIndex = 27
        Me.Label6.Text = "Station Model:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(18, 16)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(58, 13)
        Me.Label7.TabIndex = 26
        Me.Label7.Text = "Serial Port:"
        '
        'cbSerialPorts
        '
        Me.cbSerialPorts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSerialPorts.FormattingEnabled = True
        Me.cbSerialPorts.Location = New System.Drawing.Point(97, 13)
        Me.cbSerialPorts.Margin = New System.Windows.Forms.Padding(4)
        Me.cbSerialPorts.Name = "cbSerialPorts"
        Me.cbSerialPorts.Size = New System.Drawing.Size(124, 21)
        Me.cbSerialPorts.TabIndex = 24
        '
        'ButConnect
        '
        Me.ButConnect.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButConnect.ImageKey = "REDPOINT"
        Me.ButConnect.ImageList = Me.ImageListStatus
        Me.ButConnect.Location = New System.Drawing.Point(21, 78)
        Me.ButConnect.Margin = New System.Windows.Forms.Padding(4)
        Me.ButConnect.Name = "ButConnect"
        Me.ButConnect.Size = New System.Drawing.Size(132, 25)
        Me.ButConnect.TabIndex = 25
        Me.ButConnect.Text = "Connect"
        Me.ButConnect.UseVisualStyleBackColor = True
        '
        'ImageListStatus
        '
        Me.ImageListStatus.ImageStream = CType(resources.GetObject("ImageListStatus.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListStatus.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListStatus.Images.SetKeyName(0, "REDPOINT")
        Me.ImageListStatus.Images.SetKeyName(1, "GREPOINT")
        Me.ImageListStatus.Images.SetKeyName(2, "accept")
        '
        'labStationModel
        '
        Me.labStationModel.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labStationModel.Location = New System.Drawing.Point(100, 37)
        Me.labStationModel.Name = "labStationModel"
        Me.labStationModel.Size = New System.Drawing.Size(130, 22)
        Me.labStationModel.TabIndex = 33
        Me.labStationModel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TimerQueryModel
        '
        Me.TimerQueryModel.Interval = 1000
        '
        'butSearchStations
        '
        Me.butSearchStations.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.butSearchStations.Location = New System.Drawing.Point(3, 605)
        Me.butSearchStations.Name = "butSearchStations"
        Me.butSearchStations.Size = New System.Drawing.Size(177, 23)
        Me.butSearchStations.TabIndex = 36
        Me.butSearchStations.Text = "Discover Connected Stations"
        Me.butSearchStations.UseVisualStyleBackColor = True
        '
        'panelPortConfig
        '
        Me.panelPortConfig.Location = New System.Drawing.Point(264, 10)
        Me.panelPortConfig.Name = "panelPortConfig"
        Me.panelPortConfig.Size = New System.Drawing.Size(385, 105)
        Me.panelPortConfig.TabIndex = 38
        '
        'butSniffer
        '
        Me.butSniffer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.butSniffer.Location = New System.Drawing.Point(195, 605)
        Me.butSniffer.Name = "butSniffer"
        Me.butSniffer.Size = New System.Drawing.Size(87, 23)
        Me.butSniffer.TabIndex = 39
        Me.butSniffer.Text = "Test Sniffer"
        Me.butSniffer.UseVisualStyleBackColor = True
        '
        'butSendDataToSniffer
        '
        Me.butSendDataToSniffer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.butSendDataToSniffer.Location = New System.Drawing.Point(288, 605)
        Me.butSendDataToSniffer.Name = "butSendDataToSniffer"
        Me.butSendDataToSniffer.Size = New System.Drawing.Size(164, 23)
        Me.butSendDataToSniffer.TabIndex = 40
        Me.butSendDataToSniffer.Text = "Send Not Valid Data to Sniffer"
        Me.butSendDataToSniffer.UseVisualStyleBackColor = True
        Me.butSendDataToSniffer.Enabled = False
        '
        'FormTestLibrary
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(942, 640)
        Me.Controls.Add(Me.butSendDataToSniffer)
        Me.Controls.Add(Me.butSniffer)
        Me.Controls.Add(Me.panelPortConfig)
        Me.Controls.Add(Me.butSearchStations)
        Me.Controls.Add(Me.labStationModel)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.cbSerialPorts)
        Me.Controls.Add(Me.ButConnect)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.numPorts)
        Me.Controls.Add(Me.butRepeat)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.butClearLog)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormTestLibrary"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Robot Test"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.numPorts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents butClearLog As System.Windows.Forms.Button
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents tbLogData As System.Windows.Forms.TextBox
    Friend WithEvents cbLogPort As System.Windows.Forms.ComboBox
    Friend WithEvents cbLogTool As System.Windows.Forms.ComboBox
    Friend WithEvents lbLogOrders As System.Windows.Forms.ListBox
    Friend WithEvents butLogRead As System.Windows.Forms.Button
    Friend WithEvents tbCommand As System.Windows.Forms.TextBox
    Friend WithEvents butLogWrite As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents butRepeat As System.Windows.Forms.Button
    Friend WithEvents numPorts As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cbSerialPorts As System.Windows.Forms.ComboBox
    Friend WithEvents ButConnect As System.Windows.Forms.Button
    Friend WithEvents labStationModel As System.Windows.Forms.Label
    Friend WithEvents ImageListStatus As System.Windows.Forms.ImageList
    Friend WithEvents TimerQueryModel As System.Windows.Forms.Timer
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cbCommands As System.Windows.Forms.ComboBox
    Friend WithEvents butSearchStations As System.Windows.Forms.Button
    Friend WithEvents rbShowRawInByte As System.Windows.Forms.RadioButton
    Friend WithEvents rbShowRawInHexa As System.Windows.Forms.RadioButton
    Friend WithEvents panelPortConfig As System.Windows.Forms.Panel
    Friend WithEvents butSniffer As System.Windows.Forms.Button
    Friend WithEvents butSendDataToSniffer As System.Windows.Forms.Button
End Class
