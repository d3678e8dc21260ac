' Wraps one rs232_Stack_dll, built from the given port, address and debug settings and held
' WithEvents, and frees it in Eraser.
Imports System.IO.Ports

Friend Class rs232_ControlStackPort
    Private WithEvents rs232_Stack_dll_Int As rs232_Stack_dll

    Public Sub New(ByRef SerialPort As SerialPort, ByVal LocalAddress As Byte, ByVal WithAddresses As Boolean, ByVal pInitialDebugLowlevel As Boolean)
        rs232_Stack_dll_Int = New rs232_Stack_dll(SerialPort, LocalAddress, WithAddresses, pInitialDebugLowlevel)
    End Sub

    Public Sub ConnectStation()

    End Sub
    'End of device: destroing refereces
    Friend Sub Eraser()
        ' Call Eraser only once, since a second call finds this field already set to Nothing.
        rs232_Stack_dll_Int.Eraser()
        rs232_Stack_dll_Int = Nothing
        Finalize()
    End Sub

End Class
