''' <summary>
''' Opens the program's port settings dialog as a calling program would, and prints the port
''' settings it ends with. The dialog keeps them between runs.
''' </summary>
Module Program

    <STAThread>
    Sub Main()
        Using dialog As New RobotControl.FormPortConfig
            dialog.ShowDialog()
            For Each setting As String In dialog.ControlPortConfig.PortConfigSettings
                Console.WriteLine(setting)
            Next
        End Using
    End Sub

End Module
