' Plain holder for seven integer counters, each starting at 0 because Nothing is the Integer
' default. Clone copies them one by one, so a field added here stays 0 in copies until Clone
' copies it too.
Imports System.Windows.Forms

Friend Class cls_Counters
    Implements ICloneable

#Region "Propiedades"
    Public ContPlugHours As Integer = Nothing
    Public ContWorkHours As Integer = Nothing
    Public ContSleepHours As Integer = Nothing
    Public ContHiberHours As Integer = Nothing
    Public ContIdleHours As Integer = Nothing
    Public ContSleepCycles As Integer = Nothing
    Public ContDesoldCycles As Integer = Nothing
#End Region

#Region "Implements ICloneable"
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim counters As New cls_Counters

        counters.ContPlugHours = Me.ContPlugHours
        counters.ContWorkHours = Me.ContWorkHours
        counters.ContSleepHours = Me.ContSleepHours
        counters.ContHiberHours = Me.ContHiberHours
        counters.ContIdleHours = Me.ContIdleHours
        counters.ContSleepCycles = Me.ContSleepCycles
        counters.ContDesoldCycles = Me.ContDesoldCycles

        Return counters

    End Function
#End Region

End Class
