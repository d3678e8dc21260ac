' Backs a panel of controls for editing serial port settings and an optional pair of local and
' station addresses, split across an addresses tab and a port settings tab. Each public setter
' stores its value and calls RepaintControls, which syncs the address fields with the checkbox and
' adds or removes the two tab pages to match the visibility flags. Port settings move both ways:
' RepaintDataInPortConfigControls pushes m_SerialPortConfig into the controls, and
' UpdatePortConfigData reads the controls back into it. The PortConfig and PortConfigSettings
' getters refresh first, so callers see what the user currently has selected.
Imports RobotControl.RoutinesLibrary.IO
Imports System.IO.Ports
Public Class ControlPortConfig

#Region "Properties and Fields"

#Region "Fields"

    Private m_Enabled As Boolean = True

    ''' <summary>
    ''' Holds the serial settings between the controls and callers; the getters below refresh it
    ''' from the controls before exposing it.
    ''' </summary>
    Private m_SerialPortConfig As SerialPortConfig = New SerialPortConfig
    ''' <summary>
    ''' Cached tab page references let RepaintControls reinsert a page after it has been removed
    ''' from tcPortConfig.
    ''' </summary>
    Private m_tpAddresses As TabPage
    Private m_tpPortConfig As TabPage

    ''' <summary>
    ''' Wanted visibility of each tab; RepaintControls compares these flags with whether the page is
    ''' actually present.
    ''' </summary>
    Private m_tpAddressesVisible As Boolean = True
    Private m_tpPortConfigVisible As Boolean = True

#End Region

#Region "Properties"

    ''' <summary>
    ''' Passed to the constructor to choose which tabs start visible; All keeps both.
    ''' </summary>
    Public Enum enumShowTab
        All
        Addresses
        PortConfig
    End Enum


    ''' <summary>
    ''' Enable/Disable all Controls
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EnabledControls As Boolean
        Get
            Return m_Enabled
        End Get
        Set(value As Boolean)
            m_Enabled = value
            RepaintControls()
        End Set
    End Property

    ''' <summary>
    ''' Show/hide addresses Setting Tab
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Addresses_Visible As Boolean
        Get
            Return m_tpAddressesVisible
        End Get
        Set(value As Boolean)
            m_tpAddressesVisible = value
            RepaintControls()
        End Set
    End Property

    ''' <summary>
    ''' Show/hide Port Settings Tab
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PortConfig_Visible As Boolean
        Get
            Return m_tpPortConfigVisible
        End Get
        Set(value As Boolean)
            m_tpPortConfigVisible = value
            RepaintControls()
        End Set
    End Property

    ''' <summary>
    ''' Set/Get : Use the addresses
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property WithAddresses As Boolean
        Get
            ' Has no backing field, because the checkbox state is the value; changing it also
            ' raises CheckedChanged, which repaints again.
            Return cbWithAddresses.Checked
        End Get
        Set(value As Boolean)
            cbWithAddresses.Checked = value
            RepaintControls()
        End Set
    End Property

    ''' <summary>
    ''' Set/Get Local Port Address
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LocalAddress As Integer
        Get
            ' NumericUpDown.Value is a Decimal, so it is converted to Integer on return.
            Return nudLocalAddress.Value
        End Get
        Set(value As Integer)
            ' A value outside the NumericUpDown Minimum/Maximum throws; the exception is
            ' swallowed, so the control keeps its previous value.
            Try
                nudLocalAddress.Value = value
            Catch ex As Exception

            End Try

            RepaintControls()
        End Set
    End Property

    ''' <summary>
    ''' Set/Get Station Port Address
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property StationAddress As Integer
        Get
            Return nudStationAddress.Value
        End Get
        Set(value As Integer)
            Try
                nudStationAddress.Value = value
            Catch ex As Exception

            End Try

            RepaintControls()
        End Set
    End Property

    ''' <summary>
    ''' Get an updated serial port configuration class
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PortConfig As SerialPortConfig
        Get
            ' Copies the current selections into m_SerialPortConfig first, so the returned
            ' settings match the screen.
            UpdatePortConfigData()
            Return m_SerialPortConfig
        End Get
        Set(value As SerialPortConfig)
            m_SerialPortConfig = value
            RepaintDataInPortConfigControls()
        End Set
    End Property

    ''' <summary>
    ''' Get the pairs PortConfigName = PortConfigValue 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PortConfigSettings As Specialized.StringCollection
        Get
            UpdatePortConfigData()

            Dim parametri As Specialized.StringCollection = _
                New System.Collections.Specialized.StringCollection

            ' Produces four Name=Value strings; enums use their names, e.g. "StopBits=One" and
            ' "Parity=None", which the setter's Enum.Parse accepts again.
            parametri.AddRange(New String() {
                               "BaudRate=" & m_SerialPortConfig.BaudRate.ToString,
                               "DataBits=" & m_SerialPortConfig.DataBits.ToString,
                               "StopBits=" & m_SerialPortConfig.StopBits.ToString,
                               "Parity=" & m_SerialPortConfig.Parity.ToString})

            Return parametri
        End Get
        Set(value As Specialized.StringCollection)

            For Each parametro As String In value

                ' Keys other than the four known names are ignored; an entry with no "=" has no
                ' tagValue(1) and throws when its key matches.
                Dim tagValue As String() = Split(parametro, "=")
                Select Case tagValue(0)
                    Case "BaudRate" : m_SerialPortConfig.BaudRate = tagValue(1)
                    Case "DataBits" : m_SerialPortConfig.DataBits = tagValue(1)
                    Case "StopBits" : m_SerialPortConfig.StopBits = CType([Enum].Parse(GetType(IO.Ports.StopBits), tagValue(1)), IO.Ports.StopBits)
                    Case "Parity" : m_SerialPortConfig.Parity = CType([Enum].Parse(GetType(IO.Ports.Parity), tagValue(1)), IO.Ports.Parity)
                End Select

            Next
            ' Pushes the changed settings back into the combos and data bits field.
            RepaintDataInPortConfigControls()
        End Set
    End Property

#End Region

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Both flags start True and the Select clears one of them; All falls through and leaves both
    ''' tabs shown.
    ''' </summary>
    Public Sub New(Optional showTabs As enumShowTab = enumShowTab.All)
        InitializeComponent()

        m_tpAddressesVisible = True
        m_tpPortConfigVisible = True

        Select Case showTabs
            Case enumShowTab.Addresses
                m_tpPortConfigVisible = False
            Case enumShowTab.PortConfig
                m_tpAddressesVisible = False
        End Select


        ' Must follow InitializeComponent, because Init reads the designer-created tab pages and
        ' controls.
        Init()
    End Sub

#End Region

#Region "Form Control"
    Private Sub Init()
        ' Cached before RepaintControls may remove either page from the tab control.
        m_tpAddresses = tpAddresses
        m_tpPortConfig = tpPortConfig

        ' Fills the lists with defaults first; the repaint then replaces those selections with the
        ' values held in m_SerialPortConfig.
        LoadPortConfigControls()

        RepaintDataInPortConfigControls()
        RepaintControls()
        tcPortConfig.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Load in the port config Combo the standard value for the port configuration
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadPortConfigControls()

        Dim ind As Integer, indDefaultBaudRate As Integer, _
            indDefaultParity As Integer, indDefaultStopBits As Integer, textData As String = ""

        '--- Baud Rate
        cbPort_BaudRate.Items.Clear()
        indDefaultBaudRate = 0
        ' Builds the baud list from the SpeedRs232 member names with "BPS_" stripped, e.g.
        ' BPS_19200 becomes "19200", which is also preselected; if no entry matches, index 0 is
        ' used.
        For Each value As Object In [Enum].GetValues(GetType(SpeedRs232))
            textData = value.ToString.Replace("BPS_", "")
            ind = cbPort_BaudRate.Items.Add(textData)

            If textData = "19200" Then indDefaultBaudRate = ind
        Next
        cbPort_BaudRate.SelectedIndex = indDefaultBaudRate

        '--- Parity
        cbPort_Parity.Items.Clear()
        indDefaultParity = 0
        ' Parity defaults to None and stop bits to One, located by name in the same way as the
        ' baud rate.
        For Each value As Object In [Enum].GetValues(GetType(IO.Ports.Parity))
            textData = value.ToString
            ind = cbPort_Parity.Items.Add(textData)

            If textData = "None" Then indDefaultParity = ind
        Next
        cbPort_Parity.SelectedIndex = indDefaultParity

        '--- Stop Bits
        cbPort_StopBits.Items.Clear()
        indDefaultStopBits = 0
        For Each value As Object In [Enum].GetValues(GetType(IO.Ports.StopBits))
            textData = value.ToString
            ind = cbPort_StopBits.Items.Add(textData)

            If textData = "One" Then indDefaultStopBits = ind
        Next
        cbPort_StopBits.SelectedIndex = indDefaultStopBits
    End Sub


    Private Sub RepaintControls()

        ' The address labels and fields follow the checkbox, while only the checkbox and group
        ' take the EnabledControls state.
        labLocalAddress.Visible = cbWithAddresses.Checked
        labStationAddress.Visible = cbWithAddresses.Checked
        nudLocalAddress.Visible = cbWithAddresses.Checked
        nudStationAddress.Visible = cbWithAddresses.Checked
        cbWithAddresses.Enabled = m_Enabled
        groupAddresses.Enabled = m_Enabled

        ' Acts only when presence differs from the flag, so repeated calls never insert a page
        ' twice. Addresses goes in at index 0 and port config at the end, so Addresses stays
        ' first.
        If tcPortConfig.TabPages.Contains(m_tpAddresses) <> m_tpAddressesVisible Then

            If m_tpAddressesVisible Then
                tcPortConfig.TabPages.Insert(0, m_tpAddresses)
            Else
                tcPortConfig.TabPages.Remove(m_tpAddresses)
            End If
        End If

        If tcPortConfig.TabPages.Contains(m_tpPortConfig) <> m_tpPortConfigVisible Then

            If m_tpPortConfigVisible Then
                tcPortConfig.TabPages.Add(m_tpPortConfig)
            Else
                tcPortConfig.TabPages.Remove(m_tpPortConfig)
            End If
        End If
    End Sub

    Private Sub RepaintDataInPortConfigControls()
        ' A value missing from the list, such as a baud rate with no SpeedRs232 member, is
        ' appended so IndexOf finds it instead of returning -1 and clearing the selection.
        If cbPort_BaudRate.Items.Contains(m_SerialPortConfig.BaudRate.ToString) = False Then
            cbPort_BaudRate.Items.Add(m_SerialPortConfig.BaudRate.ToString)
        End If
        cbPort_BaudRate.SelectedIndex = cbPort_BaudRate.Items.IndexOf(m_SerialPortConfig.BaudRate.ToString)

        ' Not wrapped like the address setters, so a DataBits value outside the field's range
        ' throws here.
        nudPort_DataBits.Value = m_SerialPortConfig.DataBits

        If cbPort_Parity.Items.Contains(m_SerialPortConfig.Parity.ToString) = False Then
            cbPort_Parity.Items.Add(m_SerialPortConfig.Parity.ToString)
        End If
        cbPort_Parity.SelectedIndex = cbPort_Parity.Items.IndexOf(m_SerialPortConfig.Parity.ToString)

        If cbPort_StopBits.Items.Contains(m_SerialPortConfig.StopBits.ToString) = False Then
            cbPort_StopBits.Items.Add(m_SerialPortConfig.StopBits.ToString)
        End If
        cbPort_StopBits.SelectedIndex = cbPort_StopBits.Items.IndexOf(m_SerialPortConfig.StopBits.ToString)
    End Sub

    Private Sub UpdatePortConfigData()
        ' Takes the baud rate from the combo text, so a value typed into the combo is used as is.
        m_SerialPortConfig.BaudRate = cbPort_BaudRate.Text
        m_SerialPortConfig.DataBits = nudPort_DataBits.Value

        ' Matches the combo text against enum names; if nothing matches, e.g. empty text, Parity
        ' keeps its previous value. Stop bits below work the same way.
        For Each value As Object In [Enum].GetValues(GetType(IO.Ports.Parity))
            If value.ToString = cbPort_Parity.Text Then
                m_SerialPortConfig.Parity = value
            End If
        Next

        For Each value As Object In [Enum].GetValues(GetType(IO.Ports.StopBits))
            If value.ToString = cbPort_StopBits.Text Then
                m_SerialPortConfig.StopBits = value
            End If
        Next
    End Sub

#End Region

#Region "Control Events"
    ''' <summary>
    ''' Runs for user clicks and for the WithAddresses setter alike, showing or hiding the address
    ''' fields at once.
    ''' </summary>
    Private Sub cbWithAddresses_CheckedChanged(sender As Object, e As EventArgs) Handles cbWithAddresses.CheckedChanged
        RepaintControls()
    End Sub

#End Region

End Class
