Namespace RoutinesLibrary.Data.DataType
''' <summary>
''' Byte arrays as text: space-separated upper-case hex pairs, decimal numbers or ASCII.
''' </summary>
Public Class StringUtils

    ''' <summary>
    ''' Delegates to the range overload over the whole array; Data must not be Nothing, since its
    ''' Length is read first.
    ''' </summary>
    Public Function bytesToHexa(ByVal Data() As Byte) As String
        Return bytesToHexa(Data, 0, Data.Length)
    End Function

    ''' <summary>
    ''' Skip and Take stop at the array's end, so a Start or Count beyond it shortens the text
    ''' instead of throwing. For example, bytes 10 and 255 give "0A FF".
    ''' </summary>
    Public Function bytesToHexa(ByVal Data() As Byte, ByVal Start As Integer, ByVal Count As Integer) As String
        Return String.Join(" ", Data.Skip(Start).Take(Count).Select(Function(b) b.ToString("X2")))
    End Function

    ''' <summary>
    ''' Decimal form without padding: bytes 7 and 200 give "7 200". An empty array gives an empty
    ''' string.
    ''' </summary>
    Public Function bytesToNum(ByVal Data() As Byte) As String
        Return String.Join(" ", Data.Select(Function(b) b.ToString()))
    End Function

    ''' <summary>
    ''' Bytes above 127 decode as '?'.
    ''' </summary>
    Public Shared Function ByteArrayToASCIIString(ByVal Data() As Byte) As String
        Return System.Text.Encoding.ASCII.GetString(Data)
    End Function

End Class
End Namespace
