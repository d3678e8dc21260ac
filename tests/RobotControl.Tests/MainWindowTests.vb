''' <summary>
''' The main window before any connection: start, command sets and the frame preview.
''' </summary>
Public Class MainWindowTests
    Inherits MainWindowTest

    Private Function Orders() As List(Of String)
        Return form.lbLogOrders.Items.Cast(Of COrders.cValueText).Select(Function(o) o.Value).ToList()
    End Function

    <Fact>
    Sub Start_OpensRobotTestWithPortPanelCommandSetsAndGenericTools()
        ' The expected title is built from the version of the assembly that defines
        ' FormTestLibrary, so it tracks that assembly instead of a fixed number.
        Assert.Equal("Robot Test - (" & GetType(FormTestLibrary).Assembly.GetName().Version.ToString() & ")", form.Text)
        Assert.IsType(Of ControlPortConfig)(form.panelPortConfig.Controls(0))
        ' The blank entry at index 0 is the starting selection, and with it selected the order
        ' list stays empty, as the next asserts check.
        Assert.Equal({"", "SOLD", "JT", "SF", "FA"}, form.cbCommands.Items.Cast(Of String).ToArray())
        Assert.Equal(0, form.cbCommands.SelectedIndex)
        Assert.Empty(form.lbLogOrders.Items)
        Assert.Contains("PA", form.cbLogTool.Items.Cast(Of String))
        Assert.Contains("NP105", form.cbLogTool.Items.Cast(Of String))
        ' The port list holds four entries; index 1 of it is what later tests write into a frame
        ' as the port digit 2.
        Assert.Equal(4, form.cbLogPort.Items.Count)
        Assert.Equal("", form.TextBox1.Text)
    End Sub

    <Fact>
    Sub Start_ThePortPanelLoadsThePortSettingsTheProgramKeeps()
        ' MySettings.Default is shared by the whole process, so the kept collection is put back in
        ' Finally; without that, BaudRate=57600 would reach every later test that opens a window.
        Dim settings = RobotControl.My.MySettings.Default
        Dim kept = settings.PortConfig
        settings.PortConfig = New Specialized.StringCollection From {"BaudRate=57600"}
        Try
            ' A new window is opened after the setting changes, so its port panel loads the
            ' altered PortConfig when shown.
            Using window As New FormTestLibrary
                window.Show()
                Assert.Equal(57600, CType(window.panelPortConfig.Controls(0), ControlPortConfig).PortConfig.BaudRate)
            End Using
        Finally
            settings.PortConfig = kept
        End Try
    End Sub

    <Fact>
    Sub CommandSets_EachLoadsItsOwnOrderList()
        Dim lists As New List(Of List(Of String))
        ' Indices 1 to 4 select SOLD, JT, SF and FA in the order the combo lists them, so lists(0)
        ' is SOLD and lists(1) is JT.
        For i = 1 To 4
            form.cbCommands.SelectedIndex = i
            lists.Add(Orders())
        Next
        ' SOLD: DTPS, JT: JTSE, SF, FA: FAE
        Assert.Contains("TT ", lists(0))
        Assert.Contains("MAF", lists(1))
        Assert.DoesNotContain("MAF", lists(0))
        ' Each list is joined into one string, and the distinct strings are counted, so two sets
        ' with identical lists would give fewer than 4.
        Assert.Equal(4, lists.Select(Function(l) String.Join(",", l)).Distinct().Count())
        ' The blank set after another one empties the list.
        form.cbCommands.SelectedIndex = 0
        Assert.Empty(Orders())
    End Sub

    <Fact>
    Sub CommandSets_OrderTypeLettersEnableTheInputs()
        ' Index 1 is SOLD; tbCommand takes the code of the selected order.
        form.cbCommands.SelectedIndex = 1
        ' The note after each selection gives its order letters, and the asserts show their
        ' effect: RWxy enables port, tool, Read, Write and data; R enables only Read; W enables
        ' Write and the data box without Read.
        form.lbLogOrders.SelectedValue = "S" ' RWxy
        Assert.Equal("S", form.tbCommand.Text)
        Assert.True(form.cbLogPort.Enabled AndAlso form.cbLogTool.Enabled AndAlso form.butLogRead.Enabled AndAlso form.butLogWrite.Enabled AndAlso form.tbLogData.Enabled)
        form.lbLogOrders.SelectedValue = "SMN" ' R
        Assert.True(form.butLogRead.Enabled)
        Assert.False(form.cbLogPort.Enabled OrElse form.cbLogTool.Enabled OrElse form.butLogWrite.Enabled OrElse form.tbLogData.Enabled)
        form.lbLogOrders.SelectedValue = "RSP" ' W
        Assert.False(form.butLogRead.Enabled)
        Assert.True(form.butLogWrite.Enabled AndAlso form.tbLogData.Enabled)
    End Sub

    <Fact>
    Sub Preview_ReadLogsTheFrameInDecimalOrHexadecimal()
        form.cbCommands.SelectedIndex = 1
        form.lbLogOrders.SelectedValue = "SMN"
        ' The first Read is logged in decimal; the second, after the hex option is set, logs the
        ' same frame in hexadecimal.
        form.butLogRead.PerformClick()
        form.rbShowRawInHexa.Checked = True
        form.butLogRead.PerformClick()
        ' Blank lines are filtered out so only the two preview lines are compared, in logged
        ' order; 82 is R and 83 77 78 is SMN, and the final 3 is the XOR of every byte before it:
        ' 2^82^83^77^78^3 = 3.
        Assert.Equal({"Not connected, data to send should be: 2 82 83 77 78 3 3",
                      "Not connected, data to send should be: 02 52 53 4D 4E 03 03"},
                     form.TextBox1.Lines.Where(Function(l) l <> "").ToArray())
    End Sub

    <Fact>
    Sub Preview_WithAddressesShowsTheFourAddressDigits()
        Panel.WithAddresses = True
        Panel.LocalAddress = 0
        Panel.StationAddress = 5
        form.cbCommands.SelectedIndex = 1
        form.lbLogOrders.SelectedValue = "SMN"
        form.butLogRead.PerformClick()
        ' 48 48 48 53 are the digits 0005, local address 0 then station 5 at two digits each; the
        ' XOR of all bytes before the last now gives 6.
        Assert.Contains("Not connected, data to send should be: 2 48 48 48 53 82 83 77 78 3 6", form.TextBox1.Text)
    End Sub

    <Fact>
    Sub Preview_WriteWithPortSendsCodePortAndFiveCharacterValue()
        form.cbCommands.SelectedIndex = 1
        form.lbLogOrders.SelectedValue = "ST"
        form.cbLogPort.SelectedIndex = 1
        form.tbLogData.Text = "-12"
        form.rbShowRawInHexa.Checked = True
        form.butLogWrite.PerformClick()
        ' W, code "ST" + port 2, data "-0012"
        Assert.Contains("data to send should be: 02 57 53 54 32 2D 30 30 31 32 03 ", form.TextBox1.Text)
    End Sub

    <Fact>
    Sub Preview_MissingPortOrToolIsReportedAndNothingIsLogged()
        form.cbCommands.SelectedIndex = 1
        form.lbLogOrders.SelectedValue = "ST"
        ' Read is refused with exactly one message because ST needs a port and none is selected
        ' yet; MessageBoxesDuring returns the texts shown while the click runs.
        Assert.Equal({"Port is missing"}, MessageBoxesDuring(Sub() form.butLogRead.PerformClick()))
        form.lbLogOrders.SelectedValue = "S"
        form.cbLogPort.SelectedIndex = 0
        ' Clearing both the index and the text leaves the tool combo empty, so with the port now
        ' set only the missing tool is reported.
        form.cbLogTool.SelectedIndex = -1
        form.cbLogTool.Text = ""
        Assert.Equal({"Tool is missing"}, MessageBoxesDuring(Sub() form.butLogRead.PerformClick()))
        ' Neither refused Read wrote anything to the preview box.
        Assert.Equal("", form.TextBox1.Text)
    End Sub

End Class
