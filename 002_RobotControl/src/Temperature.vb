''' <summary>
''' Holds a temperature as an integer on a scale where one Celsius degree is 9 units and one
''' Fahrenheit degree is 5, with Fahrenheit offset by 32; the In* setters store into that scale and
''' the To* readers convert back with rounding.
''' </summary>
Friend Class Temperature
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
    ''' Rounds up to a multiple of 5 °C once the remainder reaches 5 units: 352 °C is stored as
    ''' 3168, 3168 \ 45 = 70 remainder 18, giving 71 * 5 = 355.
    ''' </summary>
    Public Function ToCelsius() As Integer
        ToCelsius = Me.m_Value \ 45

        If Me.m_Value Mod 45 >= 5 Then ToCelsius += 1
        ToCelsius *= 5
    End Function

    ''' <summary>
    ''' Rounds half up to 10 °F: 3150 gives 630 + 32 = 662, then 66 remainder 2, so 660.
    ''' </summary>
    Public Function ToFahrenheit() As Integer
        ToFahrenheit = (Me.m_Value \ 5) + 32
        ToFahrenheit = ToFahrenheit \ 10

        If ((Me.m_Value \ 5) + 32) Mod 10 >= 5 Then ToFahrenheit += 1
        ToFahrenheit *= 10
    End Function


    Public Sub InCelsius(ByVal value As Integer)
        Me.m_Value = (value * 9)
    End Sub


    Public Sub InFahrenheit(ByVal value As Integer)
        Me.m_Value = ((value - 32) * 5)
    End Sub

#Region "Implements ICloneable"
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim temp As New Temperature
        temp.Value = Me.Value
        Return temp
    End Function
#End Region


End Class
