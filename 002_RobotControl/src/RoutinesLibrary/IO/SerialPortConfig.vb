' Holds serial-port settings in public fields. Both constructors call SetDefaults first, so every
' field has a value before any is overridden.
Namespace RoutinesLibrary.IO
Public Class SerialPortConfig

    Public BaudRate As Integer
    Public DataBits As Integer
    Public StopBits As System.IO.Ports.StopBits
    Public Parity As System.IO.Ports.Parity
    Public Handshake As System.IO.Ports.Handshake
    Public WriteBufferSize As Integer
    Public ReadBufferSize As Integer

    Public Sub New()
        SetDefaults()
    End Sub

    ''' <summary>
    ''' Only the baud rate and parity differ from the defaults, and a later call to SetDefaults
    ''' resets both.
    ''' </summary>
    Public Sub New(_baud As Integer, _parity As System.IO.Ports.Parity)
        SetDefaults()
        BaudRate = _baud
        Parity = _parity
    End Sub

    Public Sub SetDefaults()
        BaudRate = 19200
        DataBits = 8
        StopBits = System.IO.Ports.StopBits.One
        Parity = System.IO.Ports.Parity.None
        Handshake = System.IO.Ports.Handshake.None
        WriteBufferSize = 512
        ReadBufferSize = 512
    End Sub

End Class
End Namespace
