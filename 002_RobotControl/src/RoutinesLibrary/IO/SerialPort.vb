Namespace RoutinesLibrary.IO
''' <summary>
''' Wraps a System.IO.Ports.SerialPort. A reading thread polls the port and raises DataReceived
''' once bytes are waiting and the line has gone quiet, so a frame written at once arrives in one
''' read (Mono never raises the framework's own DataReceived event).
''' </summary>
Public Class SerialPort
    Private Const POLL_MS As Integer = 10

    Public ReadOnly BasePort As System.IO.Ports.SerialPort
    Private m_Reader As Threading.Thread
    Private m_Stop As Boolean = False

    Public Event DataReceived()

    Public Sub New(ByVal Port As System.IO.Ports.SerialPort)
        BasePort = Port
        If Not BasePort.IsOpen Then BasePort.Open()
        m_Reader = New Threading.Thread(AddressOf ReadLoop)
        m_Reader.IsBackground = True
        m_Reader.Start()
    End Sub

    ''' <summary>
    ''' Buffer sizes and handshake can only be set while the port is closed.
    ''' </summary>
    Public Shared Sub ConfigPort(ByVal Port As System.IO.Ports.SerialPort, ByVal Config As SerialPortConfig)
        Port.BaudRate = Config.BaudRate
        Port.DataBits = Config.DataBits
        Port.StopBits = Config.StopBits
        Port.Parity = Config.Parity
        If Not Port.IsOpen Then
            Port.Handshake = Config.Handshake
            Port.ReadBufferSize = Config.ReadBufferSize
            Port.WriteBufferSize = Config.WriteBufferSize
        End If
    End Sub

    Public Sub ConfigPort(ByVal Config As SerialPortConfig)
        ConfigPort(BasePort, Config)
    End Sub

    Private Sub ReadLoop()
        Dim previous As Integer = 0
        Dim handled As Integer = 0
        Do Until m_Stop
            Threading.Thread.Sleep(POLL_MS)
            Dim count As Integer
            Try
                count = BasePort.BytesToRead
            Catch ex As Exception
                count = 0
            End Try
            ' Raised once the count has not moved for one poll, and not again for bytes the
            ' handler left unread.
            If count > 0 AndAlso count = previous AndAlso count <> handled AndAlso Not m_Stop Then
                RaiseEvent DataReceived()
                Try
                    handled = BasePort.BytesToRead
                Catch ex As Exception
                    handled = 0
                End Try
                count = handled
            ElseIf count = 0 Then
                handled = 0
            End If
            previous = count
        Loop
    End Sub

    ''' <summary>
    ''' Returns the bytes waiting, at most MaxBytes, or an empty array when there are none.
    ''' </summary>
    Public Function ReadBytesFromPort(ByVal MaxBytes As Integer) As Byte()
        Try
            Dim count As Integer = Math.Min(BasePort.BytesToRead, MaxBytes)
            ' Read waits for data when none is there.
            If count <= 0 Then Return New Byte() {}
            Dim buffer(count - 1) As Byte
            count = BasePort.Read(buffer, 0, count)
            ReDim Preserve buffer(count - 1)
            Return buffer
        Catch ex As Exception
            Return New Byte() {}
        End Try
    End Function

    Public Sub Write(ByVal Data() As Byte)
        BasePort.Write(Data, 0, Data.Length)
    End Sub

    Public Sub Dispose(ByVal disposing As Boolean)
        m_Stop = True
        If m_Reader IsNot Nothing AndAlso m_Reader IsNot Threading.Thread.CurrentThread Then m_Reader.Join(200)
        If BasePort.IsOpen Then BasePort.Close()
    End Sub

End Class
End Namespace
