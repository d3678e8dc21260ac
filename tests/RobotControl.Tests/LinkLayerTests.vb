''' <summary>
''' What the connection rests on: the serial port wrapper's reading and the link layer's frame
''' checks, over a pseudo-terminal pair with raw bytes written from the station's end.
''' </summary>
Public Class LinkLayerTests
    Implements IDisposable

    ''' <summary>
    ''' The pair is made before the port object names /dev/ttyUSB0. The port is not opened here.
    ''' </summary>
    Private ReadOnly pair As New StationStandIn("/dev/ttyUSB0")
    Private ReadOnly port As New IO.Ports.SerialPort("/dev/ttyUSB0")
    ''' <summary>
    ''' Only Open creates the stack, hence the ?. in Dispose for tests that never call it.
    ''' </summary>
    Private stack As rs232_Stack_dll
    ''' <summary>
    ''' The handlers add to these lists from the stack's side under a lock, while the test thread
    ''' polls their counts.
    ''' </summary>
    Private ReadOnly checked As New List(Of String)
    Private ReadOnly received As New List(Of String)
    Private ReadOnly errors As New List(Of String)

    ''' <summary>
    ''' The stack is erased before the port closes and the pair is killed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        stack?.Eraser()
        port.Close()
        pair.Dispose()
    End Sub

    ''' <summary>
    ''' A frame as a station sends it: STX, [addresses,] "A", code, data, ETX, BCC.
    ''' </summary>
    Friend Shared Function Frame(body As String, Optional bcc As Integer = -1) As Byte()
        Dim bytes As New List(Of Byte) From {2}
        bytes.AddRange(Text.Encoding.ASCII.GetBytes(body))
        bytes.Add(3)
        ' Without bcc, the XOR of every byte from STX through ETX is added, so the whole frame
        ' XORs to zero. A given bcc forces a wrong one.
        bytes.Add(If(bcc >= 0, CByte(bcc), bytes.Aggregate(CByte(0), Function(x, b) x Xor b)))
        Return bytes.ToArray()
    End Function

    Private Sub Open(withAddresses As Boolean, Optional localAddress As Byte = 0)
        stack = New rs232_Stack_dll(port, localAddress, withAddresses, True)
        AddHandler stack.DataReceivedLowLevel, AddressOf OnChecked
        AddHandler stack.DataReceived, AddressOf OnReceived
        AddHandler stack.ErrorSerialPort, Sub(kind, message) errors.Add(kind.ToString & ": " & message)
    End Sub

    Private Sub OnChecked(ok As Boolean, ByRef raw As Byte(), source As Byte, header As Byte, ByRef code As Byte(), ByRef data As Byte())
        SyncLock checked
            checked.Add(ok & " " & String.Join(" ", raw))
        End SyncLock
    End Sub

    Private Sub OnReceived(source As Byte, header As Byte, ByRef code As Byte(), ByRef data As Byte())
        SyncLock received
            received.Add(source & " " & Text.Encoding.ASCII.GetString(code) & " " & Text.Encoding.ASCII.GetString(data))
        End SyncLock
    End Sub

    <Fact>
    Sub TwoFramesInOneRead_EachKeepsItsOwnCodeAndData()
        Open(False)
        ' Both frames go in one write, so they arrive together; each must still keep its own code
        ' and data.
        pair.WriteFromStation(Frame("AST100350").Concat(Frame("AST200400")).ToArray())
        Assert.True(WaitUntil(Function() received.Count = 2, 3))
        Assert.Equal({"0 ST1 00350", "0 ST2 00400"}, received)
    End Sub

    <Fact>
    Sub WithoutAddresses_FramesReachAnyLocalAddress()
        ' A frame without addresses names no target, so local address 3 does not filter it out.
        Open(False, localAddress:=3)
        pair.WriteFromStation(Frame("ASMNSD2  "))
        Assert.True(WaitUntil(Function() received.Count = 1, 3))
        Assert.Equal("0 SMN SD2  ", received(0))
    End Sub

    <Fact>
    Sub FrameSplitAcrossReads_IsRebuilt()
        Open(True)
        Dim whole = Frame("0500ASMNSD2  ")
        ' Split after six bytes: STX, the four address digits and the header. WriteFromStation
        ' sleeps 150 ms between chunks, so the halves arrive as separate reads.
        pair.WriteFromStation(whole.Take(6).ToArray(), whole.Skip(6).ToArray())
        Assert.True(WaitUntil(Function() received.Count = 1, 3))
        Assert.Equal("5 SMN SD2  ", received(0))
    End Sub

    <Fact>
    Sub BadBccWrongLengthOrMissingEtx_AreRejectedAndNotPassedUp()
        Open(False)
        ' In order: a wrong BCC, a frame one data byte short, and SMN with no data.
        pair.WriteFromStation(Frame("AST100350", bcc:=&H55), Frame("AST10035"), Frame("ASMN"))
        Assert.True(WaitUntil(Function() checked.Count = 3, 3))
        Assert.Equal({False, False, True}, checked.Select(Function(c) c.StartsWith("True")).ToArray())
        ' Pumping first lets any wrongly passed frame reach received before the check.
        Pump(0.2)
        ' The accepted SMN frame is passed up with five zero bytes as its data.
        Assert.Equal({"0 SMN " & New String(ChrW(0), 5)}, received)
    End Sub

    <Fact>
    Sub AddressThatIsNotDigits_IsReportedWithThePortName()
        Open(True)
        ' The source address "AB" is not digits.
        pair.WriteFromStation(Frame("AB00ASMN"))
        Assert.True(WaitUntil(Function() errors.Count = 1, 3))
        Assert.StartsWith("Fatal_dll: Error analizing read bytes from serial port /dev/ttyUSB0: ", errors(0))
    End Sub

    <Fact>
    Sub PortWrapper_RaisesOneEventForBytesWrittenAtOnceAndNoneForBytesLeftUnread()
        port.Open()
        Dim wrapper As New RoutinesLibrary.IO.SerialPort(port)
        Dim reads As New List(Of Byte())
        Dim events = 0
        Dim leaveUnread = False
        AddHandler wrapper.DataReceived, Sub()
                                             events += 1
                                             If Not leaveUnread Then reads.Add(wrapper.ReadBytesFromPort(512))
                                         End Sub
        Try
            Assert.Empty(wrapper.ReadBytesFromPort(512))
            ' 300 bytes in one write; the wrapper waits until the count stops moving, so one event
            ' covers all of them.
            Dim block = Enumerable.Range(0, 300).Select(Function(i) CByte(i Mod 256)).ToArray()
            pair.WriteFromStation(block)
            Assert.True(WaitUntil(Function() events = 1, 3))
            Pump(0.3)
            Assert.Equal({block}, reads)
            ' From here the handler reads nothing, and the three bytes left waiting must not raise
            ' a third event.
            leaveUnread = True
            pair.WriteFromStation({1, 2, 3})
            Pump(0.5)
            Assert.Equal(2, events)
            ' A read capped at 2 returns the first two bytes; the next read returns the one left.
            Assert.Equal({1, 2, 3}, wrapper.ReadBytesFromPort(2).Concat(wrapper.ReadBytesFromPort(512)).Select(Function(b) CInt(b)))
        Finally
            wrapper.Dispose(True)
        End Try
        ' Disposing the wrapper closes the port it was given.
        Assert.False(port.IsOpen)
    End Sub

End Class
