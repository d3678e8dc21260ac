''' <summary>
''' The sniffer as the program reaches it: one FormSniffer, told which ports are already connected
''' before it loads, and a test feed of frames from the program.
''' </summary>
Public Class clsSniffer

    Private m_FormSniffer As FormSniffer = Nothing

    Public Sub Show(ByVal bTestShowingData As Boolean)
        If m_FormSniffer Is Nothing Then
            m_FormSniffer = New FormSniffer(bTestShowingData)
            m_FormSniffer.AlreadyConnectedCOMs(New List(Of String)(My.Computer.Ports.SerialPortNames))
        End If
        If bTestShowingData Then m_FormSniffer.TestSniffer_Init()
        m_FormSniffer.Show()
    End Sub

    Public Sub Test_DataReceived(ByVal sCOM As String, ByVal Data() As Byte)
        m_FormSniffer.TestSniffer_DataReceived(sCOM, Data)
    End Sub

End Class
