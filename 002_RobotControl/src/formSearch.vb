' A dialog that runs a CSearchManager search for stations, lists each one reported in the
' "Stations" table of the dataset shown in the grid, and hands the chosen row back through
' selectedDiscoveredStation by setting DialogResult to OK. Each time the form becomes visible, the
' selection is reset and a new searcher is created. Closing stops any running search and drops the
' searcher. Searcher events may arrive on another thread, so both handlers re-enter themselves on
' the UI thread through Invoke before they touch any control.
Imports RobotSnifferDLL

Public Class FormSearch
    ''' <summary>
    ''' Holds the station the owner reads once the dialog returns; Reset sets every field back to an
    ''' empty string, zero or False, and runs on each showing and whenever a grid row cannot be
    ''' read.
    ''' </summary>
    Public Class cDiscoveredStation
        Public PortName As String = ""
        Public PCNumDevice As Byte = 0
        Public StationNumDevice As Byte = 0
        Public FrameProtocolAddress As Boolean = False
        Public StationModel As String = ""

        Public Sub New()
            Reset()
        End Sub

        Public Sub Reset()
            PortName = ""
            PCNumDevice = 0
            StationNumDevice = 0
            FrameProtocolAddress = False
            StationModel = ""
        End Sub

    End Class

    ''' <summary>
    ''' Public so the owner can read it after the dialog returns; because it is reset on each
    ''' showing, a dialog closed without Connect leaves it empty.
    ''' </summary>
    Public selectedDiscoveredStation As New cDiscoveredStation

    ''' <summary>
    ''' Declared WithEvents, so the Handles clauses for NewConnection and Action attach when an
    ''' instance is assigned and detach when it is set to Nothing.
    ''' </summary>
    Private WithEvents m_searcher As CSearchManager = Nothing

    ''' <summary>
    ''' Runs each time the dialog is shown: the same instance is shown again, and Load runs once.
    ''' </summary>
    Private Sub FormSearch_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged
        If Not Visible Then Exit Sub
        selectedDiscoveredStation.Reset()
        ' A new searcher is needed on each showing because FormClosing sets the field to Nothing.
        m_searcher = New CSearchManager
    End Sub

    Private Sub FormSearch_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Shown with ShowDialog, the form is only hidden when it closes, so the same instance can
        ' be shown again. (Cancelling the close and hiding it instead leaves the owner disabled
        ' under Mono.) Any running search is stopped and the searcher dropped.
        If m_searcher IsNot Nothing Then
            If m_searcher.isSearching() Then
                m_searcher.StopSearch()
            End If
        End If
        m_searcher = Nothing
    End Sub

    Private Sub butSearch_Click(sender As Object, e As EventArgs) Handles butSearch.Click
        If m_searcher IsNot Nothing Then
            Label1.Visible = True
            ' The table is emptied first so that the grid shows only the stations found by this
            ' search.
            clearStations()
            m_searcher.StartSearch(1)
        End If
    End Sub

    Private Sub butStopSearch_Click(sender As Object, e As EventArgs) Handles butStopSearch.Click
        Label1.Visible = False
        If m_searcher IsNot Nothing Then
            If m_searcher.isSearching() Then
                m_searcher.StopSearch()
            End If
        End If
    End Sub

    Private Sub StationSearcherUSB_NewConnection(ByRef connectionData As CConnectionData) Handles m_searcher.NewConnection
        'Gestione Invoke, multitasking
        If Me.InvokeRequired Then
            ' Invoke blocks until the same handler has run on the UI thread, and the second call
            ' skips this branch.
            Dim d As New CSearchManager.NewConnectionEventHandler(AddressOf StationSearcherUSB_NewConnection)
            Me.Invoke(d, New Object() {connectionData})
            Exit Sub
        End If

        Try
            ' Addresses and any unlisted protocol log the same line with the station address; only
            ' NoAddresses leaves it out.
            Select Case connectionData.FrameProtocol
                Case Is = clsFrameRs232.EnumProtocolRs232.Addresses
                    log(String.Format("COM: {0} - Model: {1} - Protocol: {2} - Station address: {3}", _
                                      connectionData.PortName,
                                      connectionData.StationModel,
                                      connectionData.FrameProtocol,
                                      connectionData.StationNumDevice.ToString))
                Case Is = clsFrameRs232.EnumProtocolRs232.NoAddresses
                    log(String.Format("COM: {0} - Model: {1} - Protocol: {2}", _
                                      connectionData.PortName,
                                      connectionData.StationModel,
                                      connectionData.FrameProtocol))
                Case Else
                    log(String.Format("COM: {0} - Model: {1} - Protocol: {2} - Station address: {3}", _
                                      connectionData.PortName,
                                      connectionData.StationModel,
                                      connectionData.FrameProtocol,
                                      connectionData.StationNumDevice.ToString))
            End Select

            ' Every report is logged, but addStation lists a station only once per search.
            addStation(connectionData)

        Catch ex As Exception
            log("Exception in NewConnection: " & ex.Message)
        End Try
    End Sub

    Private Sub addStation(ByRef connectionData As CConnectionData)
        Dim stationId As String = buildStationId(connectionData)
        Dim ds_table As DataTable = ds.Tables("Stations")
        Dim rows() As DataRow
        Dim row As DataRow
        ' Single quotes are doubled because DataTable.Select takes a filter expression, so a quote
        ' inside a port name or model would otherwise end the string literal early.
        rows = ds_table.Select("StationId = '" & stationId.Replace("'", "''") & "'")
        If rows.Length = 0 Then
            row = ds_table.NewRow()
            row("StationId") = stationId
            row("COM") = connectionData.PortName
            row("Model") = connectionData.StationModel
            ' Stores the Boolean result of the comparison, which setDiscoveredStationFromRow later
            ' reads to decide whether to parse the address columns.
            row("Addresses") = connectionData.FrameProtocol = clsFrameRs232.EnumProtocolRs232.Addresses
            If connectionData.FrameProtocol = clsFrameRs232.EnumProtocolRs232.Addresses Then
                row("StationAddress") = connectionData.StationNumDevice.ToString
                row("PCAddress") = connectionData.PCNumDevice.ToString
            Else
                ' These empty strings are never parsed, because the Addresses column is False for
                ' such rows.
                row("StationAddress") = ""
                row("PCAddress") = ""
            End If
            ds_table.Rows.Add(row)
        End If
    End Sub

    Private Sub clearStations()
        Dim ds_table As DataTable = ds.Tables("Stations")
        ds_table.Rows.Clear()
    End Sub

    ''' <summary>
    ''' Joins port, model, protocol, PC number and station number with "#". For example, port
    ''' "COM3", model "M1", PC 1 and station 2 give "COM3#M1#&lt;protocol text&gt;#1#2", so the same
    ''' station on another port or address counts as new.
    ''' </summary>
    Private Function buildStationId(connectionData As CConnectionData) As String
        Return Trim(connectionData.PortName) & "#" & _
               Trim(connectionData.StationModel) & "#" & _
               Trim(connectionData.FrameProtocol) & "#" & _
               Trim(connectionData.PCNumDevice.ToString & "#" & _
                    Trim(connectionData.StationNumDevice.ToString))
    End Function

    Private Sub StationSearcherUSB_Action(sAction As String) Handles m_searcher.Action
        'Gestione Invoke, multitasking
        If Me.InvokeRequired Then
            Dim d As New CSearchManager.ActionEventHandler(AddressOf StationSearcherUSB_Action)
            Me.Invoke(d, New Object() {sAction})
            Exit Sub
        End If

        Dim item As String
        item = "Action: " & sAction
        ' The searcher raises "Stopped Search" when a search ends, by itself or by Stop Search.
        If sAction.Equals("Stopped Search") Then
            Label1.Visible = False
        End If

        Try
            log(item)
            status(item)
        Catch ex As Exception
            status("Exception in Action: " & ex.Message)
        End Try

    End Sub

    Private Sub butClearLog_Click(sender As Object, e As EventArgs) Handles butClearLog.Click
        tbLog.Clear()
    End Sub
    Private Sub log(ByVal sText As String)
        tbLog.AppendText(sText & vbNewLine)
    End Sub
    Private Sub status(ByVal sText As String)
        status1.Text = sText
    End Sub

    Private Sub gridStations_CellDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridStations.CellDoubleClick
        ' Connect falls back to Rows(0), so an empty grid has to be caught here first.
        If gridStations.Rows.Count = 0 Then
            Exit Sub
        End If

        Connect()
    End Sub

    Private Sub setDiscoveredStationFromRow(rowView As DataGridViewRow)
        If gridStations.Rows.Count = 0 Then
            Exit Sub
        End If

        Try
            ' The cast relies on the grid being bound to the Stations table, so that each grid row
            ' wraps a DataRowView.
            Dim row As DataRow = CType(rowView.DataBoundItem, DataRowView).Row
            selectedDiscoveredStation.PortName = row("COM")
            selectedDiscoveredStation.StationModel = row("Model")
            If row("Addresses") = True Then
                selectedDiscoveredStation.FrameProtocolAddress = True
                ' The address text was written from a Byte, so CInt gives a value in the range 0
                ' to 255. A value outside that range would throw on assignment to the Byte field
                ' and be caught below.
                selectedDiscoveredStation.StationNumDevice = CInt(row("StationAddress"))
                selectedDiscoveredStation.PCNumDevice = CInt(row("PCAddress"))
            Else
                selectedDiscoveredStation.FrameProtocolAddress = False
                selectedDiscoveredStation.StationNumDevice = 0
                selectedDiscoveredStation.PCNumDevice = 0
            End If
        Catch ex As Exception
            ' Errors while reading the row end up here, for example a null cell or a failed
            ' conversion.
            MsgBox("Error in setDiscoveredStationFromRow: " & ex.Message)
            ' No station is handed on from a row that could not be read.
            selectedDiscoveredStation.Reset()
            Exit Sub
        End Try
    End Sub

    Private Sub Connect()
        ' MultiSelect is off with full-row selection, so at most one row is selected. With none
        ' (Mono's grid selects no row by itself) the first row is the one, as on Windows.
        Dim rowView As DataGridViewRow = If(gridStations.SelectedRows.Count > 0, gridStations.SelectedRows(0), gridStations.Rows(0))
        setDiscoveredStationFromRow(rowView)
        ' Setting DialogResult on a form shown with ShowDialog closes it, which runs FormClosing
        ' and stops the search.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub butConnect_Click(sender As Object, e As EventArgs) Handles butConnect.Click
        ' Without rows there is nothing to hand back, and Connect would fail on Rows(0).
        If gridStations.Rows.Count = 0 Then
            Exit Sub
        End If

        Connect()
    End Sub
End Class
