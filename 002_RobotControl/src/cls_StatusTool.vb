' Holds live readings for a tool: the connected tool number, error, two-slot temperature, power
' and current readings, on/off flags, time to sleep or hibernate, status and MOS temperature. The
' constructor sizes each reading array to two elements, and Clone relies on that size.
Imports System.Windows.Forms
Imports RobotControl.cls_EnumConstMILEVIA.ToolError

Friend Class cls_StatusTool
    Implements ICloneable

#Region "Propiedades"
    Public ConnectedToolNbr As Integer = Nothing
    Public ToolError As cls_EnumConstMILEVIA.ToolError = Nothing
    Public ActualTemp() As Temperature
    Public Power_x_Mil() As Integer
    Public Current_mA() As Integer

    Public Sleep_OnOff As cls_EnumConstMILEVIA.OnOff
    Public Hiber_OnOff As cls_EnumConstMILEVIA.OnOff
    Public Extractor_OnOff As cls_EnumConstMILEVIA.OnOff
    Public Desold_OnOff As cls_EnumConstMILEVIA.OnOff
    Public TimeToSleepHibern As Integer


    Public ToolStatus As cls_EnumConstMILEVIA.ToolStatus


    Public Temp_MOS As New Temperature


#End Region

#Region "Constructor"
    Public Sub New()
        ' ReDim with upper bound 1 gives indices 0 and 1; the Temperature slots are filled so they
        ' are never Nothing, while the integer arrays start at 0.
        ReDim ActualTemp(1)
        ActualTemp(0) = New Temperature
        ActualTemp(1) = New Temperature
        ReDim Power_x_Mil(1)
        ReDim Current_mA(1)
    End Sub
#End Region

#Region "IClonable"
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim status As New cls_StatusTool
        status.ConnectedToolNbr = Me.ConnectedToolNbr
        status.ToolError = Me.ToolError
        Me.ActualTemp.CopyTo(status.ActualTemp, 0)
        ' Each reading is copied too, so the two objects never share one.
        For i = 0 To Me.ActualTemp.Length - 1
            status.ActualTemp(i) = CType(Me.ActualTemp(i).Clone, Temperature)
        Next
        ' Array.CopyTo throws when the destination is shorter, so this works only while the source
        ' arrays have at most the two elements the constructor gives the copy.
        Me.Power_x_Mil.CopyTo(status.Power_x_Mil, 0)
        Me.Current_mA.CopyTo(status.Current_mA, 0)

        status.Sleep_OnOff = Me.Sleep_OnOff
        status.Hiber_OnOff = Me.Hiber_OnOff
        status.Extractor_OnOff = Me.Extractor_OnOff
        status.Desold_OnOff = Me.Desold_OnOff
        status.TimeToSleepHibern = Me.TimeToSleepHibern
        status.ToolStatus = Me.ToolStatus


        status.Temp_MOS = CType(Me.Temp_MOS.Clone, Temperature)


        Return status
    End Function
#End Region

End Class
