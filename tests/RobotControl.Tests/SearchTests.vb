''' <summary>
''' Discover Connected Stations: FormSearch over the stand-in ports, and the main window connecting
''' to the station picked there.
''' </summary>
Public Class SearchTests
    Inherits MainWindowTest

    Private Shared Function Rows(dialog As FormSearch) As List(Of String)
        ' Each Stations row becomes COM|Model|Addresses|PCAddress|StationAddress so whole rows
        ' compare as strings; a station without addresses leaves the last two fields empty, giving
        ' "False||".
        Return dialog.ds.Tables("Stations").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r("COM"), r("Model"), r("Addresses"), r("PCAddress"), r("StationAddress"))).ToList()
    End Function

    ''' <summary>
    ''' Opens the search from the main window, searches every port once, and connects to the only
    ''' row found, not clicked, with the Connect button or a double click (or closes the dialog when
    ''' there is not exactly one); returns the rows found.
    ''' </summary>
    Private Function SearchAndConnect(Optional byDoubleClick As Boolean = False) As List(Of String)
        ' stage 0 means Search has not been clicked; stage 1 means the search is running and the
        ' dialog is polled until it stops.
        Dim stage = 0
        Dim found As List(Of String) = Nothing
        WhileModal(Function()
                       Dim dialog = Application.OpenForms.OfType(Of FormSearch).FirstOrDefault()
                       ' The dialog may not be open or shown yet when polled, so nothing is done
                       ' and False is returned.
                       If dialog Is Nothing OrElse Not dialog.Visible Then Return False
                       If stage = 0 Then
                           dialog.butSearch.PerformClick()
                           stage = 1
                       ElseIf dialog.status1.Text = "Action: Stopped Search" Then
                           found = Rows(dialog)
                           If found.Count = 1 Then
                               If byDoubleClick Then
                                   ' OnCellDoubleClick is protected, so it is reached through
                                   ' reflection to raise CellDoubleClick as a user's double click
                                   ' would, on column 1 of row 0, the only row.
                                   GetType(DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dialog.gridStations, {New DataGridViewCellEventArgs(1, 0)})
                               Else
                                   dialog.butConnect.PerformClick()
                               End If
                           Else
                               ' With zero or several rows there is no single choice, so the
                               ' dialog is closed and the caller asserts on the rows it got.
                               dialog.Close()
                           End If
                           Return True
                       End If
                       Return False
                   End Function, Sub() form.butSearchStations.PerformClick())
        Return found
    End Function

    <Fact>
    Sub StationWithoutAddresses_IsListedOnceAndConnectUsesItsPort()
        Using station As New StationStandIn("/dev/ttyUSB0", "--model SD4")
            ' The one port gives one row, and the station answers without addresses, so both
            ' address columns are empty.
            Assert.Equal({"/dev/ttyUSB0|SD4|False||"}, SearchAndConnect())
            Assert.True(form.Enabled)
            Assert.Equal("/dev/ttyUSB0", form.cbSerialPorts.Text)
            Assert.False(Panel.WithAddresses)
            Assert.Equal("Disconnect", form.ButConnect.Text)
            ' The model label is filled after connecting, not by the click, so it is awaited.
            Assert.True(WaitUntil(Function() form.labStationModel.Text = "SD4", 5))
        End Using
    End Sub

    <Fact>
    Sub StationAtAnAddress_IsListedWithItAndConnectSetsTheAddresses()
        Using station As New StationStandIn("/dev/ttyUSB1", "--model FA1 --address 7")
            ' The double click path connects too, and the row's PC address 0 and station address 7
            ' are copied into the panel below.
            Assert.Equal({"/dev/ttyUSB1|FA1|True|0|7"}, SearchAndConnect(byDoubleClick:=True))
            Assert.True(Panel.WithAddresses)
            Assert.Equal(0, Panel.LocalAddress)
            Assert.Equal(7, Panel.StationAddress)
            Assert.True(WaitUntil(Function() form.labStationModel.Text = "FA1", 5))
        End Using
    End Sub

    <Fact>
    Sub OpenedAgain_SearchesAgainAndClosedWithoutAChoiceConnectsNothing()
        Using station As New StationStandIn("/dev/ttyUSB0", "--model SD4")
            Assert.Equal({"/dev/ttyUSB0|SD4|False||"}, SearchAndConnect())
            ' The window is connected from the first search, so this click disconnects it before
            ' the dialog opens again.
            form.ButConnect.PerformClick()
            Dim searched = False
            Dim ticks = 0
            WhileModal(Function()
                           Dim dialog = Application.OpenForms.OfType(Of FormSearch).FirstOrDefault()
                           If dialog Is Nothing OrElse Not dialog.Visible Then Return False
                           ' ticks counts polls; the first poll starts the search, and the dialog
                           ' is closed once searching shows or after 30 polls, with no row picked.
                           ticks += 1
                           If ticks = 1 Then dialog.butSearch.PerformClick()
                           searched = dialog.status1.Text.StartsWith("Action: Searching port")
                           If Not searched AndAlso ticks < 30 Then Return False
                           dialog.Close()
                           Return True
                       End Function, Sub() form.butSearchStations.PerformClick())
            Assert.True(searched)
            ' Closing without a choice leaves the window disconnected.
            Assert.Equal("Connect", form.ButConnect.Text)
        End Using
    End Sub

    <Fact>
    Sub PortThatCannotBeOpened_IsPassedOverOnEachRepeat()
        ' A file that is no terminal, listed as a port, fails to open as one.
        IO.File.WriteAllText("/dev/ttyUSB9", "")
        Dim searcher As New CSearchManager
        Dim actions As New List(Of String)
        ' The handler adds under a lock because the search may raise Action off the test thread.
        AddHandler searcher.Action, Sub(action)
                                        SyncLock actions
                                            actions.Add(action)
                                        End SyncLock
                                    End Sub
        Try
            ' With 2, the search runs over the ports twice; the assert below expects the
            ' unopenable port to be tried on both passes.
            searcher.StartSearch(2)
            Assert.True(WaitUntil(Function() actions.Contains("Stopped Search"), 10))
            Assert.Equal(2, actions.Where(Function(a) a.StartsWith("Searching port: /dev/ttyUSB9 ")).Count())
        Finally
            ' Stopping the search and deleting the file run even when an assert fails, so later
            ' tests see no extra port.
            searcher.StopSearch()
            IO.File.Delete("/dev/ttyUSB9")
        End Try
    End Sub

    <Fact>
    Sub NoStation_EndsWithAnEmptyGridAndStopSearchStopsIt()
        ' Only a port is made, with nothing answering on it, so the search ends with no rows.
        Using pair As New StationStandIn("/dev/ttyUSB0")
            Dim dialog As New FormSearch
            dialog.Show()
            Try
                dialog.butSearch.PerformClick()
                Assert.True(WaitUntil(Function() dialog.status1.Text = "Action: Stopped Search", 60))
                Assert.False(dialog.Label1.Visible) ' "Searching...."
                Assert.Empty(Rows(dialog))
                ' The log keeps every attempt made during the pass; one is the Addresses protocol
                ' at target address 99.
                Assert.Contains("Action: Searching port: /dev/ttyUSB0 Protocol: Addresses Target Address: 99", dialog.tbLog.Text)

                dialog.TabControl1.SelectedTab = dialog.tabLog
                dialog.butClearLog.PerformClick()
                Assert.Equal("", dialog.tbLog.Text)
                dialog.TabControl1.SelectedTab = dialog.tabSearch
                dialog.butSearch.PerformClick()
                Assert.True(WaitUntil(Function() dialog.status1.Text.StartsWith("Action: Searching port"), 5))
                dialog.butStopSearch.PerformClick()
                ' The status changes as soon as Stop is clicked, without waiting for a pass to
                ' end.
                Assert.Equal("Action: Stopped Search", dialog.status1.Text)
                Dim logged = dialog.tbLog.Text
                ' After pumping, the log has not grown, so nothing kept searching after Stop.
                Pump(1)
                Assert.Equal(logged, dialog.tbLog.Text)
            Finally
                dialog.Close()
                dialog.Dispose()
            End Try
        End Using
    End Sub

End Class
