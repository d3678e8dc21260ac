' Provides a test window that sends read and write commands to a station over a serial port and
' logs every frame sent and received. Connect opens the port with the settings from the embedded
' port-config panel and builds a port-level stack with an application stack on top of it. A
' one-shot timer then sends an "SMN" read, and the answer becomes sStationModel, which decides the
' tool list, the port list and the command list. Stack events are re-run on the UI thread before
' they touch the log or the connection state. Every disconnect path goes through myDisconnectPort,
' which erases the application stack, then the port stack, then closes the port, and resets the
' flags. Commands come from the list or the text box; with no port open, the frame that would be
' sent is only built and shown.
Imports System.IO.Ports
Imports RobotControl.RoutinesLibrary.Tools
Imports RobotControl.RoutinesLibrary.IO
Imports RobotControl.RoutinesLibrary.Data.DataType
Imports RobotControl.RoutinesLibrary.Apl_MILEVIA
Imports RobotControl.RoutinesLibrary.Com
Imports RobotControl.StackRs232
Imports System.Text


Public Class FormTestLibrary
    ''' <summary>
    ''' Formatter that renders frame bytes as hexadecimal or decimal text for the log, chosen by
    ''' rbShowRawInHexa.
    ''' </summary>
    Dim strUtils = New StringUtils

    Private Const PORT_IN_USE As String = "(In Use)"

    ''' <summary>
    ''' Captions for the connect button: "Connect" while nothing is open, "Disconnect" after a
    ''' successful myConnectPort.
    ''' </summary>
    Private Const SERIAL_PORT_CONNECT As String = "Connect"
    Private Const SERIAL_PORT_DISCONNECT As String = "Disconnect"

    Private Const COMBO_NO_TEXT As String = "No"

    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to whichever stack is assigned here; a new
    ''' instance is made on each connect and set to Nothing on disconnect.
    ''' </summary>
    Private WithEvents oStackApl As rs232_Th_Stack_apl_MILEVIA

    ''' <summary>
    ''' Port-level stack around myPort. Its LocalAddress is used as the message device, and
    ''' "oStackPort Is Nothing" is the test Connect and myUpdateAddressesControls use for "not
    ''' connected".
    ''' </summary>
    Dim oStackPort As rs232_Stack_dll
    Dim myPort As IO.Ports.SerialPort

    ''' <summary>
    ''' bPortConnected is true from a successful myConnectPort until the next myDisconnectPort;
    ''' bStationConnected becomes true on the first good response and picks the "lost" or "cannot
    ''' connect" wording in oStackApl_ErrorSerialPort.
    ''' </summary>
    Dim bPortConnected As Boolean
    Dim bStationConnected As Boolean

    ''' <summary>
    ''' Maps a cbLogTool item index to the tool's name and numeric value; rebuilt together with the
    ''' combo in myFillPortTools, so its keys follow item positions.
    ''' </summary>
    Dim colStationTools As New Dictionary(Of Integer, Object)
    ''' <summary>
    ''' Model name taken from the station's SMN answer; empty means unknown, and a new SMN answer is
    ''' only taken while it is empty.
    ''' </summary>
    Dim sStationModel As String = ""

    ''' <summary>
    ''' Configuration looked up from sStationModel: station type, supported tools and port count.
    ''' </summary>
    Dim stationConf As CStationsConfiguration

    Dim NumPort As Integer
    Dim ToolSoportadas As New List(Of GenericStationTools)

    ''' <summary>
    ''' Command catalogue for the current model; listOrders is its list as bound to lbLogOrders.
    ''' </summary>
    Dim Orders As COrders = Nothing
    Dim listOrders As New List(Of COrders.cValueText)

    ''' <summary>
    ''' Set while lbLogOrders is being rebound, so the SelectedValueChanged events raised by the
    ''' rebinding do not look up an order.
    ''' </summary>
    Dim bLoadingCommands As Boolean

    Dim connectedTargetAddress As Integer
    Dim connectedLocalAddress As Integer

    ''' <summary>
    ''' Kept after the first search, so later searches show the same form again.
    ''' </summary>
    Dim frmSearch As FormSearch = Nothing

    ''' <summary>
    ''' Panel supplying serial settings, address mode, local address and station address; it is only
    ''' enabled while no stack exists.
    ''' </summary>
    Dim ctrlPortConf As ControlPortConfig = Nothing

    '--- Sniffer

    Dim sniffer As RobotSnifferDLL.clsSniffer = Nothing
    ''' <summary>
    ''' Turned on once the sniffer window is opened; from then on, sent and received frames are also
    ''' passed to the sniffer.
    ''' </summary>
    Dim bTestSniffer As Boolean = False

    Public Sub New()

        ' Llamada necesaria para Windows Forms.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        ctrlPortConf = New ControlPortConfig(ControlPortConfig.enumShowTab.All)

        ' The panel is created after InitializeComponent, because panelPortConfig only exists
        ' after that call.
        panelPortConfig.Controls.Add(ctrlPortConf)

    End Sub

    Private Sub FormTestLibrary_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The stack events handled below (SentLowLevel, ReceivedResponseLowLevel, ErrorSerialPort)
        ' are handed to the UI thread before they touch a control. With this check off, control
        ' access from a non-UI thread is not checked and does not throw.
        Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False


        ' Appends the application version to the window caption.
        Me.Text = Me.Text & " - (" & My.Application.Info.Version.ToString & ")"

        ' The form starts disconnected; with no stack yet, myUpdateAddressesControls enables the
        ' address panel.
        bPortConnected = False
        bStationConnected = False

        myUpdateAddressesControls()

        ' Saved settings are loaded before the tool lists are filled. With no model known,
        ' myFillPortTools shows every generic tool and ports 1 to 4.
        loadPortConfigParams()
        myFillPortTools()

        ' Selects "No model", which through cbCommands_SelectedIndexChanged binds an empty command
        ' list.
        cbCommands.SelectedIndex = 0

    End Sub

    Private Sub FormTestLibrary_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        ' Closing the window releases the stacks and the port.
        myDisconnectPort()

    End Sub

    Private Sub loadPortConfigParams()

        ' The port settings the program keeps (saved by FormPortConfig), as FormPortConfig loads
        ' them: an empty or unreadable list leaves the panel's own values.
        Try
            If My.Settings.PortConfig.Count > 0 Then ctrlPortConf.PortConfigSettings = My.Settings.PortConfig
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Maps the combo position to the model code passed to COrders. For example, index 2 loads the
    ''' "JT" command set; index 0 or any unlisted index binds an empty list.
    ''' </summary>
    Private Sub cbCommands_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbCommands.SelectedIndexChanged

        Select Case cbCommands.SelectedIndex

            Case 0 ' No model
                myClearOrders()

            Case 1
                myLoadOrders("DM")

            Case 2
                myLoadOrders("JT")

            Case 3
                myLoadOrders("SF")

            Case 4
                myLoadOrders("FAE")


            Case Else
                myClearOrders()

        End Select

    End Sub


    ''' <summary>
    ''' The DataSource is detached before the old list is cleared, so the ListBox never shows a list
    ''' that is changing under it. ValueMember and DisplayMember are set before the new DataSource,
    ''' so the binding uses Value as the key and Text as the caption.
    ''' </summary>
    Private Sub myLoadOrders(ByVal sModel As String)

        bLoadingCommands = True

        lbLogOrders.DataSource = Nothing

        listOrders.Clear()

        Orders = New COrders(sModel)

        listOrders = Orders.OrderList

        lbLogOrders.ValueMember = "Value"
        lbLogOrders.DisplayMember = "Text"
        lbLogOrders.DataSource = listOrders

        bLoadingCommands = False

    End Sub

    ''' <summary>
    ''' Same rebinding, but the model code is the enum name of the station type. myFillPortTools
    ''' calls it after a model is detected, so a detected station replaces whatever the cbCommands
    ''' choice had loaded.
    ''' </summary>
    Private Sub myLoadOrders(ByVal stationType As eStationType)

        bLoadingCommands = True

        lbLogOrders.DataSource = Nothing

        listOrders.Clear()

        Orders = New COrders(stationType.ToString)

        listOrders = Orders.OrderList

        lbLogOrders.ValueMember = "Value"
        lbLogOrders.DisplayMember = "Text"
        lbLogOrders.DataSource = listOrders

        bLoadingCommands = False

    End Sub

    ''' <summary>
    ''' Binds an empty list and clears the current catalogue; Orders may still be Nothing before any
    ''' model has been chosen.
    ''' </summary>
    Private Sub myClearOrders()

        bLoadingCommands = True

        lbLogOrders.DataSource = Nothing

        ' A new list is bound: Mono's ListBox would restore the old position of the emptied one.
        listOrders = New List(Of COrders.cValueText)

        If Orders IsNot Nothing Then
            Orders.ClearOrders()
        End If

        lbLogOrders.ValueMember = "Value"
        lbLogOrders.DisplayMember = "Text"
        lbLogOrders.DataSource = listOrders

        bLoadingCommands = False

    End Sub

    Private Sub butClearLog_Click(sender As Object, e As EventArgs) Handles butClearLog.Click

        TextBox1.Clear()

    End Sub

    Public Sub LogAdd(ByVal sText As String)

        ' The stack's threads log through the UI thread: two threads drawing the log at once can
        ' hang it, and one that waits for the UI thread while it holds the stack's send lock
        ' deadlocks with a UI thread sending.
        If TextBox1.InvokeRequired Then
            ' Queues the same call on the UI thread and returns at once; the text is appended when
            ' the UI thread runs the queued call.
            TextBox1.BeginInvoke(New Action(Of String)(AddressOf LogAdd), sText)
            Exit Sub
        End If

        TextBox1.AppendText(sText & ControlChars.CrLf)

    End Sub


    ''' <summary>
    ''' Finds the first item whose text equals the selected one and selects it; when item texts are
    ''' unique, the selection stays the same.
    ''' </summary>
    Private Sub cbLogTool_DropDown(sender As Object, e As EventArgs) Handles cbLogTool.DropDown

        Dim sTool As String
        Dim i As Integer

        sTool = ""

        If cbLogTool.SelectedIndex >= 0 Then
            sTool = CStr(cbLogTool.Items(cbLogTool.SelectedIndex))
        End If

        i = cbLogTool.Items.IndexOf(sTool)

        If i >= 0 Then
            cbLogTool.SelectedIndex = i
        End If


    End Sub

    ''' <summary>
    ''' One handler serves both buttons; the sender decides whether the command is a read ("R") or a
    ''' write ("W"). The port and tool are only required when their combos are enabled, and
    ''' lbLogOrders_SelectedValueChanged sets that from the chosen order's type.
    ''' </summary>
    Private Sub butLogReadWrite_Click(sender As Object, e As EventArgs) Handles butLogRead.Click, butLogWrite.Click

        Dim sLogText As String

        Dim sReadWrite, sValue As String

        Dim sTool As String
        Dim sPort As String

        sLogText = ""
        sReadWrite = ""
        sValue = ""
        sTool = ""
        sPort = ""

        If sender Is butLogRead Then sReadWrite = "R"
        If sender Is butLogWrite Then sReadWrite = "W"

        If cbLogPort.Enabled Then

            sPort = Trim(cbLogPort.Text)
            If sPort = "" Then
                MsgBox("Port is missing", MsgBoxStyle.OkOnly)
                Exit Sub
            End If

        End If

        If cbLogTool.Enabled Then
            ' Marker asterisks are stripped because myLogSendManual parses the tool text as a
            ' GenericStationTools name.
            sTool = Trim(cbLogTool.Text.Replace("*", ""))
            If sTool = "" Then
                MsgBox("Tool is missing", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
        End If

        If bPortConnected Then

            myLogSendManual(sReadWrite, tbCommand.Text, tbLogData.Text, sPort.Trim, sTool.Trim)

        Else
            ' Port is not connected. So, we'll generate frame only to show it.

            Dim Frame As New clsFrameRs232(ctrlPortConf.WithAddresses)
            ' Built with the panel's current addresses and address mode, so the shown bytes match
            ' what a connection with these settings would send.
            Frame.SetFrame(sReadWrite, CByte(ctrlPortConf.LocalAddress), CByte(ctrlPortConf.StationAddress), tbCommand.Text, tbLogData.Text, sPort.Trim, sTool.Trim)

            If rbShowRawInHexa.Checked Then
                sLogText = strUtils.bytesToHexa(Frame.GetFrame)
            Else
                sLogText = strUtils.bytesToNum(Frame.GetFrame)
            End If

            LogAdd("Not connected, data to send should be: " & sLogText)

            If bTestSniffer And sniffer IsNot Nothing Then
                sniffer.Test_DataReceived("Sent:", Frame.GetFrame)
            End If
        End If

    End Sub


    ''' <summary>
    ''' The order's Type letters drive the controls: "x" needs a port, "y" needs a tool, "R" allows
    ''' Read, and "W" allows Write and the data box. For example, Type "Rxy" enables the port and
    ''' tool combos and Read, and disables Write and the data box.
    ''' </summary>
    Private Sub lbLogOrders_SelectedValueChanged(sender As Object, e As EventArgs) Handles lbLogOrders.SelectedValueChanged

        If Not bLoadingCommands Then

            ' SelectedValue is the order's Value (the ValueMember), used here as the key into the
            ' catalogue.
            Dim order As COrders.cValueText = Orders.Item(CStr(lbLogOrders.SelectedValue))

            tbCommand.Text = order.Value


            If order.Type.Contains("x") Then
                cbLogPort.Enabled = True
            Else
                cbLogPort.Enabled = False
            End If

            If order.Type.Contains("y") Then
                cbLogTool.Enabled = True
            Else
                cbLogTool.Enabled = False
            End If


            If order.Type.Contains("R") Then
                butLogRead.Enabled = True
            Else
                butLogRead.Enabled = False
            End If

            If order.Type.Contains("W") Then
                butLogWrite.Enabled = True
            Else
                butLogWrite.Enabled = False
            End If

            If order.Type.Contains("W") Then
                tbLogData.Enabled = True
            Else
                tbLogData.Enabled = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Connects first if needed, using the combo's port name. It then sends a read for every listed
    ''' order whose Type contains "R". For example, with numPorts at 2, three tools, and one order
    ''' of Type "Rxy", six reads are sent. Orders without "x" are sent once with no port.
    ''' </summary>
    Private Sub butRepeat_Click(sender As Object, e As EventArgs) Handles butRepeat.Click

        Dim bConnected As Boolean


        If bPortConnected Then
            bConnected = True
        Else
            bConnected = myConnectPort(cbSerialPorts.Text)
        End If


        If bConnected Then

            For i As Integer = 0 To lbLogOrders.Items.Count - 1
                Dim order As COrders.cValueText = CType(lbLogOrders.Items.Item(i), COrders.cValueText)
                Dim com As String = order.Value

                If order.Type.Contains("R") Then  ' Only for read orders.

                    ' Must repeat command per each tool for each port.

                    Dim tool As String = ""
                    Dim port As String = ""
                    Dim read_write As String = ""

                    read_write = "R" ' We are reading

                    If order.Type.Contains("x") Then ' Command is for ports.

                        ' Ports run from 1 up to the numPorts value, whose maximum myFillPortTools
                        ' sets from the station's port count.
                        For nPort As Decimal = 1 To Me.numPorts.Value
                            port = nPort.ToString
                            If order.Type.Contains("y") Then ' Command is for TOOLS

                                If cbLogTool.Items.Count > 0 Then

                                    For ntool As Integer = 0 To cbLogTool.Items.Count - 1
                                        tool = Trim(cbLogTool.Items.Item(ntool).Replace("*", ""))

                                        myLogSendManual(read_write, com.Trim, "", port.Trim, tool.Trim)
                                    Next

                                End If
                            Else
                                ' Without "y", tool stays empty, so myLogSendManual sends NO_TOOL
                                ' and no tool digits are appended.
                                myLogSendManual(read_write, com.Trim, "", port.Trim, tool.Trim)
                            End If

                        Next

                    Else
                        myLogSendManual(read_write, com, "", port.Trim, tool.Trim)
                    End If

                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Turns the text inputs into typed values: the tool name is parsed as a GenericStationTools
    ''' member, and an empty port becomes -1, which ReadGral and WriteGral treat as "no port". An
    ''' unknown tool name or a non-numeric port makes the parse or CInt throw. An sReadWrite other
    ''' than "R" or "W" sends nothing, and the function returns True on every path that gets past
    ''' the parsing.
    ''' </summary>
    Public Function myLogSendManual(ByVal sReadWrite As String, ByVal sCommand As String, ByVal sValue As String, Optional ByVal sPortNbr As String = "", Optional ByVal sTool As String = "") As Boolean

        Dim Tool As GenericStationTools
        Dim iPortNbr As Integer


        If sTool <> "" Then
            Tool = CType([Enum].Parse(GetType(GenericStationTools), sTool), Byte)
        Else
            Tool = GenericStationTools.NO_TOOL
        End If

        If sPortNbr <> "" Then
            iPortNbr = CInt(sPortNbr)
        Else
            iPortNbr = -1
        End If

        If sReadWrite = "R" Then ' Reading
            ReadGral(sCommand, iPortNbr, Tool)
        End If

        If sReadWrite = "W" Then ' Writing
            WriteGral(sCommand, sValue, iPortNbr, Tool)
        End If


        Return True

    End Function


    ''' <summary>
    ''' Builds the command text as "R", then the code, then the port number, then the tool's numeric
    ''' value, but the tool only when a port is given and the tool is not zero. For example, code
    ''' "SMN" with no port gives "RSMN". The data is empty. The stacks must exist, so this is only
    ''' called while connected. The finished command text is handed back through sControlCode.
    ''' </summary>
    Friend Sub ReadGral(ByRef sControlCode As String, Optional ByVal PortNbr As Integer = -1, Optional ByVal Tool As GenericStationTools = GenericStationTools.NO_TOOL)

        Dim Message As MessageHashtable.Message

        Message = New MessageHashtable.Message


        Message.Datos = {}
        Message.CommandStr = "R" & sControlCode

        If PortNbr >= 0 Then
            Message.CommandStr &= PortNbr

            If Tool <> 0 Then
                Message.CommandStr &= Tool
            End If

        End If

        Message.Device = oStackPort.LocalAddress

        oStackApl.Send(Message.CommandStr, Message.Device, Message.Datos)

        sControlCode = Message.CommandStr

    End Sub

    ''' <summary>
    ''' Commands carry a fixed-width numeric field. An empty value becomes "0", and a non-numeric
    ''' value sends nothing. Negative values use four digits after the sign and the others use five,
    ''' so both give five characters: -12 becomes "-0012" and 42 becomes "00042". A larger magnitude
    ''' gives longer text, because the pattern only pads. CInt rounds fractional input. The command
    ''' text is built as in ReadGral, and both ByRef arguments return what was sent.
    ''' </summary>
    Friend Sub WriteGral(ByRef sControlCode As String, ByRef sValue As String, Optional ByVal PortNbr As Integer = -1, Optional ByVal Tool As GenericStationTools = GenericStationTools.NO_TOOL)

        Dim Message As MessageHashtable.Message

        Message = New MessageHashtable.Message


        If sValue = "" Then sValue = "0"

        If IsNumeric(sValue) Then

            If CInt(sValue) < 0 Then

                Message.Datos = System.Text.Encoding.ASCII.GetBytes(Format(CInt(sValue), StrDup(4, "0")))

            Else

                Message.Datos = System.Text.Encoding.ASCII.GetBytes(Format(CInt(sValue), StrDup(5, "0")))

            End If

            Message.CommandStr = "W" & sControlCode

            If PortNbr >= 0 Then
                Message.CommandStr &= PortNbr

                If Tool <> 0 Then
                    Message.CommandStr &= Tool
                End If

            End If

            Message.Device = oStackPort.LocalAddress

            oStackApl.Send(Message.CommandStr, Message.Device, Message.Datos)

            sControlCode = Message.CommandStr

            sValue = System.Text.Encoding.ASCII.GetString(Message.Datos)

        End If

    End Sub


    Private Function myParseFrame(ByRef Frame As Byte(), ByVal bWithAddresses As Boolean) As String

        Dim sText As String = ""
        Dim i As Integer = 0

        If Frame(i) = 2 Then
            sText = sText & "stx-"

        Else
            'error
            sText = sText & Frame(i).ToString & "-"
        End If

        i = i + 1

        If bWithAddresses Then
            sText += strUtils.bytesToHexa(Frame, i, 4) & "-"
            i = i + 4
        End If

        sText += strUtils.bytesToHexa(Frame, i, 4) & "-"
        i = i + 4

        If Not Frame(i) = 3 Then
            sText += strUtils.bytesToHexa(Frame, i, 5) & "-"
            i = i + 5
        End If

        If Frame(i) = 3 Then
            sText = sText & "etx-"
        Else
            'error
            sText += strUtils.bytesToHexa(Frame, i, 1) & "-"
        End If

        i = i + 1
        sText += "bcc=" & strUtils.bytesToHexa(Frame, i, 1) & "-"

        ' Now, we calculate bcc.

        Dim bcc As Byte

        Dim aux As Byte()

        aux = New Byte() {}
        ReDim aux(Frame.Length - 1 - 1)

        Array.Copy(Frame, aux, Frame.Length - 1)
        bcc = oStackPort.CalculoBCC(aux)


        sText = sText & "bccCalc=" & bcc.ToString("X").PadLeft(2, "0"c) & "-"


        Return sText

    End Function

    ''' <summary>
    ''' Picking a port other than the open one closes the connection. With no port open,
    ''' myDisconnectPort only resets the model, the tool lists, the button and the flags.
    ''' </summary>
    Private Sub cbSerialPorts_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbSerialPorts.SelectedIndexChanged

        If myPort IsNot Nothing Then

            If cbSerialPorts.Text <> myPort.PortName Then
                myDisconnectPort()
            End If

        Else

            myDisconnectPort()

        End If

    End Sub

    Private Sub ButConnect_Click(sender As Object, e As EventArgs) Handles ButConnect.Click

        Connect()

    End Sub

    ''' <summary>
    ''' Works as a toggle: with no stack, it connects to the trimmed port name; with a stack, it
    ''' disconnects. Either way, the address panel's enabled state is refreshed afterwards.
    ''' </summary>
    Private Sub Connect()

        If oStackPort Is Nothing Then

            If Trim(cbSerialPorts.Text) = "" Then
                MsgBox("Serial port is missing", MsgBoxStyle.OkOnly)
                Exit Sub

            Else
                If myConnectPort(Trim(cbSerialPorts.Text)) Then
                Else

                End If
            End If

        Else

            myDisconnectPort()

        End If

        myUpdateAddressesControls()

    End Sub

    ''' <summary>
    ''' The list is rebuilt each time it opens, so ports that appeared since the last look are
    ''' offered.
    ''' </summary>
    Private Sub cbSerialPorts_DropDown(sender As Object, e As EventArgs) Handles cbSerialPorts.DropDown

        myLoadSerialPorts()

    End Sub

    Private Sub cbLogManual_CheckedChanged(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' The address panel is editable only while no stack exists, so the settings cannot change
    ''' under an open connection.
    ''' </summary>
    Private Sub myUpdateAddressesControls()

        ctrlPortConf.Enabled = (oStackPort Is Nothing)

    End Sub

    Private Sub nudStationAddress_ValueChanged(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' In address mode, equal local and station addresses are refused before anything is opened.
    ''' The port is opened, the panel's settings are applied, and the buffers are emptied; the
    ''' stacks are then built on it. With addresses, the local and station addresses are used;
    ''' without them, both addresses are 0. On success, the model query is scheduled. Any exception
    ''' tears everything down again, reports the error, and returns False.
    ''' </summary>
    Private Function myConnectPort(ByVal sPortName As String) As Boolean

        If ctrlPortConf.WithAddresses Then
            If ctrlPortConf.LocalAddress = ctrlPortConf.StationAddress Then
                MsgBox("Station Address cannot be the same as Local Address.")
                Return False
            End If
        End If

        Try
            ' First, close previous connection (if any) in order to avoid problems.
            myDisconnectPort()

            Dim config As SerialPortConfig = ctrlPortConf.PortConfig

            myPort = My.Computer.Ports.OpenSerialPort(sPortName)

            myPort.BaudRate = config.BaudRate
            myPort.DataBits = config.DataBits
            myPort.Parity = config.Parity
            myPort.StopBits = config.StopBits
            myPort.Handshake = Handshake.None
            ' Read and write operations on the port time out after 10 seconds.
            myPort.ReadTimeout = 10000
            myPort.WriteTimeout = 10000
            myPort.DiscardInBuffer()
            myPort.DiscardOutBuffer()

            Dim targetAddr As Byte = 0

            Dim throwEv As Boolean = True ' If there are communication errors, should report throwing events.

            If ctrlPortConf.WithAddresses Then

                ' Always true here, since myDisconnectPort above has just set oStackPort to
                ' Nothing.
                If oStackPort Is Nothing Then
                    targetAddr = CByte(ctrlPortConf.StationAddress)
                    oStackPort = New rs232_Stack_dll(myPort, CByte(ctrlPortConf.LocalAddress), True, throwEv)
                    oStackApl = New rs232_Th_Stack_apl_MILEVIA(oStackPort, targetAddr)
                End If

            Else

                If oStackPort Is Nothing Then
                    oStackPort = New rs232_Stack_dll(myPort, 0, False, throwEv)
                    oStackApl = New rs232_Th_Stack_apl_MILEVIA(oStackPort, targetAddr)
                End If

            End If

            ButConnect.ImageIndex = 1
            bPortConnected = True
            ButConnect.Text = SERIAL_PORT_DISCONNECT
            myConnectPort = True
            ' The model query is not sent here; it waits for the timer's first tick.
            TimerQueryModel.Start()

        Catch ex As Exception

            myDisconnectPort()

            MsgBox("Error trying to connect port " & sPortName & " (" & ex.Message & ").")

            myConnectPort = False

        End Try

        myUpdateAddressesControls()

    End Function

    Private Sub TimerQueryModel_Tick(sender As Object, e As EventArgs) Handles TimerQueryModel.Tick

        ' The timer is stopped on its first tick, so each connection sends one model query.
        TimerQueryModel.Stop()
        queryModel()

    End Sub


    ''' <summary>
    ''' The model is cleared and the lists are refilled first, so the tool, port and number-of-ports
    ''' controls go back to their generic values. The application stack is erased before the port
    ''' stack it sits on, and the port is closed last. With nothing open, only the model, lists,
    ''' button, flags and panel are reset.
    ''' </summary>
    Private Sub myDisconnectPort()

        sStationModel = ""

        myFillPortTools()

        If oStackApl IsNot Nothing Then
            oStackApl.Eraser()

            oStackApl = Nothing

        End If

        If oStackPort IsNot Nothing Then
            oStackPort.Eraser()

            oStackPort = Nothing

        End If

        If myPort IsNot Nothing Then
            myPort.Close()
            myPort = Nothing

        End If

        ButConnect.ImageIndex = 0
        ButConnect.Text = SERIAL_PORT_CONNECT

        bPortConnected = False
        bStationConnected = False
        myUpdateAddressesControls()

    End Sub


    Public Sub myLoadSerialPorts()

        Dim sPort As String

        ' Clear previous list.

        cbSerialPorts.Items.Clear()

        ' Fill combo with detected ports.

        For Each sPort In My.Computer.Ports.SerialPortNames

            ' Only ports the system reports at this moment are listed; the previous entries are
            ' dropped.
            cbSerialPorts.Items.Add(sPort)

        Next


    End Sub


    ''' <summary>
    ''' Sends an "SMN" read with no port. The answer is picked up in
    ''' oStackApl_ReceivedResponseLowLevel, which stores the model and refills the lists. If the
    ''' stack is gone by the time the timer ticks, the model is reset instead.
    ''' </summary>
    Private Sub queryModel()


        If oStackApl IsNot Nothing Then
            Dim sControlCode As String = "SMN"
            ReadGral(sControlCode, , GenericStationTools.NO_TOOL) ' We want to know the model.
        Else
            sStationModel = ""
            myFillPortTools()
        End If

    End Sub


    ''' <summary>
    ''' With a known model, the tools come from the station's SupportedTools without key 0, and the
    ''' ports run from 1 to the station's port count. Otherwise every GenericStationTools member
    ''' except NO_TOOL is listed, with ports 1 to 4. Each tool's colStationTools key is the item
    ''' index just after it is added. A non-empty model also reloads the command list for its
    ''' station type, even if the model is not found.
    ''' </summary>
    Private Sub myFillPortTools()

        Dim bModelFound As Boolean = False

        cbLogTool.Items.Clear()
        colStationTools.Clear()

        labStationModel.Text = sStationModel

        If sStationModel <> "" Then
            stationConf = New CStationsConfiguration(sStationModel)
            Dim enumStationType As eStationType = stationConf.StationType

            myLoadOrders(enumStationType)

            bModelFound = stationConf.FoundModel
        End If

        If bModelFound Then
            For Each valor As Integer In stationConf.SupportedTools.Keys
                If valor <> 0 Then
                    cbLogTool.Items.Add(stationConf.SupportedTools.Item(valor))

                    Dim nav As NameAndValue
                    nav = New NameAndValue(stationConf.SupportedTools.Item(valor), CStr(valor))

                    colStationTools.Add(cbLogTool.Items.Count - 1, nav)
                End If
            Next

            cbLogPort.Items.Clear()

            For port As Integer = 1 To stationConf.Ports
                cbLogPort.Items.Add(port.ToString)
            Next

            ' Caps the port loop in butRepeat_Click at the station's port count.
            numPorts.Maximum = stationConf.Ports

        Else

            For Each enumval In [Enum].GetValues(GetType(GenericStationTools))
                If enumval <> GenericStationTools.NO_TOOL Then
                    cbLogTool.Items.Add(enumval.ToString)

                    Dim nav As NameAndValue
                    nav = New NameAndValue(enumval.ToString, CInt(enumval))

                    colStationTools.Add(cbLogTool.Items.Count - 1, nav)
                End If
            Next

            cbLogPort.Items.Clear()

            For port As Integer = 1 To 4
                cbLogPort.Items.Add(port.ToString)
            Next

            numPorts.Maximum = 4

        End If

    End Sub

    Private Sub oStackApl_SentLowLevel(ByVal RawFrame As Byte(), ByVal Target As Byte, ByVal ControlHeader As Byte, ByVal ControlCode As Byte(), ByVal Datos As Byte()) Handles oStackApl.SentLowLevel

        ' The stack raises its events on its own threads; each handler runs again on the UI thread,
        ' without waiting for it (see LogAdd), so only that thread touches the controls.
        If InvokeRequired Then
            BeginInvoke(New rs232_Th_Stack_apl_MILEVIA.SentLowLevelEventHandler(AddressOf oStackApl_SentLowLevel), RawFrame, Target, ControlHeader, ControlCode, Datos)
            Exit Sub
        End If

        Dim Data As String = ""
        Dim sRaw As String = ""
        Dim sText As String

        ' A data field of five NUL bytes counts as no data, so it is left out of the log line.
        If Datos.Length > 0 Then
            Data = System.Text.Encoding.ASCII.GetString(Datos)

            If Data = vbNullChar & vbNullChar & vbNullChar & vbNullChar & vbNullChar Then Data = ""
        End If

        ' The header byte is shown as a character and the control code as ASCII text.
        sText = "Control Header: '" & Chr(ControlHeader) & "' - Control Code: '" & System.Text.Encoding.ASCII.GetString(ControlCode) & "'"
        If Data <> "" Then sText = sText & " - Data: '" & Data & "'"

        If rbShowRawInHexa.Checked Then
            sRaw = "Hexadecimal: " & strUtils.bytesToHexa(RawFrame)
        Else
            sRaw = "Bytes:       " & strUtils.bytesToNum(RawFrame)
        End If

        LogAdd("Sent - " & sText & ControlChars.CrLf & "'" & sRaw & "'" & ControlChars.CrLf)

        If bTestSniffer And sniffer IsNot Nothing Then
            sniffer.Test_DataReceived("Sent:", RawFrame)
        End If


    End Sub

    Private Sub oStackApl_ReceivedResponseLowLevel(ByVal bOk As Boolean, ByVal RawFrame As Byte(), ByVal Origen As Byte, ByVal ControlHeader As Byte, ByVal ControlCode As Byte(), ByVal Datos As Byte()) Handles oStackApl.ReceivedResponseLowLevel

        If InvokeRequired Then
            BeginInvoke(New rs232_Th_Stack_apl_MILEVIA.ReceivedResponseLowLevelEventHandler(AddressOf oStackApl_ReceivedResponseLowLevel), bOk, RawFrame, Origen, ControlHeader, ControlCode, Datos)
            Exit Sub
        End If

        Dim sRaw As String = ""

        If rbShowRawInHexa.Checked Then
            sRaw = "Hexadecimal: " & strUtils.bytesToHexa(RawFrame)
        Else
            sRaw = "Bytes:       " & strUtils.bytesToNum(RawFrame)
        End If

        Dim sText As String

        ' Only good responses are decoded; a failed one is logged as raw bytes only.
        If bOk Then

            ' The station has answered: a later time-out is a lost connection.
            bStationConnected = True

            Dim Data As String = ""

            If Datos.Length > 0 Then
                Data = System.Text.Encoding.ASCII.GetString(Datos)

                If Data = vbNullChar & vbNullChar & vbNullChar & vbNullChar & vbNullChar Then Data = ""
            End If

            ' The first "A"-header answer to "SMN" while no model is known sets the model. It is
            ' trimmed, then myFillPortTools rebuilds the tools, ports and commands for it.
            If (Chr(ControlHeader) = "A") And _
            (System.Text.Encoding.ASCII.GetString(ControlCode) = "SMN") AndAlso _
            sStationModel = "" Then

                sStationModel = Trim(Data)
                myFillPortTools()

            End If

            sText = "Control Header: '" & Chr(ControlHeader) & "' - Control Code: '" & System.Text.Encoding.ASCII.GetString(ControlCode) & "'"
            If Data <> "" Then sText = sText & " - Data: '" & Data & "'"

            LogAdd("Recv - " & sText & ControlChars.CrLf & "'" & sRaw & "'" & ControlChars.CrLf)


        Else
            LogAdd("Fail - '" & sRaw & "'" & ControlChars.CrLf)

        End If

        If bTestSniffer And sniffer IsNot Nothing Then
            sniffer.Test_DataReceived("Recv:", RawFrame)
        End If

    End Sub


    ''' <summary>
    ''' Every error kind is logged. TIME_OUT, ERROR_DLL and ERROR_PHL each show a message worded by
    ''' whether the station had already answered, and then close the connection. Other kinds are
    ''' only logged.
    ''' </summary>
    Private Sub oStackApl_ErrorSerialPort(ByVal Tipo As rs232_Th_Stack_apl_MILEVIA.EnumConnectError, ByVal sMessage As String) Handles oStackApl.ErrorSerialPort

        If InvokeRequired Then
            BeginInvoke(New rs232_Th_Stack_apl_MILEVIA.ErrorSerialPortEventHandler(AddressOf oStackApl_ErrorSerialPort), Tipo, sMessage)
            Exit Sub
        End If

        ' The cursor is reset to the default, since an error ends whatever operation was in
        ' progress.
        Me.Cursor = Cursors.Default

        LogAdd("Disconnected. (" & Tipo.ToString & " " & sMessage & ")")

        Select Case Tipo

            Case rs232_Th_Stack_apl_MILEVIA.EnumConnectError.TIME_OUT

                If bStationConnected Then
                    MsgBox("Loose connection with station. Try to connect again. (Port: " & cbSerialPorts.Text & " Error: " & sMessage & ").", MsgBoxStyle.OkOnly, Me.Text)
                Else
                    MsgBox("Cannot connect with station. Port " & cbSerialPorts.Text & " (Error: " & sMessage & ").", MsgBoxStyle.OkOnly, Me.Text)
                End If

                myDisconnectPort()
                Return

            Case rs232_Th_Stack_apl_MILEVIA.EnumConnectError.ERROR_DLL

                ButConnect.ImageIndex = 0

                If bStationConnected Then
                    MsgBox("Loose port connection. Try to connect again. (Port: " & cbSerialPorts.Text & " Error: " & sMessage & ").", MsgBoxStyle.OkOnly, Me.Text)
                Else
                    MsgBox("Cannot connect with port " & cbSerialPorts.Text & " (Error: " & sMessage & ").", MsgBoxStyle.OkOnly, Me.Text)
                End If

                myDisconnectPort()
                Return

            Case rs232_Th_Stack_apl_MILEVIA.EnumConnectError.ERROR_PHL

                ButConnect.ImageIndex = 0

                If bStationConnected Then
                    MsgBox("Loose port connection. Try to connect again. (Port: " & cbSerialPorts.Text & " Error: " & sMessage & ").", MsgBoxStyle.OkOnly, Me.Text)
                Else
                    MsgBox("Cannot connect with port " & cbSerialPorts.Text & " (Error: " & sMessage & ").", MsgBoxStyle.OkOnly, Me.Text)
                End If

                myDisconnectPort()
                Return

            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' Opens the search modally. If a station with a port name was picked, the port is added to the
    ''' combo if missing and selected, and its protocol and addresses are copied into the panel. The
    ''' explicit disconnect before Connect makes Connect take its connect branch rather than its
    ''' toggle-off branch, so the new settings are used.
    ''' </summary>
    Private Sub butSearchStations_Click(sender As Object, e As EventArgs) Handles butSearchStations.Click

        If frmSearch Is Nothing Then
            frmSearch = New FormSearch
        End If

        frmSearch.ShowDialog(Me)

        Dim selStation As FormSearch.cDiscoveredStation = frmSearch.selectedDiscoveredStation

        If selStation.PortName <> "" Then

            If cbSerialPorts.Items.Contains(selStation.PortName) = False Then
                cbSerialPorts.Items.Add(selStation.PortName)
            End If

            cbSerialPorts.SelectedItem = selStation.PortName

            ctrlPortConf.WithAddresses = selStation.FrameProtocolAddress
            ctrlPortConf.LocalAddress = selStation.PCNumDevice
            ctrlPortConf.StationAddress = selStation.StationNumDevice

            myDisconnectPort()

            Connect()

        End If

    End Sub

    Private Sub butSniffer_Click(sender As Object, e As EventArgs) Handles butSniffer.Click

        If sniffer Is Nothing Then
            ' A single sniffer window is created on first use and reused afterwards.
            sniffer = New RobotSnifferDLL.clsSniffer
        End If

        bTestSniffer = True

        sniffer.Show(bTestSniffer)

        ' The test button is enabled only after the sniffer exists, which
        ' butSendDataToSniffer_Click relies on.
        butSendDataToSniffer.Enabled = bTestSniffer

    End Sub

    Private Sub butSendDataToSniffer_Click(sender As Object, e As EventArgs) Handles butSendDataToSniffer.Click

        Dim datos As New List(Of Byte)

        ' Builds 16 test bytes, values 48 to 63, which are ASCII '0' to '?', and passes them to
        ' the sniffer as a sent frame.
        For i As Integer = 0 To 15
            datos.Add(CByte(i + 48))
        Next

        sniffer.Test_DataReceived("Sent:", datos.ToArray)

    End Sub
End Class
