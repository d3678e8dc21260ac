''' <summary>
''' Holds a mutable name paired with a fixed string value, and declares byte-backed enums for serial
''' speeds and station tools.
''' </summary>
Public Class NameAndValue

#Region "Data contracts"
    Private myName As String
    Private myValue As String
    Public Sub New(ByVal strName As String, ByVal strValue As String)
        myName = strName
        myValue = strValue
    End Sub
#End Region

    Public Property Name As String
        Get
            Return myName
        End Get
        Set(value As String)
            myName = value
        End Set
    End Property
    ''' <summary>
    ''' Set only by the constructor, since there is no setter, unlike Name.
    ''' </summary>
    Public ReadOnly Property Value As String
        Get
            Return myValue
        End Get
    End Property
End Class

' enum for serial Ports 
Public Enum SpeedRs232 As Byte
    ''' <summary>
    ''' Implicit values run 0 to 12 in rising speed order, so each number is an index, not the bit
    ''' rate.
    ''' </summary>
    BPS_1200
    BPS_2400
    BPS_4800
    BPS_9600
    BPS_19200
    BPS_38400
    BPS_57600
    BPS_115200
    BPS_230400
    BPS_250000
    BPS_460800
    BPS_500000
    BPS_921600
End Enum

Public Enum GenericStationTools As Byte
    NO_TOOL = &H0
    T210 = &H1
    TR245 = &H2
    ''' <summary>
    ''' Values repeat (TR245, UCR2, UCR4, T470, TR470 and TE are 2; JT equals T210), so a number
    ''' cannot be mapped back to one name.
    ''' </summary>
    UCR2 = &H2
    UCR4 = &H2
    T470 = &H2
    PA = &H3
    HT = &H4
    DS = &H5
    DR = &H6
    NT105 = &H7
    NP105 = &H8
    TR470 = &H2
    JT = 1
    TE = 2
End Enum
