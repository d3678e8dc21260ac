Option Explicit On
Option Strict On

Imports RobotSnifferDLL

''' <summary>
''' Application layer over rs232_Stack_dll. Messages are queued, only the head of the queue is sent,
''' it is matched by its control code, and it is resent on timeout. A maintenance command is sent
''' whenever the queue stays empty for one maintenance interval.
''' </summary>
Friend Class rs232_Stack_apl_MILEVIA

    'Una vez conectado con puerto serie el MILEVIA esparará
    'el siguiente mantenimiento sin responder
    'No dice cual es el tiempo de respuesta MAXIMO de mantenimiento
    'Esta estimado en 70ms por ensayo practico 100ms
    Private Const ms_CONNECT_MAINTENANCE As Integer = 1000


    'Numero de veces que debe fallar el mantenimiento para
    'que catalogemos que el maquina esta desconectada
    Private Const MAX_NUM_ERROR_FORMAT As Integer = 5

    'Tiempo maximo de espera de respuesta
    Private Const ms_MAX_TIME_RESPONSE As Integer = 1000

    'Numero maximo de veces que se reenviara la pregunta
    Private Const MAX_NUM_RETX As Integer = 10

    'Estados de la MEF
    Enum EnumEstado

        NoConnect       'No hay conexion con la maquina
        Connect         'Conectado con la maquina, a la espera de enviar
        WaitResponse    'Conectado con la maquina, admitiendo solo recibir respuestas

    End Enum

    Friend Delegate Sub ErrorSerialPortEventHandler(ByVal NumError As rs232_Th_Stack_apl_MILEVIA.EnumConnectError, ByVal sMessage As String)

    'Delegado generico para todo lo que sea recepcion correcta de respuestas / Alarmas
    Public Delegate Sub ReceivedResponseEventHandler(ByVal NumStream As UInt32, ByVal ControlHeader As Byte, ByVal ControlCode() As Byte, ByVal Datos() As Byte)

    Public Delegate Sub ReceivedResponseLowLevelEventHandler(ByVal bOk As Boolean, ByVal RawFrame() As Byte, ByVal Origen As Byte, ByVal ControlHeader As Byte, ByVal ControlCode() As Byte, ByVal Datos() As Byte)
    Public Delegate Sub SentLowLevelEventHandler(ByVal RawFrame() As Byte, ByVal Origen As Byte, ByVal ControlHeader As Byte, ByVal ControlCode() As Byte, ByVal Datos() As Byte)


    'Lock para evitar que se enloquezca el puerto serie
    Private Shared apl_LockSend As New Object

    'Clase que gestiona el puerto serie. Contiene:
    'La primera capa fisica RS232  
    Private WithEvents dll As rs232_Stack_dll

    Private WithEvents TimerRepeater As New Timers.Timer
    Private WithEvents TimerConnectMaintenance As New Timers.Timer

    'true: el metodo "StopCom" ha detenido temporalmente
    'la capa de comunicacion. El usuario puede reiniciarla
    '"RestartCom"
    'false(por defecto): El usuario debe llamar al metodo "RestartCom"
    Private bTimerRepeaterStoppedCom As Boolean = False
    Private bTimerConnectMaintenanceStoppedCom As Boolean = False

    'Lista de mensajes pendientes de enviar
    Private MessagesList As New FIFO_Message

    'Botella de señalizacion entre procesos
    Private ProcesoPadre As rs232_Th_Stack_apl_MILEVIA


    Private LastMessage As FIFO_Message.Message = Nothing

    'Contateo de reTX del ultimo 
    Private CountReTX As Integer

    'Estado para entendiemiento de informacion recibida
    Private InsSeachPort As rs232_Stack_apl_MILEVIA

    Private PortInt As IO.Ports.SerialPort

    'Maquina de estado
    Private LocalAddress As Byte
    Private TargetAddress As Byte

    Private StatusIn As EnumEstado

    'Temporizadores varios
    Private ms_Timer_Response As Integer = ms_MAX_TIME_RESPONSE
    Private ms_Timer_Maintenance As Integer = ms_CONNECT_MAINTENANCE

    'Comando de mantenimiento
    Private sMaintenanceCommand As String = "RSER"


    'Evento con la respuesta al comando o recepcion de alarmas
    Public Event ReceivedResponse As ReceivedResponseEventHandler
    Public Event ReceivedResponseLowLevel As ReceivedResponseLowLevelEventHandler
    Public Event SentLowLevel As SentLowLevelEventHandler

    'Evento del puerto serie
    Friend Event ErrorSerialPort As ErrorSerialPortEventHandler

    'Sincronizar la conexion serie y el temporizador de
    'mantenimiento
    Private LockMessagesSend As New Object

    'Sincronizar el temporizador de mantenimiento
    Private LockTimerMaintenance As New Object

    'Sincronizar el temporizador que esta a la espera de respuesta
    Private LockTimerRepeter As New Object


#Region "Constructor / Destructor"

    'Para inicializar el objeto manualmente
    Friend Sub New(ByVal stack_dll As rs232_Stack_dll,
                    ByVal pTargetAddress As Byte,
                    ByRef RefPadre As rs232_Th_Stack_apl_MILEVIA)

        ProcesoPadre = RefPadre

        PortInt = stack_dll.SerialPort
        LocalAddress = stack_dll.LocalAddress
        TargetAddress = pTargetAddress
        dll = stack_dll


        ' The layer starts in Connect with an empty queue, so the repeater stays stopped until the
        ' first send.
        StatusIn = EnumEstado.Connect


        ' LastMessage gets a three-space code and empty data so ResponderGenerico has an array to
        ' compare before anything has been sent.
        LastMessage.ControlHeader = 0
        LastMessage.ControlCode = System.Text.Encoding.ASCII.GetBytes("   ")
        LastMessage.Datos = {}

        MessagesList.Reset()

        'Arranca el temporizador para enviar el mantenimiento
        TimerConnectMaintenance.AutoReset = False
        ' This timer is single-shot. It is re-armed only by MessagesSend when the queue is empty,
        ' or by RestartCom, so maintenance goes out only after the link has been idle for a full
        ' interval.
        TimerConnectMaintenance.Interval = ms_Timer_Maintenance


        ' In low-level debug mode maintenance is not started, and the stopped flag keeps
        ' MessagesSend from arming it later.
        If dll.GetDebugLowLevel = False Then
            TimerConnectMaintenance.Start()
        Else
            bTimerConnectMaintenanceStoppedCom = True
        End If

        TimerRepeater.AutoReset = False
        TimerRepeater.Interval = ms_Timer_Response
        TimerRepeater.Stop()

        CountReTX = MAX_NUM_RETX

    End Sub

#End Region

#Region "Miembros publicos "

    Friend Function Status() As EnumEstado

        Status = StatusIn

    End Function


    '++ Funcion para comprobar si se
    'puede enviar a la maquina

    'Datos --> Se pasa un vector vacio si no existen
    Friend Function Send(ByVal HeaderAndCode() As Byte, ByVal Datos() As Byte) As UInt32

        Dim MessageInt As New FIFO_Message.Message

        MessageInt.NumStream = 0
        MessageInt.ControlHeader = 0
        MessageInt.ControlCode = New Byte(2) {}
        MessageInt.Device = 0
        MessageInt.Datos = {}

        'Comprobamos el formato del CMD. Tiene que ser de 4 bytes
        'para extraer el mensaje siguiente
        'El Header y 3 bytes mas de comando
        If HeaderAndCode.Length <> 4 Then
            ' A rejected command returns 0, a value no accepted message receives, and leaves the
            ' queue and timers untouched.
            Send = 0
            Exit Function
        End If

        'Los datos del mensaje tienen una longitud de 5
        'o la estructura Datos esta vacia
        If Datos.Length <> 5 And Not Datos.Length = 0 Then
            Send = 0
            Exit Function
        End If

        'Para el reloj de mantenimiento,
        'No tiene sentido enviar mantenimiento habiendo enviando un mensaje de control
        TimerConnectMaintenance.Stop()
        TimerConnectMaintenance.Interval = ms_Timer_Maintenance


        Static NumStreamInt As UInt32

        ' Send runs on the caller's thread, replies and the timers on others: the stream number,
        ' the queue and the send of its head are taken under the send lock, one thread at a time.
        SyncLock LockMessagesSend

            ' This is a per-instance counter. It wraps from &HFFFFFFFF back to 1 and never yields 0,
            ' because 0 is the return value for a rejected message. Example sequence: 1, 2, ...,
            ' 4294967295, 1.
            If NumStreamInt = &HFFFFFFFFUI Or NumStreamInt = 0 Then
                NumStreamInt = 1
            Else
                NumStreamInt += 1UI
            End If


            MessageInt.NumStream = NumStreamInt

            MessageInt.ControlHeader = HeaderAndCode(0)
            Array.Copy(HeaderAndCode, 1, MessageInt.ControlCode, 0, 3)

            'Se completa la estructura con la informacion del mensaje
            MessageInt.Device = TargetAddress
            ' The data is copied so later changes to the caller's array do not alter the queued
            ' message or its resends.
            MessageInt.Datos = CType(Datos.Clone, Byte())


            'Mete el mensaje en la cola de mensajes
            MessagesList.PutMessage(MessageInt)

            ' Only a message that enters an empty queue is sent from here. Later ones are sent from
            ' dll_DataReceived once the response to the head removes it, so only the head is on the
            ' wire.
            If MessagesList.Number = 1 Then
                'Me ha entrado un mensaje a una lista vacia, lo envio.
                'Reenvio a cero el contador de reenvios de preguntas
                CountReTX = MAX_NUM_RETX
                MessagesSend()
            End If

            Send = MessageInt.NumStream
        End SyncLock

    End Function


#End Region

#Region "Gestion del modo debug: Control de alarmas"


    Friend Sub SetDebugLowLevel(ByVal pDebugLowLevel As Boolean)

        dll.SetDebugLowLevel(pDebugLowLevel)

    End Sub

    Friend Function GetDebugLowLevel() As Boolean

        Return dll.GetDebugLowLevel

    End Function

#End Region


#Region "GetSet Maintenance"
    Friend Sub SetMaintenanceCommand(pMaintenanceCommand As String)

        sMaintenanceCommand = pMaintenanceCommand

    End Sub
    Friend Function GetMaintenanceCommand() As String

        Return sMaintenanceCommand

    End Function
#End Region

#Region "Stop / Start  / Erase Comunications "

    'Parar temporalmente capa de comunicacion
    '++1.- El timer de mantenimiento
    '++2.- El temporizador de espera Respuesta. 
    Friend Sub Eraser()

        StopCom()
        TimerRepeater.Dispose()
        TimerConnectMaintenance.Dispose()

        ' Dropping the layer below unhooks its events, so no frame reaches this layer any more.
        dll = Nothing

        'Destruir la clase
        Finalize()

    End Sub

    Friend Sub StopCom()

        bTimerRepeaterStoppedCom = True
        bTimerConnectMaintenanceStoppedCom = True

        TimerConnectMaintenance.Stop()
        TimerRepeater.Stop()

    End Sub

    Friend Sub RestartCom()

        bTimerRepeaterStoppedCom = False
        bTimerConnectMaintenanceStoppedCom = False


        'Reenvio a cero del contador de reenvio
        '1.- La pregunta
        'Cuando vuelva a empezar a funcionar se necesita que
        'disponga de todos los reenvios
        CountReTX = MAX_NUM_RETX


        'Maquina de estado local
        'El mantenimiento sucede indistintamente al estado 
        'Si arranca en el estado noconnect solo transmitera 
        'el mantenimiento y no las ordenes
        'Y una vez este conectada con la linea serie volvera
        'a responer
        StatusIn = EnumEstado.WaitResponse

        'Arranca el temporizador para enviar el mantenimiento
        TimerConnectMaintenance.Interval = ms_Timer_Maintenance
        TimerConnectMaintenance.Start()
        TimerRepeater.Interval = ms_Timer_Response
        ' Because StatusIn is WaitResponse, the first expiry resends the queue head, or re-arms
        ' maintenance when the queue is empty.
        TimerRepeater.Start()


    End Sub

#End Region

#Region "Privado"

#Region "Envio messages "

    'Una vez rectibida, envia el mensaje a la aplicacion.
    'En error de envio del mensaje generara el mensage de error
    'El buffer de salida contiene la informacion de los otros parametros
    Private Function SendToStackdll(ByVal MessageOut As FIFO_Message.Message) As Boolean

        LastMessage = MessageOut
        StatusIn = EnumEstado.WaitResponse

        'no puede fallar porque low level ya lo ha controlado
        'Envio del mensaje
        If dll.DataSend(MessageOut.Datos, MessageOut.Device, MessageOut.ControlHeader, MessageOut.ControlCode) = True Then

            ' Restarting the repeater on every successful send, resends included, gives each
            ' transmission a full ms_Timer_Response window.
            Try
                TimerRepeater.Stop()
                TimerRepeater.Interval = ms_Timer_Response
                TimerRepeater.Start()
            Catch ex As Exception

            End Try

            SendToStackdll = True

        Else

            SendToStackdll = False

        End If

    End Function

#End Region


#Region "procesado de mensajes Recibidos"

    'Procesado de los mensajes recibidos
    'ControlCode puede ser modificado.
    Private Sub dll_DataReceived(ByVal Origen As Byte, _
                                 ByVal ControlHeader As Byte, _
                                 ByRef ControlCode() As Byte, _
                                 ByRef Data() As Byte) Handles dll.DataReceived

        'Comparo el numero de stream de la ultima cola de respuesta con el que 
        'ha llegado.  Tambien miro que lo haya vomitado el puerto adecuado.
        If Origen = TargetAddress Then

            ' The reply takes its message off the queue and the next is sent under the send lock,
            ' so a Send on another thread cannot put in between and send the next one twice.
            SyncLock LockMessagesSend
                'Si solo me han entrado Nacks y el de mantenimiento, me lo como 
                If ResponderGenerico(ControlHeader, ControlCode, Data) Then

                    'Doy orden de Inicio de reloj de TX porque el MILEVIA tiene
                    'ya un mensaje que enviar
                    'Reenvio a cero el contador de reenvio
                    CountReTX = MAX_NUM_RETX

                    'me ha entrado un mensaje a una lista vacia, lo envio.
                    MessagesSend()

                End If
            End SyncLock

        End If

    End Sub

    'El low level transmite directamente a todos los mensajes recibidos por
    'el puerto, independientemente de si van dirigidos a un interface
    Private Sub dll_DataReceivedLowLevel(ByVal bOk As Boolean,
                                         ByRef RawFrame() As Byte,
                                         ByVal Origen As Byte,
                                         ByVal ControlHeader As Byte,
                                         ByRef ControlCode() As Byte,
                                         ByRef Data() As Byte) Handles dll.DataReceivedLowLevel


        'Hay que hacer una copia porque los elementos es backyRefs
        'y se estan modificando
        Dim DataInt() As Byte = CType(Data.Clone, Byte())
        Dim ControlCodeInt() As Byte = CType(ControlCode.Clone, Byte())
        Dim RawFrameInt() As Byte = CType(RawFrame.Clone, Byte())

        RaiseEvent ReceivedResponseLowLevel(bOk, RawFrameInt, Origen, ControlHeader, ControlCodeInt, DataInt)

    End Sub

    Private Sub dll_DataSentLowLevel(ByRef RawFrame() As Byte,
                                     ByVal Origen As Byte,
                                     ByVal ControlHeader As Byte,
                                     ByRef ControlCode() As Byte,
                                     ByRef Data() As Byte) Handles dll.DataSentLowLevel

        'Hay que hacer una copia porque los elementos es backyRefs
        'y se estan modificando
        Dim DataInt() As Byte = CType(Data.Clone, Byte())
        Dim ControlCodeInt() As Byte = CType(ControlCode.Clone, Byte())
        Dim RawFrameInt() As Byte = CType(RawFrame.Clone, Byte())

        RaiseEvent SentLowLevel(RawFrameInt, Origen, ControlHeader, ControlCodeInt, DataInt)

    End Sub


    'Evalua si el ultimo comando enviado. 
    Private Function ResponderGenerico(ByVal ControlHeader As Byte,
                                       ByRef ControlCode() As Byte, ByRef Data() As Byte) As Boolean

        Static CountEsEnter As Integer = 0


        Dim ControlCodeInt(), DataInt() As Byte

        ResponderGenerico = False

        'Hay que hacer una copia porque los elementos es backyRefs
        'y se estan modificando
        DataInt = CType(Data.Clone, Byte())
        ControlCodeInt = CType(ControlCode.Clone, Byte())

        'Comparo los bytes de comando y estos tiene que coincidir
        If System.Text.Encoding.ASCII.GetString(ControlCode) = _
           System.Text.Encoding.ASCII.GetString(LastMessage.ControlCode) Then

            TimerRepeater.Stop()
            TimerRepeater.Interval = ms_Timer_Response

            'Evento con la respuesta a global
            'NumStream Del último mensaje enviado
            'ContolHeader y Datos lo que ha llegado
            RaiseEvent ReceivedResponse(LastMessage.NumStream, ControlHeader, ControlCodeInt, DataInt)

            'Quito el mensaje de la cola.
            'Se busca si es el siguiente 
            MessagesList.GetMessage()

            'Activa el contador de esespera
            CountEsEnter = 0

            ResponderGenerico = True

            StatusIn = EnumEstado.Connect

            ' Resetting the code to three spaces means a second, late reply with the same code no
            ' longer matches. The next queued message is then not dequeued by mistake.
            LastMessage.ControlHeader = 0
            LastMessage.ControlCode = System.Text.Encoding.ASCII.GetBytes("   ")

        End If

    End Function

#End Region

#Region "Temporizadores"

    'Aqui se define el algoritmo que se encarga de enviar toda la informacion
    'Manteniendo la Logica
    Private Sub MessagesSend()

        Dim MessageInt As FIFO_Message.Message

        'Protege de una var externa asigna el
        'ACK del ultimo mensaje recibido
        SyncLock LockMessagesSend

            If MessagesList.Number > 0 Then

                ' ReadMessage only peeks, so the message stays at the head. A timeout resends the
                ' same message until ResponderGenerico removes it.
                MessageInt = MessagesList.ReadMessage

                'No puede fallar porque low level ya lo ha controlado
                If SendToStackdll(MessageInt) Then
                    Exit Sub
                End If

            Else

                ' With the queue empty the link is idle. The maintenance countdown restarts from a
                ' full interval unless StopCom or debug mode has stopped communication.
                TimerConnectMaintenance.Stop()

                If Not bTimerConnectMaintenanceStoppedCom Then

                    TimerConnectMaintenance.Interval = ms_Timer_Maintenance
                    TimerConnectMaintenance.Start()

                End If

            End If

        End SyncLock

    End Sub

    'Pulso del timer del reloj de mantenimiento
    Private Sub TimerConnectMaintenance_Elapsed(ByVal sender As Object,
                                                ByVal e As System.Timers.ElapsedEventArgs) Handles TimerConnectMaintenance.Elapsed

        SyncLock LockTimerMaintenance

            ' The maintenance command goes through the normal queue, so it must encode to exactly
            ' 4 ASCII bytes: the header plus a 3-byte code, as in "RSER". Any other length makes
            ' Send return 0. Since this timer is single-shot, no further maintenance is then sent
            ' until MessagesSend or RestartCom re-arms it.
            Send(System.Text.Encoding.ASCII.GetBytes(sMaintenanceCommand), {})

        End SyncLock

    End Sub

    'Pulso del temporizador cuando no recibe respuesta
    Private Sub TimerRepeater_Elapsed(ByVal sender As Object,
                                ByVal e As System.Timers.ElapsedEventArgs) Handles TimerRepeater.Elapsed

        SyncLock LockTimerRepeter

            ' With MAX_NUM_RETX = 10 and 1000 ms, a message is sent once and then resent on each
            ' of the next 10 expiries. On the 11th expiry, about 11 s after the first send, the
            ' link becomes NoConnect. From there neither timer is restarted and the head stays
            ' queued, so nothing goes out again until RestartCom.
            If StatusIn = EnumEstado.WaitResponse Then

                'El estado no cambia al estado NOConnect porque
                'las pruebas de caida de energia demuestran que
                'el estado X0 si pasa a X1 y X2
                If CountReTX = 0 Then

                    'Desconectado por anulacion de comunicaciones

                    TimerConnectMaintenance.Stop()

                    'Cambia el estado.
                    StatusIn = EnumEstado.NoConnect

                    ' This is the only place StatusIn becomes NoConnect, and TIME_OUT is raised
                    ' with an empty message.
                    RaiseEvent ErrorSerialPort(rs232_Th_Stack_apl_MILEVIA.EnumConnectError.TIME_OUT, "")

                    Exit Sub

                Else

                    ' Stopping first resets the countdown, and SendToStackdll restarts it after a
                    ' successful send.
                    TimerRepeater.Stop()
                    TimerRepeater.Interval = ms_Timer_Response

                    ' This resends the head of the queue. If the queue is empty it re-arms
                    ' maintenance instead, and the countdown below still runs.
                    MessagesSend()

                    'Inicia la nota de reTX
                    CountReTX -= 1

                    If Not bTimerRepeaterStoppedCom Then

                        TimerRepeater.Start()

                    End If

                End If

            End If

        End SyncLock

    End Sub

#End Region

#Region "Gestion de errores de serie "


    Private Sub dll_ErrorSerialPort(ByVal Tipo As rs232_Stack_dll.EnumError, ByVal sMessage As String) Handles dll.ErrorSerialPort

        ' Both timers stop for every error kind, but only the two kinds below raise an event.
        TimerRepeater.Stop()
        TimerConnectMaintenance.Stop()

        Select Case Tipo

            Case rs232_Stack_dll.EnumError.Fatal_phl

                RaiseEvent ErrorSerialPort(rs232_Th_Stack_apl_MILEVIA.EnumConnectError.ERROR_PHL, sMessage)

            Case rs232_Stack_dll.EnumError.Fatal_dll

                RaiseEvent ErrorSerialPort(rs232_Th_Stack_apl_MILEVIA.EnumConnectError.ERROR_DLL, sMessage)

        End Select

    End Sub

#End Region

#End Region

End Class


''' <summary>
''' FIFO over a non-generic Queue with no locking of its own. Message is a structure, so items come
''' back as unboxed copies whose arrays still refer to the ones enqueued.
''' </summary>
Friend Class FIFO_Message

    'Cola de mensajes pendientes (primero en entrar, primero en salir)
    Private CollectionMessage As New Queue

    Structure Message

        Friend NumStream As UInt32
        Friend Device As Byte
        Friend ControlHeader As Byte
        Friend ControlCode() As Byte
        Friend Datos() As Byte

    End Structure

    'Simplemente inicializa las lista aqui
    Friend Sub New()
    End Sub

    'Inicializa la lista con un mensaje excontrado
    Friend Sub New(ByVal NewMessage As Message)

        CollectionMessage.Enqueue(NewMessage)

    End Sub

    Friend Sub PutMessage(ByVal NewMessage As Message)

        CollectionMessage.Enqueue(NewMessage)

    End Sub


    'Devuelve el mensaje pendiente y lo quita
    Friend Function GetMessage() As Message

        ' On an empty queue, GetMessage and ReadMessage return a placeholder with NumStream 0 and
        ' a three-space code instead of throwing.
        If Number > 0 Then

            Return CType(CollectionMessage.Dequeue, Message)

        Else

            '+++ Error, devuelve un vector vacio
            GetMessage.NumStream = 0
            GetMessage.ControlHeader = 0
            GetMessage.ControlCode = System.Text.Encoding.ASCII.GetBytes("   ")
            GetMessage.Device = 0
            GetMessage.Datos = {}

        End If


    End Function

    'Devuelve el mensaje pendiente sin quitarla
    Friend Function ReadMessage() As Message

        If Number > 0 Then

            Return CType(CollectionMessage.Peek, Message)

        Else

            '+++ Error, devuelve un vector vacio
            ReadMessage.NumStream = 0
            ReadMessage.ControlHeader = 0
            ReadMessage.ControlCode = System.Text.Encoding.ASCII.GetBytes("   ")
            ReadMessage.Device = 0
            ReadMessage.Datos = {}

        End If


    End Function

    Friend ReadOnly Property Number() As Integer

        Get
            Number = CollectionMessage.Count
        End Get

    End Property

    Friend Sub Reset()

        CollectionMessage.Clear()

    End Sub

End Class
