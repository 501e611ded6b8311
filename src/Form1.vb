''' <summary>
''' A login dialog: loading it routes every server-certificate check in the application domain to
''' CheckCertificate, which accepts a clean certificate and otherwise asks the user. OK calls
''' Connect on aClient, which the caller must set beforehand, and closes the dialog with OK only
''' when Connect does not throw.
''' </summary>
Public Class Form1
    Public aClient As VIClient.VIClient

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Ask the user about a server certificate that has a problem
        ServicePointManager.ServerCertificateValidationCallback = AddressOf CheckCertificate
    End Sub

    Private Function CheckCertificate(ByVal sender As Object, ByVal certificate As X509Certificate, ByVal chain As X509Chain, ByVal sslPolicyErrors As SslPolicyErrors) As Boolean
        If sslPolicyErrors = SslPolicyErrors.None Then
            Return True
        End If
        ' A No answer makes the handshake fail, so Connect throws a trust error that cmdOK_Click
        ' then shows.
        Return MsgBox("The server's certificate has a problem: " + sslPolicyErrors.ToString + vbCrLf + "Connect anyway?", MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation) = MsgBoxResult.Yes
    End Function

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Stay open for another try when the connection or login fails
        Try
            aClient.Connect(txtServer.Text, txtUserName.Text, txtPassword.Text)
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub
End Class
