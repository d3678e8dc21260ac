' Stand-in for a soldering station (a device), for running and testing the program without one.
' It sits on one end of a socat pseudo-terminal pair and answers the serial protocol's R and W
' frames: STX, [two ASCII digits of source and of target,] header, 3-byte code, [5 data bytes,]
' ETX, BCC (XOR of every byte before it).
'   SMN read  -> A + code + the model (padded to 5 bytes)
'   other read -> A + code + the value last written for that code, else 00000
'   write     -> A + code + the data written (and it is kept for later reads)
' With --address N it answers only address-mode frames sent to N; without it, only frames
' without addresses. Each request and reply is printed.
' Usage: mono StationStub.exe PTY [--model NAME] [--address N]
Module Program

    Const STX As Byte = 2
    Const ETX As Byte = 3

    Private m_Model As String = "SD2"
    Private m_Address As Integer = -1
    Private m_Values As New Dictionary(Of String, Byte())

    Function Main(args As String()) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: StationStub PTY [--model NAME] [--address N]")
            Return 2
        End If
        For i = 1 To args.Length - 2
            If args(i) = "--model" Then m_Model = args(i + 1)
            If args(i) = "--address" Then m_Address = CInt(args(i + 1))
        Next
        Using input As New IO.FileStream(args(0), IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite),
              output As New IO.FileStream(args(0), IO.FileMode.Open, IO.FileAccess.Write, IO.FileShare.ReadWrite)
            Console.WriteLine("station " & m_Model & If(m_Address >= 0, " at address " & m_Address, " without addresses") & " on " & args(0))
            Dim frame As New List(Of Byte)
            Dim buffer(255) As Byte
            Do
                Dim n = input.Read(buffer, 0, buffer.Length)
                If n <= 0 Then Return 0
                For k = 0 To n - 1
                    Dim b = buffer(k)
                    ' The byte after ETX is the BCC, whatever its value, and ends the frame.
                    Dim isBCC = frame.Count > 0 AndAlso frame(frame.Count - 1) = ETX
                    If b = STX AndAlso Not isBCC Then frame.Clear()
                    If frame.Count = 0 AndAlso b <> STX Then Continue For
                    frame.Add(b)
                    If isBCC Then
                        Dim reply = Answer(frame.ToArray())
                        If reply IsNot Nothing Then
                            output.Write(reply, 0, reply.Length)
                            output.Flush()
                        End If
                        frame.Clear()
                    End If
                Next
            Loop
        End Using
    End Function

    Function Answer(frame As Byte()) As Byte()
        Console.WriteLine("request: " & Show(frame))
        If frame.Aggregate(0, Function(x, b) x Xor b) <> 0 Then
            Console.WriteLine("  bad BCC, no answer")
            Return Nothing
        End If
        Dim withAddresses = Char.IsDigit(ChrW(frame(1)))
        Dim pos = 1
        Dim source = ""
        If withAddresses Then
            source = Text.Encoding.ASCII.GetString(frame, 1, 2)
            Dim target = CInt(Text.Encoding.ASCII.GetString(frame, 3, 2))
            If m_Address < 0 OrElse target <> m_Address Then Return Nothing
            pos = 5
        ElseIf m_Address >= 0 Then
            Return Nothing
        End If
        Dim header = ChrW(frame(pos))
        If frame.Length < pos + 6 Then Return Nothing
        Dim code = Text.Encoding.ASCII.GetString(frame, pos + 1, 3)
        Dim data As Byte()
        If header = "W"c AndAlso frame.Length = pos + 11 Then
            data = frame.Skip(pos + 4).Take(5).ToArray()
            m_Values(code) = data
        ElseIf header = "R"c AndAlso code = "SMN" Then
            data = Text.Encoding.ASCII.GetBytes(m_Model.PadRight(5).Substring(0, 5))
        ElseIf header = "R"c Then
            If Not m_Values.TryGetValue(code, data) Then data = Text.Encoding.ASCII.GetBytes("00000")
        Else
            Return Nothing
        End If
        Dim reply As New List(Of Byte) From {STX}
        If withAddresses Then
            reply.AddRange(Text.Encoding.ASCII.GetBytes(m_Address.ToString("00")))
            reply.AddRange(Text.Encoding.ASCII.GetBytes(source))
        End If
        reply.Add(AscW("A"c))
        reply.AddRange(Text.Encoding.ASCII.GetBytes(code))
        reply.AddRange(data)
        reply.Add(ETX)
        reply.Add(CByte(reply.Aggregate(0, Function(x, b) x Xor b)))
        Console.WriteLine("reply:   " & Show(reply.ToArray()))
        Return reply.ToArray()
    End Function

    Function Show(bytes As Byte()) As String
        Return String.Join(" ", bytes.Select(Function(b) b.ToString("X2")))
    End Function

End Module
