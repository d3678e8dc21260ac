' Base for finding a device on a serial port: derived classes supply the byte transport,
' connection closing and notifications, while this class holds the handshake state in
' m_SearchingStatus and paces it with m_Timer_Search. ParseDataReceived decodes incoming bytes
' through m_FrameDataIn into m_MessagesFIFOIn and reports a station that acknowledged the
' handshake code. It then either keeps waiting for the rest of a frame or returns to Search with a
' short timer interval.
Imports System.Timers

Friend MustInherit Class CSearchConnect

    Protected Const ASCII_STX As Byte = 2 '0x02

#Region "Constructor"
    Protected Sub New()
    End Sub

#End Region

#Region "Definitios_Devices"
    Protected Const RS232_HS As String = "SMN"
    Protected Const MS_NEW_SEARCH As Integer = 100

    ''' <summary>
    ''' m_StatusConnect starts as Nothing, which is 0, so a new searchingStatus is in StopSearch.
    ''' </summary>
    Protected Enum StatusConnect As Byte
        StopSearch = 0
        WaitSearch
        Search
        WaitACKofHS
        RetryHS
    End Enum


    Protected Class searchingStatus
        Public m_PortName As String
        Public m_StatusConnect As StatusConnect = Nothing
        Public m_iReintentosHS As Integer = 0
        Public m_Conection_FrameProtocol As clsFrameRs232.EnumProtocolRs232 = Nothing
        Public m_pcNumDevice As Byte = 0
        Public m_stationNumDevice As Byte

        Public Sub New()
            Reset()
            m_pcNumDevice = 0
        End Sub
        ''' <summary>
        ''' Leaves m_StatusConnect and m_pcNumDevice untouched, so a caller resetting between
        ''' attempts must set the state itself.
        ''' </summary>
        Public Sub Reset()
            m_PortName = ""
            m_iReintentosHS = 0
            m_Conection_FrameProtocol = clsFrameRs232.EnumProtocolRs232.Unknown
            m_stationNumDevice = 0

        End Sub

    End Class

    ''' <summary>
    ''' Compares each character by ordinal value with '/' to 'z' inclusive, so digits and letters
    ''' pass while spaces and characters above 'z' fail; an empty string returns True.
    ''' </summary>
    Protected Function CheckStationModel(ByVal sStationModel As String) As Boolean

        For Each item As Char In sStationModel
            If item < "/"c Or item > "z"c Then
                Return False
            End If
        Next
        Return True

    End Function

    Protected Sub ParseDataReceived()
        Dim bConnected As Boolean
        Dim bytesIn() As Byte
        Dim sStationModel As String

        ' Only WaitACKofHS is handled; in every other state the call does nothing.
        Select Case m_SearchingStatus.m_StatusConnect
            Case StatusConnect.WaitACKofHS
                bytesIn = ReadBytes()
                ' Empty input, or input not starting with STX, leaves bConnected at its default
                ' False, which leads to closing the connection and searching again.
                If bytesIn.Length > 0 AndAlso bytesIn(0) = ASCII_STX Then
                    m_FrameDataIn.DecodeCheckReceivedData(bytesIn, m_MessagesFIFOIn, False)
                    If m_MessagesFIFOIn.Number > 0 Then
                        bConnected = False
                        For Each message As FIFO_MessagesRs232.Message In m_MessagesFIFOIn.GetTable
                            Dim sControlCode As String = RoutinesLibrary.Data.DataType.StringUtils.ByteArrayToASCIIString(message.ControlCode)
                            ' The first message that is an ACK with the handshake code wins; later
                            ' ones are discarded by the Reset below.
                            If message.ControlHeader = clsFrameRs232.CONTROL_ACK And sControlCode = RS232_HS Then
                                sStationModel = Trim(System.Text.Encoding.UTF8.GetString(message.Datos))
                                bConnected = True
                                RaiseNewConnection(m_SearchingStatus.m_Conection_FrameProtocol, sStationModel, m_SearchingStatus.m_pcNumDevice, m_SearchingStatus.m_stationNumDevice)
                                Exit For
                            End If
                        Next
                        m_MessagesFIFOIn.Reset()
                    Else
                        ' No whole message yet but part of a frame is buffered: Stop then Start
                        ' restarts the countdown at the current interval so more bytes can arrive.
                        If m_FrameDataIn.GetFrame().Length > 0 Then
                            m_SearchingStatus.m_StatusConnect = StatusConnect.WaitACKofHS
                            m_Timer_Search.Stop()
                            m_Timer_Search.Start()
                            Exit Sub
                        End If
                        bConnected = False
                    End If
                End If

                If Not bConnected Then
                    CloseConnection()
                    m_SearchingStatus.m_StatusConnect = StatusConnect.Search
                    m_Timer_Search.Stop()
                    m_Timer_Search.Interval = MS_NEW_SEARCH
                    m_Timer_Search.Start()
                    Exit Sub
                End If

                ' A successful handshake also returns to Search with the 100 ms interval.
                m_SearchingStatus.m_StatusConnect = StatusConnect.Search
                m_Timer_Search.Stop()
                m_Timer_Search.Interval = MS_NEW_SEARCH
                m_Timer_Search.Start()
        End Select
    End Sub

    Protected m_SearchingStatus As New searchingStatus
    Protected m_FrameDataIn As New clsFrameRs232(clsFrameRs232.EnumProtocolRs232.NoAddresses)
    Protected m_FrameDataOut As New clsFrameRs232(clsFrameRs232.EnumProtocolRs232.NoAddresses)


    Protected m_MessagesFIFOIn As New FIFO_MessagesRs232
    Protected WithEvents m_Timer_Search As New System.Timers.Timer
    Protected m_LockParseDataReceived As New Object

    Protected MustOverride Sub SendBytes(ByVal _bytes() As Byte)
    Protected MustOverride Sub RaiseNewConnection(ByVal Protocol As clsFrameRs232.EnumProtocolRs232, ByVal sStationModel As String, ByVal pcDevice As Byte, ByVal stationDevice As Byte)
    Protected MustOverride Sub RaiseAction(ByVal sAction As String)
    Protected MustOverride Sub CloseConnection()
    Protected MustOverride Function ReadBytes(Optional ByVal numBytes As Integer = -1) As Byte()

#End Region

End Class
