''' <summary>
''' Requests waiting for their reply, keyed by the stream number that the send returned.
''' </summary>
Friend Class MessageHashtable

    Private m_Table As New Hashtable

    Friend Class Message
        Friend CommandStr As String = ""
        Friend Device As Byte
        Friend Datos() As Byte = {}
    End Class

    Friend Sub PutMessage(ByVal NumStream As UInteger, ByVal NewMessage As Message)
        SyncLock m_Table
            m_Table(NumStream) = NewMessage
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns False and leaves the message as it was when no request has that stream number.
    ''' </summary>
    Friend Function ReadMessage(ByVal NumStream As UInteger, ByRef StoredMessage As Message) As Boolean
        SyncLock m_Table
            If Not m_Table.ContainsKey(NumStream) Then Return False
            StoredMessage = CType(m_Table(NumStream), Message)
            Return True
        End SyncLock
    End Function

    Friend Sub RemoveMessage(ByVal NumStream As UInteger)
        SyncLock m_Table
            m_Table.Remove(NumStream)
        End SyncLock
    End Sub

    Friend Sub Reset()
        SyncLock m_Table
            m_Table.Clear()
        End SyncLock
    End Sub

End Class
