Imports RobotSnifferDLL

''' <summary>
''' The sniffer window through clsSniffer: the main window's test feed, sniffing two ports with
''' relay, port detection and the log tools; and the port settings kept by the sniffer and by
''' FormPortConfig.
''' </summary>
Public Class SnifferTests
    Implements IDisposable

    Private ReadOnly main As New FormTestLibrary

    Public Sub New()
        main.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing, not closing (which only hides), also stops the sniffer's port detection.
        For Each form In Application.OpenForms.OfType(Of FormSniffer).ToList()
            form.Dispose()
        Next
        main.Close()
        main.Dispose()
    End Sub

    Private Shared Function SnifferWindow() As FormSniffer
        Return Application.OpenForms.OfType(Of FormSniffer).Single(Function(f) f.Visible)
    End Function

    Private Shared Function Log(form As FormSniffer, Optional name As String = "rtbColors") As RichTextBox
        Return CType(form.panelLog.Controls(name), RichTextBox)
    End Function

    Private Shared Sub Pick(combo As ComboBox, port As String)
        combo.Items.Add(port)
        combo.SelectedItem = port
    End Sub

    Private Sub ConnectMain(port As String)
        main.myLoadSerialPorts()
        main.cbSerialPorts.SelectedItem = port
        main.ButConnect.PerformClick()
    End Sub

    <Fact>
    Sub TestFeed_PreviewFramesAndNotValidDataAreShownDecoded()
        main.butSniffer.PerformClick()
        Dim form = SnifferWindow()
        main.cbCommands.SelectedIndex = 1
        main.lbLogOrders.SelectedValue = "SMN"
        main.butLogRead.PerformClick()
        form.rbShowRawInByte.Checked = True
        main.butLogRead.PerformClick()
        main.butSendDataToSniffer.PerformClick()
        Dim text = Log(form).Text
        Assert.Contains(vbCrLf & "Sent:[", text)
        Assert.Contains("02-52-53 4D 4E-03-03" & vbCrLf & "[STX]-[R]-[SMN]-[ETX]-[BCC]", text)
        Assert.Contains("2-82-83 77 78-3-3" & vbCrLf & "[STX]-[R]-[SMN]-[ETX]-[BCC]", text)
        Assert.Contains("Data cannot be decoded: " & String.Join(" ", Enumerable.Range(48, 16)), text)
        Assert.Equal(text, Log(form, "rtbPlain").Text)
    End Sub

    <Fact>
    Sub TestFeed_ConnectedFramesBothWaysWithAddresses()
        Using station As New StationStandIn("/dev/ttyUSB0", "--model SD2 --address 5")
            Dim panel = CType(main.panelPortConfig.Controls(0), RobotControl.ControlPortConfig)
            panel.WithAddresses = True
            panel.StationAddress = 5
            main.butSniffer.PerformClick()
            Dim form = SnifferWindow()
            ConnectMain(station.Port)
            Assert.True(WaitUntil(Function() Log(form).Text.Contains("[SD2  ]-[ETX]-[BCC]"), 5))
            Dim text = Log(form).Text
            Assert.Contains("02-30 30-30 35-52-53 4D 4E-03-06" & vbCrLf & "[STX]-[00]-[05]-[R]-[SMN]-[ETX]-[BCC]", text)
            Assert.Contains(vbCrLf & "Recv:[", text)
            Assert.Contains("[STX]-[05]-[00]-[A]-[SMN]-[SD2  ]-[ETX]-[BCC]", text)
        End Using
    End Sub

    <Fact>
    Sub Decoder_TwoFramesInOneReadAreEachShownWithTheirOwnFields()
        Dim sniffer As New clsSniffer
        sniffer.Show(True)
        ' A ST1 00350 and A ST2 00400, each with its BCC, in one read.
        Dim frames As Byte() = {2, 65, 83, 84, 49, 48, 48, 51, 53, 48, 3, 64, 2, 65, 83, 84, 50, 48, 48, 52, 48, 48, 3, 65}
        sniffer.Test_DataReceived("Recv:", frames)
        Dim text = Log(SnifferWindow()).Text
        Assert.Contains("[STX]-[A]-[ST1]-[00350]-[ETX]-[BCC]", text)
        Assert.Contains("[STX]-[A]-[ST2]-[00400]-[ETX]-[BCC]", text)
    End Sub

    <Fact>
    Sub Sniffing_RelaysBetweenTheTwoPortsAndStops()
        Using cable As New StationStandIn("/dev/ttyUSB0", stationEnd:="/dev/ttyUSB1"),
              station As New StationStandIn("/dev/ttyUSB2", "--model SD2")
            Dim sniffer As New clsSniffer
            sniffer.Show(False)
            Dim form = SnifferWindow()
            Assert.Equal({"Select ports"}, MessageBoxesDuring(Sub() form.butStart.PerformClick()))
            Pick(form.cbSerialPort1, "/dev/ttyUSB1")
            Pick(form.cbSerialPort2, "/dev/ttyUSB2")
            form.cbRelay.Checked = True
            form.butStart.PerformClick()
            Assert.Equal("Sniffer: Active", form.labSnifferStatus.Text)
            ConnectMain("/dev/ttyUSB0")
            Assert.True(WaitUntil(Function() main.labStationModel.Text = "SD2", 5))
            Pump(0.3)
            Dim text = Log(form).Text
            Assert.Contains("/dev/ttyUSB1[", text)
            Assert.Contains("[STX]-[R]-[SMN]-[ETX]-[BCC]", text)
            Assert.Contains("/dev/ttyUSB2[", text)
            Assert.Contains("[STX]-[A]-[SMN]-[SD2  ]-[ETX]-[BCC]", text)

            form.butStop.PerformClick()
            Assert.Equal("Sniffer: Inactive", form.labSnifferStatus.Text)
            Assert.EndsWith("Stop Sniffer", Log(form).Text)
            main.lbLogOrders.SelectedValue = "SMN"
            main.butLogRead.PerformClick()
            Pump(1)
            Assert.EndsWith("Stop Sniffer", Log(form).Text)
            Assert.Equal(1, main.TextBox1.Text.Split({"Recv - "}, StringSplitOptions.None).Length - 1)
        End Using
    End Sub

    <Fact>
    Sub Sniffing_WithoutRelayNothingPasses()
        Using cable As New StationStandIn("/dev/ttyUSB0", stationEnd:="/dev/ttyUSB1"),
              station As New StationStandIn("/dev/ttyUSB2", "--model SD2")
            Dim sniffer As New clsSniffer
            sniffer.Show(False)
            Dim form = SnifferWindow()
            Pick(form.cbSerialPort1, "/dev/ttyUSB1")
            Pick(form.cbSerialPort2, "/dev/ttyUSB2")
            form.butStart.PerformClick()
            ConnectMain("/dev/ttyUSB0")
            Assert.True(WaitUntil(Function() Log(form).Text.Contains("[STX]-[R]-[SMN]-[ETX]-[BCC]"), 5))
            Pump(1)
            Assert.DoesNotContain("/dev/ttyUSB2[", Log(form).Text)
            Assert.Equal("", main.labStationModel.Text)
            main.ButConnect.PerformClick()
        End Using
    End Sub

    <Fact>
    Sub Detection_IgnoresPortsAlreadyThereAndFillsBothWithNewOnes()
        Using before As New StationStandIn("/dev/ttyUSB0")
            Dim sniffer As New clsSniffer
            sniffer.Show(False)
            Dim form = SnifferWindow()
            Pump(1.5)
            Assert.Equal("", form.cbSerialPort1.Text)
            Using first As New StationStandIn("/dev/ttyUSB1"), second As New StationStandIn("/dev/ttyUSB2")
                Assert.True(WaitUntil(Function() form.cbSerialPort1.Text <> "" AndAlso form.cbSerialPort2.Text <> "", 5))
                Assert.Equal({"/dev/ttyUSB1", "/dev/ttyUSB2"}, {form.cbSerialPort1.Text, form.cbSerialPort2.Text}.OrderBy(Function(p) p))
            End Using
        End Using
    End Sub

    <Fact>
    Sub LogTools_ViewSwitchCopyClearAndHideNotValidData()
        Dim sniffer As New clsSniffer
        sniffer.Show(True)
        Dim form = SnifferWindow()
        Dim notValid As Byte() = {48, 49, 50}
        sniffer.Test_DataReceived("Sent:", notValid)
        Assert.Contains("Data cannot be decoded: 48 49 50", Log(form).Text)

        form.cbLogWithColors.Checked = False
        Assert.False(Log(form).Visible)
        Assert.True(Log(form, "rtbPlain").Visible)
        form.cbLogWithColors.Checked = True
        Assert.True(Log(form).Visible)

        form.butCopyLog.PerformClick()
        Assert.Equal(Log(form).Text, Clipboard.GetText())

        form.butClearLog.PerformClick()
        Assert.Equal("", Log(form).Text)
        Assert.Equal("", Log(form, "rtbPlain").Text)

        form.cbShowNotValidData.Checked = False
        sniffer.Test_DataReceived("Sent:", notValid)
        Assert.Equal("", Log(form).Text)
    End Sub

    <Fact>
    Sub Settings_SnifferPortSettingsAreKeptForTheNextSniffer()
        Dim first As New clsSniffer
        first.Show(False)
        Dim form = SnifferWindow()
        CType(form.panelPortConfig.Controls(0), RobotSnifferDLL.ControlPortConfig).cbPort_BaudRate.SelectedItem = "9600"
        form.Close()
        ' As a new process would: the settings are read again from their file.
        RobotSnifferDLL.My.MySettings.Default.Reload()
        Dim second As New clsSniffer
        second.Show(False)
        Assert.Equal(9600, CType(SnifferWindow().panelPortConfig.Controls(0), RobotSnifferDLL.ControlPortConfig).PortConfig.BaudRate)
    End Sub

    <Fact>
    Sub Settings_FormPortConfigKeepsThePortSettings()
        Using dialog As New FormPortConfig
            dialog.Show()
            dialog.ControlPortConfig.cbPort_BaudRate.SelectedItem = "4800"
            dialog.Close()
        End Using
        RobotControl.My.MySettings.Default.Reload()
        Using dialog As New FormPortConfig
            dialog.Show()
            Assert.Equal(4800, dialog.ControlPortConfig.PortConfig.BaudRate)
            dialog.Close()
        End Using
    End Sub

End Class
