''' <summary>
''' Holds the state of one port: the selected tool, energy and error values, tool parameters, live
''' status and counters. Clone gives a deep copy of each of these and passes the stored tool count
''' on, so the parameter array is built the same size.
''' </summary>
Friend Class cls_Port
    Implements ICloneable

#Region "Constructor"
    Public Sub New(NumTool As Integer)
        NumToolIn = NumTool
        ToolParam = New cls_ParamTool(NumToolIn)
    End Sub
#End Region

#Region "VARIABLES"

#Region "Public"

    Public Property InfoPort As Object
    Public SelectedSolder As Integer = Nothing ' 0 = "---", 1 = "Tool A", 2 = "Tool B"
    Public EnergySoldering As Integer = Nothing
    Public ErrorSoldering As Integer = Nothing
    Public ToolParam As cls_ParamTool
    Public ToolStatus As New cls_StatusTool
    Public Counters As New cls_Counters
#End Region

#Region "Private"
    Private NumToolIn As Integer
    Private NumLevesIn As Integer
#End Region


#End Region

#Region "Implements"
    ''' <summary>
    ''' InfoPort is not copied, so the copy's InfoPort is Nothing.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone

        Dim _port As New cls_Port(NumToolIn)
        _port.SelectedSolder = Me.SelectedSolder
        _port.EnergySoldering = Me.EnergySoldering
        _port.ErrorSoldering = Me.ErrorSoldering
        _port.ToolParam = CType(Me.ToolParam.Clone, cls_ParamTool)
        _port.ToolStatus = CType(Me.ToolStatus.Clone, cls_StatusTool)

        _port.Counters = CType(Me.Counters.Clone, cls_Counters)

        Return _port

    End Function


#End Region

End Class
