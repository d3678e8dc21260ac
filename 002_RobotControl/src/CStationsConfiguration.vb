''' <summary>
''' Looks a station model up in the stations data file (StationsConfiguration.xml beside the
''' program): its type, its number of ports and its tools (tool number to GenericStationTools name).
''' An unknown model leaves FoundModel False, type UNKNOWN, no ports and no tools.
''' </summary>
Public Class CStationsConfiguration

    Public Const DATA_FILE As String = "StationsConfiguration.xml"

    Private m_FoundModel As Boolean = False
    Private m_StationType As eStationType = eStationType.UNKNOWN
    Private m_Ports As Integer = 0
    Private m_SupportedTools As New Dictionary(Of Integer, String)

    Public Sub New(ByVal sModel As String)
        Dim doc As New Xml.XmlDocument
        doc.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, DATA_FILE))
        For Each station As Xml.XmlElement In doc.SelectNodes("/Stations/Station")
            If station.GetAttribute("Model") = sModel.Trim Then
                m_FoundModel = True
                m_StationType = CType([Enum].Parse(GetType(eStationType), station.GetAttribute("Type")), eStationType)
                m_Ports = CInt(station.GetAttribute("Ports"))
                For Each tool As Xml.XmlElement In station.SelectNodes("Tool")
                    m_SupportedTools.Add(CInt(tool.GetAttribute("Number")), tool.GetAttribute("Name"))
                Next
                Exit For
            End If
        Next
    End Sub

    Public ReadOnly Property FoundModel As Boolean
        Get
            Return m_FoundModel
        End Get
    End Property

    Public ReadOnly Property StationType As eStationType
        Get
            Return m_StationType
        End Get
    End Property

    Public ReadOnly Property Ports As Integer
        Get
            Return m_Ports
        End Get
    End Property

    Public ReadOnly Property SupportedTools As Dictionary(Of Integer, String)
        Get
            Return m_SupportedTools
        End Get
    End Property

End Class
