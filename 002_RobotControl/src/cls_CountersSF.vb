Imports System.Windows.Forms

''' <summary>
''' Feeder counters kept as total and partial pairs. Only the partial ones have write codes in
''' cls_Orders_SF.
''' </summary>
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
    ''' <summary>
    ''' Every field is an Integer, so the copy shares nothing with the original.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim leveIn As New cls_CountersSF

        leveIn.ContPlugHours = Me.ContPlugHours
        leveIn.ContPlugHoursPartial = Me.ContPlugHoursPartial
        leveIn.ContFeedingHours = Me.ContFeedingHours
        leveIn.ContFeedingHoursPartial = Me.ContFeedingHoursPartial
        leveIn.ContTinFedMeters = Me.ContTinFedMeters
        leveIn.ContTinFedMetersPartial = Me.ContTinFedMetersPartial

        Return leveIn

    End Function
#End Region

End Class
