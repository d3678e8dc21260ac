' Holds the temperature settings of one port: a selected temperature, high and low alarm limits
' with their on/off flags, and one cls_ToolSettings per tool. Clone builds a deep copy, so the
' copy can be edited without touching the original.
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports RobotControl.cls_EnumConstMILEVIA


Friend Class cls_ParamTool
    Implements ICloneable


#Region "CONSTRUCTOR"
    ''' <summary>
    ''' NumTool sets the array length; 0 gives an empty array, and the loop does not run.
    ''' </summary>
    Public Sub New(NumTool As Integer)

        NumToolIn = NumTool
        ReDim ToolSettings(NumToolIn - 1)
        For i = 0 To NumToolIn - 1
            ToolSettings(i) = New cls_ToolSettings
        Next
    End Sub
#End Region

#Region "PUBLICS"

    Public SelectedTemp As New Temperature

    Public HigherTempAlarm As New Temperature
    Public LowerTempAlarm As New Temperature

    Public TempAlarmHigher_OnOff As cls_EnumConstMILEVIA.OnOff
    Public TempAlarmLower_OnOff As cls_EnumConstMILEVIA.OnOff

    Public ToolSettings() As cls_ToolSettings


#End Region


#Region "PRIVADOS"

    Private NumToolIn As Integer

#End Region

#Region "IClonable"
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim param As New cls_ParamTool(NumToolIn)
        param.SelectedTemp = CType(Me.SelectedTemp.Clone, Temperature)
        param.HigherTempAlarm = CType(Me.HigherTempAlarm.Clone, Temperature)
        param.LowerTempAlarm = CType(Me.LowerTempAlarm.Clone, Temperature)
        param.TempAlarmHigher_OnOff = Me.TempAlarmHigher_OnOff
        param.TempAlarmLower_OnOff = Me.TempAlarmLower_OnOff

        ' The copy's array is resized to the source's current length, replacing the one the
        ' constructor filled from NumToolIn.
        ReDim param.ToolSettings(Me.ToolSettings.Length - 1)
        For i = 0 To Me.ToolSettings.Length - 1
            param.ToolSettings(i) = CType(Me.ToolSettings(i).Clone, cls_ToolSettings)
        Next
        Return param
    End Function
#End Region

End Class
