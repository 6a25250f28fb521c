''' <summary>
''' At startup, shows the SalvarImagem window first, then the RecuperarImagem window.
''' </summary>
Class Application

    Private Sub Application_Startup(ByVal sender As System.Object, ByVal e As System.Windows.StartupEventArgs)
        My.Windows.SalvarImagem.Show()
        My.Windows.RecuperarImagem.Show()
    End Sub

End Class
