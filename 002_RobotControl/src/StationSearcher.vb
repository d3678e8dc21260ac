' Finds serial ports that lead to a station and reports each one it finds as connection data.
' CSearchManager holds a SearchDevicesUSB, passes on its events, and keeps the last status text.
' SearchConnectUSB is a state machine driven by a one-shot timer. StartSearch arms the timer, and
' each tick, taken under m_LockTimer, moves the machine through WaitSearch, Search, WaitACKofHS
' and RetryHS. Along the way it opens ports, sends handshake frames and closes ports again.
' Incoming bytes are parsed under a separate lock, and a reply can lead to RaiseNewConnection,
' which fills a CConnectionData and raises NewConnection.
Option Explicit On
Option Strict On
Option Infer On


''' <summary>
''' System to find serial comports used with Devices.
''' User don't need to know port name, only need know if connection is new.
''' </summary>
Public Class CSearchManager

    ''' <summary>
    ''' Setting this to Nothing is what makes isSearching return False; WithEvents lets the handlers
    ''' below forward its events.
    ''' </summary>
    Private WithEvents m_StationSearcherUSB As SearchDevicesUSB = Nothing
    ''' <summary>
    ''' Holds the text of the most recent Action event, so ComSearch can report the searcher's last
    ''' status without an event subscription.
    ''' </summary>
    Private com_search As String = ""

    Friend Event NewConnection(ByRef connectionData As CConnectionData)
    Public Event Action(ByVal sAction As String)

    ''' <summary>
    ''' Builds a new searcher each call; iSearchRepeat 0 is handed on unchanged, and in
    ''' SearchConnectUSB a repeat of 0 means passes never stop on their own.
    ''' </summary>
    Public Sub StartSearch(Optional iSearchRepeat As Integer = 0)

        m_StationSearcherUSB = New SearchDevicesUSB(iSearchRepeat)

    End Sub

    ''' <summary>
    ''' Erases the searcher before dropping it, so its timer and any open port are released; calling
    ''' it twice is harmless because of the Nothing check.
    ''' </summary>
    Public Sub StopSearch()

        If m_StationSearcherUSB IsNot Nothing Then

            m_StationSearcherUSB.Eraser()
            m_StationSearcherUSB = Nothing

        End If

    End Sub

    Public Function ComSearch() As String
        Return com_search
    End Function

    Public Function isSearching() As Boolean

        Return (m_StationSearcherUSB IsNot Nothing)

    End Function

    Private Sub StationSearcherUSB_NewConnection(ByRef connectionData As CConnectionData) Handles m_StationSearcherUSB.NewConnection

        RaiseEvent NewConnection(connectionData)

    End Sub

    Private Sub StationSearcherUSB_Action(ByVal sAction As String) Handles m_StationSearcherUSB.Action

        ' The text is stored before the event is raised, so a handler that calls ComSearch sees
        ' the same text it was given.
        com_search = sAction

        RaiseEvent Action(sAction)

    End Sub

End Class

''' <summary>
''' Describes one found connection: the port, both device addresses, the frame protocol and the
''' station model reported in the reply.
''' </summary>
Friend Class CConnectionData

    Public PortName As String = ""
    Public PCNumDevice As Byte = 0
    Public StationNumDevice As Byte = 0
    Public FrameProtocol As clsFrameRs232.EnumProtocolRs232 = clsFrameRs232.EnumProtocolRs232.Unknown
    Public StationModel As String = ""

    Public Sub New()
        Reset()
    End Sub

    ''' <summary>
    ''' Restores every field to its empty default (empty strings, zero addresses, Unknown protocol);
    ''' the constructor relies on it so both paths give the same starting values.
    ''' </summary>
    Public Sub Reset()
        PortName = ""
        PCNumDevice = 0
        StationNumDevice = 0
        FrameProtocol = clsFrameRs232.EnumProtocolRs232.Unknown
        StationModel = ""
    End Sub
End Class

Friend Class SearchConnectUSB
    Inherits CSearchConnect

    ''' <summary>
    ''' Pause between full passes over the port list, and the first delay after StartSearch.
    ''' </summary>
    Private Const MS_WAIT_SEARCH As Integer = 1000 ' Timer delay in FSM SEARCH
    ''' <summary>
    ''' Time given to each handshake to be answered before the next tick moves on.
    ''' </summary>
    Private Const MS_WAIT_ACK_HS As Integer = 100
    Private Const MS_WAIT_TORETRY As Integer = 100
    ''' <summary>
    ''' At 0, the retry check in WaitACKofHS holds at once for a zero counter, so a timeout goes
    ''' back to Search instead of to RetryHS.
    ''' </summary>
    Private Const MAX_REINTENTOS_HS As Integer = 0

    Dim m_PortsList As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
    ''' <summary>
    ''' Counts down from the last entry of m_PortsList; a negative value means the current pass has
    ''' run out of ports.
    ''' </summary>
    Private m_IndexPort As Integer

    Private WithEvents m_SerialPort_Int As RoutinesLibrary.IO.SerialPort = Nothing
    Private m_PortSearch As String = ""
    Private m_PortConfig As RoutinesLibrary.IO.SerialPortConfig = Nothing
    Private m_SearchRepeat As Integer = 0
    ''' <summary>
    ''' Number of passes started since the last stop; the first pass raises "Starting Search", and
    ''' the count is compared with m_SearchRepeat.
    ''' </summary>
    Private m_PortSearchingInList As Integer = 0
    ''' <summary>
    ''' Serializes timer ticks so two Elapsed callbacks cannot run the state machine at once.
    ''' </summary>
    Private m_LockTimer As Object = New Object

    Public Event NewConnection(ByRef connectionData As CConnectionData)
    Public Event Action(ByVal sAction As String)
    Friend Event NoConexion(ByVal sPort As String)

    Friend Sub New(ByRef RefPadre As SearchDevicesUSB)

        m_SearchingStatus.m_StatusConnect = CSearchConnect.StatusConnect.StopSearch

        ' AutoReset False makes each tick one-shot; the Elapsed handler has to restart the timer
        ' itself, and it can choose the next interval first.
        m_Timer_Search.Interval = MS_WAIT_SEARCH
        m_Timer_Search.AutoReset = False
        m_Timer_Search.Enabled = False

    End Sub

    ''' <summary>
    ''' Must come last: after the timer is set to Nothing, the handler's Nothing checks skip every
    ''' interval change and restart.
    ''' </summary>
    Friend Sub Eraser()
        StopSearch()
        m_Timer_Search.Dispose()
        m_Timer_Search = Nothing
    End Sub

    ''' <summary>
    ''' An empty Port searches every serial port on the computer, and a non-empty one limits the
    ''' search to that port; searchRepeat 0 allows unlimited passes. The first tick comes after
    ''' MS_WAIT_SEARCH, in WaitSearch.
    ''' </summary>
    Friend Sub StartSearch(Port As String, SerialPortConfig As RoutinesLibrary.IO.SerialPortConfig, ByVal searchRepeat As Integer)

        m_PortSearch = Port
        m_PortConfig = SerialPortConfig
        m_SearchRepeat = searchRepeat
        m_SearchingStatus.m_StatusConnect = CSearchConnect.StatusConnect.WaitSearch
        m_Timer_Search.Interval = MS_WAIT_SEARCH
        m_Timer_Search.Enabled = True

    End Sub

    Private Sub StopSearch()

        m_Timer_Search.Interval = MS_WAIT_SEARCH
        m_Timer_Search.Enabled = False

        m_SearchingStatus.m_StatusConnect = CSearchConnect.StatusConnect.StopSearch
        ' Closes the port so other objects can open it.
        If m_SerialPort_Int IsNot Nothing Then m_SerialPort_Int.Dispose(True)

        RaiseAction("Stopped Search")

    End Sub

    Private Sub Timer_Search_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles m_Timer_Search.Elapsed

        Dim blStartTimer As Boolean = True
        Dim portName As String = ""
        Dim aserialPort As System.IO.Ports.SerialPort
        Dim sAction As String = ""
        SyncLock m_LockTimer
            Dim newStatus As CSearchConnect.StatusConnect = Nothing

            Select Case m_SearchingStatus.m_StatusConnect

                Case CSearchConnect.StatusConnect.StopSearch
                    ' The timer is restarted from this state only for an open-ended search: no
                    ' fixed port and no limit on passes.
                    If m_PortSearch <> "" Then blStartTimer = False
                    If m_SearchRepeat <> 0 Then blStartTimer = False

                    RaiseAction("Stopped Search")
                    m_PortSearchingInList = 0

                Case CSearchConnect.StatusConnect.WaitSearch
                    ' Formamos la lista de puertos tomando el puerto pregrabado
                    If m_PortSearch = "" Then
                        ' Formamos la lista de puertos con todos los COMs del ordenador
                        m_PortsList = My.Computer.Ports.SerialPortNames
                    Else
                        Dim newlist As New List(Of String)
                        newlist.Add(m_PortSearch)
                        m_PortsList = New System.Collections.ObjectModel.ReadOnlyCollection(Of String)(newlist)
                    End If

                    m_PortSearchingInList = m_PortSearchingInList + 1 ' check from the second time
                    If m_PortSearchingInList = 1 Then RaiseAction("Starting Search")

                    ' Clears the connection variables and closes the port left open by the
                    ' previous attempt.
                    m_SearchingStatus.Reset() ' Reseteamos las variables de conección, release the port for the rest of objects
                    If m_SerialPort_Int IsNot Nothing Then m_SerialPort_Int.Dispose(True)
                    ' An empty port list gives -1 here, so the next Search tick goes straight to
                    ' the end-of-pass branch.
                    m_IndexPort = m_PortsList.Count - 1

                    newStatus = CSearchConnect.StatusConnect.Search
                    If m_Timer_Search IsNot Nothing Then m_Timer_Search.Interval = MS_WAIT_ACK_HS

                Case CSearchConnect.StatusConnect.Search
                    Try
                        If m_SerialPort_Int IsNot Nothing Then m_SerialPort_Int.Dispose(True)

                        ' Per port, the first handshake goes out with the protocol still as left
                        ' by Reset. On the next tick, with a port name now recorded, the protocol
                        ' switches to Addresses at address 1. The address then rises by one each
                        ' tick, and once it has reached &H63 (99) the port is finished. Example:
                        ' after addresses 1, 2 … 99 have been tried on COM5, the next tick moves
                        ' to the port before it in the list.
                        If m_SearchingStatus.m_Conection_FrameProtocol = clsFrameRs232.EnumProtocolRs232.Unknown Then
                            ' First time in this port.
                            ' If there is a new port, check user address. Set Addresses protocol and address
                            If m_SearchingStatus.m_PortName <> "" Then
                                m_SearchingStatus.m_Conection_FrameProtocol = clsFrameRs232.EnumProtocolRs232.Addresses
                                m_SearchingStatus.m_stationNumDevice = &H1
                            End If
                        ElseIf m_SearchingStatus.m_stationNumDevice < &H63 Then
                            ' Check protocol by address
                            m_SearchingStatus.m_stationNumDevice = m_SearchingStatus.m_stationNumDevice + CByte(&H1)
                        Else
                            ' This port is finished, get next port
                            m_IndexPort = m_IndexPort - 1

                            m_SearchingStatus.Reset() ' Reseteamos las variables de conección
                        End If

                        ' Example: m_SearchRepeat 2 stops during the second pass once all ports
                        ' are done. StopSearch has already disabled the timer, and Exit Sub leaves
                        ' the SyncLock with the lock released and the timer not restarted.
                        If m_IndexPort < 0 Then
                            ' Can't find a match in this search, wait new searching, unless the
                            ' passes asked for are done
                            If m_SearchRepeat <> 0 AndAlso m_PortSearchingInList >= m_SearchRepeat Then
                                StopSearch()
                                Exit Sub
                            End If
                            newStatus = CSearchConnect.StatusConnect.WaitSearch
                            If m_Timer_Search IsNot Nothing Then m_Timer_Search.Interval = MS_WAIT_SEARCH
                        Else
                            ' Open next port in list
                            portName = m_PortsList(m_IndexPort)

                            sAction = "Searching port: " & portName & " Protocol: " &
                                      [Enum].GetName(GetType(clsFrameRs232.EnumProtocolRs232), m_SearchingStatus.m_Conection_FrameProtocol) &
                                      " Target Address: " & m_SearchingStatus.m_stationNumDevice.ToString

                            RaiseAction(sAction)

                            aserialPort = New System.IO.Ports.SerialPort()
                            aserialPort.PortName = portName
                            m_SerialPort_Int = New RoutinesLibrary.IO.SerialPort(aserialPort)
                            m_SerialPort_Int.ConfigPort(m_PortConfig)
                            m_SearchingStatus.m_PortName = portName

                            ' Leftover bytes and frame state from the previous attempt are
                            ' cleared, so a late reply cannot be taken as an answer to this
                            ' handshake.
                            m_MessagesFIFOIn.Reset() ' Reset messages from the port before Handshake
                            m_FrameDataIn.Reset(m_SearchingStatus.m_Conection_FrameProtocol)
                            m_FrameDataOut.Reset(m_SearchingStatus.m_Conection_FrameProtocol)

                            ' iniciamos el timer para enviar el ultimo caracter
                            If m_Timer_Search IsNot Nothing Then m_Timer_Search.Interval = MS_WAIT_ACK_HS

                            ' The state is chosen before sending, so a write that throws is
                            ' handled by the Catch below, which overrides it with Search.
                            newStatus = CSearchConnect.StatusConnect.WaitACKofHS
                            SendHandshake(m_SearchingStatus.m_Conection_FrameProtocol, m_SearchingStatus.m_pcNumDevice, m_SearchingStatus.m_stationNumDevice)
                        End If
                    Catch ex As Exception
                        newStatus = CSearchConnect.StatusConnect.Search
                        If m_Timer_Search IsNot Nothing Then m_Timer_Search.Interval = MS_WAIT_ACK_HS
                        If m_SerialPort_Int IsNot Nothing Then m_SerialPort_Int.Dispose(True)

                        ' A port that cannot be opened or written is left for the next one.
                        m_IndexPort = m_IndexPort - 1
                        m_SearchingStatus.Reset()
                    End Try

                ' A tick here means the handshake window has passed with no accepted reply; the
                ' port is closed and the scan goes on from Search.
                Case CSearchConnect.StatusConnect.WaitACKofHS
                    ' Pasamos a hacer otra transmision, sin comprimir
                    newStatus = CSearchConnect.StatusConnect.Search
                    If m_Timer_Search IsNot Nothing Then m_Timer_Search.Interval = MS_WAIT_ACK_HS
                    If m_SerialPort_Int IsNot Nothing Then m_SerialPort_Int.Dispose(True)

                    If m_SearchingStatus.m_iReintentosHS >= MAX_REINTENTOS_HS Then
                        ' Se ha superado el numero de intentos, si estábamos buscando según
                        ' nuestros datos de configuración lo paramos y generamos el evento
                        ' sino seguimos haciendo búsqueda por el resto de puertos
                        ' Los intentos se resetearán cuando cambiemos de puerto serie
                        m_SearchingStatus.m_iReintentosHS = 0
                        ' With a fixed port, one unanswered handshake ends the search: NoConexion
                        ' is raised, and the timer is left stopped because blStartTimer is False.
                        If m_PortSearch <> "" Then
                            RaiseEvent NoConexion(m_PortSearch)
                            newStatus = CSearchConnect.StatusConnect.StopSearch
                            blStartTimer = False
                        End If
                    Else
                        ' Repetimos la transmision del Handshake
                        If m_Timer_Search IsNot Nothing Then m_Timer_Search.Interval = MS_WAIT_TORETRY
                        newStatus = CSearchConnect.StatusConnect.RetryHS
                    End If

                ' Reopens the port recorded for the current attempt and sends the same handshake
                ' again with the same protocol and address, counting the retry.
                Case CSearchConnect.StatusConnect.RetryHS
                    Try
                        m_SearchingStatus.m_iReintentosHS += 1

                        aserialPort = New System.IO.Ports.SerialPort()
                        portName = m_SearchingStatus.m_PortName
                        aserialPort.PortName = portName
                        m_SerialPort_Int = New RoutinesLibrary.IO.SerialPort(aserialPort)
                        m_SerialPort_Int.ConfigPort(m_PortConfig)

                        m_MessagesFIFOIn.Reset() ' Reset messages from the port before Handshake
                        m_FrameDataIn.Reset(m_SearchingStatus.m_Conection_FrameProtocol)
                        m_FrameDataOut.Reset(m_SearchingStatus.m_Conection_FrameProtocol)

                        ' iniciamos el timer para enviar el ultimo caracter
                        If m_Timer_Search IsNot Nothing Then m_Timer_Search.Interval = MS_WAIT_ACK_HS

                        newStatus = CSearchConnect.StatusConnect.WaitACKofHS
                        SendHandshake(m_SearchingStatus.m_Conection_FrameProtocol, m_SearchingStatus.m_pcNumDevice, m_SearchingStatus.m_stationNumDevice)

                    Catch ex As Exception

                        newStatus = CSearchConnect.StatusConnect.Search
                        If m_Timer_Search IsNot Nothing Then m_Timer_Search.Interval = MS_WAIT_ACK_HS
                        If m_SerialPort_Int IsNot Nothing Then m_SerialPort_Int.Dispose(True)

                    End Try

            End Select

            ' Each case decides newStatus, and it is stored here in one place once the case has
            ' finished.
            m_SearchingStatus.m_StatusConnect = newStatus

            Try
                ' Restarts the one-shot timer unless a case asked to stop; an exception from
                ' Start, such as one on a timer already disposed by Eraser, is ignored.
                If blStartTimer And m_Timer_Search IsNot Nothing Then m_Timer_Search.Start()
            Catch ex As Exception

            End Try

        End SyncLock
    End Sub

    Private Sub SendHandshake(ByVal frameProtocol As clsFrameRs232.EnumProtocolRs232,
                              SourceAddress As Byte, TargetAddress As Byte)

        ' EncodeFrame is given an empty array rather than Nothing, since the handshake carries no
        ' data.
        Dim data() As Byte = {} ' Handshake doesn't requires data, but is empty non-null array
        ' Resets the outgoing frame to the protocol under test before encoding, so the frame is
        ' built in that protocol's format.
        m_FrameDataOut.Reset(frameProtocol)
        m_FrameDataOut.EncodeFrame(data, SourceAddress, TargetAddress, "R", RS232_HS)
        SendBytes(m_FrameDataOut.GetFrame())

    End Sub

    Private Sub SerialPort_Int_DataReceived() Handles m_SerialPort_Int.DataReceived

        ' Parsing uses its own lock, separate from m_LockTimer, so received data is handled one
        ' batch at a time even while a timer tick is running.
        SyncLock m_LockParseDataReceived
            ParseDataReceived()
        End SyncLock

    End Sub

    Protected Overrides Sub SendBytes(_bytes() As Byte)

        m_SerialPort_Int.Write(_bytes)

    End Sub

    Protected Overrides Function ReadBytes(Optional numBytes As Integer = -1) As Byte()

        ' Any count below 1, including the default -1, reads up to 512 bytes.
        If numBytes < 1 Then
            ReadBytes = m_SerialPort_Int.ReadBytesFromPort(512)
        Else
            ReadBytes = m_SerialPort_Int.ReadBytesFromPort(numBytes)
        End If

    End Function

    Protected Overrides Sub RaiseAction(sAction As String)

        RaiseEvent Action(sAction)

    End Sub

    ''' <summary>
    ''' The port name is read before Dispose so it can be reported, and the port is then closed so
    ''' the receiver of NewConnection can open it. When the model is rejected, the port is closed
    ''' and the timer is restarted with the short interval, so the scan continues.
    ''' </summary>
    Protected Overrides Sub RaiseNewConnection(Protocol As clsFrameRs232.EnumProtocolRs232, sStationModel As String, pcDevice As Byte, stationDevice As Byte)
        If CheckStationModel(sStationModel) Then
            Dim connectionData As CConnectionData = New CConnectionData()
            connectionData.PortName = m_SerialPort_Int.BasePort.PortName
            connectionData.PCNumDevice = pcDevice
            connectionData.StationNumDevice = stationDevice
            connectionData.FrameProtocol = Protocol
            connectionData.StationModel = sStationModel

            m_SerialPort_Int.Dispose(True)

            RaiseEvent NewConnection(connectionData)
        Else
            ' Model don't match
            m_SerialPort_Int.Dispose(True)
            m_Timer_Search.Stop()
            m_Timer_Search.Interval = MS_WAIT_ACK_HS
            m_Timer_Search.Start()
        End If
    End Sub

    Protected Overrides Sub CloseConnection()

        m_SerialPort_Int.Dispose(True)

    End Sub

End Class
