''' <summary>
''' Collects bytes one at a time in an untyped list behind a Byte-typed indexer and later hands them
''' back as one fixed array. Reset empties the list so the same instance can be reused, and
''' CountElements and Empty report the current size.
''' </summary>
Friend Class DataCollection
    Inherits CollectionBase

    Friend Sub New()
        MyBase.InnerList.Clear()
    End Sub

    Default Friend Property Item(ByVal index As Integer) As Byte
        Get
            Return CType(MyBase.InnerList(index), Byte)
        End Get
        Set(ByVal value As Byte)
            MyBase.InnerList(index) = value
        End Set
    End Property

    Friend Function Add(ByVal value As Byte) As Integer
        Return InnerList.Add(value)
    End Function

    Friend Overloads Sub Reset()
        MyBase.InnerList.Clear()
    End Sub

    Friend ReadOnly Property GetArray() As Byte()
        Get
            Dim i As Integer 'index of array
            Dim arrayBuffer As Byte()
            ' With no elements the upper bound is -1, which gives an empty array rather than an
            ' error.
            ReDim arrayBuffer(CountElements - 1)
            i = 0
            For Each o As Byte In MyBase.InnerList
                ' Reads by position through the indexer instead of using o; both walk the list in
                ' order, so element i lands in slot i.
                arrayBuffer(i) = Me.Item(i)
                i = i + 1
            Next o
            Return arrayBuffer
        End Get
    End Property

    Friend ReadOnly Property CountElements() As Integer
        Get
            Return MyBase.InnerList.Count
        End Get
    End Property

    Friend ReadOnly Property Empty() As Boolean
        Get
            If CountElements = 0 Then
                Empty = True
            Else
                Empty = False
            End If
        End Get
    End Property

End Class
