''' <summary>
''' The main window connected to a station stand-in: connect, the model query, read and write,
''' repeat all, and the lost station.
''' </summary>
Public Class ConnectionTests
    Inherits MainWindowTest
    ''' <summary>
    ''' The pair exists for the whole test, but no station runs on it until a test starts one
    ''' through Connect with the arguments it needs.
    ''' </summary>
    Private ReadOnly station As StationStandIn

    Public Sub New()
        station = New StationStandIn("/dev/ttyUSB0")
    End Sub

    ''' <summary>
    ''' The main window is closed, and unexpected message boxes are checked, before the station and
    ''' its pair are stopped.
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        station.Dispose()
    End Sub

    ''' <summary>
    ''' Returns the texts of the message boxes shown during the click and the half second after it;
    ''' an empty list means Connect raised none.
    ''' </summary>
    Private Function Connect(stationArgs As String) As List(Of String)
        station.StartStation(stationArgs)
        Return MessageBoxesDuring(Sub() ConnectTo(station.Port))
    End Function

    ''' <summary>
    ''' The model reply fills the label, then the orders and tools.
    ''' </summary>
    Private Sub WaitForModel(model As String)
        ' The label is set from the reply to the model query. The extra half second of pumping
        ' lets the form fill the tool, port and order lists after that.
        Assert.True(WaitUntil(Function() form.labStationModel.Text = model, 5))
        Pump(0.5)
    End Sub

    Private Function LogLines() As String()
        ' Blank lines are dropped so the log can be compared line by line and in order.
        Return form.TextBox1.Lines.Where(Function(l) l <> "").ToArray()
    End Function

    <Fact>
    Sub Connect_WithoutAddresses_AsksTheModelAndFillsToolsPortsAndOrders()
        Assert.Empty(Connect("--model SD4"))
        Assert.Equal("Disconnect", form.ButConnect.Text)
        ' The port settings panel is locked while connected and unlocked again on disconnect.
        Assert.False(Panel.Enabled)
        WaitForModel("SD4")
        Assert.Equal({"T210", "TR245", "NT105", "NP105"}, form.cbLogTool.Items.Cast(Of String).ToArray())
        Assert.Equal(4, form.cbLogPort.Items.Count)
        Assert.Contains("TT ", form.lbLogOrders.Items.Cast(Of COrders.cValueText).Select(Function(o) o.Value))
        Assert.Contains("Recv - Control Header: 'A' - Control Code: 'SMN' - Data: 'SD4  '", form.TextBox1.Text)

        form.ButConnect.PerformClick()
        Assert.Equal("Connect", form.ButConnect.Text)
        Assert.True(Panel.Enabled)
        Assert.Equal("", form.labStationModel.Text)
    End Sub

    <Fact>
    Sub Connect_WithAddresses_TalksToTheStationAtItsAddress()
        Panel.WithAddresses = True
        Panel.LocalAddress = 0
        Panel.StationAddress = 5
        Assert.Empty(Connect("--model HA1 --address 5"))
        WaitForModel("HA1")
        Assert.Equal({"JT"}, form.cbLogTool.Items.Cast(Of String).ToArray())
        Assert.Contains("MAF", form.lbLogOrders.Items.Cast(Of COrders.cValueText).Select(Function(o) o.Value))
        ' Sent from 00 to 05, the reply from 05 to 00.
        Assert.Contains("'Bytes:       2 48 48 48 53 82 83 77 78 3 6'", form.TextBox1.Text)
        ' Only the reply up to its ETX is matched, so its BCC byte is left open.
        Assert.Contains("'Bytes:       2 48 53 48 48 65 83 77 78 72 65 49 32 32 3 ", form.TextBox1.Text)
    End Sub

    <Fact>
    Sub Connect_RefusesEqualAddressesAMissingPortAndAPortThatDoesNotExist()
        Panel.WithAddresses = True
        Panel.LocalAddress = 3
        Panel.StationAddress = 3
        ' Equal addresses stop Connect at this check with a single message box.
        Assert.Equal({"Station Address cannot be the same as Local Address."}, Connect("--model SD2"))
        Panel.WithAddresses = False
        ' Clearing both the selection and the typed text leaves no port name at all.
        form.cbSerialPorts.SelectedIndex = -1
        form.cbSerialPorts.Text = ""
        Assert.Equal({"Serial port is missing"}, MessageBoxesDuring(Sub() form.ButConnect.PerformClick()))
        ' A port listed, then gone before Connect.
        Using gone As New StationStandIn("/dev/ttyUSB9")
            ' The port is listed while its pair exists. Leaving the Using kills socat and deletes
            ' the link, so Connect then meets a missing port.
            form.myLoadSerialPorts()
            form.cbSerialPorts.SelectedItem = gone.Port
        End Using
        Dim boxes = MessageBoxesDuring(Sub() form.ButConnect.PerformClick())
        Assert.Single(boxes)
        ' Only the start is fixed; the error detail in brackets comes from the platform.
        Assert.StartsWith("Error trying to connect port /dev/ttyUSB9 (", boxes(0))
        Assert.Equal("Connect", form.ButConnect.Text)
    End Sub

    <Fact>
    Sub ReadAndWrite_LogSentAndReceivedFramesAndAWrittenValueReadsBack()
        Connect("--model SD2")
        WaitForModel("SD2")
        form.TextBox1.Clear()
        ' ST takes a port: index 1 is port 2, so the code sent is ST2.
        form.lbLogOrders.SelectedValue = "ST"
        form.cbLogPort.SelectedIndex = 1
        ' The data goes out padded with zeros to five digits, 00350.
        form.tbLogData.Text = "350"
        form.butLogWrite.PerformClick()
        ' Reading only after the write's reply keeps the two exchanges apart, so the log order
        ' below is fixed.
        Assert.True(WaitUntil(Function() form.TextBox1.Text.Contains("Recv - "), 5))
        form.butLogRead.PerformClick()
        Assert.True(WaitUntil(Function() LogLines().Count(Function(l) l.StartsWith("Recv - ")) = 2, 5))
        Assert.Equal({"Sent - Control Header: 'W' - Control Code: 'ST2' - Data: '00350'",
                      "'Bytes:       2 87 83 84 50 48 48 51 53 48 3 85'",
                      "Recv - Control Header: 'A' - Control Code: 'ST2' - Data: '00350'",
                      "'Bytes:       2 65 83 84 50 48 48 51 53 48 3 67'",
                      "Sent - Control Header: 'R' - Control Code: 'ST2'",
                      "'Bytes:       2 82 83 84 50 3 102'",
                      "Recv - Control Header: 'A' - Control Code: 'ST2' - Data: '00350'",
                      "'Bytes:       2 65 83 84 50 48 48 51 53 48 3 67'"}, LogLines())
    End Sub

    <Fact>
    Sub Read_ToolOrderSendsTheToolNumberAfterThePort()
        Connect("--model SD2")
        WaitForModel("SD2")
        form.lbLogOrders.SelectedValue = "S"
        form.cbLogPort.SelectedIndex = 0
        form.cbLogTool.SelectedItem = "PA"
        form.butLogRead.PerformClick()
        Assert.True(WaitUntil(Function() form.TextBox1.Text.Contains("Recv - Control Header: 'A' - Control Code: 'S13' - Data: '00000'"), 5))
    End Sub

    <Fact>
    Sub RepeatAll_SendsEveryReadOrderPerPortAndTool()
        Connect("--model SD2")
        WaitForModel("SD2")
        form.numPorts.Value = 2
        form.TextBox1.Clear()
        form.butRepeat.PerformClick()
        Dim expected As New List(Of String)
        ' R marks readable orders, x those that take a port and y those that also take a tool. An
        ' x and y order S gives S11 to S16 and S21 to S26, twelve codes for two ports.
        For Each order In form.lbLogOrders.Items.Cast(Of COrders.cValueText).Where(Function(o) o.Type.Contains("R"))
            If Not order.Type.Contains("x") Then
                expected.Add(order.Value)
            Else
                For port = 1 To 2
                    Dim code = order.Value & port
                    If order.Type.Contains("y") Then
                        expected.AddRange(Enumerable.Range(1, 6).Select(Function(tool) code & tool))
                    Else
                        expected.Add(code)
                    End If
                Next
            End If
        Next
        ' The stack may send an order again when its reply races the next order; each is counted once.
        Dim codes = Function(prefix As String) LogLines().Where(Function(l) l.StartsWith(prefix)).Select(Function(l) l.Split("'"c)(3)).Distinct().OrderBy(Function(c) c, StringComparer.Ordinal).ToList()
        ' Up to 120 seconds, since each code is a full round trip.
        Assert.True(WaitUntil(Function() codes("Recv - ").Count = expected.Count, 120))
        ' Both lists are sorted ordinally, so only the set of codes sent is compared, not their
        ' order.
        Assert.Equal(expected.OrderBy(Function(c) c, StringComparer.Ordinal), codes("Sent - "))
    End Sub

    <Fact>
    Sub LostStation_TimesOutAfterTheRetriesAndDisconnects()
        Connect("--model SD2")
        WaitForModel("SD2")
        ' Killing the station keeps the pty pair, so the read is still written but no reply ever
        ' comes.
        station.StopStation()
        form.lbLogOrders.SelectedValue = "SMN"
        ' Fifteen seconds leaves room for the retries and the time-out before the loss message
        ' shows.
        Dim boxes = MessageBoxesDuring(Sub() form.butLogRead.PerformClick(), 15)
        Assert.Equal({"Loose connection with station. Try to connect again. (Port: /dev/ttyUSB0 Error: )."}, boxes)
        Assert.Equal("Connect", form.ButConnect.Text)
        Assert.Contains("Disconnected. (TIME_OUT )", form.TextBox1.Text)
    End Sub

End Class
