' Describes one station: its serial link and addresses, model and type, error state, temperature
' limits and power limit, plus feed settings and counters for SF stations. Clone copies the values
' and clones each Temperature and the SF counters, but the serial port object is shared.
Imports System.Data.OleDb
Imports RobotControl.cls_EnumConstMILEVIA.MaxPowerLimit
Imports RobotControl.Temperature


Friend Class cls_Station

    Implements ICloneable

#Region "PROPIEDADES"

    ''' <summary>
    ''' Not copied by Clone, so a copy's stack_dll is Nothing.
    ''' </summary>
    Public stack_dll As rs232_Stack_dll
    ''' <summary>
    ''' Clone copies this reference, so the original and its copies drive the same port object.
    ''' </summary>
    Public SerialPort As IO.Ports.SerialPort

    Public TargetAddress As Byte       '0x30
    Public LocalAddress As Byte       '0x30

    ''' <summary>
    ''' Indica si hay comunicación con la Soldadora.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Connected As Boolean
    Public Model As String

    Public Type As eStationType = eStationType.UNKNOWN

    Public StationError As cls_EnumConstMILEVIA.StationError

    ''' <summary>
    ''' Temperatura Máxima del Tool
    ''' </summary>
    ''' <remarks></remarks>
    Public MaxTemp As New Temperature
    ''' <summary>
    ''' Temperatura Mínima del Tool
    ''' </summary>
    ''' <remarks></remarks>
    Public MinTemp As New Temperature

    Public PowerLimit As Integer

    Public Temp_TRAFO As New Temperature

#Region "Propiedades EXCLUSIVAS Sold SF"
    Public StationErrorSF As cls_EnumConstMILEVIA.StationErrorSF
    Public FeedingModeSF As cls_EnumConstMILEVIA.FeedingModeSF
    Public WireThicknessSF As cls_EnumConstMILEVIA.WireThicknessSF
    Public TinLengthSF_MM As Decimal
    Public FeedingSpeedSF_MM As Decimal

    Public CountersSF As New cls_CountersSF
#End Region

#End Region

#Region "Constructor"

    Public Sub New()

    End Sub

#End Region

#Region "Implements IClonaeable"

    Public Function Clone() As Object Implements ICloneable.Clone

        Dim _station As New cls_Station


        _station.SerialPort = Me.SerialPort
        _station.TargetAddress = Me.TargetAddress
        _station.LocalAddress = Me.LocalAddress

        _station.Connected = Me.Connected
        _station.Model = Me.Model
        _station.Type = Me.Type

        _station.StationError = Me.StationError

        ' The temperature limits are cloned, so changing one on the copy leaves the original's
        ' objects untouched.
        _station.MaxTemp = CType(Me.MaxTemp.Clone, Temperature)

        _station.MinTemp = CType(Me.MinTemp.Clone, Temperature)

        _station.PowerLimit = Me.PowerLimit

        _station.Temp_TRAFO = CType(Me.Temp_TRAFO.Clone, Temperature)

#Region "Propiedades EXCLUSIVAS Sold SF"

        _station.StationErrorSF = Me.StationErrorSF
        _station.FeedingModeSF = Me.FeedingModeSF
        _station.WireThicknessSF = Me.WireThicknessSF
        _station.TinLengthSF_MM = Me.TinLengthSF_MM
        _station.FeedingSpeedSF_MM = Me.FeedingSpeedSF_MM

        _station.CountersSF = CType(Me.CountersSF.Clone, cls_CountersSF)

#End Region

        Return _station

    End Function

#End Region

End Class
