Imports System.Windows.Forms

''' <summary>
''' Closes every open form, so the tool ends straight from the welcome screen.
''' </summary>
Public Class wfLogin

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Application.Exit()
    End Sub

    Private Sub wfLogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub btnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        Dim f As New ZENLARO

        f.Show()
        Me.Close()

    End Sub

    Private Sub txtclave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyData = Keys.Enter Then
            ' Pressing Enter behaves like clicking ACCEDER.
            btnLogin_Click(btnLogin, Nothing)
        End If

    End Sub

End Class
