' Holds three counter pairs, each a total with its partial value, all starting at 0. Clone copies
' them field by field, so any new field must also be added there or copies keep it at 0.
Imports System.Windows.Forms

Friend Class cls_CountersSF
    Implements ICloneable

#Region "Propiedades"
    Public ContPlugHours As Integer = Nothing
    Public ContPlugHoursPartial As Integer = Nothing
    Public ContFeedingHours As Integer = Nothing
    Public ContFeedingHoursPartial As Integer = Nothing
    Public ContTinFedMeters As Integer = Nothing
    Public ContTinFedMetersPartial As Integer = Nothing
#End Region

#Region "Implements ICloneable"
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim counters As New cls_CountersSF

        counters.ContPlugHours = Me.ContPlugHours
        counters.ContPlugHoursPartial = Me.ContPlugHoursPartial
        counters.ContFeedingHours = Me.ContFeedingHours
        counters.ContFeedingHoursPartial = Me.ContFeedingHoursPartial
        counters.ContTinFedMeters = Me.ContTinFedMeters
        counters.ContTinFedMetersPartial = Me.ContTinFedMetersPartial

        Return counters

    End Function
#End Region

End Class
