Imports RobotSnifferDLL

''' <summary>
''' The sniffer window through clsSniffer: the main window's test feed, sniffing two ports with
''' relay, port detection and the log tools; and the port settings kept by the sniffer and by
''' FormPortConfig.
''' </summary>
Public Class SnifferTests
    Inherits MainWindowTest

    ''' <summary>
    ''' Every sniffer window is disposed, then the last port names are cleared so a later
    ''' OpenSniffer starts with empty port combos, then the base cleanup runs.
    ''' </summary>
    Public Overrides Sub Dispose()
        ' Disposing, not closing (which only hides), also stops the sniffer's port detection.
        For Each window In Application.OpenForms.OfType(Of FormSniffer).ToList()
            window.Dispose()
        Next
        RobotSnifferDLL.My.MySettings.Default.LastPortName1 = ""
        RobotSnifferDLL.My.MySettings.Default.LastPortName2 = ""
        MyBase.Dispose()
    End Sub

    Private Shared Function SnifferWindow() As FormSniffer
        ' Closed sniffers only hide, so several may still be open; Single throws unless exactly
        ' one is visible.
        Return Application.OpenForms.OfType(Of FormSniffer).Single(Function(f) f.Visible)
    End Function

    Private Shared Function Log(window As FormSniffer, Optional name As String = "rtbColors") As RichTextBox
        ' panelLog holds the coloured and plain log boxes, found by name; rtbColors is the
        ' default.
        Return CType(window.panelLog.Controls(name), RichTextBox)
    End Function

    Private Shared Sub Pick(combo As ComboBox, port As String)
        ' The port is added first because a ComboBox selects only items it holds, and detection
        ' may not have listed it.
        combo.Items.Add(port)
        combo.SelectedItem = port
    End Sub

    ''' <summary>
    ''' Clicks a check box or radio button as a user does: it must be visible, enabled and in front.
    ''' </summary>
    Private Shared Sub Click(box As ButtonBase)
        Assert.True(box.Visible AndAlso box.Enabled)
        ' GetChildAtPoint returns the child at the box's centre, so a control lying over the box
        ' makes this assert fail.
        Assert.Same(box, box.Parent.GetChildAtPoint(New Drawing.Point(box.Left + box.Width \ 2, box.Top + box.Height \ 2)))
        ' OnClick is protected and is invoked through reflection; the call dispatches to the box's
        ' own override, which changes Checked the way a user's click does.
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Opens a sniffer through clsSniffer, as the library's caller does, with the ports picked.
    ''' </summary>
    Private Shared Function OpenSniffer(Optional port1 As String = Nothing, Optional port2 As String = Nothing) As FormSniffer
        Dim sniffer As New clsSniffer
        sniffer.Show(False)
        Dim window = SnifferWindow()
        If port1 IsNot Nothing Then Pick(window.cbSerialPort1, port1)
        If port2 IsNot Nothing Then Pick(window.cbSerialPort2, port2)
        Return window
    End Function

    <Fact>
    Sub TestFeed_PreviewFramesAndNotValidDataAreShownDecoded()
        ' The sniffer is opened from the main window, so the frames previewed there are fed to it.
        form.butSniffer.PerformClick()
        Dim window = SnifferWindow()
        form.cbCommands.SelectedIndex = 1
        form.lbLogOrders.SelectedValue = "SMN"
        form.butLogRead.PerformClick()
        Click(window.rbShowRawInByte)
        ' The first Read is logged with the sniffer's default hex display, the second after
        ' switching to decimal, so both forms appear below.
        form.butLogRead.PerformClick()
        ' This button feeds bytes that cannot be decoded; the assert below lists them as 48
        ' through 63.
        form.butSendDataToSniffer.PerformClick()
        Dim text = Log(window).Text
        Assert.Contains(vbCrLf & "Sent:[", text)
        Assert.Contains("02-52-53 4D 4E-03-03" & vbCrLf & "[STX]-[R]-[SMN]-[ETX]-[BCC]", text)
        Assert.Contains("2-82-83 77 78-3-3" & vbCrLf & "[STX]-[R]-[SMN]-[ETX]-[BCC]", text)
        Assert.Contains("Data cannot be decoded: " & String.Join(" ", Enumerable.Range(48, 16)), text)
        ' The plain log holds the same text as the coloured one.
        Assert.Equal(text, Log(window, "rtbPlain").Text)
    End Sub

    <Fact>
    Sub TestFeed_ConnectedFramesBothWaysWithAddressesThroughTheUIThread()
        Using station As New StationStandIn("/dev/ttyUSB0", "--model SD2 --address 5")
            ' The panel is set to the station's address 5 so the main window frames match what
            ' StationStandIn answers.
            Panel.WithAddresses = True
            Panel.StationAddress = 5
            form.butSniffer.PerformClick()
            Dim window = SnifferWindow()
            ' The frames come on the stack's threads; the controls change on this, the UI thread.
            Dim threads As New List(Of Integer)
            ' Each change of the model label or the log records the thread it ran on; the assert
            ' below needs them all on the test's UI thread.
            Dim record As EventHandler = Sub() threads.Add(Threading.Thread.CurrentThread.ManagedThreadId)
            AddHandler form.labStationModel.TextChanged, record
            AddHandler Log(window).TextChanged, record
            ConnectTo(station.Port)
            ' The model field is padded to five characters, hence the two spaces after SD2.
            Assert.True(WaitUntil(Function() Log(window).Text.Contains("[SD2  ]-[ETX]-[BCC]") AndAlso form.labStationModel.Text = "SD2", 5))
            Assert.All(threads, Sub(id) Assert.Equal(Threading.Thread.CurrentThread.ManagedThreadId, id))
            Dim text = Log(window).Text
            ' The request carries [00] as the local and [05] as the station address, with BCC 6 as
            ' in the preview test.
            Assert.Contains("02-30 30-30 35-52-53 4D 4E-03-06" & vbCrLf & "[STX]-[00]-[05]-[R]-[SMN]-[ETX]-[BCC]", text)
            Assert.Contains(vbCrLf & "Recv:[", text)
            ' The reply names the station 05 first and the local 00 second, the reverse of the
            ' request.
            Assert.Contains("[STX]-[05]-[00]-[A]-[SMN]-[SD2  ]-[ETX]-[BCC]", text)
        End Using
    End Sub

    <Fact>
    Sub Decoder_TwoFramesInOneReadAreEachShownWithTheirOwnFields()
        Dim sniffer As New clsSniffer
        sniffer.Show(True)
        ' A ST1 00350 and A ST2 00400, each with its BCC, in one read.
        Dim frames As Byte() = {2, 65, 83, 84, 49, 48, 48, 51, 53, 48, 3, 64, 2, 65, 83, 84, 50, 48, 48, 52, 48, 48, 3, 65}
        ' Test_DataReceived passes the bytes to the decoder under the label Recv:, with no port
        ' involved.
        sniffer.Test_DataReceived("Recv:", frames)
        Dim colours = Log(SnifferWindow())
        Assert.Contains("[STX]-[A]-[ST1]-[00350]-[ETX]-[BCC]", colours.Text)
        Assert.Contains("[STX]-[A]-[ST2]-[00400]-[ETX]-[BCC]", colours.Text)
        ' Each field in its colour (black on its own background for COD and DAT), the separators plain.
        For Each field In {"[ST2]", "[00400]", "-"}
            ' LastIndexOf picks the fields of the second frame and the last separator; selecting
            ' them makes SelectionColor report their colour.
            colours.Select(colours.Text.LastIndexOf(field), field.Length)
            ' The fields are expected black and the separators white.
            Assert.Equal(If(field = "-", Drawing.Color.White, Drawing.Color.Black).ToArgb(), colours.SelectionColor.ToArgb())
        Next
    End Sub

    <Fact>
    Sub Sniffing_RelaysBetweenTheTwoPortsAndStops()
        ' The main window connects on /dev/ttyUSB0, whose traffic reaches the sniffer on
        ' /dev/ttyUSB1, and the station answers on /dev/ttyUSB2, so frames pass the sniffer both
        ' ways.
        Using cable As New StationStandIn("/dev/ttyUSB0", stationEnd:="/dev/ttyUSB1"),
              station As New StationStandIn("/dev/ttyUSB2", "--model SD2")
            Dim window = OpenSniffer()
            ' Start with neither port picked is refused with one message.
            Assert.Equal({"Select ports"}, MessageBoxesDuring(Sub() window.butStart.PerformClick()))
            Pick(window.cbSerialPort1, "/dev/ttyUSB1")
            Pick(window.cbSerialPort2, "/dev/ttyUSB2")
            ' Relay is ticked, so requests read on /dev/ttyUSB1 are passed on to the station;
            ' without it the station never answers, as Sniffing_WithoutRelayNothingPasses shows.
            Click(window.cbRelay)
            window.butStart.PerformClick()
            Assert.Equal("Sniffer: Active", window.labSnifferStatus.Text)
            ConnectTo("/dev/ttyUSB0")
            Assert.True(WaitUntil(Function() form.labStationModel.Text = "SD2", 5))
            ' Pumping lets the last log writes reach the window before its text is read.
            Pump(0.3)
            Dim text = Log(window).Text
            Assert.Contains("/dev/ttyUSB1[", text)
            Assert.Contains("[STX]-[R]-[SMN]-[ETX]-[BCC]", text)
            Assert.Contains("/dev/ttyUSB2[", text)
            Assert.Contains("[STX]-[A]-[SMN]-[SD2  ]-[ETX]-[BCC]", text)

            window.butStop.PerformClick()
            Assert.Equal("Sniffer: Inactive", window.labSnifferStatus.Text)
            Assert.EndsWith("Stop Sniffer", Log(window).Text)
            ' This request is made after Stop, so nothing relays it and it is not logged.
            form.lbLogOrders.SelectedValue = "SMN"
            form.butLogRead.PerformClick()
            Pump(1)
            Assert.EndsWith("Stop Sniffer", Log(window).Text)
            ' Splitting on "Recv - " and subtracting one counts the replies in the main window's
            ' box: only the one received while connecting, not one for the Read after Stop.
            Assert.Equal(1, form.TextBox1.Text.Split({"Recv - "}, StringSplitOptions.None).Length - 1)
        End Using
    End Sub

    ''' <summary>
    ''' How many of this process's open files are the given port.
    ''' </summary>
    Private Shared Function OpenHandles(port As String) As Integer
        ' find -L follows each descriptor link under /proc/<pid>/fd and keeps those that are the
        ' same file as the port, and wc -l counts them; errors go to /dev/null.
        Dim find = Process.Start(New ProcessStartInfo("sh", "-c ""find -L /proc/" & Process.GetCurrentProcess().Id & "/fd -samefile " & port & " 2>/dev/null | wc -l""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' The output is read to its end before WaitForExit, so a full output pipe cannot hold the
        ' child process.
        Dim count = CInt(find.StandardOutput.ReadToEnd().Trim())
        find.WaitForExit()
        Return count
    End Function

    <Fact>
    Sub Sniffing_StartTwiceKeepsEachPortOpenOnceAndAPortNotThereIsReported()
        Using cable As New StationStandIn("/dev/ttyUSB0", stationEnd:="/dev/ttyUSB1"),
              station As New StationStandIn("/dev/ttyUSB2", "--model SD2")
            Dim window = OpenSniffer("/dev/ttyUSB1", "/dev/ttyUSB2")
            window.butStart.PerformClick()
            window.butStart.PerformClick()
            ' A second Start does not open /dev/ttyUSB1 again: it stays held exactly once.
            Assert.Equal(1, OpenHandles("/dev/ttyUSB1"))
            window.butStop.PerformClick()
            ' Stop releases both ports, leaving no handle on either.
            Assert.Equal(0, OpenHandles("/dev/ttyUSB1"))
            Assert.Equal(0, OpenHandles("/dev/ttyUSB2"))

            ' No StationStandIn makes /dev/ttyUSB7, so opening it fails, and exactly one message
            ' names Serial Port 1.
            Pick(window.cbSerialPort1, "/dev/ttyUSB7")
            Dim boxes = MessageBoxesDuring(Sub() window.butStart.PerformClick())
            Assert.Single(boxes)
            Assert.StartsWith("Error in Serial Port 1: ", boxes(0))
        End Using
    End Sub

    <Fact>
    Sub Sniffing_WithoutRelayNothingPasses()
        Using cable As New StationStandIn("/dev/ttyUSB0", stationEnd:="/dev/ttyUSB1"),
              station As New StationStandIn("/dev/ttyUSB2", "--model SD2")
            Dim window = OpenSniffer("/dev/ttyUSB1", "/dev/ttyUSB2")
            window.butStart.PerformClick()
            ConnectTo("/dev/ttyUSB0")
            ' The request reaches the sniffer's log even without relay.
            Assert.True(WaitUntil(Function() Log(window).Text.Contains("[STX]-[R]-[SMN]-[ETX]-[BCC]"), 5))
            Pump(1)
            Assert.DoesNotContain("/dev/ttyUSB2[", Log(window).Text)
            ' With the request not passed on, the station never answers, so no model is shown.
            Assert.Equal("", form.labStationModel.Text)
            form.ButConnect.PerformClick()
        End Using
    End Sub

    <Fact>
    Sub Detection_IgnoresPortsAlreadyThereAndFillsBothWithNewOnes()
        Using before As New StationStandIn("/dev/ttyUSB0")
            Dim window = OpenSniffer()
            ' Pumping gives detection time to run; /dev/ttyUSB0 existed before the sniffer opened,
            ' so no port is filled in.
            Pump(1.5)
            Assert.Equal("", window.cbSerialPort1.Text)
            Using first As New StationStandIn("/dev/ttyUSB1"), second As New StationStandIn("/dev/ttyUSB2")
                Assert.True(WaitUntil(Function() window.cbSerialPort1.Text <> "" AndAlso window.cbSerialPort2.Text <> "", 5))
                ' The two new ports may be detected in either order, so they are sorted before
                ' comparing.
                Assert.Equal({"/dev/ttyUSB1", "/dev/ttyUSB2"}, {window.cbSerialPort1.Text, window.cbSerialPort2.Text}.OrderBy(Function(p) p))
            End Using
        End Using
    End Sub

    <Fact>
    Sub LogTools_ViewSwitchCopyClearAndHideNotValidData()
        Dim sniffer As New clsSniffer
        sniffer.Show(True)
        Dim window = SnifferWindow()
        Dim notValid As Byte() = {48, 49, 50}
        sniffer.Test_DataReceived("Sent:", notValid)
        Assert.Contains("Data cannot be decoded: 48 49 50", Log(window).Text)

        window.cbLogWithColors.Checked = False
        ' Unchecking colours hides the coloured log and shows the plain one.
        Assert.False(Log(window).Visible)
        Assert.True(Log(window, "rtbPlain").Visible)
        window.cbLogWithColors.Checked = True
        Assert.True(Log(window).Visible)

        window.butCopyLog.PerformClick()
        ' Copy puts the coloured log's text on the clipboard.
        Assert.Equal(Log(window).Text, Clipboard.GetText())

        window.butClearLog.PerformClick()
        Assert.Equal("", Log(window).Text)
        ' Clear empties both logs, not only the visible one.
        Assert.Equal("", Log(window, "rtbPlain").Text)

        ' The first click hides data that cannot be decoded, so the same bytes add nothing; the
        ' second click shows it again.
        Click(window.cbShowNotValidData)
        sniffer.Test_DataReceived("Sent:", notValid)
        Assert.Equal("", Log(window).Text)
        Click(window.cbShowNotValidData)
        sniffer.Test_DataReceived("Sent:", notValid)
        Assert.Contains("Data cannot be decoded: 48 49 50", Log(window).Text)
    End Sub

    <Fact>
    Sub Settings_SnifferPortSettingsAndLastPortsAreKeptForTheNextSniffer()
        Dim window = OpenSniffer("/dev/ttyUSB3", "/dev/ttyUSB4")
        ' The baud rate is changed through the combo, as a user would.
        CType(window.panelPortConfig.Controls(0), RobotSnifferDLL.ControlPortConfig).cbPort_BaudRate.SelectedItem = "9600"
        window.Close()
        ' As a new process would: the settings are read again from their file.
        RobotSnifferDLL.My.MySettings.Default.Reload()
        window = OpenSniffer()
        Assert.Equal(9600, CType(window.panelPortConfig.Controls(0), RobotSnifferDLL.ControlPortConfig).PortConfig.BaudRate)
        ' The ports picked in the closed sniffer are filled in again.
        Assert.Equal({"/dev/ttyUSB3", "/dev/ttyUSB4"}, {window.cbSerialPort1.Text, window.cbSerialPort2.Text})
    End Sub

    <Fact>
    Sub Settings_FormPortConfigKeepsThePortSettings()
        Using dialog As New FormPortConfig
            dialog.Show()
            dialog.ControlPortConfig.cbPort_BaudRate.SelectedItem = "4800"
            dialog.Close()
        End Using
        ' As in the sniffer test, Reload makes the second dialog read 4800 from the saved file,
        ' not from memory.
        RobotControl.My.MySettings.Default.Reload()
        Using dialog As New FormPortConfig
            dialog.Show()
            Assert.Equal(4800, dialog.ControlPortConfig.PortConfig.BaudRate)
            dialog.Close()
        End Using
    End Sub

End Class
