''' <summary>
''' Holds a temperature difference on the same scale as Temperature (9 units per Celsius degree, 5
''' per Fahrenheit degree) but with no 32 offset, so it converts to either unit by division alone.
''' </summary>
Friend Class TemperatureAjust
    Implements ICloneable

#Region "Variables privadas"
    Private m_Value As Integer

#End Region

#Region "Propiedades Publicas"

    Public Property Value() As Integer
        Get
            Return Me.m_Value
        End Get
        Set(ByVal value As Integer)
            Me.m_Value = value
        End Set
    End Property

#End Region


    Public Sub New()

    End Sub

    Public Sub New(ByVal temp As Integer)
        Me.Value = temp
    End Sub

    ''' <summary>
    ''' Truncates rather than rounds: 94 units give 10, and InCelsius(10) read back with
    ''' ToFahrenheit gives 90 \ 5 = 18.
    ''' </summary>
    Public Function ToCelsius() As Integer
        ToCelsius = Me.m_Value \ 9
    End Function

    Public Function ToFahrenheit() As Integer
        ToFahrenheit = Me.m_Value \ 5
    End Function

    Public Sub InCelsius(ByVal value As Integer)
        Me.m_Value = (value * 9)
    End Sub

    Public Sub InFahrenheit(ByVal value As Integer)
        Me.m_Value = (value * 5)
    End Sub

#Region "Implements ICloneable"
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim temp As New TemperatureAjust
        temp.Value = Me.Value
        Return temp
    End Function
#End Region


End Class
