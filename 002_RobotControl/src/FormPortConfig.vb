Partial Public Class FormPortConfig

    '2011.01.26. V1.0.2.0. Salvo de forma definitiva el config de puerto.
    Dim m_ctrlPortConf As ControlPortConfig = Nothing
    ''' <summary>
    ''' The tabs choice is passed to the hosted ControlPortConfig, which is placed inside
    ''' panelPortConfig.
    ''' </summary>
    Public Sub New(Optional ByVal tabs As ControlPortConfig.enumShowTab = ControlPortConfig.enumShowTab.All)
        ' Llamada necesaria para el Diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        m_ctrlPortConf = New ControlPortConfig(tabs)
        Me.panelPortConfig.Controls.Add(m_ctrlPortConf)


    End Sub

    Private Sub FormPortConfig_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        myLoadSettings()

    End Sub
    Private Sub FormPortConfig_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Settings are saved whenever the form closes, however it is closed.
        mySaveSettings()
    End Sub
    Private Sub myLoadSettings()
        ' Save settings only in user.config file
        ' intenta leer la configuración del usuario, si no existe, salva los valores 
        ' por defecto (primera vez que ejecuta la aplicación) llamando a la propiedad settings del proyecto
        If My.Settings.UpdateSettings Then
            My.Settings.Upgrade()
            My.Settings.UpdateSettings = False
            My.Settings.Save()
        End If
        Try
            ' An empty stored list leaves the control's own values, and read errors are ignored.
            If My.Settings.PortConfig.Count > 0 Then
                m_ctrlPortConf.PortConfigSettings = My.Settings.PortConfig
            End If

        Catch ex As Exception
        End Try
    End Sub
    Private Sub mySaveSettings()
        Try
            ' An empty list is never saved, so the stored settings are not replaced with nothing.
            If m_ctrlPortConf.PortConfigSettings.Count > 0 Then
                My.Settings.PortConfig = m_ctrlPortConf.PortConfigSettings
                My.Settings.Save()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public ReadOnly Property ControlPortConfig() As ControlPortConfig
        Get
            Return m_ctrlPortConf
        End Get
    End Property
End Class
