''' <summary>
''' Runs one SearchConnectUSB over every serial port, with the default port settings, and passes
''' its events on.
''' </summary>
Friend Class SearchDevicesUSB

    Private WithEvents m_SearchConnectUSB As SearchConnectUSB

    Public Event NewConnection(ByRef connectionData As CConnectionData)
    Public Event Action(ByVal sAction As String)

    Friend Sub New(ByVal iSearchRepeat As Integer)
        m_SearchConnectUSB = New SearchConnectUSB(Me)
        m_SearchConnectUSB.StartSearch("", New RoutinesLibrary.IO.SerialPortConfig, iSearchRepeat)
    End Sub

    Friend Sub Eraser()
        m_SearchConnectUSB.Eraser()
        m_SearchConnectUSB = Nothing
    End Sub

    Private Sub SearchConnectUSB_NewConnection(ByRef connectionData As CConnectionData) Handles m_SearchConnectUSB.NewConnection
        RaiseEvent NewConnection(connectionData)
    End Sub

    Private Sub SearchConnectUSB_Action(ByVal sAction As String) Handles m_SearchConnectUSB.Action
        RaiseEvent Action(sAction)
    End Sub

End Class
