Namespace My.Resources

    ''' <summary>
    ''' The sniffer's strings, read from Resources.resx.
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("RobotSnifferDLL.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property SnifferStatusLabel() As String
            Get
                Return ResourceManager.GetString("SnifferStatusLabel")
            End Get
        End Property

        Friend ReadOnly Property SnifferStatusLabel_Active() As String
            Get
                Return ResourceManager.GetString("SnifferStatusLabel_Active")
            End Get
        End Property

        Friend ReadOnly Property SnifferStatusLabel_Inactive() As String
            Get
                Return ResourceManager.GetString("SnifferStatusLabel_Inactive")
            End Get
        End Property
    End Module
End Namespace
