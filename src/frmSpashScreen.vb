''' <summary>
''' Shows a splash screen whose labels depend on m_AppZenlenor and display the product version, then
''' closes on the first timer tick while bolClose is true. Pressing F10 sets bolClose false while
''' the modal frmMSQLConfig dialog is open, so the timer cannot close the splash behind it.
''' </summary>
Public Class frmSpashScreen

    Public bolClose As Boolean = True

    Private Sub frmSpashScreen_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Windows.Forms.Keys.F10 Then

            bolClose = False
            frmMSQLConfig.ShowDialog()
            frmMSQLConfig.Dispose()
            bolClose = True

        End If

    End Sub

    Private Sub frmSpashScreen_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If m_AppZenlenor = True Then
            lblTitolo.Text = "Zenlenor PM Service"
            lblText.Text = "Attivazione servizio ZenlenorSync in corso..."
        End If

        lblVersione.Text = "Versione: " & Application.ProductVersion

    End Sub

    Private Sub tTimer_Tick(sender As Object, e As EventArgs) Handles tTimer.Tick
        If bolClose Then
            tTimer.Enabled = False
            Me.Close()
        End If
    End Sub

End Class
