''' <summary>
''' Physical layer. It wraps the RoutinesLibrary serial port, passes each chunk of received bytes up
''' unchanged and reports port faults through ErrorSerialPort.
''' </summary>
Friend Class rs232_Stack_phl
    'First of all the transmision strategy is very simple. This is an analysis of the concept "a byte is sent in a 232 serial port". It is a real simplification of the problem. I think it would be better to create a more complex transmision layer in which we can "take a bussy state" and then EM_Port. with that I mean it wouldn't be asynchronous but it would be necessary to wait until enough time has passed or some response has arrived. For that I use a State Machine (see http://www.codeproject.com/cs/design/stateimplementation.asp)


#Region "Declarations"
    'Other variables
    Public WithEvents SerialPort_Int As RoutinesLibrary.IO.SerialPort
#Region "Eventos"

    ''' <summary>
    ''' Chunks carry no frame boundaries; the link layer rebuilds frames from them.
    ''' </summary>
    Friend Event DataReceived(ByRef Data() As Byte)    'To notify of the reception of a stream of bytes 
    Friend Event ErrorSerialPort(ByVal sMessage As String)  'Error in the serial port created by the operative system that is not resumable and that requires power down and power up of the controller
        ' * NOTA 1:  So1 it stops in the event  
        '    At the moment that any failure is detected in the serial port created by the operative system, but it does not break and creates automatically Again. 
        ' * NOTA 2:  The PPC monitors the serial port of the operative system, and will use a timer to verify that "this fault" has not occurred. If it takes place the port is created again. 
        '   If it is not able to be created again, there must be a demonstration message that the port is out of service and the power must be down and put up (re-take the battery). 
        '   The information about the possibility of creating the port must be notified 
        '   IF SOMETHING CHANGES IN THE SITUATION OF THE PORT, IMMEDIATELY.

#End Region

#End Region

#Region "Initialization"
    ' V1.2.0.0. Force the creation of the object as a serial port controller
    ' If the serial port needs to be initialized then, before creating the serial port controller instance, it is necessary to configure the serial port.
    ' Set the serial port reference (provided by the Robot module instead of provided by this module)
    Friend Sub New(ByRef Port As IO.Ports.SerialPort)

        ' Create a new session controller (The same that has to be disposed at the end)
        SerialPort_Int = New RoutinesLibrary.IO.SerialPort(Port)

    End Sub
    ' Bullet 3. V1.2.0.0. Initialization and serial port configuration. The port is created again by the initialization method.
    Friend Sub New(ByRef Port As IO.Ports.SerialPort, ByVal PortConfig As RoutinesLibrary.IO.SerialPortConfig)

        'Serial port configuration
        'V1.2.0.0.
        RoutinesLibrary.IO.SerialPort.ConfigPort(Port, PortConfig)
        ' Create a new session controller (The same that has to be disposed at the end)
        SerialPort_Int = New RoutinesLibrary.IO.SerialPort(Port)

    End Sub

#End Region

    ''' <summary>
    ''' Write exceptions are caught and raised as ErrorSerialPort, so callers never see an exception
    ''' from a write.
    ''' </summary>
    Friend Sub Port_Int_DataTransfered(ByRef Data() As Byte)
        Try
            SerialPort_Int.Write(Data)
        Catch ex As Exception
            RaiseEvent ErrorSerialPort("Error writing to serial port " + SerialPort_Int.BasePort.PortName + ": " + ex.Message)
        End Try
    End Sub

    'Destroyer code. According to PHLLib, destroy the thread of reading SerialPort. It is a way of telling which level is the lower able to destroy itself and up to a higher level able to destroy its lower levels.
    Friend Sub Eraser()
        Try
            ' If disposing fails, the reference is dropped and Finalize is skipped.
            SerialPort_Int.Dispose(True)
        Catch ex As Exception
            SerialPort_Int = Nothing
            Exit Sub    'If we can't destroy it it wasn't created before  
        End Try
        Finalize()
    End Sub
    ' Removed parameter (SerialPort). The reference to the serial port must be set by this module externally so the Serial port object is used.
    Private Sub SerialPort_Int_DataReceived() Handles SerialPort_Int.DataReceived
        ' At most 512 bytes are requested per event. A frame that straddles several reads is still
        ' rebuilt by the link layer, which keeps its state between chunks.
        Dim Data() As Byte 'Reception buffer

        'We create the em_port input buffer
        Data = SerialPort_Int.ReadBytesFromPort(512) 'Given that the reception only takes place if we have something in buffer we limit the buffer to 512 bytes

        'Given that nothing has been received or there is some error we notify that the em_port cannot be read
        If Data.Length > 0 Then
            ' An empty read is reported as a port error instead of being passed up.
            RaiseEvent DataReceived(Data)
        Else
            RaiseEvent ErrorSerialPort("Error reading serial port " + SerialPort_Int.BasePort.PortName + ": " + "No data in receiving buffer.")
        End If
    End Sub
End Class
