' Holds one tool's settings: number, name, sleep temperature, temperature offset, and sleep and
' hibernation times. SleepTemp uses Temperature's offset scale, while AdjustTemp uses
' TemperatureAjust, which has no offset; Clone copies both objects so copies never share them.
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports RobotControl.cls_EnumConstMILEVIA

Friend Class cls_ToolSettings
    Implements ICloneable

#Region "PUBLICS"
    Public ToolNbr As Integer = 0
    Public ToolName As String = ""

    Public SleepTemp As New Temperature

    Public AdjustTemp As New TemperatureAjust

    Public SleepTime As cls_EnumConstMILEVIA.TimeSleep
    Public HiberTime As cls_EnumConstMILEVIA.TimeHibernation

#End Region

#Region "IClonable"
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim toolset As New cls_ToolSettings
        toolset.ToolNbr = Me.ToolNbr
        toolset.ToolName = Me.ToolName

        toolset.SleepTemp = CType(Me.SleepTemp.Clone, Temperature)
        toolset.AdjustTemp = CType(Me.AdjustTemp.Clone, TemperatureAjust)

        toolset.SleepTime = Me.SleepTime
        toolset.HiberTime = Me.HiberTime

        Return toolset
    End Function
#End Region
End Class
