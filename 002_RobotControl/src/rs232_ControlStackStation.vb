' Drives one station over a serial link through an inner RS232 stack object. Each Read or Write
' method builds a short ASCII command (a leading R or W, a code, and optional one-digit port and
' tool numbers) with a payload. It sends the command and files the returned stream number in
' MessageTable, so the reply that comes back later can be matched to its request. The
' ReceivedResponse handler recovers that request, strips the port and tool digits from the reply
' code, stores the value in Info_Station or Info_Port and re-raises it as ReceivedResponseDecoded.
' The station model gives the station type, port count and tool list, either from the constructor
' or from a model reply read after connecting, and InitStruct must run after that to size
' Info_Port. Once connected, a one-shot timer polls port status and restarts itself, while
' RefreshParameters loads settings and counters, both under LockTimer.
Option Strict On
Option Explicit On

Imports System.Xml.Serialization
Imports System.Text
Imports System.Threading

Friend Class rs232_ControlStackStation
    ''' <summary>
    ''' Public switch read only by the port-status reply case: when it is True and the port's
    ''' connected tool is one of the two desolder tools tested there, the status value is decoded a
    ''' second time with the reversed digit layout of GetStatusDataFromRs232DataDS, and that second
    ''' result replaces the first.
    ''' </summary>
    Public STATUS_DESOL_ERRONEO As Boolean = False 'PARA LAS HERRAMIENTAS HT-100 Y HT-200 (física) No existe el estado erroneo como tal porque esta constituido por dos estados: STATUS_01=VALOR_01 y STATUS_03=VALOR_02
#Region "Estructuras de datos internas"
    ''' <summary>
    ''' Tabla donde poner los comandos que se envían por RS232 para poder localizar la respuesta.
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents rs232_Stack_apl_MILEVIA_Int As rs232_Th_Stack_apl_MILEVIA
    ''' <summary>
    ''' Polling timer. It is put in one-shot mode (AutoReset False), and the Elapsed handler starts
    ''' it again only after each poll has been queued, so polls never overlap and the 600 ms gap is
    ''' counted from the end of the previous poll.
    ''' </summary>
    Private WithEvents TimerManagement As New System.Timers.Timer
    ''' <summary>
    ''' True while StopCom is in force. The Elapsed handler tests it before re-arming the timer, and
    ''' SetDebugLowLevel uses it to decide whether it has to stop or restart communication.
    ''' </summary>
    Private bTimerManagementStoppedCom As Boolean = False
    ''' <summary>
    ''' Pending-request table keyed by the stream number that Send returns. Every send files its
    ''' message here, and the reply handler reads and then removes the entry to learn which command,
    ''' and whether a read or a write, a reply answers.
    ''' </summary>
    Private MessageTable As New MessageHashtable
    ''' <summary>
    ''' Stays UNKNOWN until GetStationPortsTools has a configuration to read; the constructor copies
    ''' it into Info_Station.Type, which every loader branches on.
    ''' </summary>
    Private StationType As eStationType = eStationType.UNKNOWN
    ''' <summary>
    ''' Port count taken from the configuration; it stays 0 when the model is not found, which
    ''' leaves Info_Port empty after InitStruct.
    ''' </summary>
    Private NumPorts As Integer = 0
    ''' <summary>
    ''' Tool number to tool name for the tools the configuration lists, without key 0; InitStruct
    ''' copies it into every port's ToolSettings in the same order.
    ''' </summary>
    Private ToolSoportadas As New Dictionary(Of Integer, String)
    Private ControlStackMILEVIA_Lock As Object = New Object
    Private bModelRequested As Boolean = False
    ''' <summary>
    ''' Configuration for the last model looked up; the model-reply case reads its StationType right
    ''' after GetStationPortsTools has replaced it.
    ''' </summary>
    Private stationConf As CStationsConfiguration

    ''' <summary>
    ''' Device value written into every outgoing message.
    ''' </summary>
    Private Const DEVICE As Byte = 0
    ''' <summary>
    ''' Poll interval in milliseconds, the unit System.Timers.Timer uses for Interval.
    ''' </summary>
    Private Const DEFAULT_TIMER_INTERVAL As Integer = 600
    Private Const MAX_LENGTH_DEVICENAME As Integer = 16
    Private Const DEFAULT_STATION As String = "UNDEFINED"
#End Region

#Region "Estructuras de datos públicas"
    ''' <summary>
    ''' One entry per port, indexed by port number minus one; all methods here take 1-based port
    ''' numbers and subtract one before indexing, so port 1 is Info_Port(0).
    ''' </summary>
    Public Info_Port() As cls_Port
    ''' <summary>
    ''' Station-wide state (serial settings, model, type, connection flag, limits, SF settings and
    ''' counters) filled by the constructor, by write methods and by decoded replies.
    ''' </summary>
    Public Info_Station As cls_Station
#End Region
  
#Region "Events"
 
    ''' <summary>
    ''' Raised once per connection, when myStartConection finds the station not yet marked
    ''' connected; a ConnectError clears that mark, so a later reconnection raises it again.
    ''' </summary>
    Public Event Connected(sModelo As String, eType As eStationType)
    ''' <summary>
    ''' Raised after the inner stack reports a serial port error, once Info_Station.Connected has
    ''' been cleared.
    ''' </summary>
    Public Event ConnectError(TypeError As rs232_Th_Stack_apl_MILEVIA.EnumConnectError, sMessage As String)

    Public Event ReceivedResponse(NumStream As UInteger, ControlHeader As Byte, ControlCode() As Byte, Datos() As Byte)
    ''' <summary>
    ''' Decoded reply: the control code with its port and tool digits stripped, the 1-based port (0
    ''' when the reply carried none), the tool digit (0 when none) and the payload as text. It is
    ''' not raised for replies to write commands or while low-level debug is on.
    ''' </summary>
    Public Event ReceivedResponseDecoded(NumStream As UInteger, ControlHeader As Byte, ControlCodeOnly As String, PortNbr As Integer, ToolNbr As Integer, Datos As String)
    ''' <summary>
    ''' Forwarded unchanged from the inner stack, including frames that failed (bOk False).
    ''' </summary>
    Public Event ReceivedResponseLowlevel(bOk As Boolean, RawFrame() As Byte, Origen As Byte, ControlHeader As Byte, ControlCode() As Byte, Datos() As Byte)

    ''' <summary>
    ''' Forwarded unchanged from the inner stack for each frame it sends.
    ''' </summary>
    Public Event SentLowlevel(RawFrame() As Byte, Target As Byte, ControlHeader As Byte, ControlCode() As Byte, Datos() As Byte)

    ''' <summary>
    ''' Free-text trace of what the connection and loading logic is doing.
    ''' </summary>
    Public Event Action(sAction As String)

#End Region
    '''<summary>Permite visualizar por RS232 el corte de los datos en los envios y recepciones para poder compararlos los resultados con Terminal de comunicación</summary>
    Public Sub SetDebugLowLevel(ByVal pDebugLowLevel As Boolean)
        ' Enabling debug stops polling first, so no timer poll is queued while raw frames are
        ' being watched; disabling turns debug off before restarting, so the first poll after
        ' restart is decoded normally. The stop or restart only happens when the flag shows it is
        ' needed.
        If pDebugLowLevel Then
            If Not bTimerManagementStoppedCom Then StopCom()
            Call rs232_Stack_apl_MILEVIA_Int.SetDebugLowLevel(pDebugLowLevel)
        Else
            Call rs232_Stack_apl_MILEVIA_Int.SetDebugLowLevel(pDebugLowLevel)
            If bTimerManagementStoppedCom Then Call RestartCom()
        End If
    End Sub
    ''' <summary>
    ''' Final teardown. Afterwards the inner stack reference is Nothing, so any later Read, Write,
    ''' StopCom or RestartCom call on this object fails.
    ''' </summary>
    Public Sub Eraser()
        ' Stops the timer and the stack before they are disposed and released.
        StopCom()

        TimerManagement.Dispose()
        Call rs232_Stack_apl_MILEVIA_Int.Eraser()
        rs232_Stack_apl_MILEVIA_Int = Nothing
        MessageTable.Reset()
    End Sub
    Public Sub StopCom()
        ' The flag is set before the timer is stopped, so a poll already running in the Elapsed
        ' handler does not start the timer again.
        bTimerManagementStoppedCom = True
        TimerManagement.Stop()
        Call rs232_Stack_apl_MILEVIA_Int.StopCom()
    End Sub
    Public Sub RestartCom()
        ' The flag is cleared before the timer starts, so the next Elapsed handler re-arms it; the
        ' first poll runs one interval after this call.
        bTimerManagementStoppedCom = False
        TimerManagement.Start()
        Call rs232_Stack_apl_MILEVIA_Int.RestartCom()
    End Sub
    ''' <summary>
    ''' An empty sStation means the model is unknown: the Connected handler then asks the station
    ''' for it and the reply builds the ports. The order matters: the timer is set up stopped, the
    ''' port and tool layout comes next, then InitStruct, then the serial details. The inner stack
    ''' is created last, and its Handles clauses take effect on that assignment, so the handlers
    ''' only receive its events once everything above is in place.
    ''' </summary>
    Public Sub New(stack_dll As rs232_Stack_dll, ByVal TargetAddress As Byte, sStation As String)
        TimerManagement.Interval = DEFAULT_TIMER_INTERVAL
        TimerManagement.AutoReset = False
        ' The timer stays stopped until myStartConection starts it after a connection.
        TimerManagement.Stop()

        Info_Station = New cls_Station

        ' Info_Station.Type is copied only when a model is given; with an empty model it keeps the
        ' cls_Station default until the model reply sets it.
        If sStation <> "" Then
            GetStationPortsTools(sStation)
            Info_Station.Model = sStation
            Info_Station.Type = StationType
        Else
            ' With an empty model nothing is looked up, so NumPorts stays 0 and InitStruct builds
            ' an empty Info_Port.
            GetStationPortsTools("")
            Info_Station.Model = ""
        End If

        Call InitStruct()

        Call SetSerialPort(stack_dll, TargetAddress)
        rs232_Stack_apl_MILEVIA_Int = New rs232_Th_Stack_apl_MILEVIA(stack_dll, TargetAddress)

    End Sub
#Region "Led la configuracion inicial"


    ''' <summary>
    ''' Rebuilds Info_Port from NumPorts and ToolSoportadas and throws away earlier port data. Every
    ''' port gets the same tool list in the same order, which is why SearchToolArray, GetToolName
    ''' and LoadAllToolParam look only at port 0. With NumPorts 0, ReDim to upper bound -1 gives an
    ''' empty array and the loop does not run.
    ''' </summary>
    Private Sub InitStruct()
        Dim iPort As Integer
        Dim iNumTools As Integer
        ReDim Info_Port(NumPorts - 1)
        For iPort = 0 To NumPorts - 1
            'Creamos el objeto
            Info_Port(iPort) = New cls_Port(ToolSoportadas.Count)

            ' Starts at -1 so the first key lands in slot 0: with tools 3 and 7, slot 0 gets tool
            ' 3 and slot 1 gets tool 7.
            iNumTools = -1

            For Each iKey As Integer In ToolSoportadas.Keys
                iNumTools += 1
                Info_Port(iPort).ToolParam.ToolSettings(iNumTools).ToolNbr = iKey
                Info_Port(iPort).ToolParam.ToolSettings(iNumTools).ToolName = ToolSoportadas(iKey)
            Next
        Next
    End Sub
#End Region
    ''' <summary>
    ''' Strips every "/" before the lookup, so "A/B" is looked up as "AB". StationType is taken from
    ''' the configuration whenever a lookup is done, but tools and port count are loaded only when
    ''' the model was found.
    ''' </summary>
    Private Sub GetStationPortsTools(ByVal sStationModel As String)
        Dim bFoundStation = False
        'DEL  LOS MODELOS MILEVIA QUITAMOS LA BARRA "/"
        sStationModel = sStationModel.Replace("/", "")

        ' An empty model skips the lookup and leaves StationType, NumPorts and the tool table as
        ' they were.
        If sStationModel <> "" Then
            'BUSCAMOS SI EL FICHERO XML PARA CONTROL STACK 4 DESOLDADORES Y/O EL ESPECÍFICO PARA ESTA ESTACION DE TRABAJO
            stationConf = New CStationsConfiguration(sStationModel)
            StationType = stationConf.StationType
            bFoundStation = stationConf.FoundModel
        End If

        If bFoundStation Then
            'CARGAMOES LOS DE LA ESTACION CON LAS HERRAMIENTA
            For Each iKey As Integer In stationConf.SupportedTools.Keys
                ' Tool 0 is left out here; LoadAllToolParam and LoadPortToolParam also skip tool
                ' number 0.
                If iKey <> 0 Then ToolSoportadas.Add(iKey, stationConf.SupportedTools(iKey))
            Next iKey
            NumPorts = stationConf.Ports

        End If

    End Sub
    ''' <summary>
    ''' Seleccionamos el puerto que contiene la Estación
    ''' </summary>
    Friend Sub SetSerialPort(ByRef stack_dll As rs232_Stack_dll, ByVal TargetAddress As Byte)
        ' Records into Info_Station which serial port and addresses this station uses; the inner
        ' stack is given the same stack_dll and target address separately in the constructor.
        Info_Station.stack_dll = stack_dll
        Info_Station.SerialPort = stack_dll.SerialPort
        Info_Station.LocalAddress = stack_dll.LocalAddress
        Info_Station.TargetAddress = TargetAddress

    End Sub

    ''' <summary>
    ''' When no model was given, the reply to this request configures the station: the reply handler
    ''' looks up ports and tools, rebuilds Info_Port and starts the connection.
    ''' </summary>
    Friend Sub ReadStationModel()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ' Read requests share one pattern: an empty payload (ReDim to -1 gives a zero-length
        ' array), the command text, device 0, Send returning the stream number, and PutMessage
        ' filing the message under that number so the reply can be matched.
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RSMN"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub

    'Se envía y elimina del histórico
    Friend Sub ReadMaxTemp()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        Mensaje.CommandStr = "RMAT"
        ReDim Mensaje.Datos(-1)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    'Se envía y elimina del histórico
    Public Sub WriteMaxTemp(ByVal value As Temperature)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(4)
        ' Write payloads are the value formatted with "00000", so 350 is sent as the five ASCII
        ' bytes "00350"; a value with six digits is sent whole, because Format only pads.
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(value.Value, StrDup(5, "0")))
        Mensaje.CommandStr = "WMAT"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        ' Re-reads the limit and then every port's selected temperature; when the replies arrive
        ' they overwrite the local copies with the station's values.
        Call ReadMaxTemp()

        ' With an empty Info_Port this loop does nothing.
        For iPort As Integer = 0 To Info_Port.Length - 1
            Call ReadSelectTemp(iPort + 1)

        Next
    End Sub
    'Se envía y elimina del histórico
    Friend Sub ReadMinTemp()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RMIT"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub

    'Se envía y elimina del histórico
    Public Sub WriteMinTemp(ByVal value As Temperature)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(4)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(value.Value, StrDup(5, "0")))
        Mensaje.CommandStr = "WMIT"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        Call ReadMinTemp()

        For iPort As Integer = 0 To Info_Port.Length - 1
            Call ReadSelectTemp(iPort + 1)
        Next
    End Sub
    'Se envía y elimina del histórico
    Friend Sub ReadPowerLimit()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RPLM"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub

    'Se envía y NO elimina del histórico
    Public Sub WritePowerLimit(ByVal value As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(4)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(value, StrDup(5, "0")))
        Mensaje.CommandStr = "WPLM"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        Info_Station.PowerLimit = value
        Call ReadPowerLimit()
    End Sub
    'Se envía y elimina del histórico
    Friend Sub ReadStationError()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RSER"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    'Se envía y elimina del histórico
    Friend Sub ReadTrafoTemp()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        ' The trailing space is part of the command. The reply handler matches the station value
        ' on Mid of this same text, "TT " with the space, which keeps it apart from the per-port
        ' tip-temperature case "TT".
        Mensaje.CommandStr = "RTT "
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    'Se envía y NO elimina del histórico
    Public Sub WriteResetParam()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "WRSP"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        Call LoadStationParam()
        Call LoadAllToolParam()
    End Sub
    'Se envía y NO elimina del histórico
    Public Sub WriteResetStation()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "WRST"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub

    'Se envía y elimina del histórico
    Public Sub WriteTempE2PROM()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(4)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(0, StrDup(5, "0")))
        Mensaje.CommandStr = "WNVS"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub


    ''' <summary>
    ''' Per-port requests add the port with CStr, so port 2 gives "ROH2". The reply parser reads one
    ''' digit for the port, so ports are taken as 1 to 9. No reply case stores OH, WH, TC or SC
    ''' replies; those values reach callers only through ReceivedResponseDecoded.
    ''' </summary>
    Friend Sub ReadHours(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "ROH" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    Friend Sub ReadWorkHours(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RWH" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    Friend Sub ReadtoolCycles(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RTC" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    Friend Sub ReadsuctionCycles(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RSC" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub

    ''' <summary>
    ''' The reply (CP plus the port) is stored in that port's Counters.ContPlugHours; the other
    ''' per-port counter reads below are matched the same way by their own codes.
    ''' </summary>
    Friend Sub ReadPlugTime(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RCP" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    Friend Sub ReadWorkTime(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RCW" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    Friend Sub ReadSleepTime(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RCS" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    Friend Sub ReadHiberTime(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RCH" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    Friend Sub ReadIdleTime(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RCN" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub

    ''' <summary>
    ''' Reply CC fills Counters.ContSleepCycles; called by LoadPortCounters for soldering stations.
    ''' </summary>
    Friend Sub ReadSleepCycles(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RCC" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    Friend Sub ReadSolderings(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RSC" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    ''' <summary>
    ''' Reply CD fills Counters.ContDesoldCycles.
    ''' </summary>
    Friend Sub ReadDesoldCycles(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RCD" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
#Region "Puertos"
    'PUERTOS
    'Se envía y elimina del histórico
    Friend Sub ReadStatusPort(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RPS" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub

    'Se envía y NO elimina del histórico
    'NOTA: Tengo que tener en cuenta que no me salga el estado equivocado por si se desconecta de 
    'Tengo que coger y si está en modo descontecatado estado desconectado sea el que sea
    Friend Sub WriteStatusPort(ByVal PortNbr As Integer, ByVal value As Integer)
        Dim iRes As Integer
        Dim iCociente As Integer
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ' Forces the units digit to 0 or 1 and keeps the higher digits: 125 gives quotient 12 and
        ' remainder 5, the 5 becomes 1, and 121 is sent; 120 is sent as 120.
        iCociente = Math.DivRem(value, 10, iRes)
        If iRes > 0 Then iRes = 1
        value = (iCociente * 10) + iRes
        ReDim Mensaje.Datos(4)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(value, StrDup(5, "0")))
        Mensaje.CommandStr = "WPS" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)

        'DECODIFICAMOS LOS DATOS PARA METERLOS EN LA ESTRUCTURA INTERNA Y QUE ASI , POR SI NO SE RESPONDE EL RS232 Y PULSADOS REPETIDAMENTE LOS BOTONES SE SIMULE QUE OK.
        Dim Sleep_OnOff As cls_EnumConstMILEVIA.OnOff
        Dim Hiber_OnOff As cls_EnumConstMILEVIA.OnOff
        Dim Extractor_OnOff As cls_EnumConstMILEVIA.OnOff
        Dim Desold_OnOff As cls_EnumConstMILEVIA.OnOff
        Dim ToolStatus As cls_EnumConstMILEVIA.ToolStatus

        ' Decodes the normalised value with the same digit layout used for replies and copies the
        ' five fields into the port; PortNbr must be between 1 and Info_Port.Length.
        GetStatusDataFromRs232Data(value, Sleep_OnOff, Hiber_OnOff, Extractor_OnOff, Desold_OnOff, ToolStatus)
        Info_Port(PortNbr - 1).ToolStatus.ToolStatus = ToolStatus
        Info_Port(PortNbr - 1).ToolStatus.Sleep_OnOff = Sleep_OnOff
        Info_Port(PortNbr - 1).ToolStatus.Hiber_OnOff = Hiber_OnOff
        Info_Port(PortNbr - 1).ToolStatus.Extractor_OnOff = Extractor_OnOff
        Info_Port(PortNbr - 1).ToolStatus.Desold_OnOff = Desold_OnOff
        Call ReadStatusPort(PortNbr)
    End Sub
    ''' <summary>
    ''' Splits a status number by decimal digits: units give the tool status, tens the extractor,
    ''' hundreds the desolder, and higher digits are ignored. For example, 112 gives status 2 with
    ''' extractor ON and desolder ON, while 5 gives status 5 with both OFF. Sleep or Hiber is set ON
    ''' only when the status equals Sleep or Hibernation, otherwise both are OFF.
    ''' </summary>
    Friend Sub GetStatusDataFromRs232Data(ByVal iRs232Data As Integer, ByRef Sleep_OnOff As cls_EnumConstMILEVIA.OnOff, ByRef Hiber_OnOff As cls_EnumConstMILEVIA.OnOff, ByRef Extractor_OnOff As cls_EnumConstMILEVIA.OnOff, ByRef Desold_OnOff As cls_EnumConstMILEVIA.OnOff, ByRef ToolStatus As cls_EnumConstMILEVIA.ToolStatus)
        Dim iRes1, iRes2, iRes3, iCociente As Integer
        'Informar la estructura de datos con el valor recibido del RS232
        '--PRIMER DECENA --> ESTADO DE LA HERRAMIENTA
        iCociente = Math.DivRem(iRs232Data, 10, iRes1)
        '--UNIDAD --> EXTRACTOR
        ' iRes2 = 1 --> ESTADO EXTRACTOR ON
        ' iRes2 = 0 --> ESTADO EXTRACTOR OFF
        iCociente = Math.DivRem(iCociente, 10, iRes2)
        ' Scaling the digit by 10 and comparing with 10 below means only a digit of exactly 1
        ' counts as ON; a digit of 2 to 9 gives OFF.
        iRes2 = iRes2 * 10
        '--DECENA --> DESOLDADOR
        ' iRes3 = 1 --> ESTADO DESOLDADOR ON
        ' iRes3 = 0 --> ESTADO DESOLDADOR OFF
        iCociente = Math.DivRem(iCociente, 10, iRes3)
        iRes3 = iRes3 * 100

        ToolStatus = CType(iRes1, cls_EnumConstMILEVIA.ToolStatus)
        Sleep_OnOff = cls_EnumConstMILEVIA.OnOff._OFF
        Hiber_OnOff = cls_EnumConstMILEVIA.OnOff._OFF
        ' The No_Stand and Actually_Soldering cases leave both flags OFF, as do statuses not
        ' listed.
        Select Case iRes1
            Case cls_EnumConstMILEVIA.ToolStatus.Sleep : Sleep_OnOff = cls_EnumConstMILEVIA.OnOff._ON
            Case cls_EnumConstMILEVIA.ToolStatus.Hibernation : Hiber_OnOff = cls_EnumConstMILEVIA.OnOff._ON
            Case cls_EnumConstMILEVIA.ToolStatus.No_Stand
            Case cls_EnumConstMILEVIA.ToolStatus.Actually_Soldering
        End Select

        If iRes2 = 10 Then
            Extractor_OnOff = cls_EnumConstMILEVIA.OnOff._ON
        Else
            Extractor_OnOff = cls_EnumConstMILEVIA.OnOff._OFF
        End If

        If iRes3 = 100 Then
            Desold_OnOff = cls_EnumConstMILEVIA.OnOff._ON
        Else
            Desold_OnOff = cls_EnumConstMILEVIA.OnOff._OFF
        End If
    End Sub

    ''' <summary>
    ''' Inverse of GetStatusDataFromRs232Data: the status value plus 10 if the extractor is ON plus
    ''' 100 if the desolder is ON. Status 2 with both ON gives 112, which decodes back to the same
    ''' fields. Sleep and Hiber are not encoded because they follow from the status, and the round
    ''' trip holds only for single-digit status values.
    ''' </summary>
    Friend Function GetRs232DataFromStatusData(ByVal ToolStatus As cls_EnumConstMILEVIA.ToolStatus, ByVal Extractor_OnOff As cls_EnumConstMILEVIA.OnOff, ByVal Desold_OnOff As cls_EnumConstMILEVIA.OnOff) As Integer
        Dim iRes As Integer
        iRes = CInt(ToolStatus)
        Select Case Extractor_OnOff
            Case cls_EnumConstMILEVIA.OnOff._ON
                iRes = iRes + 10
            Case Else
                iRes = iRes + 0
        End Select
        Select Case Desold_OnOff
            Case cls_EnumConstMILEVIA.OnOff._ON
                iRes = iRes + 100
            Case Else
                iRes = iRes + 0
        End Select
        Return iRes
    End Function
    ''' <summary>
    ''' Reversed digit layout: units give the desolder, tens the extractor and hundreds the tool
    ''' status. For example, 211 gives status 2 with extractor ON and desolder ON. The same 112 that
    ''' the normal layout reads as status 2 with both ON gives status 1 here, with extractor ON and
    ''' desolder OFF, because a units digit of 2 becomes 200, not 100.
    ''' </summary>
    Friend Sub GetStatusDataFromRs232DataDS(ByVal iRs232Data As Integer, ByRef Sleep_OnOff As cls_EnumConstMILEVIA.OnOff, ByRef Hiber_OnOff As cls_EnumConstMILEVIA.OnOff, ByRef Extractor_OnOff As cls_EnumConstMILEVIA.OnOff, ByRef Desold_OnOff As cls_EnumConstMILEVIA.OnOff, ByRef ToolStatus As cls_EnumConstMILEVIA.ToolStatus)
        Dim iRes1, iRes2, iRes3, iCociente As Integer
        'Informar la estructura de datos con el valor recibido del RS232
        '--UNIDAD --> DESOLDADOR
        ' iRes3 = 1 --> ESTADO DESOLDADOR ON
        ' iRes3 = 0 --> ESTADO DESOLDADOR OFF
        iCociente = Math.DivRem(iRs232Data, 10, iRes3)
        iRes3 = iRes3 * 100
        '--DECENA --> EXTRACTOR
        ' iRes2 = 1 --> ESTADO EXTRACTOR ON
        ' iRes2 = 0 --> ESTADO EXTRACTOR OFF
        iCociente = Math.DivRem(iCociente, 10, iRes2)
        iRes2 = iRes2 * 10
        '--CENTENA --> ESTADO DE LA HERRAMIENTA
        iCociente = Math.DivRem(iCociente, 10, iRes1)

        ToolStatus = CType(iRes1, cls_EnumConstMILEVIA.ToolStatus)
        Sleep_OnOff = cls_EnumConstMILEVIA.OnOff._OFF
        Hiber_OnOff = cls_EnumConstMILEVIA.OnOff._OFF
        Select Case iRes1
            Case cls_EnumConstMILEVIA.ToolStatus.Sleep : Sleep_OnOff = cls_EnumConstMILEVIA.OnOff._ON
            Case cls_EnumConstMILEVIA.ToolStatus.Hibernation : Hiber_OnOff = cls_EnumConstMILEVIA.OnOff._ON
            Case cls_EnumConstMILEVIA.ToolStatus.No_Stand
            Case cls_EnumConstMILEVIA.ToolStatus.Actually_Soldering
        End Select

        If iRes2 = 10 Then
            Extractor_OnOff = cls_EnumConstMILEVIA.OnOff._ON
        Else
            Extractor_OnOff = cls_EnumConstMILEVIA.OnOff._OFF
        End If

        If iRes3 = 100 Then
            Desold_OnOff = cls_EnumConstMILEVIA.OnOff._ON
        Else
            Desold_OnOff = cls_EnumConstMILEVIA.OnOff._OFF
        End If
    End Sub

    ''' <summary>
    ''' Inverse of the reversed layout: status times 100, plus 10 for extractor ON, plus 1 for
    ''' desolder ON; status 2 with both ON gives 211.
    ''' </summary>
    Friend Function GetRs232DataFromStatusDataDS(ByVal ToolStatus As cls_EnumConstMILEVIA.ToolStatus, ByVal Extractor_OnOff As cls_EnumConstMILEVIA.OnOff, ByVal Desold_OnOff As cls_EnumConstMILEVIA.OnOff) As Integer
        Dim iRes As Integer
        iRes = CInt(ToolStatus) * 100
        Select Case Extractor_OnOff
            Case cls_EnumConstMILEVIA.OnOff._ON
                iRes = iRes + 10
            Case Else
                iRes = iRes + 0
        End Select
        Select Case Desold_OnOff
            Case cls_EnumConstMILEVIA.OnOff._ON
                iRes = iRes + 1
            Case Else
                iRes = iRes + 0
        End Select
        Return iRes
    End Function

    'Se envía y elimina del histórico
    Friend Sub ReadConnectTool(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RCT" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    'Se envía y elimina del histórico
    Friend Sub ReadSelectTemp(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RST" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    'Se envía y elimina del histórico
    Public Sub WriteSelectTemp(ByVal PortNbr As Integer, ByVal value As Temperature)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(value.Value, StrDup(5, "0")))
        Mensaje.CommandStr = "WST" & CStr(PortNbr)

        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        Info_Port(PortNbr - 1).ToolParam.SelectedTemp.Value = value.Value
        Call ReadSelectTemp(PortNbr)
    End Sub
    'Se envía y elimina del histórico
    Friend Sub ReadTipTemp(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RTT" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    'Se envía y elimina del histórico
    Friend Sub ReadPower(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RPP" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    'Se envía y elimina del histórico
    Friend Sub ReadToolError(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RPE" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    'Se envía y elimina del histórico
    Friend Sub ReadMOSTemp(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RQT" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    'Se envía y elimina del histórico
    Friend Sub ReadDelayTime(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RED" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    'Se envía y elimina del histórico
    Friend Sub ReadHigherTemp(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RHA" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    'Se envía y NO elimina del histórico
    Public Sub WriteHigherTemp(ByVal PortNbr As Integer, ByVal value As Temperature)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(value.Value, StrDup(5, "0")))
        Mensaje.CommandStr = "WHA" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        Info_Port(PortNbr - 1).ToolParam.HigherTempAlarm.Value = value.Value
        Call ReadHigherTemp(PortNbr)
    End Sub
    'Se envía y elimina del histórico
    Friend Sub ReadLowerTemp(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RLA" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    'Se envía y NO elimina del histórico
    Public Sub WriteSlowerTemp(ByVal PortNbr As Integer, ByVal value As Temperature)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(value.Value, StrDup(5, "0")))
        Mensaje.CommandStr = "WLA" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        Info_Port(PortNbr - 1).ToolParam.LowerTempAlarm.Value = value.Value
        Call ReadLowerTemp(PortNbr)
    End Sub
    'Se envía y elimina del histórico
    Friend Sub ReadAlarmTemp(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RTA" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub

    ''' <summary>
    ''' Units digit gives the higher alarm and tens digit the lower alarm, each cast straight to the
    ''' on/off enum. For example, 10 gives the higher alarm enum value 0 and the lower alarm value
    ''' 1.
    ''' </summary>
    Friend Sub GetAlarmsTempFromRs232Data(ByVal iRs232Data As Integer, ByRef HigherAlarm_OnOff As cls_EnumConstMILEVIA.OnOff, ByRef LowerAlarm_OnOff As cls_EnumConstMILEVIA.OnOff)
        Dim iRes1, iCociente As Integer
        'Informar la estructura de datos con el valor recibido del RS232
        '--UNIDAD --> ESTADO dEL TEMPERATURE ALMARH DE CALOR
        iCociente = Math.DivRem(iRs232Data, 10, iRes1)
        HigherAlarm_OnOff = CType(iRes1, cls_EnumConstMILEVIA.OnOff)
        '--DECENA --> ESTADO dEL TEMPERATURE ALMARH DE FRIO
        iCociente = Math.DivRem(iCociente, 10, iRes1)
        LowerAlarm_OnOff = CType(iRes1, cls_EnumConstMILEVIA.OnOff)
    End Sub

    ''' <summary>
    ''' The local SelectedSolder is set and then read back; no reply case stores SS, so the
    ''' station's value reaches callers only through the decoded event.
    ''' </summary>
    Public Sub WriteSelectedSolder(ByVal PortNbr As Integer, ByVal value As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(value, StrDup(5, "0")))
        Mensaje.CommandStr = "WSS" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)

        Info_Port(PortNbr - 1).SelectedSolder = value
        Call ReadSelectedSolder(PortNbr)

    End Sub
    Public Sub ReadSelectedSolder(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RSS" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    Public Sub ReadlastSolder(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RGS" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)

    End Sub
    ''' <summary>
    ''' Start and stop commands change no local state and queue no follow-up read.
    ''' </summary>
    Public Sub WriteStartSolder(ByVal PortNbr As Integer, ByVal value As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(value, StrDup(5, "0")))
        Mensaje.CommandStr = "WTA" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    Public Sub WriteStopSolder(ByVal PortNbr As Integer, ByVal value As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(value, StrDup(5, "0")))
        Mensaje.CommandStr = "WTO" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub

    ''' <summary>
    ''' After starting, the selected solder value is read back for the port.
    ''' </summary>
    Public Sub WriteStartReferenceSolder(ByVal PortNbr As Integer, ByVal value As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(value, StrDup(5, "0")))
        Mensaje.CommandStr = "WSA" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)

        Call ReadSelectedSolder(PortNbr)
    End Sub
    Public Sub WriteStopReferenceSolder(ByVal PortNbr As Integer, ByVal value As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(value, StrDup(5, "0")))
        Mensaje.CommandStr = "WSO" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub

    ''' <summary>
    ''' The local EnergySoldering is set at once, then read back; no reply case stores EN.
    ''' </summary>
    Public Sub WriteEnergySoldering(ByVal PortNbr As Integer, ByVal value As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(value, StrDup(5, "0")))
        Mensaje.CommandStr = "WEN" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)

        Info_Port(PortNbr - 1).EnergySoldering = value
        Call ReadEnergySoldering(PortNbr)
    End Sub
    ''' <summary>
    ''' LoadStationParam calls this only for port 1 on soldering stations.
    ''' </summary>
    Public Sub ReadEnergySoldering(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "REN" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub


    ''' <summary>
    ''' The local ErrorSoldering is set at once, then read back; no reply case stores ES.
    ''' </summary>
    Public Sub WriteErrorSoldering(ByVal PortNbr As Integer, ByVal value As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(value, StrDup(5, "0")))
        Mensaje.CommandStr = "WES" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)

        Info_Port(PortNbr - 1).ErrorSoldering = value
        Call ReadErrorSoldering(PortNbr)
    End Sub
    Public Sub ReadErrorSoldering(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RES" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)

    End Sub

    ''' <summary>
    ''' Though it is a read, it sends the payload "00000"; no reply case stores VR, so the version
    ''' reaches callers through the decoded event.
    ''' </summary>
    Public Sub ReadSoftwareVersion()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(4)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(0, StrDup(5, "0")))
        Mensaje.CommandStr = "RSVR"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)

    End Sub

#End Region
#Region "Herramienta cargada en el puerto"
    'HERRAMIENTAS
    'Se envía y elimina del histórico
    Friend Sub ReadSleepDelay(ByVal PortNbr As Integer, ByVal ToolNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RD" & CStr(PortNbr) & CStr(ToolNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    'Se envía y NO elimina del histórico
    Public Sub WriteSleepDelay(ByVal PortNbr As Integer, ByVal ToolNbr As Integer, ByVal value As cls_EnumConstMILEVIA.TimeSleep)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        Dim iValor As Integer = CInt(value)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(iValor, StrDup(5, "0")))
        Mensaje.CommandStr = "WD" & CStr(PortNbr) & CStr(ToolNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        Info_Port(PortNbr - 1).ToolParam.ToolSettings(SearchToolArray(ToolNbr)).SleepTime = value
        Call ReadSleepDelay(PortNbr, ToolNbr)
    End Sub
    'Se envía y elimina del histórico
    Friend Sub ReadSleepTemp(ByVal PortNbr As Integer, ByVal ToolNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RS" & CStr(PortNbr) & CStr(ToolNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    'Se envía y NO elimina del histórico
    Public Sub WriteSleepTemp(ByVal PortNbr As Integer, ByVal ToolNbr As Integer, ByVal value As Temperature)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(value.Value, StrDup(5, "0")))
        Mensaje.CommandStr = "WS" & CStr(PortNbr) & CStr(ToolNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        Info_Port(PortNbr - 1).ToolParam.ToolSettings(SearchToolArray(ToolNbr)).SleepTemp.Value = value.Value
        Call ReadSleepTemp(PortNbr, ToolNbr)
    End Sub
    'Se envía y elimina del histórico
    Friend Sub ReadHiberDelay(ByVal PortNbr As Integer, ByVal ToolNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RH" & CStr(PortNbr) & CStr(ToolNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    'Se envía y NO elimina del histórico
    Public Sub WriteHiberDelay(ByVal PortNbr As Integer, ByVal ToolNbr As Integer, ByVal value As cls_EnumConstMILEVIA.TimeHibernation)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        Dim iValor As Integer = CInt(value)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(iValor, StrDup(5, "0")))
        Mensaje.CommandStr = "WH" & CStr(PortNbr) & CStr(ToolNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        Info_Port(PortNbr - 1).ToolParam.ToolSettings(SearchToolArray(ToolNbr)).HiberTime = value
        Call ReadHiberDelay(PortNbr, ToolNbr)
    End Sub

    'Se envía y elimina del histórico
    Friend Sub ReadAjustTemp(ByVal PortNbr As Integer, ByVal ToolNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RA" & CStr(PortNbr) & CStr(ToolNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    'Se envía y NO elimina del histórico
    Public Sub WriteAjustTemp(ByVal PortNbr As Integer, ByVal ToolNbr As Integer, ByVal value As TemperatureAjust)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger

        If value.Value < 0 Then
            Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(value.Value, StrDup(4, "0")))
        Else
            Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(value.Value, StrDup(5, "0")))
        End If
        Mensaje.CommandStr = "WA" & CStr(PortNbr) & CStr(ToolNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        Info_Port(PortNbr - 1).ToolParam.ToolSettings(SearchToolArray(ToolNbr)).AdjustTemp.Value = value.Value
        Call ReadAjustTemp(PortNbr, ToolNbr)
    End Sub

    'LEER COMANDOS GENERALES -->  para eliminar del histórico
    Friend Sub ReadGral(ByRef sControlCode As String, Optional ByVal PortNbr As Integer = -1, Optional ByVal ToolNbr As Integer = 0)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "R" & sControlCode
        If PortNbr >= 0 Then
            Mensaje.CommandStr &= CStr(PortNbr)
            If ToolNbr > 0 Then
                Mensaje.CommandStr &= CStr(ToolNbr)
            End If
        End If
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        'Publicar el mensaje para las suscripciones
        sControlCode = Mensaje.CommandStr
    End Sub

    'ESCRIBIR COMANDOS GENERALES-->  para NO eliminar del histórico
    Public Sub WriteGral(ByRef sControlCode As String, ByRef sValue As String, Optional ByVal PortNbr As Integer = -1, Optional ByVal ToolNbr As Integer = 0)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger

        If sValue = "" Then sValue = "0"
        If IsNumeric(sValue) Then
            'En general el valor será enteros excepto para las temper
            If (sControlCode.Equals("HD") Or _
                sControlCode.Equals("LD")) Then

                ' For HD and LD with a decimal point, the first five characters are sent as their
                ' character codes, so "123.4" goes out as that text. A shorter text such as "12.5"
                ' makes Chars(4) throw, and the fallback uses CInt, which rounds half to even:
                ' 12.5 becomes 12 and is sent as "00012".
                If sValue.Contains(".") Then
                    Try
                        Mensaje.Datos = New Byte() {Convert.ToByte(sValue.Chars(0)), _
                                                    Convert.ToByte(sValue.Chars(1)), _
                                                    Convert.ToByte(sValue.Chars(2)), _
                                                    Convert.ToByte(sValue.Chars(3)), _
                                                    Convert.ToByte(sValue.Chars(4))}
                    Catch ex As Exception
                        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(CInt(sValue), StrDup(5, "0")))
                    End Try
                Else
                    Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(CInt(sValue), StrDup(5, "0")))
                End If
            Else
                ' Negative values use a four-zero pattern so the payload stays five characters:
                ' -12 is sent as "-0012". CInt rounds decimals first, so "3.7" is sent as "00004".
                If CInt(sValue) < 0 Then
                    Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(CInt(sValue), StrDup(4, "0")))
                Else
                    Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(CInt(sValue), StrDup(5, "0")))
                End If
            End If
            Mensaje.CommandStr = "W" & sControlCode
            If PortNbr >= 0 Then
                Mensaje.CommandStr &= CStr(PortNbr)
                ' The tool is added when non-zero, while ReadGral adds it only when above zero.
                If ToolNbr <> 0 Then
                    Mensaje.CommandStr &= CStr(ToolNbr)
                End If
            End If
            Mensaje.Device = DEVICE
            iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
            MessageTable.PutMessage(iMsgCode, Mensaje)
            'Publicar el mensaje para las suscripciones
            sControlCode = Mensaje.CommandStr
            ' Returns the payload exactly as sent, so an input of "7" comes back as "00007".
            sValue = System.Text.Encoding.ASCII.GetString(Mensaje.Datos)
        End If

    End Sub

#End Region
#Region "Control general de datos"

#Region "comandos DMX y HF--> NO recuerdo exactamente pero les faltaba algún comando de este módulo o no los tenían igual de denominados"
    ''' <summary>
    ''' No reply case stores MAF, so the value reaches callers only through ReceivedResponseDecoded;
    ''' the same holds for MIF, MAE and MIE below.
    ''' </summary>
    Friend Sub ReadMaxFlow()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RMAF"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    ''' <summary>
    ''' Takes the Temperature type and sends its Value in five digits, then re-reads the limit and
    ''' every port's selected temperature.
    ''' </summary>
    Public Sub WriteMaxFlow(ByVal value As Temperature)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(4)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(value.Value, StrDup(5, "0")))
        Mensaje.CommandStr = "WMAF"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        Call ReadMaxFlow()
        'VAMOS POR LOS PUERTOS PARA ACTUALIZAR TODAS LAS TEMPERATURAS SELECCIONADAS
        For iPort As Integer = 0 To Info_Port.Length - 1
            Call ReadSelectTemp(iPort + 1)
        Next
    End Sub

    Friend Sub ReadMinFlow()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RMIF"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    ''' <summary>
    ''' Same sequence as WriteMaxFlow for the lower flow limit.
    ''' </summary>
    Public Sub WriteMinFlow(ByVal value As Temperature)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(4)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(value.Value, StrDup(5, "0")))
        Mensaje.CommandStr = "WMIF"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        Call ReadMinFlow()

        'VAMOS POR LOS PUERTOS PARA ACTUALIZAR TODAS LAS TEMPERATURAS SELECCIONADAS
        For iPort As Integer = 0 To Info_Port.Length - 1
            Call ReadSelectTemp(iPort + 1)
        Next
    End Sub

    Friend Sub ReadMaxExtTemp()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RMAE"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    ''' <summary>
    ''' Same sequence for the upper external-temperature limit: send, read back, re-read each port's
    ''' selected temperature.
    ''' </summary>
    Public Sub WriteMaxExtTemp(ByVal value As Temperature)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(4)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(value.Value, StrDup(5, "0")))
        Mensaje.CommandStr = "WMAE"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        Call ReadMaxExtTemp()

        For iPort As Integer = 0 To Info_Port.Length - 1
            Call ReadSelectTemp(iPort + 1)
        Next
    End Sub

    Friend Sub ReadMinExtTemp()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RMIE"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    ''' <summary>
    ''' Same sequence for the lower external-temperature limit.
    ''' </summary>
    Public Sub WriteMinExtTemp(ByVal value As Temperature)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(4)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(value.Value, StrDup(5, "0")))
        Mensaje.CommandStr = "WMIE"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        Call ReadMinExtTemp()

        For iPort As Integer = 0 To Info_Port.Length - 1
            Call ReadSelectTemp(iPort + 1)
        Next
    End Sub

    ''' <summary>
    ''' Polled for each port of HA stations by LoadInfoPort. No reply case stores AT, SF, ET or SE,
    ''' so these values reach callers only through the decoded event.
    ''' </summary>
    Friend Sub ReadHotAirTemp(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RAT" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub


    Friend Sub ReadAirflow(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RSF" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub


    Friend Sub ReadExtTC(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RET" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub


    Friend Sub ReadSelectedExtTC(ByVal PortNbr As Integer)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RSE" & CStr(PortNbr)
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub

#End Region

    'SOLDINGFEEDER
    'NOTA: TODOS LOS COMANDOS SON PARA ELIMINAR, YA QUE NO ESPERAN RESPUESTA EDITADA

#Region "Control general de datos SF"
    ''' <summary>
    ''' Sends the same RSMN command as ReadStationModel, and its reply goes through the same model
    ''' case, which rebuilds the ports and starts the connection.
    ''' </summary>
    Friend Sub ReadStationModelSF()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RSMN"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub

    ''' <summary>
    ''' The reply, code ECV, is stored in Info_Station.StationErrorSF. On SF stations,
    ''' myStartConection also hands RECV to the inner stack as its maintenance command.
    ''' </summary>
    Friend Sub ReadErrorCodeValueSF()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RECV"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub

    ''' <summary>
    ''' Sends "00001", marks the station error as OK locally at once, and reads it back so a
    ''' remaining error shows again when the reply arrives.
    ''' </summary>
    Friend Sub ResetErrorCodeValueSF()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(4)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(1, StrDup(5, "0")))
        Mensaje.CommandStr = "WECV"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        Info_Station.StationErrorSF = cls_EnumConstMILEVIA.StationErrorSF.OK

        'SE VUELVE A LEER PARA QUE VEAMOS QUE NO HAY ERRORES
        Call ReadErrorCodeValueSF()
    End Sub


    Friend Sub ReadFeedingModeSF()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RMOD"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    ''' <summary>
    ''' The enum's integer is sent in five digits and mirrored into Info_Station.FeedingModeSF, then
    ''' read back.
    ''' </summary>
    Friend Sub WriteFeedingModeSF(ByVal mode As cls_EnumConstMILEVIA.FeedingModeSF)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(4)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(CInt(mode), StrDup(5, "0")))
        Mensaje.CommandStr = "WMOD"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        Info_Station.FeedingModeSF = mode
        Call ReadFeedingModeSF()

    End Sub

    Friend Sub ReadWireThicknessSF()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RTHI"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    ''' <summary>
    ''' The enum's integer is sent in five digits and mirrored into Info_Station.WireThicknessSF,
    ''' then read back.
    ''' </summary>
    Friend Sub WriteWireThicknessSF(ByVal thickness As cls_EnumConstMILEVIA.WireThicknessSF)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(4)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(CInt(thickness), StrDup(5, "0")))
        Mensaje.CommandStr = "WTHI"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        Info_Station.WireThicknessSF = thickness
        Call ReadWireThicknessSF()

    End Sub

    Friend Sub ReadTinLengthSF()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RLEN"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    ''' <summary>
    ''' Sends the length in tenths of a millimetre: 12.3 becomes 123, sent as "00123". CInt rounds
    ''' half to even, so 12.35 becomes 124. Left keeps only the first five characters when more
    ''' digits come out. The reply case divides by 10 again.
    ''' </summary>
    Friend Sub WriteTinLengthSF(ByVal MM As Decimal)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        Dim iValor As Integer
        iValor = CInt(MM * 10)
        ReDim Mensaje.Datos(4)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Left(Format(iValor, StrDup(5, "0")), 5))
        Mensaje.CommandStr = "WLEN"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        Info_Station.TinLengthSF_MM = MM
        Call ReadTinLengthSF()

    End Sub

    Friend Sub ReadFeedingSpeedSF()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        Mensaje.CommandStr = "RSPD"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    ''' <summary>
    ''' Same tenths encoding as WriteTinLengthSF: 2.5 is sent as "00025", and the reply case turns
    ''' 25 back into 2.5.
    ''' </summary>
    Friend Sub WriteFeedingSpeedSF(ByVal MM As Decimal)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        Dim iValor As Integer
        iValor = CInt(MM * 10)
        ReDim Mensaje.Datos(4)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Left(Format(iValor, StrDup(5, "0")), 5))
        Mensaje.CommandStr = "WSPD"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        Info_Station.FeedingSpeedSF_MM = MM
        Call ReadFeedingSpeedSF()

    End Sub

    ''' <summary>
    ''' Sends the direction enum's integer in five digits; no local state changes.
    ''' </summary>
    Friend Sub WriteStartFeedingSF(ByVal direction As cls_EnumConstMILEVIA.FeedingDirectionSF)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(4)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(CInt(direction), StrDup(5, "0")))
        Mensaje.CommandStr = "WSFD"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    ''' <summary>
    ''' Sends "00000" to stop; no local state changes.
    ''' </summary>
    Friend Sub WriteStopFeedingSF()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(4)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(0, StrDup(5, "0")))
        Mensaje.CommandStr = "WSSD"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub

    ''' <summary>
    ''' Loading uses the one command WSLD, with payload 1 to start and 0 to stop.
    ''' </summary>
    Friend Sub WriteStartLoadingSF()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(4)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(1, StrDup(5, "0")))
        Mensaje.CommandStr = "WSLD"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub
    Friend Sub WriteStopLoadingSF()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(4)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(0, StrDup(5, "0")))
        Mensaje.CommandStr = "WSLD"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub

    ''' <summary>
    ''' Sends WNVS with payload "00000"; no local state changes.
    ''' </summary>
    Friend Sub SaveSettingsNVSSF()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(4)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Format(0, StrDup(5, "0")))
        Mensaje.CommandStr = "WNVS"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)

    End Sub

#End Region
#Region "SF-Y CONTROL GENERAL DE DATOS"
    ''' <summary>
    ''' PARTIAL_COUNTER selects RCPP, and any other value selects the total counter RCPT; the
    ''' reading of feeding time and tin fed below works the same way.
    ''' </summary>
    Friend Sub ReadPlugTimeSF(ByVal counterType As cls_EnumConstMILEVIA.CounterType)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        If counterType = cls_EnumConstMILEVIA.CounterType.PARTIAL_COUNTER Then
            Mensaje.CommandStr = "RCPP"
        Else
            Mensaje.CommandStr = "RCPT"
        End If
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)

    End Sub

    ''' <summary>
    ''' Zeroes only the partial counter. The total is untouched, the local partial value is cleared
    ''' at once, and the partial counter is read back.
    ''' </summary>
    Friend Sub ResetPlugTimeSF()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(4)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Left(Format(0, StrDup(5, "0")), 5))
        Mensaje.CommandStr = "WCPP"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        Info_Station.CountersSF.ContPlugHoursPartial = 0
        Call ReadPlugTimeSF(cls_EnumConstMILEVIA.CounterType.PARTIAL_COUNTER)
    End Sub

    Friend Sub ReadFeedingTimeSF(ByVal counterType As cls_EnumConstMILEVIA.CounterType)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        If counterType = cls_EnumConstMILEVIA.CounterType.PARTIAL_COUNTER Then
            Mensaje.CommandStr = "RCFP"
        Else
            Mensaje.CommandStr = "RCFT"
        End If
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub

    ''' <summary>
    ''' Same as ResetPlugTimeSF for the partial feeding-time counter.
    ''' </summary>
    Friend Sub ResetFeedingTimeSF()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(4)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Left(Format(0, StrDup(5, "0")), 5))
        Mensaje.CommandStr = "WCFP"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        Info_Station.CountersSF.ContFeedingHoursPartial = 0
        Call ReadFeedingTimeSF(cls_EnumConstMILEVIA.CounterType.PARTIAL_COUNTER)
    End Sub

    Friend Sub ReadTinFedMetersSF(ByVal counterType As cls_EnumConstMILEVIA.CounterType)
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(-1)
        If counterType = cls_EnumConstMILEVIA.CounterType.PARTIAL_COUNTER Then
            Mensaje.CommandStr = "RCTP"
        Else
            Mensaje.CommandStr = "RCTT"
        End If
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
    End Sub

    ''' <summary>
    ''' Same as ResetPlugTimeSF for the partial tin-fed counter.
    ''' </summary>
    Friend Sub ResetTinFedMetersSF()
        Dim Mensaje As New MessageHashtable.Message
        Dim iMsgCode As UInteger
        ReDim Mensaje.Datos(4)
        Mensaje.Datos = System.Text.Encoding.ASCII.GetBytes(Left(Format(0, StrDup(5, "0")), 5))
        Mensaje.CommandStr = "WCTP"
        Mensaje.Device = DEVICE
        iMsgCode = rs232_Stack_apl_MILEVIA_Int.Send(Mensaje.CommandStr, Mensaje.Device, Mensaje.Datos)
        MessageTable.PutMessage(iMsgCode, Mensaje)
        Info_Station.CountersSF.ContTinFedMetersPartial = 0
        Call ReadTinFedMetersSF(cls_EnumConstMILEVIA.CounterType.PARTIAL_COUNTER)
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Returns the slot index of ToolNbr in port 0's tool list, which has the same order on every
    ''' port, so callers use it to index any port's ToolSettings. Info_Port must hold at least one
    ''' port, and ToolNbr should be a configured tool.
    ''' </summary>
    Public Function SearchToolArray(ByVal ToolNbr As Integer) As Integer
        Dim i As Integer = -1
        For i = 0 To Info_Port(0).ToolParam.ToolSettings.Length - 1
            If ToolNbr = Info_Port(0).ToolParam.ToolSettings(i).ToolNbr Then
                Exit For
            End If
        Next
        Return i
    End Function

    ''' <summary>
    ''' Same search as SearchToolArray, but it returns the name, or an empty string when no slot has
    ''' that number.
    ''' </summary>
    Public Function GetToolName(ByVal ToolNbr As Integer) As String
        Dim sToolName As String = ""
        For i As Integer = 0 To Info_Port(0).ToolParam.ToolSettings.Length - 1
            If ToolNbr = Info_Port(0).ToolParam.ToolSettings(i).ToolNbr Then

                sToolName = Info_Port(0).ToolParam.ToolSettings(i).ToolName
                Exit For
            End If
        Next
        Return sToolName
    End Function
    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a thread-pool thread, so the poll takes LockTimer to
    ''' avoid interleaving with RefreshParameters. Because the timer is one-shot, this Start is the
    ''' only thing that schedules the next poll, and it is skipped while StopCom is in force.
    ''' </summary>
    Private Sub TimerManagement_Elapsed(sender As Object, e As System.EventArgs) Handles TimerManagement.Elapsed
        SyncLock LockTimer
            Call LoadAllInfoPort()
            If Not bTimerManagementStoppedCom Then TimerManagement.Start()
        End SyncLock
    End Sub
    ''' <summary>
    ''' A field initializer, so it exists before the constructor body runs and therefore before the
    ''' timer can fire.
    ''' </summary>
    Private LockTimer As New Object

    ''' <summary>
    ''' 0 means all ports. A positive n limits status polling, tool-parameter loading and the MOS,
    ''' error and alarm reads in RefreshParameters to the 1-based port n. LoadCounters and
    ''' LoadPortTransistors still cover every port.
    ''' </summary>
    Public iGetInfoPortNbrOnly As Integer = 0
    ''' <summary>
    ''' Queues, in order, station parameters, tool parameters, MOS temperatures, counters, the
    ''' soldering-station extras, one status poll and the station error. Each call only sends
    ''' requests, and the values land later through the reply handler. It holds LockTimer for the
    ''' whole batch so a timer poll cannot interleave.
    ''' </summary>
    Public Sub RefreshParameters()
        SyncLock LockTimer
            Call LoadStationParam()
            Call LoadAllToolParam()
            Call LoadPortTransistors()
            Call LoadCounters()
            'Pedimos l atemperatura de los mos y el error si viene

            If Me.Info_Station.Type = eStationType.SOLD Then
                If iGetInfoPortNbrOnly > 0 Then
                    ReadMOSTemp(iGetInfoPortNbrOnly)
                    ReadToolError(iGetInfoPortNbrOnly)
                Else
                    ' In all-ports mode the selected temperature is read as well; in single-port
                    ' mode only the MOS temperature and tool error are read.
                    For iPort As Integer = 0 To Info_Port.Length - 1
                        Call ReadMOSTemp(iPort + 1)
                        Call ReadToolError(iPort + 1)
                        Call ReadSelectTemp(iPort + 1)
                    Next
                End If
                Call ReadTrafoTemp()

            End If
            If Info_Station.Type = eStationType.SOLD Then
                If iGetInfoPortNbrOnly > 0 Then
                    ReadAlarmTemp(iGetInfoPortNbrOnly)
                Else
                    For iPort As Integer = 0 To Info_Port.Length - 1
                        Call ReadAlarmTemp(iPort + 1)
                    Next
                End If

            End If
            'Se sacan los datos de los puertos para que se muestrne en pantalla de inmediato
            Call LoadAllInfoPort()


            ' SF stations report their error through ECV and the other types through RSER.
            If Info_Station.Type = eStationType.SF Then
                'En estacion de Solder feeder, se leer el error de estación cuyo si se daña se para la estación
                Call ReadErrorCodeValueSF()
            Else
                Call ReadStationError()
            End If

        End SyncLock
    End Sub
    ''' <summary>
    ''' Ignored while low-level debug is on. With an unknown model it only asks for the model, and
    ''' the model reply finishes the start; with a known model it starts at once.
    ''' </summary>
    Private Sub Stack_apl_MILEVIA_Int_Connected() Handles rs232_Stack_apl_MILEVIA_Int.Connected
        If Not rs232_Stack_apl_MILEVIA_Int.GetDebugLowLevel Then
            If Info_Station.Model = "" Then
                RaiseEvent Action("Stack_apl_MILEVIA_Int Connected event: ReadStationModel()")
                Call ReadStationModel()
                bModelRequested = True
            Else
                RaiseEvent Action("Stack_apl_MILEVIA_Int Connected event: myStartConection()")
                Call myStartConection()
            End If
        End If
    End Sub
    ''' <summary>
    ''' The first block runs only while the station is not marked connected. It hands the inner
    ''' stack a read command through SetMaintenanceCommand (RECV for SF stations, RSER otherwise),
    ''' starts polling, sets the mark and raises Connected. RefreshParameters runs on every call,
    ''' connected or not.
    ''' </summary>
    Private Sub myStartConection()
        If Not Info_Station.Connected Then
            If Info_Station.Type = eStationType.SF Then
                rs232_Stack_apl_MILEVIA_Int.SetMaintenanceCommand("RECV")
            Else
                rs232_Stack_apl_MILEVIA_Int.SetMaintenanceCommand("RSER")
            End If

            ' Interval and one-shot mode are applied again before the timer starts.
            TimerManagement.Interval = DEFAULT_TIMER_INTERVAL
            TimerManagement.AutoReset = False
            TimerManagement.Start()

            Info_Station.Connected = True

            RaiseEvent Connected(Info_Station.Model, Info_Station.Type)
        End If

        RaiseEvent Action("Stack_apl_MILEVIA_Int myStartConection: LoadStationParam+LoadAllToolParam+LoadCounters")
        Call RefreshParameters()
    End Sub
    ''' <summary>
    ''' Sends nothing until the model is known. SF stations read station-wide counters, and the
    ''' other types read counters for every port, whatever iGetInfoPortNbrOnly holds.
    ''' </summary>
    Public Sub LoadCounters()
        If Info_Station.Model <> "" Then
            RaiseEvent Action("LoadCounters")
            If Me.Info_Station.Type = eStationType.SF Then
                LoadCountersSF()
            Else
                For i As Integer = 0 To Info_Port.Length - 1
                    LoadPortCounters(i + 1)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Soldering stations get seven counter reads per port and HA stations four; other types get
    ''' none.
    ''' </summary>
    Public Sub LoadPortCounters(ByVal Port As Integer)
        If Me.Info_Station.Type = eStationType.SOLD Then

            RaiseEvent Action("LoadPortCounters port:" & Port.ToString)
            'Sacamos los datos en bucle
            Call ReadPlugTime(Port)
            Call ReadWorkTime(Port)
            Call ReadSleepTime(Port)
            Call ReadHiberTime(Port)
            Call ReadIdleTime(Port)
            Call ReadSleepCycles(Port)
            Call ReadDesoldCycles(Port)

        ElseIf Me.Info_Station.Type = eStationType.HA Then
            Call ReadHours(Port)
            Call ReadWorkHours(Port)
            Call ReadtoolCycles(Port)
            Call ReadsuctionCycles(Port)
        End If

    End Sub
    ''' <summary>
    ''' Reads the total and the partial value of each of the three SF counters.
    ''' </summary>
    Public Sub LoadCountersSF()
        RaiseEvent Action("LoadCounters SF")

        Call ReadPlugTimeSF(cls_EnumConstMILEVIA.CounterType.TOTAL_COUNTER)
        Call ReadPlugTimeSF(cls_EnumConstMILEVIA.CounterType.PARTIAL_COUNTER)
        Call ReadFeedingTimeSF(cls_EnumConstMILEVIA.CounterType.TOTAL_COUNTER)
        Call ReadFeedingTimeSF(cls_EnumConstMILEVIA.CounterType.PARTIAL_COUNTER)
        Call ReadTinFedMetersSF(cls_EnumConstMILEVIA.CounterType.TOTAL_COUNTER)
        Call ReadTinFedMetersSF(cls_EnumConstMILEVIA.CounterType.PARTIAL_COUNTER)

    End Sub
    ''' <summary>
    ''' Soldering stations only; each MOS reply also triggers a connected-tool read for its port.
    ''' </summary>
    Public Sub LoadPortTransistors()
        If Me.Info_Station.Type = eStationType.SOLD Then
            RaiseEvent Action("LoadPortTransistors")
            For i As Integer = 0 To Info_Port.Length - 1
                Call ReadMOSTemp(i + 1)
                Call ReadToolError(i + 1)
            Next
        End If
    End Sub
    ''' <summary>
    ''' For each port in range it reads the selected temperature, then both alarm limits on
    ''' soldering stations, then each configured tool's parameters, taking the tool list from port
    ''' 0. For example, a soldering station with two ports and tools 3 and 7 queues 2 × (1 + 2 + 2 ×
    ''' 4) = 22 requests.
    ''' </summary>
    Private Sub LoadAllToolParam()
        If Me.Info_Station.Type = eStationType.SOLD Or Me.Info_Station.Type = eStationType.HA Then
            Dim iStartPort, iEndPort As Integer
            If iGetInfoPortNbrOnly > 0 Then
                iStartPort = iGetInfoPortNbrOnly
                iEndPort = iGetInfoPortNbrOnly
            Else
                iStartPort = 1
                iEndPort = Info_Port.Length
            End If

            For iPort As Integer = iStartPort To iEndPort
                Call ReadSelectTemp(iPort)

                If Me.Info_Station.Type = eStationType.SOLD Then
                    Call ReadHigherTemp(iPort)
                    Call ReadLowerTemp(iPort)

                End If

                For Each ToolSettings As cls_ToolSettings In Info_Port(0).ToolParam.ToolSettings
                    If ToolSettings.ToolNbr <> 0 Then LoadPortToolParam(iPort, ToolSettings.ToolNbr)
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Tool 0 is ignored. Soldering stations get four reads per tool and HA stations only the
    ''' adjust temperature.
    ''' </summary>
    Public Sub LoadPortToolParam(ByVal Port As Integer, ByVal ToolNbr As Integer)
        If (Me.Info_Station.Type = eStationType.SOLD Or Me.Info_Station.Type = eStationType.HA) AndAlso ToolNbr <> 0 Then
            If Me.Info_Station.Type = eStationType.SOLD Then
                Call ReadSleepDelay(Port, ToolNbr)
                Call ReadSleepTemp(Port, ToolNbr)
                Call ReadHiberDelay(Port, ToolNbr)
                Call ReadAjustTemp(Port, ToolNbr)
            Else
                Call ReadAjustTemp(Port, ToolNbr)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Station-wide settings per type; on soldering stations the energy and error soldering values
    ''' are read for port 1 only.
    ''' </summary>
    Public Sub LoadStationParam()

        If Me.Info_Station.Type = eStationType.SF Then
            'Sacamos los datos del módulo 
            Call ReadFeedingModeSF()
            Call ReadFeedingSpeedSF()
            Call ReadTinLengthSF()
            Call ReadWireThicknessSF()

        ElseIf Me.Info_Station.Type = eStationType.SOLD Then
            Call ReadMaxTemp()
            Call ReadMinTemp()
            Call ReadEnergySoldering(1)
            Call ReadErrorSoldering(1)
            Call ReadTrafoTemp()
        ElseIf Me.Info_Station.Type = eStationType.HA Then
            Call ReadMaxTemp()
            Call ReadMinTemp()
            Call ReadMaxFlow()
            Call ReadMinFlow()
            Call ReadMaxExtTemp()
            Call ReadMinExtTemp()
        End If
    End Sub

    ''' <summary>
    ''' Runs on every timer tick and inside RefreshParameters, covering ports 1 to Info_Port.Length
    ''' or just iGetInfoPortNbrOnly.
    ''' </summary>
    Private Sub LoadAllInfoPort()
        If Me.Info_Station.Type = eStationType.SOLD Or Me.Info_Station.Type = eStationType.HA Then
            Dim iStartPort, iEndPort As Integer
            If iGetInfoPortNbrOnly > 0 Then
                iStartPort = iGetInfoPortNbrOnly
                iEndPort = iGetInfoPortNbrOnly
            Else
                iStartPort = 1
                iEndPort = Info_Port.Length
            End If

            For iPort As Integer = iStartPort To iEndPort
                LoadInfoPort(iPort)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Each poll reads status, temperature and power, and HA stations also read airflow and the
    ''' external thermocouple readings.
    ''' </summary>
    Public Sub LoadInfoPort(ByVal Port As Integer)
        If Me.Info_Station.Type = eStationType.SOLD Then

            'Sacamos los datos en bucle de los puertos en general de estado y temperaturas
            Call ReadStatusPort(Port)
            Call ReadTipTemp(Port)

            Call ReadPower(Port)
        ElseIf Me.Info_Station.Type = eStationType.HA Then
            Call ReadStatusPort(Port)
            Call ReadHotAirTemp(Port)
            Call ReadPower(Port)

            Call ReadAirflow(Port)
            Call ReadExtTC(Port)
            Call ReadSelectedExtTC(Port)
        End If
    End Sub

    ''' <summary>
    ''' Clearing Connected lets the next Connected event go through the first-time block of
    ''' myStartConection again.
    ''' </summary>
    Private Sub Stack_apl_MILEVIA_Int_ConnectError(NumError As rs232_Th_Stack_apl_MILEVIA.EnumConnectError, sMessage As String) Handles rs232_Stack_apl_MILEVIA_Int.ErrorSerialPort
        Info_Station.Connected = False
        RaiseEvent ConnectError(NumError, sMessage)
    End Sub


    Private Sub Stack_apl_MILEVIA_Int_ReceivedResponseLowLevel(bOk As Boolean, RawFrame() As Byte, Origen As Byte, ControlHeader As Byte, ControlCode() As Byte, Datos() As Byte) Handles rs232_Stack_apl_MILEVIA_Int.ReceivedResponseLowLevel
        RaiseEvent ReceivedResponseLowlevel(bOk, RawFrame, Origen, ControlHeader, ControlCode, Datos)
    End Sub

    Private Sub Stack_apl_MILEVIA_Int_SentLowLevel(RawFrame() As Byte, Target As Byte, ControlHeader As Byte, ControlCode() As Byte, Datos() As Byte) Handles rs232_Stack_apl_MILEVIA_Int.SentLowLevel
        RaiseEvent SentLowlevel(RawFrame, Target, ControlHeader, ControlCode, Datos)
    End Sub


    ''' <summary>
    ''' Handles every reply. It first recovers the request from MessageTable to learn whether it was
    ''' a read or a write. It then parses the reply's own control code, stores the value in the
    ''' matching case and raises ReceivedResponseDecoded.
    ''' </summary>
    Private Sub Stack_apl_MILEVIA_Int_ReceivedResponse(NumStream As UInteger, ControlHeader As Byte, ControlCode() As Byte, Datos() As Byte) Handles rs232_Stack_apl_MILEVIA_Int.ReceivedResponse
        Dim sControlCodeMessage As String
        Dim iPortContNbr As Integer
        Dim iToolNbr As Integer
        Dim iStatusNbr As Integer
        Dim sDatos As String
        Dim sReadCommand As String
        Dim sRequestControlCode As String
        Dim ToolStatus As cls_EnumConstMILEVIA.ToolStatus
        Dim Sleep_OnOff As cls_EnumConstMILEVIA.OnOff
        Dim Hiber_OnOff As cls_EnumConstMILEVIA.OnOff
        Dim Extractor_OnOff As cls_EnumConstMILEVIA.OnOff
        Dim Desold_OnOff As cls_EnumConstMILEVIA.OnOff
        Dim HigherAlarm_OnOff As cls_EnumConstMILEVIA.OnOff
        Dim LowerAlarm_OnOff As cls_EnumConstMILEVIA.OnOff
        'Los puertos se cuentan desde 0 a x debido al acceso a las estructuras de datos
        Dim Message As New MessageHashtable.Message

        Dim sInfoToFrontEnd As String = ""
        Dim bRaiseEvent As Boolean = True
        Dim Control As Integer = 0
        ' Defaults in force if parsing the stored request throws: the exception is swallowed
        ' below, and the reply is then treated as the answer to a read.
        sRequestControlCode = "R"
        sReadCommand = ""
        'Buscamos el tipo de mensaje por la tabla
        MessageTable.ReadMessage(NumStream, Message)

        'Cogemos el registro de pendientes y buscamos la pregunta
        Try
            sControlCodeMessage = Message.CommandStr
            ' Request parsing works as follows. "RD13" has a digit third, so Control ends as 3 and
            ' the code is "D". "RST2" has a digit fourth, so Control is 2 and the code is "ST".
            ' "RMAT" has none and gives "MAT".
            If InStr("0123456789", Mid(sControlCodeMessage, 3, 1)) > 0 Then
                'controls the port and device number if available:
                Control = CInt(Mid(sControlCodeMessage, 3, 1))
                If InStr("0123456789", Mid(sControlCodeMessage, 4, 1)) > 0 Then
                    Control = CInt(Mid(sControlCodeMessage, 4, 1))
                End If
                sReadCommand = Mid(sControlCodeMessage, 2, 1)
            Else
                If InStr("0123456789", Mid(sControlCodeMessage, 4, 1)) > 0 Then
                    'controls the port and device number if available:
                    Control = CInt(Mid(sControlCodeMessage, 4, 1))
                    sReadCommand = Mid(sControlCodeMessage, 2, 2)
                Else
                    sReadCommand = Mid(sControlCodeMessage, 2, 3)
                End If
            End If
            ' The first letter, R or W, is what the W checks below rely on.
            sRequestControlCode = Left(sControlCodeMessage, 1)

            Try
                Dim iData As Integer
                iData = CInt(System.Text.Encoding.ASCII.GetString(Message.Datos))
            Catch ex As Exception
            End Try
            sDatos = System.Text.Encoding.ASCII.GetString(Message.Datos)

        Catch ex As Exception
        End Try


        'Una vez obtenido el comando a leer, podemos eliminar el registro y continuar en la lectura
        MessageTable.RemoveMessage(NumStream)

        'CONTROLCODE
        iPortContNbr = 0
        iToolNbr = 0
        iStatusNbr = 0

        ' Reply codes carry no R or W. "D13" gives code D, port 1 and tool 3; "ST2" gives code ST
        ' and port 2; "MAT" stays as it is. Only one digit each is read for port and tool.
        sControlCodeMessage = System.Text.Encoding.ASCII.GetString(ControlCode)
        If InStr("0123456789", Mid(sControlCodeMessage, 2, 1)) > 0 Then
            'controls the port and device number if available:
            iPortContNbr = CInt(Mid(sControlCodeMessage, 2, 1))
            If InStr("0123456789", Mid(sControlCodeMessage, 3, 1)) > 0 Then
                iToolNbr = CInt(Mid(sControlCodeMessage, 3, 1))
            End If

            sControlCodeMessage = Mid(sControlCodeMessage, 1, 1)

        ElseIf InStr("0123456789", Mid(sControlCodeMessage, 3, 1)) > 0 Then
            iPortContNbr = CInt(Mid(sControlCodeMessage, 3, 1))
            sControlCodeMessage = Mid(sControlCodeMessage, 1, 2)
        Else
            sControlCodeMessage = sControlCodeMessage
        End If

        'Datos de la respuesta
        Try
            ' A non-numeric payload, such as a model name, leaves iStatusNbr at 0 while sDatos
            ' keeps the text.
            iStatusNbr = CInt(System.Text.Encoding.ASCII.GetString(Datos))
        Catch ex As Exception
        End Try
        sDatos = System.Text.Encoding.ASCII.GetString(Datos)
        ' Control is replaced by the reply's tool digit; that value is what the event reports as
        ' ToolNbr and what indexes ToolSettings below.
        Control = iToolNbr ' iToolNbr sale del Controlcode

        If sReadCommand = "" Then sReadCommand = sControlCodeMessage
        ' Replies to writes are decoded but not re-raised.
        If sRequestControlCode = "W" Then bRaiseEvent = False

        ' In low-level debug mode nothing is stored and no decoded event is raised.
        If Not rs232_Stack_apl_MILEVIA_Int.GetDebugLowLevel Then


            ' Each case compares with Mid of the full command from position 2, which is the
            ' command without its R or W letter, matching reply codes: Mid("RMAT", 2) is "MAT".
            ' Most cases store only acknowledged replies (CONTROL_ACK).
            Select Case sControlCodeMessage
                ' Mid("   ", 2) is two spaces; a reply code of two spaces matches here and changes
                ' nothing.
                Case Mid("   ", 2) 'MACRO
                Case Mid("   ", 2) 'MACRO

                Case Mid("RMAT", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then Me.Info_Station.MaxTemp.Value = iStatusNbr

                Case Mid("RMIT", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then Me.Info_Station.MinTemp.Value = iStatusNbr

                Case Mid("RPLM", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then Me.Info_Station.PowerLimit = iStatusNbr

                ' Station value "TT " with its space; the per-port tip temperature is the separate
                ' "TT" case.
                Case Mid("RTT ", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then Me.Info_Station.Temp_TRAFO.Value = iStatusNbr

                ' The trimmed payload is the model name. The lookup, Info_Port rebuild and start
                ' follow, and any earlier port data is replaced.
                Case Mid("RSMN", 2), Mid("RSMN", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then

                        sInfoToFrontEnd = Trim(sDatos)

                        'Creamos el modeloconfiguracion inicial
                        GetStationPortsTools(sInfoToFrontEnd)
                        Info_Station.Model = sInfoToFrontEnd
                        Info_Station.Type = stationConf.StationType
                        Call InitStruct()

                        Call myStartConection()
                    End If
                Case Mid("RSER", 2)
                    ' Only non-zero values are stored, so a zero reply leaves the previous
                    ' StationError in place.
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK AndAlso iStatusNbr > 0 Then Info_Station.StationError = CType(iStatusNbr, cls_EnumConstMILEVIA.StationError)

                ' Reached by the reply to WriteResetParam; the event stays suppressed because the
                ' request was a write, but the reload still runs.
                Case Mid("WRSP", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then
                        'Si ha habido reset de configuración volvemos a leer los datos de la estación
                        Call LoadStationParam()
                        Call LoadAllToolParam()
                    End If
                ' Two roles. While the model is unknown, an acknowledged reply picks one fixed
                ' model name and any other header the other, and setup then proceeds as in the
                ' model case. Otherwise an acknowledged reply for a port stores the MOS
                ' temperature and asks which tool is connected.
                Case Mid("RQT", 2)
                    If Info_Station.Model = "" Then
                        If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then
                            sInfoToFrontEnd = "DDR"
                        Else
                            sInfoToFrontEnd = "HDR"
                        End If

                        'Creamos el model
                        GetStationPortsTools(sInfoToFrontEnd)
                        Info_Station.Model = sInfoToFrontEnd
                        Call InitStruct()

                        Call myStartConection()
                    Else
                        If ControlHeader = rs232_Stack_dll.CONTROL_ACK AndAlso iPortContNbr > 0 Then
                            'Pregunto la herramienta para saber la que hay en el puerto
                            Call ReadConnectTool(iPortContNbr)
                            Info_Port(iPortContNbr - 1).ToolStatus.Temp_MOS.Value = iStatusNbr
                        End If
                    End If
                Case Mid("RCT", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK AndAlso iPortContNbr > 0 Then Info_Port(iPortContNbr - 1).ToolStatus.ConnectedToolNbr = iStatusNbr

                Case Mid("RST", 2)
                    ' Write replies share the ST code, so only replies to reads are stored, and
                    ' the value WriteSelectTemp set stays until its follow-up read is answered.
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK And sRequestControlCode = "R" Then
                        If iPortContNbr > 0 Then Info_Port(iPortContNbr - 1).ToolParam.SelectedTemp.Value = iStatusNbr
                    End If

                Case Mid("RTT", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then
                        If iPortContNbr > 0 Then Info_Port(iPortContNbr - 1).ToolStatus.ActualTemp(0).Value = iStatusNbr
                    End If
                Case Mid("RPP", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then
                        If iPortContNbr > 0 Then Info_Port(iPortContNbr - 1).ToolStatus.Power_x_Mil(0) = iStatusNbr
                    End If
                Case Mid("RPE", 2)
                    ' Both conditions of the nested single-line If are needed before the tool
                    ' error is stored.
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then If iPortContNbr > 0 Then Info_Port(iPortContNbr - 1).ToolStatus.ToolError = CType(CByte(iStatusNbr), cls_EnumConstMILEVIA.ToolError)
                Case Mid("RPS", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then
                        ' Replies to WPS fall to the Else branch and change nothing.
                        If iPortContNbr > 0 And sRequestControlCode = "R" Then
                            ' Uses ConnectedToolNbr as last set by a CT reply; until one arrives
                            ' it holds whatever the port was initialised with.
                            Dim bTool5o6 As Boolean = Info_Port(iPortContNbr - 1).ToolStatus.ConnectedToolNbr = cls_EnumConstMILEVIA.Tool.DESOLDER_A_25W_RED_DC _
                            Or Info_Port(iPortContNbr - 1).ToolStatus.ConnectedToolNbr = cls_EnumConstMILEVIA.Tool.DESOLDER_A_45W_RED_DC
                            'if the tool status has been returned w/ delayed on/off prog. for the HT-100 and HT-200, we recover the initial status:
                            Call GetStatusDataFromRs232Data(iStatusNbr, Sleep_OnOff, Hiber_OnOff, Extractor_OnOff, Desold_OnOff, ToolStatus)
                            ' Both decodes fill every output, so when the condition holds the
                            ' reversed layout wins.
                            If bTool5o6 And STATUS_DESOL_ERRONEO Then
                                Call GetStatusDataFromRs232DataDS(iStatusNbr, Sleep_OnOff, Hiber_OnOff, Extractor_OnOff, Desold_OnOff, ToolStatus)
                            End If
                            Info_Port(iPortContNbr - 1).ToolStatus.ToolStatus = ToolStatus
                            Info_Port(iPortContNbr - 1).ToolStatus.Sleep_OnOff = Sleep_OnOff
                            Info_Port(iPortContNbr - 1).ToolStatus.Hiber_OnOff = Hiber_OnOff
                            Info_Port(iPortContNbr - 1).ToolStatus.Extractor_OnOff = Extractor_OnOff
                            Info_Port(iPortContNbr - 1).ToolStatus.Desold_OnOff = Desold_OnOff

                            ' Stand_To_Sleep and Sleep ask for the remaining delay, No_Stand and
                            ' Hibernation zero it, and other statuses leave it as it was.
                            Select Case ToolStatus
                                Case cls_EnumConstMILEVIA.ToolStatus.No_Stand
                                    Info_Port(iPortContNbr - 1).ToolStatus.TimeToSleepHibern = 0
                                Case cls_EnumConstMILEVIA.ToolStatus.Stand_To_Sleep
                                    Call ReadDelayTime(iPortContNbr)
                                Case cls_EnumConstMILEVIA.ToolStatus.Sleep
                                    'This invalidates this parameter if not initiated
                                    Call ReadDelayTime(iPortContNbr)
                                Case cls_EnumConstMILEVIA.ToolStatus.Hibernation
                                    Info_Port(iPortContNbr - 1).ToolStatus.TimeToSleepHibern = 0


                            End Select
                        Else
                            bRaiseEvent = False 'For "W" code, we do not want this event to be continued 
                        End If
                    End If
                Case Mid("RED", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK AndAlso iPortContNbr > 0 Then Info_Port(iPortContNbr - 1).ToolStatus.TimeToSleepHibern = iStatusNbr
                Case Mid("RHA", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK And sRequestControlCode = "R" Then
                        If iPortContNbr > 0 Then Info_Port(iPortContNbr - 1).ToolParam.HigherTempAlarm.Value = iStatusNbr
                    End If
                Case Mid("RLA", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK And sRequestControlCode = "R" Then
                        If iPortContNbr > 0 Then Info_Port(iPortContNbr - 1).ToolParam.LowerTempAlarm.Value = iStatusNbr

                    End If
                ' The flags are only ever set ON here; a reply with an OFF digit leaves the stored
                ' flag unchanged.
                Case Mid("RTA", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then
                        If iPortContNbr > 0 Then
                            GetAlarmsTempFromRs232Data(iStatusNbr, HigherAlarm_OnOff, LowerAlarm_OnOff)
                            If HigherAlarm_OnOff = cls_EnumConstMILEVIA.OnOff._ON Then
                                Info_Port(iPortContNbr - 1).ToolParam.TempAlarmHigher_OnOff = cls_EnumConstMILEVIA.OnOff._ON
                            End If
                            If LowerAlarm_OnOff = cls_EnumConstMILEVIA.OnOff._ON Then
                                Info_Port(iPortContNbr - 1).ToolParam.TempAlarmLower_OnOff = cls_EnumConstMILEVIA.OnOff._ON
                            End If
                        End If
                    End If
                ' "A13" gives port 1 and tool 3, and Control holds 3, so the value goes to the
                ' slot of tool 3 on port 1. The S, D and H cases below locate their slot the same
                ' way.
                Case Mid("RA", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK And sRequestControlCode = "R" Then
                        If iPortContNbr > 0 And iToolNbr > 0 Then Info_Port(iPortContNbr - 1).ToolParam.ToolSettings(SearchToolArray(Control)).AdjustTemp.Value = iStatusNbr
                    End If
                Case Mid("RS", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK And sRequestControlCode = "R" Then
                        If iPortContNbr > 0 And iToolNbr > 0 Then Info_Port(iPortContNbr - 1).ToolParam.ToolSettings(SearchToolArray(Control)).SleepTemp.Value = iStatusNbr
                    End If

                Case Mid("RD", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK And sRequestControlCode = "R" Then
                        If iPortContNbr > 0 And iToolNbr > 0 Then Info_Port(iPortContNbr - 1).ToolParam.ToolSettings(SearchToolArray(Control)).SleepTime = CType(iStatusNbr, cls_EnumConstMILEVIA.TimeSleep)
                    End If
                Case Mid("RH", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK And sRequestControlCode = "R" Then
                        If iPortContNbr > 0 And iToolNbr > 0 Then Info_Port(iPortContNbr - 1).ToolParam.ToolSettings(SearchToolArray(Control)).HiberTime = CType(iStatusNbr, cls_EnumConstMILEVIA.TimeHibernation)
                    End If
                ' Per-port counters: acknowledged replies with a port digit fill the matching
                ' Counters field of that port.
                Case Mid("RCP", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK AndAlso iPortContNbr > 0 Then Info_Port(iPortContNbr - 1).Counters.ContPlugHours = iStatusNbr
                Case Mid("RCN", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK AndAlso iPortContNbr > 0 Then Info_Port(iPortContNbr - 1).Counters.ContIdleHours = iStatusNbr
                Case Mid("RCS", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK AndAlso iPortContNbr > 0 Then Info_Port(iPortContNbr - 1).Counters.ContSleepHours = iStatusNbr
                Case Mid("RCH", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK AndAlso iPortContNbr > 0 Then Info_Port(iPortContNbr - 1).Counters.ContHiberHours = iStatusNbr
                Case Mid("RCW", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK AndAlso iPortContNbr > 0 Then Info_Port(iPortContNbr - 1).Counters.ContWorkHours = iStatusNbr
                Case Mid("RCC", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK AndAlso iPortContNbr > 0 Then Info_Port(iPortContNbr - 1).Counters.ContSleepCycles = iStatusNbr
                Case Mid("RCD", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK AndAlso iPortContNbr > 0 Then Info_Port(iPortContNbr - 1).Counters.ContDesoldCycles = iStatusNbr
                Case Mid("RECV", 2)
                    ' ECV is stored even when zero, unlike the RSER case.
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then Info_Station.StationErrorSF = CType(iStatusNbr, cls_EnumConstMILEVIA.StationErrorSF)
                Case Mid("RMOD", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then Info_Station.FeedingModeSF = CType(iStatusNbr, cls_EnumConstMILEVIA.FeedingModeSF)
                Case Mid("RTHI", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then Info_Station.WireThicknessSF = CType(iStatusNbr, cls_EnumConstMILEVIA.WireThicknessSF)
                Case Mid("RSPD", 2)
                    ' Tenths back to millimetres: 124 / 10 is the Double 12.4, converted to
                    ' Decimal and rounded to one place.
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then Info_Station.FeedingSpeedSF_MM = Decimal.Round(CDec(iStatusNbr / 10), 1)
                Case Mid("RLEN", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then Info_Station.TinLengthSF_MM = Decimal.Round(CDec(iStatusNbr / 10), 1)
                    'counters:
                Case Mid("RCPT", 2)
                    ' SF counters are station-wide, so these cases ignore any port digit.
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then Info_Station.CountersSF.ContPlugHours = iStatusNbr
                Case Mid("RCPP", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then Info_Station.CountersSF.ContPlugHoursPartial = iStatusNbr
                Case Mid("RCFT", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then Info_Station.CountersSF.ContFeedingHours = iStatusNbr
                Case Mid("RCFP", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then Info_Station.CountersSF.ContFeedingHoursPartial = iStatusNbr
                Case Mid("RCTT", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then Info_Station.CountersSF.ContTinFedMeters = iStatusNbr
                Case Mid("RCTP", 2)
                    If ControlHeader = rs232_Stack_dll.CONTROL_ACK Then Info_Station.CountersSF.ContTinFedMetersPartial = iStatusNbr


            End Select

            ' Raised for every reply whose request was not a write: port is 1-based (0 when the
            ' reply had no digit), Control is the reply's tool digit and sDatos is the raw payload
            ' text.
            If bRaiseEvent Then RaiseEvent ReceivedResponseDecoded(NumStream, ControlHeader, sControlCodeMessage, iPortContNbr, Control, sDatos) 'iPortContNbr 0..n
        End If

    End Sub

End Class
