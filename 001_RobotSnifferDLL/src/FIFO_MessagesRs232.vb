''' <summary>
''' Keeps RS-232 frames as Message objects in first-in, first-out order. PutMessage appends a frame,
''' GetMessage removes the oldest, and ReadMessage returns the oldest without removing it. When the
''' queue is empty, both reads return a new Message with zero bytes, empty arrays, Unknown protocol
''' and bFrameOK False, so callers can check that flag instead of catching an exception.
''' </summary>
Friend Class FIFO_MessagesRs232
    Private CollectionMessage As Queue

    Friend Sub New()
        CollectionMessage = New Queue
    End Sub
    Friend Sub New(ByVal NewMessage As Message)
        CollectionMessage = New Queue
        CollectionMessage.Enqueue(NewMessage)
    End Sub

    Friend Sub PutMessage(ByVal NewMessage As Message)
        CollectionMessage.Enqueue(NewMessage)
    End Sub
    Friend Function GetMessage() As Message
        Dim mOutput As New Message
        ' Dequeue throws on an empty Queue, so the count is checked first. When a frame is
        ' waiting, the Message created above is replaced.
        If Me.Number > 0 Then
            mOutput = CType(CollectionMessage.Dequeue, Message)
        Else
            mOutput.DeviceSource = 0
            mOutput.DeviceTarget = 0
            mOutput.ControlHeader = 0
            mOutput.ControlCode = New Byte() {}
            mOutput.Datos = New Byte() {}
            mOutput.FrameProtocol = clsFrameRs232.EnumProtocolRs232.Unknown
            mOutput.bFrameOK = False
            mOutput.RawData = New Byte() {}
        End If
        Return mOutput
    End Function
    Friend Function ReadMessage() As Message
        Dim mOutput As New Message
        If Me.Number > 0 Then
            ' Peek returns the object still held in the queue, so any change made to it also shows
            ' in the later GetMessage result.
            mOutput = CType(CollectionMessage.Peek, Message)
        Else
            mOutput.DeviceSource = 0
            mOutput.DeviceTarget = 0
            mOutput.ControlHeader = 0
            mOutput.ControlCode = New Byte() {}
            mOutput.Datos = New Byte() {}
            mOutput.FrameProtocol = clsFrameRs232.EnumProtocolRs232.Unknown
            mOutput.bFrameOK = False
            mOutput.RawData = New Byte() {}
        End If
        Return mOutput
    End Function

    Friend ReadOnly Property Number() As Integer
        Get
            Return CollectionMessage.Count
        End Get
    End Property
    ''' <summary>
    ''' Returns the inner queue itself, so enqueuing or clearing through it changes this FIFO
    ''' directly.
    ''' </summary>
    Public ReadOnly Property GetTable() As Queue
        Get
            Return CollectionMessage
        End Get
    End Property

    Friend Sub Reset()
        CollectionMessage.Clear()
    End Sub

    Public Class Message
        Friend DeviceSource As Byte
        Friend DeviceTarget As Byte
        Friend ControlHeader As Byte
        Friend ControlCode() As Byte
        Friend Datos() As Byte
        Friend FrameProtocol As clsFrameRs232.EnumProtocolRs232
        Friend bFrameOK As Boolean
        Friend RawData() As Byte

        Sub New()
            Reset()
        End Sub
        Sub Reset()
            DeviceSource = 0
            DeviceTarget = 0
            ControlHeader = 0
            ' ReDim with an upper bound of -1 leaves zero-length arrays instead of Nothing.
            ReDim ControlCode(-1)
            ReDim Datos(-1)
            FrameProtocol = clsFrameRs232.EnumProtocolRs232.Unknown
            ' A new Message starts as OK; the empty-queue placeholder is the only one shown set to
            ' False.
            bFrameOK = True
            ReDim RawData(-1)
        End Sub

    End Class
End Class
