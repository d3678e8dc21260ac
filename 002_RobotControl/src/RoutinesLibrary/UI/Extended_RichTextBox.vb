Imports System.Runtime.InteropServices

Namespace RoutinesLibrary.UI
''' <summary>
''' Classe derivata da RichTextBox per controllare gli spostamenti della vertical scroll bar
''' </summary>
Public Class Extended_RichTextBox
    Inherits RichTextBox
    Private Const WM_USER = &H400
    ''' <summary>
    ''' Rich edit scroll messages are offsets from WM_USER, e.g. &amp;H400 + 221 = &amp;H4DD for
    ''' EM_GETSCROLLPOS.
    ''' </summary>
    Private Const EM_GETSCROLLPOS = (WM_USER + 221)
    Private Const EM_SETSCROLLPOS = (WM_USER + 222)
    Private m_pointVScroll As New Point

    <DllImport("user32.dll", EntryPoint:="SendMessageW", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
   Public Shared Function SendMessage(hWnd As IntPtr, msg As Integer, wParam As Integer, ByRef lParam As Point) As Integer
    End Function

    Public Function getVScrollPoint() As Point
        ' get the current scroll location
        Dim pointVScroll As Point
        ' The window fills the Point through the ByRef lParam, and the result is also kept in
        ' m_pointVScroll.
        SendMessage(Me.Handle, EM_GETSCROLLPOS, 0, pointVScroll)
        ' update local variable
        m_pointVScroll = pointVScroll
        Return pointVScroll
    End Function

    Public Sub setVScrollPoint(ByVal pointVScroll As Point)
        ' set the current scroll location
        SendMessage(Me.Handle, EM_SETSCROLLPOS, 0, New Point(pointVScroll.X, pointVScroll.Y))
        ' update local variable
        m_pointVScroll = pointVScroll
    End Sub

    Public Sub AppendTextFC(ByVal text As String, ByVal foreColor As Color, Optional ByVal HAlign As HorizontalAlignment = HorizontalAlignment.Left)
        ' The appended text is selected and coloured once it is in: Mono does not give text
        ' appended at the caret the colour set there. The alignment is set at the caret, at the end,
        ' and only when it changes: Mono lays out the whole log again for each one set.
        Dim start As Integer = TextLength
		AppendText(text)
		[Select](start, TextLength - start)
		SelectionColor = foreColor
		[Select](TextLength, 0)
		If SelectionAlignment <> HAlign Then SelectionAlignment = HAlign
		' Restore the control's colour so text typed or appended later does not inherit it.
		SelectionColor = Me.ForeColor
	End Sub
	Public Sub AppendTextBC(ByVal text As String, ByVal backColor As Color, Optional ByVal HAlign As HorizontalAlignment = HorizontalAlignment.Left)
        Dim start As Integer = TextLength
        AppendText(text)
        [Select](start, TextLength - start)
        SelectionBackColor = backColor
        [Select](TextLength, 0)
        If SelectionAlignment <> HAlign Then SelectionAlignment = HAlign
		SelectionBackColor = Me.BackColor
	End Sub
	Public Sub AppendTextFBC(ByVal text As String, ByVal foreColor As Color, ByVal backColor As Color, Optional ByVal HAlign As HorizontalAlignment = HorizontalAlignment.Left)
        Dim start As Integer = TextLength
        AppendText(text)
        [Select](start, TextLength - start)
        SelectionColor = foreColor
        SelectionBackColor = backColor
        [Select](TextLength, 0)
        If SelectionAlignment <> HAlign Then SelectionAlignment = HAlign
		SelectionColor = Me.ForeColor
		SelectionBackColor = Me.BackColor
        End Sub
End Class
End Namespace
