''' <summary>
''' Holds the command catalogue for one station kind. Each constructor picks a loader that fills
''' m_listOrders with cValueText entries, grouped under "---" heading rows for the station, port and
''' counter sections. The string constructor maps a few exact model strings to eStationType and
''' otherwise falls back to the string-keyed overload, while the enum constructor goes straight to
''' the enum-keyed overload. Both overloads end in one of four loaders, and each loader clears the
''' list before adding, so only one catalogue is held at a time. Lookups by command code go through
''' the default Item property, which hands the key to a List.Find predicate through the sFindValue
''' field.
''' </summary>
Public Class COrders

    ''' <summary>
    ''' Set only by the string constructor, so an instance built from an eStationType keeps this
    ''' empty string.
    ''' </summary>
    Private m_Model As String = ""
    ''' <summary>
    ''' Reported by StationType. The string constructor copies Station_type here, so an unmatched
    ''' model string leaves the enum's default value.
    ''' </summary>
    Private m_Type As eStationType = eStationType.UNKNOWN
    ''' <summary>
    ''' Rebuilt in place by each loader and emptied by ClearOrders. OrderList hands out this same
    ''' instance.
    ''' </summary>
    Private m_listOrders As New List(Of cValueText)
    ''' <summary>
    ''' Written only by the string constructor and read right after, to choose between the two
    ''' myLoadOrders overloads.
    ''' </summary>
    Private Station_type As eStationType
    ''' <summary>
    ''' Carries the key from Item into myFindValue, because the Predicate passed to List.Find
    ''' receives only the list element.
    ''' </summary>
    Private sFindValue As String

    ''' <summary>
    ''' The match is case-sensitive. Any other string, such as the combo keys "DM", "JT" and "FAE",
    ''' leaves Station_type UNKNOWN and is looked up by the string-keyed myLoadOrders, where an
    ''' unlisted key, including "sold" or "", loads the DTPS list.
    ''' </summary>
    Public Sub New(ByVal sModel As String)

        m_Model = sModel
        ' Equals on a Nothing sModel throws NullReferenceException before any mapping. "PH" maps
        ' to an enum value that the enum overload of myLoadOrders does not list, so it gets the
        ' DTPS catalogue.
        If sModel.Equals("SOLD") Then
            Station_type = eStationType.SOLD
        ElseIf sModel.Equals("SF") Then
            Station_type = eStationType.SF
        ElseIf sModel.Equals("FA") Then
            Station_type = eStationType.FA
        ElseIf sModel.Equals("PH") Then
            Station_type = eStationType.PH
        ElseIf sModel.Equals("HA") Then
            Station_type = eStationType.HA
        End If

        m_Type = Station_type
        ' Matched names take the enum overload. For example, "HA" loads the JTSE list through
        ' eStationType.HA, whereas "JT" reaches the same list through the string overload.
        If Station_type = eStationType.UNKNOWN Then
            myLoadOrders(sModel)
        Else
            myLoadOrders(Station_type)
        End If

    End Sub

    ''' <summary>
    ''' Model stays empty here. Enum values not listed in the enum overload, such as UNKNOWN or PH,
    ''' load the DTPS catalogue.
    ''' </summary>
    Public Sub New(ByVal stationType As eStationType)

        m_Type = stationType
        myLoadOrders(stationType)

    End Sub

#Region " PROPERTIES "

    Public ReadOnly Property Model As String
        Get
            Return m_Model
        End Get
    End Property

    ''' <summary>
    ''' The enum value passed to the enum constructor, or the value mapped from the model string.
    ''' </summary>
    Public ReadOnly Property StationType As eStationType
        Get
            Return m_Type
        End Get
    End Property

    ''' <summary>
    ''' Obtiene la lista de ordenes
    ''' </summary>
    Public ReadOnly Property OrderList As List(Of cValueText)
        Get
            ' Returns the live list, not a copy, so changes made through it by a caller, or a
            ' later ClearOrders, show in every reference.
            Return m_listOrders
        End Get
    End Property

    ''' <summary>
    ''' Permite buscar una orden a partir de su valor
    ''' </summary>
    ''' <param name="sItemValue">Valor de la orden a buscar.</param>
    ''' <returns>cValueText.</returns>
    Public Default ReadOnly Property Item(sItemValue As String) As cValueText
        Get
            ' The key is stored in a field so that myFindValue can read it, and each call
            ' overwrites the previous key.
            sFindValue = sItemValue
            ' Find returns the first match or Nothing. Keys must match exactly, so Item("TT")
            ' gives the DTPS port entry rather than the station entry "TT " with its trailing
            ' space, and Item("---") gives the first heading row.
            Return m_listOrders.Find(AddressOf myFindValue)
        End Get
    End Property

#End Region

#Region " METHODS "

    Public Sub ClearOrders()
        ' Leaves Model and StationType unchanged. Nothing in this class refills the list
        ' afterwards, so Item then returns Nothing for any key.
        m_listOrders.Clear()
    End Sub

#End Region

#Region " PRIVATE METHODS "

    ''' <summary>
    ''' Predicate for List.Find that compares an entry's Value with the key last stored in
    ''' sFindValue.
    ''' </summary>
    Private Function myFindValue(item As cValueText) As Boolean
        If item.Value = sFindValue Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Carga la lista de ordenes correspondiente al modelo
    ''' </summary>
    ''' <param name="sModel">Modelo a aplicar a la estacion.</param>
    Private Sub myLoadOrders(sModel As String)
        ' "DM" and "DDE" share the DTPS list, and every key not listed falls to the Case Else
        ' default, so this overload always leaves a catalogue loaded.
        Select Case sModel
            Case "DM", "DDE"
                myLoadOrdersDTPS()
            Case "JT"
                myLoadOrdersJTSE()
            Case "SF"
                myLoadOrdersSF()
            Case "FAE"
                myLoadOrdersFAE()
            Case Else
                ' defaul to most common model
                myLoadOrdersDTPS()
        End Select

    End Sub

    Private Sub myLoadOrders(type As eStationType)
        ' SOLD and any unlisted value give DTPS, HA gives JTSE, and SF and FA each get their own
        ' list.
        Select Case type
            Case eStationType.SOLD
                myLoadOrdersDTPS()
            Case eStationType.HA
                myLoadOrdersJTSE()
            Case eStationType.SF
                myLoadOrdersSF()
            Case eStationType.FA
                myLoadOrdersFAE()
            Case Else
                ' defaul to most common model
                myLoadOrdersDTPS()
        End Select
    End Sub


    ''' <summary>
    ''' Carga el modelo DTPS
    ''' </summary>
    Private Sub myLoadOrdersDTPS()

        ' default to DT model
        m_listOrders.Clear()

        ' module parameters
        m_listOrders.Add(New cValueText("---", "--- STATION ---", ""))
        ' Each entry takes a command code, a description and a type string such as "R", "RW" or
        ' "RWx", and cValueText folds all three into its Text.
        m_listOrders.Add(New cValueText("SMN", "station model name", "R"))
        ' The optional fourth argument sets AsMaintenance to True. In these catalogues only the
        ' SER and ECV entries are flagged.
        m_listOrders.Add(New cValueText("SER", "station error", "R", True))
        ' The trailing space makes "TT " a separate key from the port entry "TT" below, so a
        ' lookup must include the space to reach this one.
        m_listOrders.Add(New cValueText("TT ", "transformer temperature", "R"))
        m_listOrders.Add(New cValueText("MAT", "maximum temperature", "RW"))
        m_listOrders.Add(New cValueText("MIT", "minimum temperature", "RW"))
        m_listOrders.Add(New cValueText("RSP", "reset to factory default", "W"))
        m_listOrders.Add(New cValueText("SAD", "new source address/new addressing mode", "W"))
        m_listOrders.Add(New cValueText("RST", "station reset", "W"))
        m_listOrders.Add(New cValueText("NVS", "save settings to non volatile memory)", "W"))

        ' module TIP port
        m_listOrders.Add(New cValueText("---", "--- PORT ---", ""))
        m_listOrders.Add(New cValueText("CT", "connect tool", "Rx"))
        m_listOrders.Add(New cValueText("PP", "port power", "Rx"))
        m_listOrders.Add(New cValueText("PE", "port error", "Rx"))
        m_listOrders.Add(New cValueText("TT", "tip temperature", "Rx"))
        m_listOrders.Add(New cValueText("QT", "transistor temperature", "Rx"))
        m_listOrders.Add(New cValueText("ED", "sleep/hiber. delay time", "Rx"))
        m_listOrders.Add(New cValueText("ST", "select temperature", "RWx"))
        m_listOrders.Add(New cValueText("TA", "temperature alarm", "Rx"))
        m_listOrders.Add(New cValueText("PS", "port status", "RWx"))
        m_listOrders.Add(New cValueText("HA", "higher temperature alarm", "RWx"))
        m_listOrders.Add(New cValueText("LA", "lower temperature alarm", "RWx"))
        m_listOrders.Add(New cValueText("HD", "higher delay alarm", "RWx"))
        m_listOrders.Add(New cValueText("LD", "lower delay alarm", "RWx"))
        ' programming values
        m_listOrders.Add(New cValueText("S", "sleep temperature", "RWxy"))
        m_listOrders.Add(New cValueText("D", "sleep delay", "RWxy"))
        m_listOrders.Add(New cValueText("H", "hibernation delay", "RWxy"))
        m_listOrders.Add(New cValueText("A", "adjust temperature", "RWxy"))

        ' counters
        m_listOrders.Add(New cValueText("---", "--- COUNTERS ---", ""))
        m_listOrders.Add(New cValueText("CP", "counter plugged hours", "Rx"))
        m_listOrders.Add(New cValueText("CN", "counter no tool hours", "Rx"))
        m_listOrders.Add(New cValueText("CS", "counter sleep hours", "Rx"))
        m_listOrders.Add(New cValueText("CH", "counter hibernation hours", "Rx"))
        m_listOrders.Add(New cValueText("CW", "counter work hours", "Rx"))
        m_listOrders.Add(New cValueText("CC", "counter desold", "Rx"))
        m_listOrders.Add(New cValueText("CD", "counter sleep cycles", "Rx"))

    End Sub

    ''' <summary>
    ''' Loaded for model "JT" and for eStationType.HA. Like every loader it clears first, so entries
    ''' never pile up across calls.
    ''' </summary>
    Private Sub myLoadOrdersJTSE()

        m_listOrders.Clear()

        ' module parameters
        m_listOrders.Add(New cValueText("---", "--- STATION ---", ""))
        m_listOrders.Add(New cValueText("SMN", "station model name", "R"))
        m_listOrders.Add(New cValueText("SER", "station error", "R", True))
        m_listOrders.Add(New cValueText("MAT", "maximum air temperature", "RW"))
        m_listOrders.Add(New cValueText("MIT", "minimum air temperature", "RW"))
        m_listOrders.Add(New cValueText("MAE", "maximum external temperature", "RW"))
        m_listOrders.Add(New cValueText("MIE", "minimum external temperature", "RW"))
        m_listOrders.Add(New cValueText("MAF", "maximum air flow", "RW"))
        m_listOrders.Add(New cValueText("MIF", "minimum air flow", "RW"))
        m_listOrders.Add(New cValueText("RSP", "reset to factory default", "W"))

        ' module TIP port
        m_listOrders.Add(New cValueText("---", "--- PORT ---", ""))
        m_listOrders.Add(New cValueText("CT", "connect tool", "Rx"))
        m_listOrders.Add(New cValueText("PE", "port error", "Rx"))
        m_listOrders.Add(New cValueText("PP", "port power", "Rx"))
        m_listOrders.Add(New cValueText("ET", "external temperature", "Rx"))
        m_listOrders.Add(New cValueText("AT", "air temperature", "Rx"))
        m_listOrders.Add(New cValueText("WM", "work mode", "RWx"))
        m_listOrders.Add(New cValueText("PS", "port status", "RWx"))
        m_listOrders.Add(New cValueText("ST", "select air temperature", "RWx"))
        m_listOrders.Add(New cValueText("SF", "select air flow", "RWx"))
        m_listOrders.Add(New cValueText("SE", "select external temperature", "RWx"))
        m_listOrders.Add(New cValueText("A", "adjust temperature", "RWxy"))

        ' counters
        m_listOrders.Add(New cValueText("---", "--- COUNTERS ---", ""))
        m_listOrders.Add(New cValueText("OH", "counter on hours", "Rx"))
        m_listOrders.Add(New cValueText("WH", "counter work hours", "Rx"))
        m_listOrders.Add(New cValueText("TC", "counter tool cycles", "Rx"))
        m_listOrders.Add(New cValueText("SC", "counter suction cycles", "Rx"))

    End Sub

    ''' <summary>
    ''' Loaded for eStationType.SF. This catalogue has no PORT heading, only station and counter
    ''' sections.
    ''' </summary>
    Private Sub myLoadOrdersSF()

        m_listOrders.Clear()

        ' module parameters
        m_listOrders.Add(New cValueText("---", "--- STATION ---", ""))
        m_listOrders.Add(New cValueText("SMN", "station model name", "R"))
        m_listOrders.Add(New cValueText("FDS", "feeding status", "R"))
        m_listOrders.Add(New cValueText("MOD", "feeding mode", "RW"))
        m_listOrders.Add(New cValueText("SFD", "start feeding", "W"))
        m_listOrders.Add(New cValueText("SSD", "stop feeding", "W"))
        m_listOrders.Add(New cValueText("SLD", "start loading", "W"))
        m_listOrders.Add(New cValueText("LEN", "length of tin to feed", "RW"))
        m_listOrders.Add(New cValueText("SPD", "speed of tin to feed", "RW"))
        m_listOrders.Add(New cValueText("THI", "wire thickness", "RW"))
        m_listOrders.Add(New cValueText("TES", "tool enable status", "RW"))
        m_listOrders.Add(New cValueText("ECV", "error code value", "RW", True))
        m_listOrders.Add(New cValueText("NVS", "save settings to non volatile memory)", "W"))
        m_listOrders.Add(New cValueText("SAD", "new source address/new addressing mode", "W"))
        m_listOrders.Add(New cValueText("RSP", "reset to factory default", "W"))

        ' counters
        m_listOrders.Add(New cValueText("---", "--- COUNTERS ---", ""))
        m_listOrders.Add(New cValueText("CPT", "total plugged hours", "R"))
        m_listOrders.Add(New cValueText("CPP", "partial plugged hours", "RW"))
        m_listOrders.Add(New cValueText("CFT", "total feeding hours", "R"))
        m_listOrders.Add(New cValueText("CFP", "partial feeding hours", "RW"))
        m_listOrders.Add(New cValueText("CTT", "total tin fed (meters)", "R"))
        m_listOrders.Add(New cValueText("CTP", "partial tin fed (meters)", "RW"))

    End Sub

    ''' <summary>
    ''' Loaded for model "FAE" and for eStationType.FA. Codes such as "CT", "PP" and "ST" name
    ''' different commands here than in the DTPS list, so a key only means something together with
    ''' the loaded catalogue.
    ''' </summary>
    Private Sub myLoadOrdersFAE()

        m_listOrders.Clear()

        ' module parameters
        m_listOrders.Add(New cValueText("---", "--- STATION ---", ""))
        m_listOrders.Add(New cValueText("SMN", "station model name", "R"))
        m_listOrders.Add(New cValueText("MOD", "program mode", "RW"))
        m_listOrders.Add(New cValueText("WAF", "work area flow", "RW"))
        m_listOrders.Add(New cValueText("WIS", "work intake status", "RW"))
        m_listOrders.Add(New cValueText("TIS", "stand intake status", "RW"))
        m_listOrders.Add(New cValueText("FST", "filter status", "R"))
        m_listOrders.Add(New cValueText("FRS", "reset filter", "R"))
        m_listOrders.Add(New cValueText("ECV", "error code value", "R", True))
        m_listOrders.Add(New cValueText("SAD", "new source address/new addressing mode", "W"))
        m_listOrders.Add(New cValueText("RSP", "reset to factory default", "W"))
        ' module TIP port
        m_listOrders.Add(New cValueText("---", "--- PORT ---", ""))
        m_listOrders.Add(New cValueText("SI", "stand intakes port", "RWx"))
        m_listOrders.Add(New cValueText("WD", "work area delay to stop", "RWx"))
        m_listOrders.Add(New cValueText("TD", "stand area delay to stop", "RWx"))
        ' counters
        m_listOrders.Add(New cValueText("---", "--- COUNTERS ---", ""))
        m_listOrders.Add(New cValueText("PT", "total plugged hours", "Rx"))
        m_listOrders.Add(New cValueText("PP", "partial plugged hours", "Rx"))
        m_listOrders.Add(New cValueText("IT", "total idle hours", "Rx"))
        m_listOrders.Add(New cValueText("IP", "partial idle hours", "Rx"))
        m_listOrders.Add(New cValueText("WT", "total work area working hours", "Rx"))
        m_listOrders.Add(New cValueText("WP", "partial work area working hours", "Rx"))
        m_listOrders.Add(New cValueText("ST", "total stand area working hours", "Rx"))
        m_listOrders.Add(New cValueText("SP", "partial stand area working hours", "Rx"))
        m_listOrders.Add(New cValueText("CT", "total stand area working cycles", "Rx"))
        m_listOrders.Add(New cValueText("CP", "partial stand area working cycles", "Rx"))
        ' Unlike the other counter rows, which are "Rx", this one has type "W" with no suffix, so
        ' its Text reads "reset partial counter plugged hours (W CPP)".
        m_listOrders.Add(New cValueText("CPP", "reset partial counter plugged hours", "W"))

    End Sub

#End Region

#Region " classes "

    ''' <summary>
    ''' Record for one command. Every field is set in the constructor and exposed only through
    ''' read-only properties, and Text is built once there.
    ''' </summary>
    Public Class cValueText

        Private myValue As String
        Private myName As String
        Private myType As String
        Private myText As String
        Private myUseAsMaintenance As Boolean

        ''' <summary>
        ''' Crea una nueva instancia de la clase cValueText.
        ''' </summary>
        ''' <param name="strValue">La orden.</param>
        ''' <param name="strName">Nombre descriptivo de la orden.</param>
        ''' <param name="strType">Tipo de orden.</param>
        ''' <param name="bUseAsMaintenance">Define si se usa la orden para el mantenimiento.</param>
        Public Sub New(strValue As String, strName As String, strType As String, Optional bUseAsMaintenance As Boolean = False)
            myType = strType
            myValue = strValue
            myName = strName
            ' Text puts the type letters, minus any suffix, before the code and puts the suffix
            ' after it. For example, ("ST", "select temperature", "RWx") gives "select temperature
            ' (RW STx)". A Nothing strType throws here.
            If strType.Contains("x") Then
                If strType.Contains("y") Then
                    ' we have a programming order
                    Dim s As String = strType.Replace("xy", "")
                    myText = strName & " (" & s & " " & strValue & "xy)"
                Else
                    ' Removes every "x", so type "Rx" with code "CT" yields "connect tool (R
                    ' CTx)".
                    Dim s As String = strType.Replace("x", "")
                    myText = strName & " (" & s & " " & strValue & "x)"
                End If
            Else
                ' With no suffix the type is kept whole, for example "station model name (R SMN)".
                ' Heading rows with an empty type give "--- STATION --- ( ---)".
                myText = strName & " (" & strType & " " & strValue & ")"
            End If
            myUseAsMaintenance = bUseAsMaintenance
        End Sub

        Public ReadOnly Property Value As String
            Get
                Return myValue
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return myName
            End Get
        End Property

        Public ReadOnly Property Type As String
            Get
                Return myType
            End Get
        End Property

        Public ReadOnly Property Text As String
            Get
                Return myText
            End Get
        End Property

        ''' <summary>
        ''' False unless the fourth constructor argument was passed as True.
        ''' </summary>
        Public ReadOnly Property AsMaintenance As Boolean
            Get
                Return myUseAsMaintenance
            End Get
        End Property

    End Class

#End Region

End Class
