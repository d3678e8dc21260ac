<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormSearch
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSearch))
        Me.tbLog = New System.Windows.Forms.TextBox()
        Me.butSearch = New System.Windows.Forms.Button()
        Me.butStopSearch = New System.Windows.Forms.Button()
        Me.butClearLog = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.status1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.gridStations = New System.Windows.Forms.DataGridView()
        Me.StationIdDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COMDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ModelDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AddressesDataGridViewCheckBoxColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.PCAddressDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StationAddressDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ds = New System.Data.DataSet()
        Me.Stations = New System.Data.DataTable()
        Me.DataColumnStationId = New System.Data.DataColumn()
        Me.DataColumnCOM = New System.Data.DataColumn()
        Me.DataColumnModel = New System.Data.DataColumn()
        Me.DataColumnAddresses = New System.Data.DataColumn()
        Me.DataColumnStationAddress = New System.Data.DataColumn()
        Me.DataColumnPCAddress = New System.Data.DataColumn()
        Me.DataColumnSearchingTimestamp = New System.Data.DataColumn()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tabSearch = New System.Windows.Forms.TabPage()
        Me.butConnect = New System.Windows.Forms.Button()
        Me.tabLog = New System.Windows.Forms.TabPage()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.gridStations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ds, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Stations, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.tabSearch.SuspendLayout()
        Me.tabLog.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbLog
        '
        Me.tbLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbLog.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.tbLog.ForeColor = System.Drawing.Color.White
        Me.tbLog.Location = New System.Drawing.Point(3, 0)
        Me.tbLog.Multiline = True
        Me.tbLog.Name = "tbLog"
        Me.tbLog.ReadOnly = True
        Me.tbLog.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbLog.Size = New System.Drawing.Size(506, 208)
        Me.tbLog.TabIndex = 0
        '
        'butSearch
        '
        Me.butSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.butSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.butSearch.Location = New System.Drawing.Point(6, 214)
        Me.butSearch.Name = "butSearch"
        Me.butSearch.Size = New System.Drawing.Size(99, 27)
        Me.butSearch.TabIndex = 1
        Me.butSearch.Text = "Start Search"
        Me.butSearch.UseVisualStyleBackColor = True
        '
        'butStopSearch
        '
        Me.butStopSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.butStopSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.butStopSearch.Location = New System.Drawing.Point(126, 214)
        Me.butStopSearch.Name = "butStopSearch"
        Me.butStopSearch.Size = New System.Drawing.Size(99, 27)
        Me.butStopSearch.TabIndex = 2
        Me.butStopSearch.Text = "Stop Search"
        Me.butStopSearch.UseVisualStyleBackColor = True
        '
        'butClearLog
        '
        Me.butClearLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.butClearLog.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.butClearLog.Location = New System.Drawing.Point(6, 214)
        Me.butClearLog.Name = "butClearLog"
        Me.butClearLog.Size = New System.Drawing.Size(87, 27)
        Me.butClearLog.TabIndex = 3
        Me.butClearLog.Text = "Clear Log"
        Me.butClearLog.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.status1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 256)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(528, 22)
        Me.StatusStrip1.TabIndex = 4
        Me.StatusStrip1.Text = "StatusStrip1"
        Me.StatusStrip1.Visible = False
        '
        'status1
        '
        Me.status1.Name = "status1"
        Me.status1.Size = New System.Drawing.Size(10, 17)
        Me.status1.Text = "."
        '
        'gridStations
        '
        Me.gridStations.AllowUserToAddRows = False
        Me.gridStations.AllowUserToDeleteRows = False
        Me.gridStations.AllowUserToOrderColumns = True
        Me.gridStations.AllowUserToResizeRows = False
        Me.gridStations.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridStations.AutoGenerateColumns = False
        Me.gridStations.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.gridStations.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.gridStations.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridStations.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.StationIdDataGridViewTextBoxColumn, Me.COMDataGridViewTextBoxColumn, Me.ModelDataGridViewTextBoxColumn, Me.AddressesDataGridViewCheckBoxColumn, Me.PCAddressDataGridViewTextBoxColumn, Me.StationAddressDataGridViewTextBoxColumn})
        Me.gridStations.DataMember = "Stations"
        Me.gridStations.DataSource = Me.ds
        Me.gridStations.GridColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.gridStations.Location = New System.Drawing.Point(3, 3)
        Me.gridStations.MultiSelect = False
        Me.gridStations.Name = "gridStations"
        Me.gridStations.RowHeadersVisible = False
        Me.gridStations.RowHeadersWidth = 20
        Me.gridStations.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridStations.Size = New System.Drawing.Size(503, 205)
        Me.gridStations.TabIndex = 5
        '
        'StationIdDataGridViewTextBoxColumn
        '
        Me.StationIdDataGridViewTextBoxColumn.DataPropertyName = "StationId"
        Me.StationIdDataGridViewTextBoxColumn.HeaderText = "Station Id"
        Me.StationIdDataGridViewTextBoxColumn.Name = "StationIdDataGridViewTextBoxColumn"
        Me.StationIdDataGridViewTextBoxColumn.ReadOnly = True
        Me.StationIdDataGridViewTextBoxColumn.Visible = False
        '
        'COMDataGridViewTextBoxColumn
        '
        Me.COMDataGridViewTextBoxColumn.DataPropertyName = "COM"
        Me.COMDataGridViewTextBoxColumn.HeaderText = "COM"
        Me.COMDataGridViewTextBoxColumn.Name = "COMDataGridViewTextBoxColumn"
        Me.COMDataGridViewTextBoxColumn.ReadOnly = True
        '
        'ModelDataGridViewTextBoxColumn
        '
        Me.ModelDataGridViewTextBoxColumn.DataPropertyName = "Model"
        Me.ModelDataGridViewTextBoxColumn.HeaderText = "Model"
        Me.ModelDataGridViewTextBoxColumn.Name = "ModelDataGridViewTextBoxColumn"
        Me.ModelDataGridViewTextBoxColumn.ReadOnly = True
        '
        'AddressesDataGridViewCheckBoxColumn
        '
        Me.AddressesDataGridViewCheckBoxColumn.DataPropertyName = "Addresses"
        Me.AddressesDataGridViewCheckBoxColumn.HeaderText = "Addresses?"
        Me.AddressesDataGridViewCheckBoxColumn.Name = "AddressesDataGridViewCheckBoxColumn"
        Me.AddressesDataGridViewCheckBoxColumn.ReadOnly = True
        '
        'PCAddressDataGridViewTextBoxColumn
        '
        Me.PCAddressDataGridViewTextBoxColumn.DataPropertyName = "PCAddress"
        Me.PCAddressDataGridViewTextBoxColumn.HeaderText = "PC Addr."
        Me.PCAddressDataGridViewTextBoxColumn.Name = "PCAddressDataGridViewTextBoxColumn"
        Me.PCAddressDataGridViewTextBoxColumn.ReadOnly = True
        '
        'StationAddressDataGridViewTextBoxColumn
        '
        Me.StationAddressDataGridViewTextBoxColumn.DataPropertyName = "StationAddress"
        Me.StationAddressDataGridViewTextBoxColumn.HeaderText = "Station Addr."
        Me.StationAddressDataGridViewTextBoxColumn.Name = "StationAddressDataGridViewTextBoxColumn"
        Me.StationAddressDataGridViewTextBoxColumn.ReadOnly = True
        '
        'ds
        '
        Me.ds.DataSetName = "NewDataSet"
        Me.ds.Tables.AddRange(New System.Data.DataTable() {Me.Stations})
        '
        'Stations
        '
        Me.Stations.Columns.AddRange(New System.Data.DataColumn() {Me.DataColumnStationId, Me.DataColumnCOM, Me.DataColumnModel, Me.DataColumnAddresses, Me.DataColumnStationAddress, Me.DataColumnPCAddress, Me.DataColumnSearchingTimestamp})
        Me.Stations.Constraints.AddRange(New System.Data.Constraint() {New System.Data.UniqueConstraint("Constraint1", New String() {"StationId"}, False)})
        Me.Stations.TableName = "Stations"
        '
        'DataColumnStationId
        '
        Me.DataColumnStationId.ColumnName = "StationId"
        Me.DataColumnStationId.ReadOnly = True
        '
        'DataColumnCOM
        '
        Me.DataColumnCOM.ColumnName = "COM"
        '
        'DataColumnModel
        '
        Me.DataColumnModel.ColumnName = "Model"
        '
        'DataColumnAddresses
        '
        Me.DataColumnAddresses.ColumnName = "Addresses"
        Me.DataColumnAddresses.DataType = GetType(Boolean)
        '
        'DataColumnStationAddress
        '
        Me.DataColumnStationAddress.ColumnName = "StationAddress"
        '
        'DataColumnPCAddress
        '
        Me.DataColumnPCAddress.ColumnName = "PCAddress"
        '
        'DataColumnSearchingTimestamp
        '
        Me.DataColumnSearchingTimestamp.ColumnName = "SearchingTimestamp"
        Me.DataColumnSearchingTimestamp.DataType = GetType(Date)
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.tabSearch)
        Me.TabControl1.Controls.Add(Me.tabLog)
        Me.TabControl1.Location = New System.Drawing.Point(0, 3)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(517, 275)
        Me.TabControl1.TabIndex = 6
        '
        'tabSearch
        '
        Me.tabSearch.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.tabSearch.Controls.Add(Me.Label1)
        Me.tabSearch.Controls.Add(Me.butConnect)
        Me.tabSearch.Controls.Add(Me.gridStations)
        Me.tabSearch.Controls.Add(Me.butSearch)
        Me.tabSearch.Controls.Add(Me.butStopSearch)
        Me.tabSearch.ForeColor = System.Drawing.Color.White
        Me.tabSearch.Location = New System.Drawing.Point(4, 24)
        Me.tabSearch.Name = "tabSearch"
        Me.tabSearch.Padding = New System.Windows.Forms.Padding(3)
        Me.tabSearch.Size = New System.Drawing.Size(509, 247)
        Me.tabSearch.TabIndex = 0
        Me.tabSearch.Text = "Search"
        '
        'butConnect
        '
        Me.butConnect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.butConnect.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.butConnect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.butConnect.Location = New System.Drawing.Point(407, 214)
        Me.butConnect.Name = "butConnect"
        Me.butConnect.Size = New System.Drawing.Size(99, 27)
        Me.butConnect.TabIndex = 6
        Me.butConnect.Text = "Connect"
        Me.butConnect.UseVisualStyleBackColor = True
        '
        'tabLog
        '
        Me.tabLog.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.tabLog.Controls.Add(Me.tbLog)
        Me.tabLog.Controls.Add(Me.butClearLog)
        Me.tabLog.ForeColor = System.Drawing.Color.White
        Me.tabLog.Location = New System.Drawing.Point(4, 24)
        Me.tabLog.Name = "tabLog"
        Me.tabLog.Padding = New System.Windows.Forms.Padding(3)
        Me.tabLog.Size = New System.Drawing.Size(509, 247)
        Me.tabLog.TabIndex = 1
        Me.tabLog.Text = "Log"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(269, 220)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(75, 15)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Searching...."
        Me.Label1.Visible = False
        '
        'FormSearch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(517, 278)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormSearch"
        Me.Text = "Search Connected Devices"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.gridStations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ds, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Stations, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.tabSearch.ResumeLayout(False)
        Me.tabSearch.PerformLayout()
        Me.tabLog.ResumeLayout(False)
        Me.tabLog.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents tbLog As TextBox
    Friend WithEvents butSearch As Button
    Friend WithEvents butStopSearch As Button
    Friend WithEvents butClearLog As Button
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents status1 As ToolStripStatusLabel
    Friend WithEvents gridStations As DataGridView
    Friend WithEvents ds As DataSet
    Friend WithEvents Stations As DataTable
    Friend WithEvents DataColumnStationId As DataColumn
    Friend WithEvents DataColumnCOM As DataColumn
    Friend WithEvents DataColumnModel As DataColumn
    Friend WithEvents DataColumnAddresses As DataColumn
    Friend WithEvents DataColumnStationAddress As DataColumn
    Friend WithEvents DataColumnPCAddress As DataColumn
    Friend WithEvents DataColumnSearchingTimestamp As DataColumn
    Friend WithEvents StationIdDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents COMDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents ModelDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents AddressesDataGridViewCheckBoxColumn As DataGridViewCheckBoxColumn
    Friend WithEvents PCAddressDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents StationAddressDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents tabSearch As TabPage
    Friend WithEvents tabLog As TabPage
    Friend WithEvents butConnect As Button
    Friend WithEvents Label1 As Label
End Class
