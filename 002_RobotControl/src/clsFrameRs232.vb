' Builds, checks and parses serial-line frames made of STX, optional two-digit ASCII source and
' target addresses, a one-byte header, a three-byte code, optional five data bytes, ETX, and a BCC
' byte equal to the XOR of everything before it. SetFrame and EncodeFrame write outgoing frames
' into the shared buffer m_myFrameData, and GetFrame returns it. Received bytes go to one of the
' DecodeCheckReceivedData methods. These keep the same buffer and the StatusIn state between
' calls, so a frame may arrive split over several chunks. Valid frames become messages in a
' FIFO_MessagesRs232 queue. Because encoding and receiving share one buffer, building a frame
' between two receive calls discards the bytes of a partly received frame.
Imports RobotControl.FIFO_MessagesRs232

Friend Class clsFrameRs232

#Region "member variables and properties"

    ''' <summary>
    ''' Chooses whether frames carry the two address fields; with Unknown, EncodeFrame writes no
    ''' addresses and CheckFrame uses the layout without them, since both only test for Addresses.
    ''' </summary>
    Public Enum EnumProtocolRs232
        NoAddresses = 0
        Addresses = 1
        Unknown = 2
    End Enum
    ''' <summary>
    ''' Result of the frame checks, naming the first test that failed; Exception means a runtime
    ''' error was caught while reading the frame, and Unknown is the value preset before the checks
    ''' run.
    ''' </summary>
    Public Enum EnumFrameError
        Ok = 0
        STX = 1
        Header = 2
        Length = 3
        ETX = 4
        BCC = 5
        Unknown = 6
        Exception = 7
    End Enum

    ''' <summary>
    ''' Keys of the dictionary filled by CheckDecodeFrame; a field that fails its check is stored
    ''' under fError followed by the key, for example "Error:ETX".
    ''' </summary>
    Public Const fSTX As String = "STX"
    Public Const fSOU As String = "SOU"
    Public Const fTAR As String = "TAR"
    Public Const fHEA As String = "HEA"
    Public Const fCOD As String = "COD"
    Public Const fDAT As String = "DAT"
    Public Const fETX As String = "ETX"
    Public Const fBCC As String = "BCC"
    Public Const fError As String = "Error:"

    Private Const STX As Byte = &H2S
    ''' <summary>
    ''' Field widths in bytes; with addresses the fields before ETX or data take 1+2+2+1+3 = 9 bytes
    ''' and without them 1+1+3 = 5, which is where the positions 9 and 5 used by the checks come
    ''' from.
    ''' </summary>
    Private Const LENGTH_SOURCE As Int32 = 2
    Private Const LENGTH_TARGET As Int32 = 2
    Private Const LENGTH_CODE As Int32 = 3
    Private Const LENGTH_HEADER As Int32 = 1
    Private Const LENGTH_DATA As Int32 = 5
    Private Const ETX As Byte = &H3S
    ''' <summary>
    ''' Receive states: waiting for STX, collecting bytes until ETX, and expecting the single BCC
    ''' byte that ends the frame; no code here enters NoConnect, and a byte received in it falls
    ''' into the Case Else branches of the decoders.
    ''' </summary>
    Friend Enum EnumEstadoIn
        NoConnect
        RxStartSTX
        RxFrame
        RxBCC
    End Enum

    ''' <summary>
    ''' Header byte values; 82 and 87 are the ASCII codes of the "R" and "W" headers that SetFrame
    ''' passes to EncodeFrame, and CheckDecodeFrame uses all four to tell whether byte 1 is a header
    ''' or the first address digit.
    ''' </summary>
    Friend Const CONTROL_NAK As Byte = 78
    Friend Const CONTROL_ACK As Byte = 65
    Friend Const CONTROL_READ As Byte = 82
    Friend Const CONTROL_WRITE As Byte = 87

    Protected Enum EnumFrameField
        Control
        Data
    End Enum

    ''' <summary>
    ''' Persists between receive calls so a frame whose bytes arrive in several chunks is continued
    ''' where the previous chunk stopped.
    ''' </summary>
    Friend StatusIn As EnumEstadoIn
    Private m_FrameProtocol As EnumProtocolRs232
    ''' <summary>
    ''' Single buffer used both for the frame being encoded and for the frame being received.
    ''' </summary>
    Private m_myFrameData As DataCollection

#End Region '#Region "member variables and properties"

#Region "contructors y inicialización"

    Public Sub New(ByVal FrameProtocol As EnumProtocolRs232)
        m_FrameProtocol = FrameProtocol
        Init()
    End Sub

    Public Sub New(ByVal bFrameProtocolWithAddresses As Boolean)
        If bFrameProtocolWithAddresses Then
            m_FrameProtocol = EnumProtocolRs232.Addresses
        Else
            m_FrameProtocol = EnumProtocolRs232.NoAddresses
        End If
        Init()
    End Sub

    ''' <summary>
    ''' Leaves an empty buffer in the RxStartSTX state, so received bytes are ignored as stray until
    ''' an STX arrives.
    ''' </summary>
    Private Sub Init()
        m_myFrameData = New DataCollection
        m_myFrameData.Reset()
        SetStatusIn(EnumEstadoIn.RxStartSTX)
    End Sub

    ''' <summary>
    ''' 16 is the full length of an address frame with data: STX, 2+2 address digits, header, 3 code
    ''' bytes, 5 data bytes, ETX and BCC.
    ''' </summary>
    Public ReadOnly Property FrameLengthWithAddresses() As Integer
        Get
            Return 16
        End Get
    End Property

    ''' <summary>
    ''' Replaces the buffer contents with the given bytes without changing StatusIn; EncodeFrame
    ''' uses it to store the finished frame.
    ''' </summary>
    Public Sub SetFrame(ByVal FrameBytes() As Byte)
        m_myFrameData.Reset()
        For Each val As Byte In FrameBytes
            m_myFrameData.Add(val)
        Next
    End Sub
    ''' <summary>
    ''' Builds a read or write frame from text; the control code is the command followed by the port
    ''' number and then the tool number, the tool only when a port is present and the tool is above
    ''' zero, e.g. command "P", port "2", tool "3" gives "P23". EncodeFrame then pads or cuts it to
    ''' three characters, so "AB" with port "1" and tool "5" is sent as "AB1".
    ''' </summary>
    Public Sub SetFrame(
                   ByVal sControlHeader As String,
                   ByVal SourceAddress As Byte,
                  ByVal TargetAddress As Byte,
                   ByVal sCommand As String,
                    ByVal sValue As String,
                   Optional ByVal sPortNbr As String = "",
                Optional ByVal sToolNbr As String = "")

        Dim iToolNbr As Integer
        Dim iPortNbr As Integer
        Dim sControlCode As String
        Dim byBufferValue() As Byte

        ' A tool number that does not convert becomes 0, so it is left out of the control code.
        Try
            If sToolNbr <> "" Then
                iToolNbr = CInt(sToolNbr)
            End If
        Catch exc As Exception
            iToolNbr = 0
        End Try

        ' An empty or non-convertible port gives -1, which leaves both port and tool out of the
        ' control code, because the tool test is nested inside the port test.
        Try
            If sPortNbr <> "" Then
                iPortNbr = CInt(sPortNbr)
            Else
                iPortNbr = -1
            End If
        Catch exc As Exception
            iPortNbr = -1
        End Try

        sControlCode = sCommand
        If iPortNbr >= 0 Then
            sControlCode &= CStr(iPortNbr)
            If iToolNbr > 0 Then
                sControlCode &= CStr(iToolNbr)
            End If
        End If

        ' Empty data array, so a read frame has no data field and its ETX follows the code
        ' directly.
        ReDim byBufferValue(-1)

        ' Only the headers "R" and "W" produce a frame; any other header, and a write whose value
        ' is not numeric, leaves the buffer as it was.
        If sControlHeader = "R" Then
            EncodeFrame(byBufferValue, SourceAddress, TargetAddress, sControlHeader, sControlCode)
        End If

        If sControlHeader = "W" Then
            'WRITING
            If sValue = "" Then sValue = "0"

            'Formateamos segun el valor obtenido
            If IsNumeric(sValue) Then
                ' Formats to five ASCII characters: negative values use four digits after the
                ' minus sign, e.g. -12 gives "-0012", others five digits, e.g. 42 gives "00042";
                ' values outside -9999 to 99999 give a longer field, and CInt rounds a fractional
                ' text such as "3.7" to 4.
                If CInt(sValue) < 0 Then
                    byBufferValue = System.Text.Encoding.ASCII.GetBytes(Format(CInt(sValue), StrDup(4, "0")))
                Else
                    byBufferValue = System.Text.Encoding.ASCII.GetBytes(Format(CInt(sValue), StrDup(5, "0")))
                End If

                EncodeFrame(byBufferValue, SourceAddress, TargetAddress, sControlHeader, sControlCode)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Every Reset also waits for a new STX again, so a frame cut short before it (on another
    ''' port, or before a stop) does not swallow the start of the next one.
    ''' </summary>
    Public Sub Reset()
        m_myFrameData.Reset()
        SetStatusIn(EnumEstadoIn.RxStartSTX)
    End Sub

    ''' <summary>
    ''' Clears the buffer and receive state, then switches the protocol used by later encoding and
    ''' by CheckFrame and DecodeCheckReceivedData_FrameProtocol.
    ''' </summary>
    Public Sub Reset(ByVal protocol As EnumProtocolRs232)
        Reset()
        m_FrameProtocol = protocol
    End Sub

    Public Sub Reset(ByVal bFrameProtocolWithAddresses As Boolean)
        Reset()
        If bFrameProtocolWithAddresses Then
            m_FrameProtocol = EnumProtocolRs232.Addresses
        Else
            m_FrameProtocol = EnumProtocolRs232.NoAddresses
        End If
    End Sub

    ''' <summary>
    ''' Appends one byte to the buffer and passes on the value returned by the collection's Add;
    ''' StatusIn is not changed.
    ''' </summary>
    Friend Function Add(ByVal value As Byte) As Integer
        Return (m_myFrameData.Add(value))
    End Function
#End Region 'contructors y inicialización

#Region "frame access methods Frame Functions"

    ''' <summary>
    ''' Returns the buffer contents, which are either the last encoded frame or the bytes of a frame
    ''' still being received.
    ''' </summary>
    Public Function GetFrame() As Byte()
        Return m_myFrameData.GetArray
    End Function

    Public Function CountFrameData() As Integer
        Return m_myFrameData.CountElements
    End Function

    Private Function CalculoBCCFrame() As Byte
        Return CalculoBCC(m_myFrameData.GetArray)
    End Function

    ''' <summary>
    ''' XOR of all bytes, 0 for an empty array; because the last byte of a frame is the XOR of all
    ''' earlier ones, the XOR over a whole correct frame is 0, which is what the checks test. For
    ''' bytes 02 52 03 the BCC is 0x53, and 02 xor 52 xor 03 xor 53 gives 0.
    ''' </summary>
    Public Function CalculoBCC(ByVal Data() As Byte) As Byte
        Dim bcc As Byte
        bcc = 0
        For Each val As Byte In Data
            bcc = bcc Xor val
        Next
        Return bcc
    End Function

#End Region '#Region "frame access methods"

#Region "properties "

    Public Sub SetStatusIn(ByVal Status As EnumEstadoIn)
        StatusIn = Status
    End Sub
    Public Function GetStatusIn() As EnumEstadoIn
        Return StatusIn
    End Function

#End Region '#Region "properties"

#Region "frame functions"

    ''' <summary>
    ''' Assembles STX, the addresses as two decimal ASCII digits each when the protocol is
    ''' Addresses, one header byte, three code bytes, the given data, ETX and the BCC, then stores
    ''' the result through SetFrame. Returns False, leaving the buffer unchanged, if any step
    ''' throws, for example on a null header or code.
    ''' </summary>
    Public Function EncodeFrame(ByVal Data() As Byte, ByVal SourceAddress As Byte, ByVal TargetAddress As Byte, _
                               ByVal sControlHeader As String, ByVal sControlCode As String) As Boolean
        Try

            Dim _bcc As Byte

            Dim _StringFrame As New List(Of Byte)

            _StringFrame.Add(STX)

            If m_FrameProtocol = EnumProtocolRs232.Addresses Then
                ' Format gives "07" for 7; for values of 100 and above only the first two
                ' characters are kept, so 123 is sent as "12".
                _StringFrame.AddRange(System.Text.Encoding.ASCII.GetBytes(Microsoft.VisualBasic.Format(SourceAddress, "00").ToCharArray(), 0, LENGTH_SOURCE))
                _StringFrame.AddRange(System.Text.Encoding.ASCII.GetBytes(Microsoft.VisualBasic.Format(TargetAddress, "00").ToCharArray(), 0, LENGTH_TARGET))
            End If

            ' An empty header becomes a single space; longer text keeps only its first character.
            sControlHeader = sControlHeader.PadRight(LENGTH_HEADER)
            sControlHeader = sControlHeader.Substring(0, LENGTH_HEADER)
            _StringFrame.Add(System.Text.Encoding.ASCII.GetBytes(sControlHeader)(0))

            sControlCode = sControlCode.PadRight(LENGTH_CODE)
            sControlCode = sControlCode.Substring(0, LENGTH_CODE)
            _StringFrame.AddRange(System.Text.Encoding.ASCII.GetBytes(sControlCode))

            ' Data bytes are copied without a length check; the receiving checks accept only five
            ' data bytes or none, so other lengths give frames that CheckFrame rejects.
            If Data.Length > 0 Then
                _StringFrame.AddRange(Data)
            End If

            _StringFrame.Add(ETX)
            ' The BCC is computed over STX through ETX, before the BCC itself is appended.
            _bcc = CalculoBCC(_StringFrame.ToArray)

            _StringFrame.Add(_bcc)

            SetFrame(_StringFrame.ToArray)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Checks the frame currently held in the buffer, using the configured protocol.
    ''' </summary>
    Public Function CheckFrame() As EnumFrameError
        Return (CheckFrame(m_myFrameData))
    End Function
    ''' <summary>
    ''' Runs the same sequence of checks as CheckFrame(DataCollection) and returns the same results.
    ''' </summary>
    Public Function CheckFrame_OLD(ByVal myFrameData As DataCollection) As EnumFrameError
        Dim length As Integer
        Dim pos As Integer
        CheckFrame_OLD = EnumFrameError.Unknown

        Try
            pos = 0
            If myFrameData(pos) <> STX Then
                CheckFrame_OLD = EnumFrameError.STX
                Exit Function
            End If

            length = myFrameData.CountElements
            If m_FrameProtocol = EnumProtocolRs232.Addresses Then
                pos = 9
                If myFrameData(pos) = ETX Then
                    If length <> (pos + 2) Then
                        CheckFrame_OLD = EnumFrameError.Length
                        Exit Function
                    End If
                Else
                    If length <> (pos + LENGTH_DATA + 2) Then
                        CheckFrame_OLD = EnumFrameError.Length
                        Exit Function
                    End If
                End If
            Else
                pos = 5
                If myFrameData(pos) = ETX Then
                    If length <> (pos + 2) Then
                        CheckFrame_OLD = EnumFrameError.Length
                        Exit Function
                    End If
                Else
                    If length <> (pos + LENGTH_DATA + 2) Then
                        CheckFrame_OLD = EnumFrameError.Length
                        Exit Function
                    End If
                End If
            End If

            If myFrameData(length - 2) <> ETX Then
                CheckFrame_OLD = EnumFrameError.ETX
                Exit Function
            End If

            If CalculoBCC(myFrameData.GetArray) <> 0 Then
                CheckFrame_OLD = EnumFrameError.BCC
                Exit Function
            End If

            CheckFrame_OLD = EnumFrameError.Ok
        Catch ex As Exception
            CheckFrame_OLD = EnumFrameError.Exception
        End Try

    End Function

    ''' <summary>
    ''' Checks in order: STX at index 0, then the length, then ETX as the second-to-last byte, then
    ''' a zero XOR over the whole frame. The length must be 11 or 16 with addresses and 7 or 12
    ''' without, chosen by whether ETX sits right after the code. The layout comes from
    ''' m_FrameProtocol, not from the bytes, and any exception while reading the collection yields
    ''' Exception.
    ''' </summary>
    Public Function CheckFrame(ByVal myFrameData As DataCollection) As EnumFrameError
        Dim length As Integer
        Dim pos As Integer
        CheckFrame = EnumFrameError.Unknown

        Try
            pos = 0
            If myFrameData(pos) <> STX Then
                CheckFrame = EnumFrameError.STX
                Exit Function
            End If

            length = myFrameData.CountElements
            If m_FrameProtocol = EnumProtocolRs232.Addresses Then
                pos = 9
                ' ETX right after the code means a frame without data, so only the BCC may follow:
                ' 9 + 2 = 11 bytes; otherwise 9 + 5 data + ETX + BCC = 16.
                If myFrameData(pos) = ETX Then
                    If length <> (pos + 2) Then
                        CheckFrame = EnumFrameError.Length
                        Exit Function
                    End If
                Else
                    If length <> (pos + LENGTH_DATA + 2) Then
                        CheckFrame = EnumFrameError.Length
                        Exit Function
                    End If
                End If
            Else
                pos = 5
                If myFrameData(pos) = ETX Then
                    If length <> (pos + 2) Then
                        CheckFrame = EnumFrameError.Length
                        Exit Function
                    End If
                Else
                    If length <> (pos + LENGTH_DATA + 2) Then
                        CheckFrame = EnumFrameError.Length
                        Exit Function
                    End If
                End If
            End If


            ' Also rejects a frame whose length fits but whose ETX position holds another byte,
            ' e.g. a data frame with something other than ETX at index 14.
            If myFrameData(length - 2) <> ETX Then
                CheckFrame = EnumFrameError.ETX
                Exit Function
            End If

            ' A change in any single byte, the BCC included, makes the total XOR nonzero.
            If CalculoBCC(myFrameData.GetArray) <> 0 Then
                CheckFrame = EnumFrameError.BCC
                Exit Function
            End If

            CheckFrame = EnumFrameError.Ok
        Catch ex As Exception
            CheckFrame = EnumFrameError.Exception
        End Try

    End Function

    ''' <summary>
    ''' Validates a byte array and splits it into named fields in ret, recording each field as it is
    ''' accepted and stopping at the first failure, whose offending bytes go under the
    ''' fError-prefixed key. Unlike CheckFrame it ignores m_FrameProtocol and tells from byte 1
    ''' whether the frame carries addresses. ret must not already hold these keys, because
    ''' Dictionary.Add throws on a duplicate key; a Nothing ret is replaced by a new dictionary.
    ''' </summary>
    Public Function CheckDecodeFrame(ByVal myFrameData() As Byte, ByRef ret As Dictionary(Of String, Byte())) As EnumFrameError
        Dim length As Integer
        Dim pos As Integer = 0
        Dim pos1 As Integer = -1
        Dim bAddress As Boolean = False

        Dim vals As New List(Of Byte)

        CheckDecodeFrame = EnumFrameError.Unknown
        If ret Is Nothing Then
            ret = New Dictionary(Of String, Byte())
        End If

        Try
            pos = 0
            vals.Clear()
            ' An empty array throws here and is reported as Exception.
            If myFrameData(pos) <> STX Then
                vals.Add(myFrameData(pos))
                ret.Add(fError & fSTX, vals.ToArray)
                CheckDecodeFrame = EnumFrameError.STX
                Exit Function
            Else
                vals.Add(myFrameData(pos))
                ret.Add(fSTX, vals.ToArray)
            End If

            'BUSCAMOS la posicion del ETX.
            pos1 = -1
            ' Only tests that some ETX exists; pos1 is reused below for the length check, so the
            ' position found here is not used further.
            For i As Integer = 0 To myFrameData.Length - 1
                If myFrameData(i) = ETX Then
                    pos1 = i
                    Exit For
                End If
            Next

            If pos1 < 0 Then
                'no hemos encontrado el ETX
                vals.Clear()
                ret.Add(fError & fETX, vals.ToArray)
                CheckDecodeFrame = EnumFrameError.ETX
                Exit Function
            End If

            pos = 1

            ' Address digits written by EncodeFrame are ASCII 0x30 to 0x39 and never equal the
            ' header values 65, 78, 82 or 87, so a header value in byte 1 means a frame without
            ' addresses.
            If myFrameData(pos) = CONTROL_ACK Or
                    myFrameData(pos) = CONTROL_NAK Or
                    myFrameData(pos) = CONTROL_READ Or
                    myFrameData(pos) = CONTROL_WRITE Then

                'NO lleva direcciones
                bAddress = False

                vals.Clear()
                vals.Add(myFrameData(pos))
                ret.Add(fHEA, vals.ToArray)

            Else
                'Lleva direcciones
                bAddress = True

                ' In the address layout bytes 1-2 are the source, 3-4 the target, and byte 5 must
                ' be one of the header values, otherwise the frame fails with Header.
                vals.Clear()
                ' One two-byte array serves both addresses; ToArray copies vals into a new array
                ' before the buffer is reused, so the stored source bytes are not overwritten.
                Dim valAddress(LENGTH_SOURCE - 1) As Byte

                Array.Copy(myFrameData, pos, valAddress, 0, LENGTH_SOURCE)
                vals.AddRange(valAddress)
                ret.Add(fSOU, vals.ToArray)

                vals.Clear()
                pos = pos + LENGTH_SOURCE
                Array.Copy(myFrameData, pos, valAddress, 0, LENGTH_TARGET)
                vals.AddRange(valAddress)
                ret.Add(fTAR, vals.ToArray)

                vals.Clear()
                pos = pos + LENGTH_TARGET
                Dim valH(LENGTH_HEADER - 1) As Byte
                Array.Copy(myFrameData, pos, valH, 0, LENGTH_HEADER)
                vals.AddRange(valH)

                Select Case myFrameData(pos)
                    Case CONTROL_ACK, CONTROL_NAK, CONTROL_READ, CONTROL_WRITE
                        ret.Add(fHEA, vals.ToArray)
                    Case Else
                        ret.Add(fError & fHEA, vals.ToArray)
                        CheckDecodeFrame = EnumFrameError.Header
                        Exit Function
                End Select

            End If

            ' The length is stored as one byte for the error entry; a frame longer than 255 bytes
            ' makes CByte overflow, and the result is Exception.
            length = myFrameData.Length
            vals.Clear()
            vals.Add(CByte(length))
            If bAddress Then
                ' Same length rule as CheckFrame, but chosen by the detected layout: 11 or 16
                ' bytes with addresses, 7 or 12 without.
                pos1 = 9
                If myFrameData(pos1) = ETX Then
                    If length <> (pos1 + 2) Then
                        ret.Add(fError & EnumFrameError.Length.ToString, vals.ToArray)
                        CheckDecodeFrame = EnumFrameError.Length
                        Exit Function
                    End If
                Else
                    If length <> (pos1 + LENGTH_DATA + 2) Then
                        ret.Add(fError & EnumFrameError.Length.ToString, vals.ToArray)
                        CheckDecodeFrame = EnumFrameError.Length
                        Exit Function
                    End If
                End If
            Else
                pos1 = 5
                If myFrameData(pos1) = ETX Then
                    If length <> (pos1 + 2) Then
                        ret.Add(fError & EnumFrameError.Length.ToString, vals.ToArray)
                        CheckDecodeFrame = EnumFrameError.Length
                        Exit Function
                    End If
                Else
                    If length <> (pos1 + LENGTH_DATA + 2) Then
                        ret.Add(fError & EnumFrameError.Length.ToString, vals.ToArray)
                        CheckDecodeFrame = EnumFrameError.Length
                        Exit Function
                    End If
                End If
            End If

            vals.Clear()
            ' pos still points at the header, 1 without addresses or 5 with them, so the code is
            ' read from bytes 2-4 or 6-8.
            pos = pos + LENGTH_HEADER
            Dim valCode(LENGTH_CODE - 1) As Byte
            Array.Copy(myFrameData, pos, valCode, 0, LENGTH_CODE)
            vals.AddRange(valCode)
            ret.Add(fCOD, vals.ToArray())

            pos = pos + LENGTH_CODE
            ' Without data, ETX follows the code directly; otherwise five data bytes are taken and
            ' ETX must follow them.
            If myFrameData(pos) = ETX Then
                vals.Clear()
                vals.Add(myFrameData(pos))
                ret.Add(fETX, vals.ToArray)

            Else
                vals.Clear()
                Dim valData(LENGTH_DATA - 1) As Byte
                Array.Copy(myFrameData, pos, valData, 0, LENGTH_DATA)
                vals.AddRange(valData)
                ret.Add(fDAT, vals.ToArray)

                pos = pos + LENGTH_DATA
                vals.Clear()
                If myFrameData(pos) = ETX Then
                    vals.Add(myFrameData(pos))
                    ret.Add(fETX, vals.ToArray)

                Else
                    vals.Add(myFrameData(pos))
                    ret.Add(fError & fETX, vals.ToArray)
                    CheckDecodeFrame = EnumFrameError.ETX
                    Exit Function

                End If

            End If

            ' The BCC is the byte after ETX, which the length check has made the last byte; the
            ' XOR over the whole frame is zero only when that byte matches.
            pos = pos + 1
            vals.Clear()
            If CalculoBCC(myFrameData) <> 0 Then
                vals.Add(myFrameData(pos))
                ret.Add(fError & fBCC, vals.ToArray)
                CheckDecodeFrame = EnumFrameError.BCC
                Exit Function
            Else
                vals.Add(myFrameData(pos))
                ret.Add(fBCC, vals.ToArray)
            End If

            CheckDecodeFrame = EnumFrameError.Ok
        Catch ex As Exception
            ret.Add(fError & EnumFrameError.Exception.ToString, New Byte() {})
            CheckDecodeFrame = EnumFrameError.Exception
        End Try

    End Function
    ''' <summary>
    ''' Feeds received bytes through the STX, frame and BCC state machine, continuing from the
    ''' StatusIn and m_myFrameData left by the previous call. Each complete frame is checked by
    ''' CheckDecodeFrame, so frames with and without addresses may be mixed whatever m_FrameProtocol
    ''' says; valid ones are queued with bFrameOK True. With bAddNotCheckedDataToFIFO, rejected
    ''' bytes are gathered and queued as one message with bFrameOK False at each new STX and at the
    ''' end. Returns the errors counted: stray bytes, restarts on STX, rejected frames and bytes
    ''' received in NoConnect.
    ''' </summary>
    Public Function DecodeCheckReceivedData(ByVal Data() As Byte, ByRef MessageFIFO As FIFO_MessagesRs232, Optional ByVal bAddNotCheckedDataToFIFO As Boolean = False) As Integer
        Dim error_count As Integer = 0

        Dim msg As New FIFO_MessagesRs232.Message
        Dim vals As New Dictionary(Of String, Byte())
        Dim bAddress As Boolean = False
        Dim byteNotValidDataFrame As New List(Of Byte)

        Dim val As Byte
        Try

            For Each val In Data
                Select Case StatusIn
                    Case EnumEstadoIn.RxStartSTX

                        ' Bytes gathered as invalid so far are queued before the new frame begins,
                        ' so each invalid message holds what came between two frame starts.
                        If val = STX Then
                            'MessagesOK 
                            If bAddNotCheckedDataToFIFO Then
                                'añadimos el dato no es valido.
                                checkNotValidData(byteNotValidDataFrame, MessageFIFO)
                            End If

                            StatusIn = EnumEstadoIn.RxFrame
                            m_myFrameData.Reset()
                            m_myFrameData.Add(val)
                        Else
                            'Nos quedamos a la espera del STX, de momento no pasa nada
                            StatusIn = EnumEstadoIn.RxStartSTX
                            ' Every byte outside a frame counts as one error, e.g. three stray
                            ' bytes before an STX add 3.
                            error_count = error_count + 1
                            If bAddNotCheckedDataToFIFO Then
                                'añadimos el dato no es valido.
                                If m_myFrameData.CountElements > 0 Then
                                    ' Leftover buffer contents, such as a frame built by
                                    ' EncodeFrame while waiting for STX, are put ahead of the
                                    ' stray byte.
                                    byteNotValidDataFrame.AddRange(m_myFrameData.GetArray)
                                    ' Taken once, not again with each following stray byte.
                                    m_myFrameData.Reset()
                                End If
                                byteNotValidDataFrame.Add(val)
                            End If
                        End If

                    Case EnumEstadoIn.RxFrame
                        ' An ETX always ends the frame body, even at a data position; the next
                        ' byte is then taken as BCC whatever its value.
                        If val = ETX Then
                            StatusIn = EnumEstadoIn.RxBCC
                            m_myFrameData.Add(val)
                        ElseIf val = STX Then
                            'START DE OTRO DATO 
                            error_count = error_count + 1
                            ' An STX inside a frame abandons the partial frame, which is queued as
                            ' invalid, and starts a new frame with this STX.
                            If bAddNotCheckedDataToFIFO Then
                                'añadimos el dato no es valido.
                                If m_myFrameData.CountElements > 0 Then
                                    byteNotValidDataFrame.AddRange(m_myFrameData.GetArray)
                                End If
                                'añadimos el dato no es valido.
                                checkNotValidData(byteNotValidDataFrame, MessageFIFO)
                            End If

                            StatusIn = EnumEstadoIn.RxFrame
                            m_myFrameData.Reset()
                            m_myFrameData.Add(val)
                        Else
                            ' No length limit applies while collecting; bytes are kept until an
                            ' ETX or STX arrives.
                            m_myFrameData.Add(val)
                        End If
                    Case EnumEstadoIn.RxBCC
                        ' The state returns to waiting for STX before the frame is checked, so the
                        ' next byte starts fresh whether the frame passes or not.
                        StatusIn = EnumEstadoIn.RxStartSTX
                        m_myFrameData.Add(val)
                        Dim ba() As Byte = m_myFrameData.GetArray
                        Dim valCode(LENGTH_CODE - 1) As Byte
                        Dim valData(LENGTH_DATA - 1) As Byte
                        vals.Clear()
                        If CheckDecodeFrame(ba, vals) = EnumFrameError.Ok Then
                            Dim result As Byte
                            Dim valSource(LENGTH_SOURCE - 1) As Byte
                            Dim valTarget(LENGTH_TARGET - 1) As Byte
                            Dim iSource As Byte
                            Dim iTarget As Byte
                            ' CheckDecodeFrame adds SOU and TAR only for a frame with addresses,
                            ' so their presence decides the layout here.
                            If vals.ContainsKey(fSOU) And vals.ContainsKey(fTAR) Then
                                'Es un mensaje CON Ids
                                bAddress = True
                                Array.Copy(vals.Item(fSOU), valSource, LENGTH_SOURCE)
                                ' Assigning the two-character text to a Byte parses it as a
                                ' number, e.g. "07" gives 7; non-digit text throws, and the outer
                                ' Catch then resets the buffer and ends processing of the rest of
                                ' Data.
                                iSource = System.Text.Encoding.ASCII.GetString(valSource)
                                Array.Copy(vals.Item(fTAR), valTarget, LENGTH_TARGET)
                                iTarget = System.Text.Encoding.ASCII.GetString(valTarget)
                                result = vals.Item(fHEA)(0)
                                Array.Copy(vals.Item(fCOD), valCode, LENGTH_CODE)
                                ' valData stays all zero when the frame has no data field.
                                If vals.ContainsKey(fDAT) Then
                                    Array.Copy(vals.Item(fDAT), valData, LENGTH_DATA)
                                End If
                            Else
                                'Es un mensaje SIN Ids
                                bAddress = False
                                iSource = 0
                                iTarget = 0
                                result = vals.Item(fHEA)(0)
                                Array.Copy(vals.Item(fCOD), valCode, LENGTH_CODE)
                                If vals.ContainsKey(fDAT) Then
                                    Array.Copy(vals.Item(fDAT), valData, LENGTH_DATA)
                                End If
                            End If
                            msg = New FIFO_MessagesRs232.Message
                            msg.DeviceSource = iSource
                            msg.DeviceTarget = iTarget
                            msg.ControlHeader = result
                            msg.ControlCode = valCode
                            msg.Datos = valData
                            If bAddress Then
                                msg.FrameProtocol = EnumProtocolRs232.Addresses
                            Else
                                msg.FrameProtocol = EnumProtocolRs232.NoAddresses
                            End If

                            ' RawData gets a copy of the whole frame, including STX, ETX and BCC.
                            ReDim msg.RawData(0 To m_myFrameData.CountElements - 1)
                            Array.Copy(m_myFrameData.GetArray, msg.RawData, m_myFrameData.CountElements)

                            msg.bFrameOK = True

                            MessageFIFO.PutMessage(msg)

                        Else
                            ' A rejected frame's bytes are only gathered here; they are queued
                            ' together with later stray bytes at the next STX or at the end of the
                            ' call.
                            error_count = error_count + 1
                            StatusIn = EnumEstadoIn.RxStartSTX
                            If bAddNotCheckedDataToFIFO Then
                                'añadimos el dato no es valido.
                                If m_myFrameData.CountElements > 0 Then
                                    byteNotValidDataFrame.AddRange(m_myFrameData.GetArray)
                                End If
                            End If
                        End If
                        m_myFrameData.Reset()
                    ' Reached in NoConnect: the byte is counted and not examined, even if it is an
                    ' STX, and the state switches to waiting for STX.
                    Case Else
                        error_count = error_count + 1
                        StatusIn = EnumEstadoIn.RxStartSTX
                        If bAddNotCheckedDataToFIFO Then
                            'añadimos el dato no es valido.
                            If m_myFrameData.CountElements > 0 Then
                                byteNotValidDataFrame.AddRange(m_myFrameData.GetArray)
                            End If
                            byteNotValidDataFrame.Add(val)
                        End If
                End Select
            Next val

        Catch ex As Exception
            ' An exception abandons the partial frame and the remaining bytes of Data; StatusIn
            ' keeps the value it had at that point.
            m_myFrameData.Reset()
        End Try

        ' Queues whatever invalid bytes remain; the list is only filled when
        ' bAddNotCheckedDataToFIFO is True, so otherwise nothing is added.
        checkNotValidData(byteNotValidDataFrame, MessageFIFO)

        DecodeCheckReceivedData = error_count

    End Function

    ''' <summary>
    ''' Turns the gathered bytes into one invalid message and empties the list; returns True only
    ''' when a message was queued.
    ''' </summary>
    Private Function checkNotValidData(ByRef byteNotValidDataFrame As List(Of Byte), ByRef MessageFIFO As FIFO_MessagesRs232) As Boolean
        If byteNotValidDataFrame.Count > 0 Then
            addNotValidData(byteNotValidDataFrame.ToArray, MessageFIFO)
            byteNotValidDataFrame.Clear()
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' After Reset only RawData and bFrameOK are set, so the message carries just the raw bytes and
    ''' the invalid flag.
    ''' </summary>
    Private Sub addNotValidData(ByVal byteNotValidDataFrame() As Byte, ByRef MessageFIFO As FIFO_MessagesRs232)
        Dim msg As New FIFO_MessagesRs232.Message
        msg.Reset()
        ReDim msg.RawData(0 To byteNotValidDataFrame.Length - 1)
        Array.Copy(byteNotValidDataFrame, msg.RawData, byteNotValidDataFrame.Length)
        msg.bFrameOK = False

        MessageFIFO.PutMessage(msg)
    End Sub

    ''' <summary>
    ''' Same state machine as DecodeCheckReceivedData, but frames are checked with CheckFrame and
    ''' split at fixed offsets for the configured m_FrameProtocol, so a frame in the other layout
    ''' fails CheckFrame. Invalid buffer contents are queued as a separate message at each event
    ''' rather than gathered. Stray bytes themselves are never queued, only what the frame buffer
    ''' held, and bytes received in NoConnect are neither counted nor queued.
    ''' </summary>
    Public Function DecodeCheckReceivedData_FrameProtocol(ByVal Data() As Byte, ByRef MessageFIFO As FIFO_MessagesRs232, Optional ByVal bAddNotCheckedDataToFIFO As Boolean = False) As Integer
        Dim error_count As Integer = 0

        Dim msg As New FIFO_MessagesRs232.Message

        Dim val As Byte
        Try

            For Each val In Data
                Select Case StatusIn
                    Case EnumEstadoIn.RxStartSTX

                        If val = STX Then
                            'MessagesOK 
                            StatusIn = EnumEstadoIn.RxFrame
                            m_myFrameData.Reset()
                            m_myFrameData.Add(val)
                        Else
                            'Nos quedamos a la espera del STX, de momento no pasa nada
                            StatusIn = EnumEstadoIn.RxStartSTX
                            ' Only the buffer contents are queued; the stray byte itself is
                            ' counted but not kept.
                            If bAddNotCheckedDataToFIFO And m_myFrameData.CountElements > 0 Then
                                'añadimos el dato no es valido.
                                msg = New FIFO_MessagesRs232.Message
                                ReDim msg.RawData(0 To m_myFrameData.CountElements - 1)
                                Array.Copy(m_myFrameData.GetArray, msg.RawData, m_myFrameData.CountElements)
                                msg.bFrameOK = False
                                MessageFIFO.PutMessage(msg)
                            End If
                            error_count = error_count + 1
                        End If

                    Case EnumEstadoIn.RxFrame
                        If val = ETX Then
                            StatusIn = EnumEstadoIn.RxBCC
                            m_myFrameData.Add(val)
                        ElseIf val = STX Then
                            'START DE OTRO DATO 
                            If bAddNotCheckedDataToFIFO And m_myFrameData.CountElements > 0 Then
                                'añadimos el dato no es valido.
                                msg = New FIFO_MessagesRs232.Message
                                ReDim msg.RawData(0 To m_myFrameData.CountElements - 1)
                                Array.Copy(m_myFrameData.GetArray, msg.RawData, m_myFrameData.CountElements)
                                msg.bFrameOK = False
                                MessageFIFO.PutMessage(msg)
                            End If
                            error_count = error_count + 1
                            StatusIn = EnumEstadoIn.RxFrame
                            m_myFrameData.Reset()
                            m_myFrameData.Add(val)
                        Else
                            m_myFrameData.Add(val)
                        End If
                    Case EnumEstadoIn.RxBCC
                        StatusIn = EnumEstadoIn.RxStartSTX
                        m_myFrameData.Add(val)
                        Dim ba() As Byte
                        Dim valCode(LENGTH_CODE - 1) As Byte
                        Dim valData(LENGTH_DATA - 1) As Byte
                        ' CheckFrame has confirmed STX, length, ETX position and BCC for the
                        ' configured layout, which makes the fixed offsets below valid.
                        If CheckFrame(m_myFrameData) = EnumFrameError.Ok Then
                            Dim result As Byte
                            Dim valSource(LENGTH_SOURCE - 1) As Byte
                            Dim valTarget(LENGTH_TARGET - 1) As Byte
                            Dim iSource As Byte
                            Dim iTarget As Byte
                            ba = m_myFrameData.GetArray
                            If m_FrameProtocol = EnumProtocolRs232.Addresses Then
                                'Es un mensaje CON Ids
                                Array.Copy(ba, 1, valSource, 0, LENGTH_SOURCE)
                                iSource = System.Text.Encoding.ASCII.GetString(valSource)
                                Array.Copy(ba, 3, valTarget, 0, LENGTH_TARGET)
                                iTarget = System.Text.Encoding.ASCII.GetString(valTarget)
                                result = ba(5)
                                Array.Copy(ba, 6, valCode, 0, LENGTH_CODE)
                                If ba(9) <> ETX Then
                                    Array.Copy(ba, 9, valData, 0, LENGTH_DATA)
                                End If
                            Else
                                'Es un mensaje SIN Ids
                                iSource = 0
                                iTarget = 0
                                ' Layout without addresses: header 1, code 2-4, and data 5-9
                                ' unless ETX sits at 5.
                                result = ba(1)
                                Array.Copy(ba, 2, valCode, 0, LENGTH_CODE)
                                If ba(5) <> ETX Then
                                    Array.Copy(ba, 5, valData, 0, LENGTH_DATA)
                                End If
                            End If
                            msg = New FIFO_MessagesRs232.Message
                            msg.DeviceSource = iSource
                            msg.DeviceTarget = iTarget
                            msg.ControlHeader = result
                            msg.ControlCode = valCode
                            msg.Datos = valData
                            msg.FrameProtocol = m_FrameProtocol

                            ReDim msg.RawData(0 To m_myFrameData.CountElements - 1)
                            Array.Copy(m_myFrameData.GetArray, msg.RawData, m_myFrameData.CountElements)

                            msg.bFrameOK = True

                            MessageFIFO.PutMessage(msg)

                        Else
                            StatusIn = EnumEstadoIn.RxStartSTX
                            If bAddNotCheckedDataToFIFO And m_myFrameData.CountElements > 0 Then
                                'añadimos el dato no es valido.
                                msg = New FIFO_MessagesRs232.Message
                                ReDim msg.RawData(0 To m_myFrameData.CountElements - 1)
                                Array.Copy(m_myFrameData.GetArray, msg.RawData, m_myFrameData.CountElements)
                                msg.bFrameOK = False
                                MessageFIFO.PutMessage(msg)
                            End If
                            error_count = error_count + 1
                        End If
                        m_myFrameData.Reset()
                    Case Else
                        ' A byte received in NoConnect is skipped without counting; the following
                        ' byte is then examined for STX.
                        StatusIn = EnumEstadoIn.RxStartSTX
                End Select
            Next val

        Catch ex As Exception
            ' Abandons the partial frame; the bytes of Data after the failing one are not
            ' processed.
            m_myFrameData.Reset()
        End Try

        DecodeCheckReceivedData_FrameProtocol = error_count

    End Function

#End Region 'frame functions

End Class
