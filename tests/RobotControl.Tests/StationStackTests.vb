''' <summary>
''' The station-side code beside the jobs: temperatures and the copies of a port's values, the
''' frame decoders, and the station control stack over a station stand-in.
''' </summary>
Public Class StationStackTests

    <Fact>
    Sub Temperature_FahrenheitIsRoundedFromTheFahrenheitFigure()
        ' 3180 is 668 F, 3150 is 662 F.
        Assert.Equal(670, New Temperature(3180).ToFahrenheit())
        Assert.Equal(660, New Temperature(3150).ToFahrenheit())
    End Sub

    <Fact>
    Sub Clones_KeepTheAlarmsAndTheToolStatus()
        Dim param As New cls_ParamTool(2)
        param.HigherTempAlarm.InCelsius(400)
        param.LowerTempAlarm.InCelsius(200)
        param.TempAlarmHigher_OnOff = cls_EnumConstMILEVIA.OnOff._ON
        param.TempAlarmLower_OnOff = cls_EnumConstMILEVIA.OnOff._ON
        ' Clone returns Object, so it is cast back before the alarm values and switches are
        ' compared.
        Dim copy = CType(param.Clone(), cls_ParamTool)
        Assert.Equal({400, 200}, {copy.HigherTempAlarm.ToCelsius(), copy.LowerTempAlarm.ToCelsius()})
        Assert.Equal({cls_EnumConstMILEVIA.OnOff._ON, cls_EnumConstMILEVIA.OnOff._ON}, {copy.TempAlarmHigher_OnOff, copy.TempAlarmLower_OnOff})

        Dim status As New cls_StatusTool With {.ToolStatus = cls_EnumConstMILEVIA.ToolStatus.Sleep}
        ' The status clone keeps ToolStatus.
        Assert.Equal(cls_EnumConstMILEVIA.ToolStatus.Sleep, CType(status.Clone(), cls_StatusTool).ToolStatus)
    End Sub

    <Fact>
    Sub FixedLayoutDecoder_QueuesWhatItCannotDecodeAndEachFrameApart()
        Dim decoder As New clsFrameRs232(clsFrameRs232.EnumProtocolRs232.NoAddresses)
        Dim fifo As New FIFO_MessagesRs232
        ' The first frame gets a BCC of &H55 in place of its own; the next two are built with
        ' their own BCC and all three go to the decoder in one buffer.
        Dim data = LinkLayerTests.Frame("AST100350", bcc:=&H55).Concat(LinkLayerTests.Frame("AST100350")).Concat(LinkLayerTests.Frame("AST200400")).ToArray()
        decoder.DecodeCheckReceivedData_FrameProtocol(data, fifo, True)
        Dim messages = fifo.GetTable.Cast(Of FIFO_MessagesRs232.Message).ToList()
        ' The frame with the wrong BCC is still queued, marked not OK, with its raw bytes kept;
        ' each good frame gets its own message, in order.
        Assert.Equal({False, True, True}, messages.Select(Function(m) m.bFrameOK))
        Assert.Equal(LinkLayerTests.Frame("AST100350", bcc:=&H55), messages(0).RawData)
        ' ControlCode plus Datos gives ST100350 for the first good frame, so the leading A is in
        ' neither field.
        Assert.Equal({"ST100350", "ST200400"}, messages.Skip(1).Select(Function(m) Text.Encoding.ASCII.GetString(m.ControlCode.Concat(m.Datos).ToArray())))
    End Sub

    <Fact>
    Sub Decoder_AfterAResetAFrameCutShortDoesNotSwallowTheNextOne()
        ' As the station search reads one port, then resets the decoder for the next port.
        Dim decoder As New clsFrameRs232(clsFrameRs232.EnumProtocolRs232.Unknown)
        Dim fifo As New FIFO_MessagesRs232
        ' Take(6) keeps the first six bytes, so the frame never ends and the decoder keeps a
        ' partial frame.
        decoder.DecodeCheckReceivedData(LinkLayerTests.Frame("RSMN").Take(6).ToArray(), fifo)
        ' Reset discards that partial frame, so the next buffer is decoded from its own start and
        ' yields exactly one message.
        decoder.Reset(clsFrameRs232.EnumProtocolRs232.Unknown)
        decoder.DecodeCheckReceivedData(LinkLayerTests.Frame("ASMNSD2  "), fifo)
        Assert.Equal(1, fifo.Number)
        Assert.Equal("SD2  ", Text.Encoding.ASCII.GetString(fifo.GetMessage().Datos))
    End Sub

    <Fact>
    Sub ControlStack_KnownModelReadsItsTypesParametersAndWritesTheEnergy()
        Using station As New StationStandIn("/dev/ttyUSB0", "--model SD2")
            Dim port As New IO.Ports.SerialPort(station.Port)
            Dim stack As New rs232_ControlStackStation(New rs232_Stack_dll(port, 0, False, False), 0, "SD2")
            Dim connected = False
            AddHandler stack.Connected, Sub(model, type) connected = True
            ' Builds the line StationStandIn prints for a request: for WEN1 it gives "request: 02
            ' 57 45 4E 31".
            Dim request = Function(code As String) "request: 02 " & String.Join(" ", Text.Encoding.ASCII.GetBytes(code).Select(Function(b) b.ToString("X2")))
            Try
                ' Connected is awaited before writing, so the write comes after the reads made
                ' while connecting.
                Assert.True(WaitUntil(Function() connected, 30))
                stack.WriteEnergySoldering(1, 1)
                Assert.True(WaitUntil(Function() station.Printed().Contains(request("WEN1")), 60))
            Finally
                ' The stack is erased and the port closed in Finally, before StationStandIn is
                ' disposed, even when a wait fails.
                stack.Eraser()
                port.Close()
            End Try
            ' A soldering station's parameters: energy and error soldering of port 1.
            Assert.Contains(request("REN1"), station.Printed())
            Assert.Contains(request("RES1"), station.Printed())
        End Using
    End Sub

End Class
