' Listens on two serial ports at once, splits each port's incoming bytes into frames and writes
' every frame into two log boxes that hold the same text, one colored by field and one plain. On
' load it restores the last port names and settings, then a timer polls the system's serial port
' names and fills each empty port box with a port that was not in the list passed to
' AlreadyConnectedCOMs. Start creates one rs232_Stack_phl per port. Each port's DataReceived
' handler runs on the UI thread, decodes the bytes into that port's decoder and FIFO, raises
' DataReceivedLowLevel once per frame and, when relay is checked, writes valid frames to the other
' port. The form's own DataReceivedLowLevel handler renders each frame, and TestSniffer_Init and
' TestSniffer_DataReceived feed the same path without any port.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO.Ports
Imports System.Text
Imports RobotSnifferDLL.RoutinesLibrary.Data.DataType
Imports RobotSnifferDLL.RoutinesLibrary.IO
Imports RobotSnifferDLL.RoutinesLibrary.UI

Public Class FormSniffer

    '----------------------------------------------------------
    'Local declarations
    '----------------------------------------------------------
    Private strUtils As Object = New StringUtils

    ''' <summary>
    ''' When True, Start and Stop skip ports and logging, port detection never starts, and the relay
    ''' box and status label are hidden.
    ''' </summary>
    Private m_TestShowingData As Boolean = False

    ''' <summary>
    ''' Only drives the text chosen by showSnifferStatus.
    ''' </summary>
    Private m_SnifferActive As Boolean = False

    ''' <summary>
    ''' Both are declared WithEvents, so the Handles clauses below attach to whichever instance is
    ''' assigned. Each is Nothing until Start and again after Stop.
    ''' </summary>
    Private WithEvents phl1 As rs232_Stack_phl
    Private WithEvents phl2 As rs232_Stack_phl

    ''' <summary>
    ''' One frame decoder per port, reset on every Start and Stop. The rendering handler also uses
    ''' decoder 1 to split frames from either port into fields.
    ''' </summary>
    Private m_frameDataIn1 As New clsFrameRs232(False)
    Private m_frameDataIn2 As New clsFrameRs232(False)

    ''' <summary>
    ''' Collect the frames decoded from one DataReceived call. They are emptied after those frames
    ''' have been raised.
    ''' </summary>
    Private m_MessagesFIFOIn1 As New FIFO_MessagesRs232()
    Private m_MessagesFIFOIn2 As New FIFO_MessagesRs232()

    Private sStationModel As String = ""

    Private stationConf As CStationsConfiguration

    ''' <summary>
    ''' Filled from settings and added back to the port boxes on load.
    ''' </summary>
    Private m_LastPortName1 As String = ""
    Private m_LastPortName2 As String = ""

    ''' <summary>
    ''' Before holds the ports that existed before the cables were connected, as set by
    ''' AlreadyConnectedCOMs. The second list is refilled on every detection tick, and any name in
    ''' it that is missing from the first counts as new.
    ''' </summary>
    Private m_DetectedCOMsBefore As New List(Of String)
    Private m_DetectedCOMs As New List(Of String)

    Private ctrlPortConf As ControlPortConfig = Nothing

    ''' <summary>
    ''' Both boxes are docked into the same panel and receive identical text. Only one is meant to
    ''' be visible, following cbLogWithColors, and their scroll positions are kept in step.
    ''' </summary>
    Private WithEvents logRTBColors As Extended_RichTextBox = Nothing
    Private WithEvents logRTBPlain As Extended_RichTextBox = Nothing

    '--------------------------------------------------------------------------
    ' Events
    '--------------------------------------------------------------------------
    Friend Event ErrorSerialPort(ByVal sMessage As String)

    ''' <summary>
    ''' Raised once per decoded frame and handled by this form itself. Because it is Friend, other
    ''' code in the assembly can listen to it too.
    ''' </summary>
    Friend Event DataReceivedLowLevel(ByVal sCOM As String, ByVal bOk As Boolean, ByRef RawFrame As Byte(), ts As Date)


    ''' <summary>
    ''' With a 1000 ms tick and a 60000 ms limit, the user is asked whether to keep searching after
    ''' 60 ticks without both ports found.
    ''' </summary>
    Private iDetectCOMs_interval_milisec As Integer = 1000
    Private iDetectCOMs_timeout_milisec As Integer = 60000
    Private iDetectCOMs_timeout_count_milisec As Integer = 0

    '------------------------------CONSTRUCTOR---------------------------------

    Public Sub New(Optional ByRef bTestShowingData As Boolean = False)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        'Test Choose Showing data
        bTestShowingData = False
        m_TestShowingData = bTestShowingData

        ' Supplies PortConfig, WithAddresses and PortConfigSettings, which are used by Start and
        ' by the settings load and save.
        ctrlPortConf = New ControlPortConfig(ControlPortConfig.enumShowTab.PortConfig)

        panelPortConfig.Controls.Add(ctrlPortConf)


        logRTBColors = New Extended_RichTextBox
        logRTBColors.Name = "rtbColors"

        logRTBPlain = New Extended_RichTextBox
        logRTBPlain.Name = "rtbPlain"

        Me.panelLog.Controls.Add(logRTBColors)
        Me.panelLog.Controls.Add(logRTBPlain)

        logRTBColors.ForeColor = Drawing.Color.White
        logRTBColors.BackColor = Drawing.Color.FromArgb(64, 64, 64)
        logRTBColors.Dock = DockStyle.Fill
        ' Both boxes get the same colors and font so that switching between them keeps the layout
        ' unchanged.
        logRTBColors.Font = New Drawing.Font("Courier New", 9.75, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        logRTBColors.ReadOnly = True

        logRTBPlain.ForeColor = Drawing.Color.White
        logRTBPlain.BackColor = Drawing.Color.FromArgb(64, 64, 64)
        logRTBPlain.Dock = DockStyle.Fill
        logRTBPlain.Font = New Drawing.Font("Courier New", 9.75, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        logRTBPlain.ReadOnly = True

        ' Scrolling either box moves the other to the same point, so the hidden box is already in
        ' place when the view is switched.
        AddHandler logRTBColors.VScroll, AddressOf logRTB_VScroll
        AddHandler logRTBPlain.VScroll, AddressOf logRTB_VScroll

        ' These labels are filled again only if detection starts on load.
        labSearchingCOMs.Text = ""
        labConnectCables.Text = ""


    End Sub

    '----------------------------------------------------------------------------

    Private Sub logRTB_VScroll(sender As Object, e As EventArgs)

        Dim pointScroll As Point

        ' Reads the scroll point of whichever box raised the event and applies it to the other
        ' one.
        Dim logRTB As Extended_RichTextBox = CType(sender, Extended_RichTextBox)


        If (logRTB Is logRTBColors) Then

            pointScroll = logRTB.getVScrollPoint

            Me.logRTBPlain.setVScrollPoint(pointScroll)

        Else

            pointScroll = logRTB.getVScrollPoint

            Me.logRTBColors.setVScrollPoint(pointScroll)

        End If

    End Sub

    Private Sub FormSniffer_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Settings must be loaded first, because the lines below use the restored port names.
        myLoadSettings()

        ' The ports used last time are picked again, as detection picks a new port.
        If m_LastPortName1 <> "" Then cbSerialPort1.SelectedIndex = cbSerialPort1.Items.Add(m_LastPortName1)
        ' Items.Add returns the new item's index, so the saved name becomes the selection even if
        ' the system no longer lists that port. A non-empty Text also makes SearchNewCOMs leave
        ' that box alone.
        If m_LastPortName2 <> "" Then cbSerialPort2.SelectedIndex = cbSerialPort2.Items.Add(m_LastPortName2)

        labSerialPort1.Visible = True
        cbSerialPort1.Visible = True
        labSerialPort2.Visible = True
        cbSerialPort2.Visible = True
        butStart.Visible = True
        butStop.Visible = True

        cbRelay.Visible = Not m_TestShowingData
        labSnifferStatus.Visible = Not m_TestShowingData

        showSnifferStatus()

        ' The counter starts from zero each time the form loads. The timer only runs outside test
        ' mode.
        timerDetectCOMs.Interval = iDetectCOMs_interval_milisec

        iDetectCOMs_timeout_count_milisec = 0

        If Not m_TestShowingData Then
            labConnectCables.Text = "Please, connect cables"

            timerDetectCOMs.Start()

        End If

    End Sub

    ''' <summary>
    ''' Settings are saved before stopping, so the port names still shown in the boxes are stored.
    ''' Cancelling the close and hiding keeps this form instance alive to be shown again.
    ''' </summary>
    Private Sub FormSniffer_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        mySaveSettings()

        StopSniffer()

        e.Cancel = True

        Me.Hide()

    End Sub

    Private Sub myLoadSettings()

        ' Upgrade runs only while the flag is set. Clearing the flag and saving it stops the
        ' upgrade from running again.
        If My.Settings.UpdateSettings = True Then
            My.Settings.Upgrade() ' Copy settings from previous version
            My.Settings.UpdateSettings = False
            My.Settings.Save()
        End If

        m_LastPortName1 = My.Settings.LastPortName1
        m_LastPortName2 = My.Settings.LastPortName2

        Try
            ' An empty stored config leaves the control's own config in place, and any exception
            ' from applying a stored value is ignored the same way.
            If My.Settings.PortConfig.Count > 0 Then ctrlPortConf.PortConfigSettings = My.Settings.PortConfig
        Catch ex As Exception

        End Try


    End Sub
    Private Sub mySaveSettings()

        ' The shown text is stored as is, so an empty box saves an empty name.
        My.Settings.LastPortName1 = cbSerialPort1.Text
        My.Settings.LastPortName2 = cbSerialPort2.Text
        My.Settings.PortConfig = ctrlPortConf.PortConfigSettings


        My.Settings.Save()


    End Sub

    ''' <summary>
    ''' Replaces the baseline list instead of adding to it. It needs to be called before detection
    ''' ticks run, or ports that were already there can be taken as new.
    ''' </summary>
    Public Sub AlreadyConnectedCOMs(ByVal COMs As List(Of String))

        m_DetectedCOMsBefore.Clear()

        m_DetectedCOMsBefore.AddRange(COMs)

    End Sub

    ''' <summary>
    ''' The timer is stopped first so that no further tick can fire while the message box below is
    ''' open. It is restarted only at the end, so every early exit ends detection.
    ''' </summary>
    Private Sub timerDetectCOMs_Tick(sender As Object, e As EventArgs) Handles timerDetectCOMs.Tick
        Dim msg As String


        timerDetectCOMs.Stop()

        labSearchingCOMs.Text = "Searching Connected Serial Ports..."

        ' Both ports chosen, either by the user, from the saved settings or by detection, so
        ' searching ends.
        If cbSerialPort1.Text <> "" And cbSerialPort2.Text <> "" Then

            labSearchingCOMs.Text = ""
            labConnectCables.Text = ""

            Exit Sub 'Detect COMs stop


        End If

        ' The count grows by 1000 on each tick, so it reaches 60000 on the 61st tick. A Yes answer
        ' restarts the count and asks again after another 60 ticks.
        If iDetectCOMs_timeout_count_milisec >= iDetectCOMs_timeout_milisec Then

            msg = "Cannot discover the 2 serial port connections to use in Sniffer." & vbNewLine &
                "Do you want to continue searching?"

            If MsgBox(msg, MsgBoxStyle.YesNo, "COM Ports Discover Failed") = vbYes Then

                iDetectCOMs_timeout_count_milisec = 0

                'Will be continue searching COMs
            Else

                labSearchingCOMs.Text = ""
                labConnectCables.Text = ""

                Exit Sub

            End If

        End If

        ' The port list is read fresh on every tick so that cables plugged in since the last tick
        ' are seen.
        LoadDetectedCOMs()

        SearchNewCOMs()

        iDetectCOMs_timeout_count_milisec += iDetectCOMs_interval_milisec

        timerDetectCOMs.Start()


    End Sub


    ''' <summary>
    ''' The list is refreshed each time it opens, so ports added or removed since the last look are
    ''' shown.
    ''' </summary>
    Private Sub cbSerialPortX_DropDown(sender As Object, e As EventArgs) Handles cbSerialPort1.DropDown, cbSerialPort2.DropDown
        'Refresh the options
        comboLoadSerialPorts(CType(sender, ComboBox))

    End Sub

    Private Sub comboLoadSerialPorts(ByVal cb As ComboBox)
        'Save selected options before
        Dim saCOMs As ReadOnlyCollection(Of String)
        Dim sCOM As String = ""


        Try

            ' Reads the current selection so it can be restored after the list is rebuilt. Any
            ' error here just leaves no selection to restore.
            If cb.Items.Count > 0 And cb.SelectedIndex >= 0 Then

                sCOM = cb.Items(cb.SelectedIndex)

            End If

        Catch ex As Exception

        End Try


        cb.Items.Clear()

        'Load Available COMs IDs
        saCOMs = My.Computer.Ports.SerialPortNames


        For Each COM In saCOMs

            cb.Items.Add(COM)

        Next

        ' A port that was selected but is no longer listed by the system is not selected again.
        If sCOM <> "" And cb.Items.Contains(sCOM) Then

            cb.SelectedIndex = cb.Items.IndexOf(sCOM)

        End If


    End Sub

    Private Sub LoadDetectedCOMs()

        Dim saCOMs As ReadOnlyCollection(Of String)


        ' Replaces the list with the system's current serial port names.
        m_DetectedCOMs.Clear()

        'Load Available COMs IDs
        saCOMs = My.Computer.Ports.SerialPortNames


        For Each COM In saCOMs

            m_DetectedCOMs.Add(COM)

        Next

    End Sub

    ''' <summary>
    ''' Example: baseline {COM1}, now {COM1, COM3, COM4}, both boxes empty. COM3 fills box 1. For
    ''' COM4, box 1 is no longer empty and holds a different name, so COM4 fills box 2. If new ports
    ''' appear while both boxes are already filled, they are ignored, and no name is put into both
    ''' boxes.
    ''' </summary>
    Private Sub SearchNewCOMs()

        For Each COM In m_DetectedCOMs

            If Not m_DetectedCOMsBefore.Contains(COM) Then

                If cbSerialPort1.Text = "" And cbSerialPort2.Text <> COM Then

                    cbSerialPort1.Items.Add(COM)
                    ' Selecting the item updates Text right away, so the check for the next new
                    ' port already sees this box as filled.
                    cbSerialPort1.SelectedIndex = cbSerialPort1.Items.IndexOf(COM)

                ElseIf cbSerialPort2.Text = "" And cbSerialPort1.Text <> COM Then

                    cbSerialPort2.Items.Add(COM)
                    cbSerialPort2.SelectedIndex = cbSerialPort2.Items.IndexOf(COM)

                End If

            End If

        Next


    End Sub


    Private Sub butStart_Click(sender As Object, e As EventArgs) Handles butStart.Click


        ' Test mode needs no ports, so both checks are skipped there.
        If Not m_TestShowingData Then

            If cbSerialPort1.Text = "" Then
                MsgBox("Select ports")
                Exit Sub
            End If

            If cbSerialPort2.Text = "" Then
                MsgBox("Select ports")
                Exit Sub
            End If
        End If

        StartSniffer()

    End Sub

    Private Function StartSniffer() As Boolean

        ' The names are set in the Try blocks below, which report a name that is not valid.
        Dim port1 As New System.IO.Ports.SerialPort()
        Dim port2 As New System.IO.Ports.SerialPort()

        ' The state and status label change before the ports are checked, and test mode returns
        ' here without opening anything.
        m_SnifferActive = True

        showSnifferStatus()

        If m_TestShowingData Then

            Return True

        End If

        ' Adds a blank line so each run is set apart in a log that already has text.
        If logRTBColors.TextLength > 0 Then logRTB(vbCrLf)

        logRTB_FC("Start Sniffer", Drawing.Color.Green)

        ' Setting PortName throws for some names, for example an empty one. The message is shown
        ' and Start returns False.
        Try
            port1.PortName = cbSerialPort1.Text
            port1.Close()
        Catch ex As Exception
            MsgBox("Error in " & labSerialPort1.Text & ": " & ex.Message)
            Return False
        End Try

        Try
            port2.PortName = cbSerialPort2.Text
        Catch ex As Exception
            MsgBox("Error in " & labSerialPort2.Text & ": " & ex.Message)
            Return False
        End Try

        ' Both ports use the same configuration from the config control.
        Dim myPortConfig As SerialPortConfig = ctrlPortConf.PortConfig

        ' A second Start without Stop first releases the ports opened by the first one.
        If phl1 IsNot Nothing Then phl1.Eraser()
        ' Assigning the WithEvents field attaches the DataReceived and ErrorSerialPort handlers
        ' below to the new instance.
        Try
            ' Params : port, port configuration
            phl1 = New rs232_Stack_phl(port1, myPortConfig)
        Catch ex As Exception
            MsgBox("Error in " & labSerialPort1.Text & ": " & ex.Message)
            Return False
        End Try

        ' WithAddresses selects the framing the decoder expects. Emptying the FIFO keeps frames
        ' from an earlier run from being raised.
        m_frameDataIn1.Reset(ctrlPortConf.WithAddresses)

        m_MessagesFIFOIn1.Reset()

        If phl2 IsNot Nothing Then phl2.Eraser()
        Try
            ' Params : port, port configuration
            phl2 = New rs232_Stack_phl(port2, myPortConfig)
        Catch ex As Exception
            MsgBox("Error in " & labSerialPort2.Text & ": " & ex.Message)
            Return False
        End Try

        m_frameDataIn2.Reset(ctrlPortConf.WithAddresses)

        m_MessagesFIFOIn2.Reset()

        Return True


    End Function

    Private Sub butStop_Click(sender As Object, e As EventArgs) Handles butStop.Click

        StopSniffer()


    End Sub

    ''' <summary>
    ''' Called by the Stop button and on close. Each handler is erased only if it exists, so calling
    ''' this when nothing was started only logs and resets.
    ''' </summary>
    Private Sub StopSniffer()

        'Stop capture data from COMs

        m_SnifferActive = False

        showSnifferStatus()

        If m_TestShowingData Then Exit Sub

        If logRTBColors.TextLength > 0 Then logRTB(vbCrLf)

        logRTB_FC("Stop Sniffer", Drawing.Color.Red)


        If phl1 IsNot Nothing Then phl1.Eraser()
        phl1 = Nothing

        m_frameDataIn1.Reset()

        m_MessagesFIFOIn1.Reset()


        If phl2 IsNot Nothing Then phl2.Eraser()
        phl2 = Nothing
        m_frameDataIn2.Reset()

        m_MessagesFIFOIn2.Reset()

    End Sub

    ''' <summary>
    ''' The resource text is used as a format string that receives either the active or the inactive
    ''' resource text.
    ''' </summary>
    Private Sub showSnifferStatus()

        Dim statusLabelText As String

        statusLabelText = My.Resources.SnifferStatusLabel

        If m_SnifferActive Then
            Me.labSnifferStatus.Text = String.Format(statusLabelText, My.Resources.SnifferStatusLabel_Active)
        Else
            Me.labSnifferStatus.Text = String.Format(statusLabelText, My.Resources.SnifferStatusLabel_Inactive)
        End If

    End Sub

    ''' <summary>
    ''' Errors from either port are raised again as the form's one ErrorSerialPort event. The form
    ''' shows it in a message box itself, and other listeners can also receive it.
    ''' </summary>
    Private Sub phl1_ErrorSerialPort(ByVal sMessage As String) Handles phl1.ErrorSerialPort
        RaiseEvent ErrorSerialPort(sMessage)
    End Sub

    Private Sub phl2_ErrorSerialPort(ByVal sMessage As String) Handles phl2.ErrorSerialPort
        RaiseEvent ErrorSerialPort(sMessage)
    End Sub


    Private Sub myErrorSerialPort(ByVal sMessage As String) Handles Me.ErrorSerialPort
        MsgBox(sMessage)
    End Sub


    ''' <summary>
    ''' Invoke blocks until the UI thread has run this handler again, so chunks from port 1 are
    ''' handled in the order they arrive, and only the UI thread touches the decoder, FIFO and logs.
    ''' </summary>
    Private Sub phl1_DataReceived(ByRef Data() As Byte) Handles phl1.DataReceived
        'First modification may stop if Ports have been deleted

        If Me.InvokeRequired Then

            Me.Invoke(New rs232_Stack_phl.DataReceivedEventHandler(AddressOf phl1_DataReceived), New Object() {Data})

        Else

            ' One port name and one timestamp are shared by every frame decoded from this chunk.
            Dim sCOM As String = phl1.SerialPort_Int.BasePort.PortName
            Dim ts As Date = Now


            m_frameDataIn1.DecodeCheckReceivedData(Data, m_MessagesFIFOIn1, True)

            For Each frame As FIFO_MessagesRs232.Message In m_MessagesFIFOIn1.GetTable

                RaiseEvent DataReceivedLowLevel(sCOM, frame.bFrameOK, frame.RawData, ts)

                ' With relay on, each valid frame from port 1 is written out on port 2, so the
                ' sniffer passes traffic between the two devices. Invalid frames are only logged.
                If frame.bFrameOK And cbRelay.Checked Then phl2.Port_Int_DataTransfered(frame.RawData)


            Next

            'Recheck Problem FIFO is not cleared
            m_MessagesFIFOIn1.Reset()


        End If

    End Sub


    ''' <summary>
    ''' Same as the port 1 handler with the roles swapped: it uses port 2's decoder and FIFO and
    ''' relays to port 1.
    ''' </summary>
    Private Sub phl2_DataReceived(ByRef Data() As Byte) Handles phl2.DataReceived
        'First modification may stop if Ports have been deleted

        If Me.InvokeRequired Then

            Me.Invoke(New rs232_Stack_phl.DataReceivedEventHandler(AddressOf phl2_DataReceived), New Object() {Data})

        Else

            Dim sCOM As String = phl2.SerialPort_Int.BasePort.PortName
            Dim ts As Date = Now

            m_frameDataIn2.DecodeCheckReceivedData(Data, m_MessagesFIFOIn2, True)

            For Each frame As FIFO_MessagesRs232.Message In m_MessagesFIFOIn2.GetTable

                RaiseEvent DataReceivedLowLevel(sCOM, frame.bFrameOK, frame.RawData, ts)

                If frame.bFrameOK And cbRelay.Checked Then phl1.Port_Int_DataTransfered(frame.RawData)

            Next


            m_MessagesFIFOIn2.Reset()


        End If

    End Sub

    ''' <summary>
    ''' A valid frame is written as three lines: the port name and timestamp, then each field's
    ''' bytes in hex or decimal, then each field's ASCII text or key in brackets. Frames from both
    ''' ports are split into fields by the port 1 decoder.
    ''' </summary>
    Private Sub DataReceivedLowLevel_Event(ByVal sCOM As String, ByVal bFrameOk As Boolean, ByRef RawFrame() As Byte, myDateTime As Date) Handles Me.DataReceivedLowLevel

        Dim DataFrameReceiveds As New Dictionary(Of String, Byte())

        Dim sData As String = ""
        Dim sSeparator As String = "-"
        Dim colorFG As Drawing.Color = logRTBColors.ForeColor
        Dim colorBG As Drawing.Color = logRTBColors.BackColor

        Dim bFirstCell As Boolean = True

        Dim sDataType As String = ""

        Dim HAlign As HorizontalAlignment = HorizontalAlignment.Left

        If bFrameOk Then

            'Decode received frame
            m_frameDataIn1.CheckDecodeFrame(RawFrame, DataFrameReceiveds)

            If DataFrameReceiveds.ContainsKey("HEA") Then

                sDataType = Encoding.ASCII.GetString(DataFrameReceiveds("HEA"))

                ' A header of "A" or "N" right-aligns all three lines of that frame.
                If sDataType = "A" OrElse sDataType = "N" Then
                    HAlign = HorizontalAlignment.Right
                End If

            End If

            logRTB_FC(vbCrLf & sCOM & "[" & myDateTime.ToString("yyyy/MM/dd HH:mm:ss.ffff") & "]", Drawing.Color.White, HAlign)

            bFirstCell = True
            sSeparator = "-"

            ' Each field gets its own colors from getColor, and the bytes are shown in hex or as
            ' numbers depending on rbShowRawInHexa.
            For Each DFReceived As KeyValuePair(Of String, Byte()) In DataFrameReceiveds

                getColor(DFReceived.Key, colorFG, colorBG)

                If rbShowRawInHexa.Checked Then
                    sData = strUtils.bytesToHexa(DFReceived.Value)
                Else
                    sData = strUtils.bytesToNum(DFReceived.Value)
                End If

                ' The separator stays off from BCC onward, so there is no dash after BCC or any
                ' later field. For fields STX, HEA, BCC, ETX the line reads like "a-b-cd".
                If DFReceived.Key = "BCC" Then sSeparator = ""

                ' The first field starts a new line under the timestamp header.
                If bFirstCell Then
                    sData = vbCrLf & sData
                    bFirstCell = False
                End If

                logRTB_FBC(sData, colorFG, colorBG, HAlign)

                If sSeparator <> "" Then logRTB(sSeparator, HAlign)

            Next

            bFirstCell = True
            sSeparator = "-"

            For Each DFReceived As KeyValuePair(Of String, Byte()) In DataFrameReceiveds

                getColor(DFReceived.Key, colorFG, colorBG)

                ' Text fields are shown decoded as ASCII. Any other field shows its key, so STX,
                ' for example, appears as "[STX]".
                Select Case DFReceived.Key

                    Case "HEA"
                        sData = Encoding.ASCII.GetString(DFReceived.Value)

                    Case "COD"
                        sData = Encoding.ASCII.GetString(DFReceived.Value)

                    Case "DAT"
                        sData = Encoding.ASCII.GetString(DFReceived.Value)

                    Case "SOU"
                        sData = Encoding.ASCII.GetString(DFReceived.Value)

                    Case "TAR"
                        sData = Encoding.ASCII.GetString(DFReceived.Value)

                    Case Else
                        sData = DFReceived.Key

                End Select

                If DFReceived.Key = "BCC" Then sSeparator = ""

                sData = "[" & sData & "]"

                If bFirstCell Then
                    sData = vbCrLf & sData
                    bFirstCell = False
                End If

                logRTB_FBC(sData, colorFG, colorBG, HAlign)

                If sSeparator <> "" Then logRTB(sSeparator, HAlign)

            Next

        ElseIf cbShowNotValidData.Checked Then

            ' Undecodable data is logged only when cbShowNotValidData is checked, in red, with its
            ' bytes as numbers.
            logRTB_FC(vbCrLf & sCOM & "[" & myDateTime.ToString("yyyy/MM/dd HH:mm:ss.ffff") & "]", Drawing.Color.Red)

            logRTB_FC(vbCrLf & "Data cannot be decoded: " & strUtils.bytesToNum(RawFrame), Drawing.Color.Red)

        End If

        ' Keeps the newest entry in view in the colored box.
        logRTBColors.ScrollToCaret()

    End Sub


    Private Sub logRTB(ByVal sText As String, Optional HAlign As HorizontalAlignment = HorizontalAlignment.Left)

        ' Every helper writes the same text to both boxes. The colored box gets the given colors,
        ' and the plain box always uses its own fore and back colors.
        logRTBColors.AppendTextFBC(sText, logRTBPlain.ForeColor, logRTBPlain.BackColor, HAlign)
        logRTBPlain.AppendTextFBC(sText, logRTBPlain.ForeColor, logRTBPlain.BackColor, HAlign)

    End Sub
    Private Sub logRTB_FC(ByVal sText As String, ByVal colorFG As Drawing.Color, Optional HAlign As HorizontalAlignment = HorizontalAlignment.Left)

        logRTBColors.AppendTextFBC(sText, colorFG, logRTBPlain.BackColor, HAlign)
        logRTBPlain.AppendTextFBC(sText, logRTBPlain.ForeColor, logRTBPlain.BackColor, HAlign)
    End Sub
    Private Sub logRTB_BC(ByVal sText As String, ByVal colorBG As Drawing.Color, Optional HAlign As HorizontalAlignment = HorizontalAlignment.Left)

        logRTBColors.AppendTextFBC(sText, logRTBPlain.ForeColor, colorBG, HAlign)
        logRTBPlain.AppendTextFBC(sText, logRTBPlain.ForeColor, logRTBPlain.BackColor, HAlign)
    End Sub

    Private Sub logRTB_FBC(ByVal sText As String, ByVal colorFG As Drawing.Color, ByVal colorBG As Drawing.Color, Optional HAlign As HorizontalAlignment = HorizontalAlignment.Left)

        logRTBColors.AppendTextFBC(sText, colorFG, colorBG, HAlign)
        logRTBPlain.AppendTextFBC(sText, logRTBPlain.ForeColor, logRTBPlain.BackColor, HAlign)

    End Sub

    ''' <summary>
    ''' Unknown fields get white on white and a False result. The known ones get fixed colors and
    ''' True.
    ''' </summary>
    Private Function getColor(ByVal field As String, ByRef colorFG As Drawing.Color, ByRef colorBG As Drawing.Color) As Boolean

        getColor = True

        Select Case field

            Case "STX", "ETX" 'Init and End code
                colorFG = Drawing.Color.White
                colorBG = Drawing.Color.Maroon

            Case "SOU"
                colorFG = Drawing.Color.Black
                colorBG = Drawing.Color.LightBlue

            Case "TAR"
                colorFG = Drawing.Color.Black
                colorBG = Drawing.Color.MistyRose

            Case "HEA" 'HostLink Code
                colorFG = Drawing.Color.Black
                colorBG = Drawing.Color.Pink

            Case "COD" 'HostLink Message Type
                colorFG = Drawing.Color.Black
                colorBG = Drawing.Color.PaleGreen

            Case "DAT" 'HostLink Message Type
                colorFG = Drawing.Color.Black
                colorBG = Drawing.Color.Yellow

            Case "BCC" ' CheckSum
                colorFG = Drawing.Color.White
                colorBG = Drawing.Color.Black

            Case Else
                colorFG = Drawing.Color.White
                colorBG = Drawing.Color.White
                getColor = False

        End Select

    End Function

    Private Sub butClearLog_Click(sender As Object, e As EventArgs) Handles butClearLog.Click

        ' Both boxes are cleared together so they keep identical text.
        logRTBColors.Clear()

        logRTBPlain.Clear()


    End Sub

    Private Sub butCopyLog_Click(sender As Object, e As EventArgs) Handles butCopyLog.Click

        ' Copies all of the text of the box that matches the checkbox. Copying from a RichTextBox
        ' puts its formatting on the clipboard as well, so the colors come along in colored mode.
        If cbLogWithColors.Checked Then
            logRTBColors.SelectAll()
            logRTBColors.Copy()
        Else
            logRTBPlain.SelectAll()
            logRTBPlain.Copy()
        End If


    End Sub

    Private Sub cbLogWithColors_CheckedChanged(sender As Object, e As EventArgs) Handles cbLogWithColors.CheckedChanged

        ' The boxes are created after InitializeComponent, which can set Checked and raise this
        ' event before they exist. These checks skip that case.
        If logRTBColors IsNot Nothing Then logRTBColors.Visible = cbLogWithColors.Checked

        If logRTBPlain IsNot Nothing Then logRTBPlain.Visible = Not cbLogWithColors.Checked


    End Sub

    Public Sub TestSniffer_Init()

        ' Test feeds reuse port 1's decoder and FIFO, so calling this while port 1 is capturing
        ' resets that port's decoding state.
        m_frameDataIn1.Reset(clsFrameRs232.EnumProtocolRs232.NoAddresses)

        m_MessagesFIFOIn1.Reset()


    End Sub


    Private LockReceived As New Object

    ''' <summary>
    ''' The lock keeps concurrent test feeds from using the shared decoder and FIFO at the same
    ''' time. Like the port handlers, a call from another thread is passed to the UI thread (without
    ''' waiting for it), so only that thread touches the logs.
    ''' </summary>
    Public Sub TestSniffer_DataReceived(ByVal sCOM As String, ByRef Data() As Byte)

        If Me.InvokeRequired Then
            ' A ByRef parameter cannot be captured in a lambda, so the array reference is put in a
            ' local first. The queued call then runs on the UI thread, where InvokeRequired is
            ' False.
            Dim DataCopy() As Byte = Data
            Me.BeginInvoke(New MethodInvoker(Sub() TestSniffer_DataReceived(sCOM, DataCopy)))
            Exit Sub
        End If

        SyncLock LockReceived

            ' One timestamp covers every frame in this feed. Each raise is rendered synchronously
            ' before the FIFO is emptied.
            Dim ts As Date = Now


            m_frameDataIn1.DecodeCheckReceivedData(Data, m_MessagesFIFOIn1, True)

            For Each frame As FIFO_MessagesRs232.Message In m_MessagesFIFOIn1.GetTable

                RaiseEvent DataReceivedLowLevel(sCOM, frame.bFrameOK, frame.RawData, ts)


            Next

            'Recheck Problem FIFO is not cleared
            m_MessagesFIFOIn1.Reset()


        End SyncLock

    End Sub


End Class
