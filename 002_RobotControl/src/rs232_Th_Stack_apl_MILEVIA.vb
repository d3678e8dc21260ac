' Runs a serial command stack for one target address on its own STA thread and relays its traffic
' and state to the caller. The constructor hands the stack and address to a helper object. The
' helper's method, run on the new thread, builds the rs232_Stack_apl_MILEVIA instance and passes
' it back through the PasaRefHijo event. Once that reference is stored, the child's events are
' relayed outward, and Send, StopCom and RestartCom go straight to it. A private Connect flag
' gates sending: it turns on when the first response matching the maintenance command arrives and
' turns off on a serial port error.
Option Strict On
Option Explicit On

Class rs232_Th_Stack_apl_MILEVIA
    Private ThreadHijo As Threading.Thread
    Private WithEvents InstanciaHijo As rs232_Stack_apl_MILEVIA_Base
    Private WithEvents NewInstanciaHijo As rs232_Stack_apl_MILEVIA
    ''' <summary>
    ''' Sending is allowed only while this is True or low-level debug is on; the response and error
    ''' handlers below change it.
    ''' </summary>
    Private Connect As Boolean = False

    Public Enum EnumConnectError
        TIME_OUT 'No pudo conectar
        ERROR_DLL 'Se desconecto del puerto
        ERROR_PHL 'Error en el puerto de entrada/salida
        FORMAT 'Sin utilizar
        RESET 'Reset Master
    End Enum
    Public Event ReceivedResponse(ByVal NumStream As UInteger, ByVal ControlHeader As Byte, ByVal ControlCode() As Byte, ByVal Datos() As Byte)
    Public Event ReceivedResponseLowLevel(ByVal bOk As Boolean, ByVal RawFrame() As Byte, Origen As Byte, ByVal ControlHeader As Byte, ByVal ControlCode() As Byte, ByVal Datos() As Byte)
    Public Event SentLowLevel(ByVal RawFrame() As Byte, Target As Byte, ByVal ControlHeader As Byte, ByVal ControlCode() As Byte, ByVal Datos() As Byte)
    Public Event ErrorSerialPort(NumError As EnumConnectError, sMessage As String)
    Public Event Connected()

    Public Sub New(stack_dll As rs232_Stack_dll, TargetAddress As Byte)

        InstanciaHijo = New rs232_Stack_apl_MILEVIA_Base(stack_dll, TargetAddress, Me)

        ' The child stack is built on this thread, not in the constructor, so NewInstanciaHijo
        ' stays Nothing until PasaRefHijo has been handled; members that use it depend on that
        ' having happened.
        ThreadHijo = New Threading.Thread(AddressOf InstanciaHijo.CrearNuevoProceso)
        ThreadHijo.SetApartmentState(Threading.ApartmentState.STA)
        ThreadHijo.Start()
    End Sub

    ''' <summary>
    ''' Returns 0 without sending when not connected and low-level debug is off; otherwise
    ''' CommandStr is sent as ASCII bytes with Datos, and the child's return value is passed back.
    ''' </summary>
    Public Function Send(CommandStr As String, DeviceInt As Byte, Datos() As Byte) As UInteger
        If Connect Or NewInstanciaHijo.GetDebugLowLevel Then
            Return NewInstanciaHijo.Send(System.Text.Encoding.ASCII.GetBytes(CommandStr), Datos)
        Else
            Return 0
        End If
    End Function
    Friend Sub SetDebugLowLevel(pDebugLowLevel As Boolean)
        NewInstanciaHijo.SetDebugLowLevel(pDebugLowLevel)
    End Sub
    Friend Function GetDebugLowLevel() As Boolean
        Return NewInstanciaHijo.GetDebugLowLevel()
    End Function
    Friend Sub SetMaintenanceCommand(pMaintenanceCommand As String)
        NewInstanciaHijo.SetMaintenanceCommand(pMaintenanceCommand)
    End Sub
    ''' <summary>
    ''' Stops communication and calls the child's Eraser before aborting its thread, then clears the
    ''' flag and both references.
    ''' </summary>
    Public Sub Eraser()
        StopCom()
        NewInstanciaHijo.Eraser()
        ThreadHijo.Abort()
        Connect = False
        NewInstanciaHijo = Nothing
        InstanciaHijo = Nothing
        Finalize()
    End Sub
    Public Sub StopCom()
        NewInstanciaHijo.StopCom()
    End Sub
    Public Sub RestartCom()
        NewInstanciaHijo.RestartCom()
    End Sub

    ''' <summary>
    ''' Assigning the WithEvents field also wires the handlers below to the new child.
    ''' </summary>
    Private Sub InstanciaHijo_PasaRefHijo(ByRef Hijo As rs232_Stack_apl_MILEVIA) Handles InstanciaHijo.PasaRefHijo
        NewInstanciaHijo = Hijo
    End Sub
    Private Sub NewInstanciaHijo_ReceivedResponse(ByVal NumStream As UInteger, ByVal ControlHeader As Byte, ByVal ControlCode() As Byte, ByVal Datos() As Byte) Handles NewInstanciaHijo.ReceivedResponse
        ' Before connecting, a response counts as the handshake if its control code, read as
        ' ASCII, equals the maintenance command without its first character. For a command
        ' "#PING", the code "PING" raises Connected and is not relayed. Other responses, and all
        ' responses once connected, go out as ReceivedResponse.
        If Not Connect And System.Text.Encoding.ASCII.GetString(ControlCode) = Mid(NewInstanciaHijo.GetMaintenanceCommand, 2) Then
            Connect = True
            RaiseEvent Connected()
        Else
            RaiseEvent ReceivedResponse(NumStream, ControlHeader, ControlCode, Datos)
        End If
    End Sub
    Private Sub NewInstanciaHijo_SentLowLevel(ByVal RawFrame() As Byte, Target As Byte, ByVal ControlHeader As Byte, ByVal ControlCode() As Byte, ByVal Datos() As Byte) Handles NewInstanciaHijo.SentLowLevel
        RaiseEvent SentLowLevel(RawFrame, Target, ControlHeader, ControlCode, Datos)
    End Sub
    Private Sub NewInstanciaHijo_ReceivedResponseLowLevel(ByVal bOk As Boolean, ByVal RawFrame() As Byte, Origen As Byte, ByVal ControlHeader As Byte, ByVal ControlCode() As Byte, ByVal Datos() As Byte) Handles NewInstanciaHijo.ReceivedResponseLowLevel
        RaiseEvent ReceivedResponseLowLevel(bOk, RawFrame, Origen, ControlHeader, ControlCode, Datos)
    End Sub
    Private Sub NewInstanciaHijo_ErrorSerialPort(NumError As EnumConnectError, sMessage As String) Handles NewInstanciaHijo.ErrorSerialPort
        ' Clearing Connect makes Send return 0 until another handshake response arrives.
        Connect = False
        RaiseEvent ErrorSerialPort(NumError, sMessage)
    End Sub
End Class


''' <summary>
''' Holds the constructor arguments so that the parameterless thread entry CrearNuevoProceso can
''' build the child stack on the worker thread.
''' </summary>
Class rs232_Stack_apl_MILEVIA_Base
    Private ProcesoPadre As rs232_Th_Stack_apl_MILEVIA
    Private NewInstanciaHijo As rs232_Stack_apl_MILEVIA
    Private stack_dll As rs232_Stack_dll
    Private TargetAddress As Byte
    Friend Event PasaRefHijo(ByRef Hijo As rs232_Stack_apl_MILEVIA)

    Friend Sub New(pStack_dll As rs232_Stack_dll, pTargetAddress As Byte, ByRef RefPadre As rs232_Th_Stack_apl_MILEVIA)
        ProcesoPadre = RefPadre
        stack_dll = pStack_dll
        TargetAddress = pTargetAddress
    End Sub

    Friend Sub CrearNuevoProceso()
        NewInstanciaHijo = New rs232_Stack_apl_MILEVIA(stack_dll, TargetAddress, ProcesoPadre)
        ' The wrapper's handler stores this reference, and this event is the only way it reaches
        ' the wrapper.
        RaiseEvent PasaRefHijo(NewInstanciaHijo)
    End Sub
End Class
