''' <summary>
''' Encrypts the first text box's text into the second on button click.
''' </summary>
Public Class frmTestCrypto

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        TextBox2.Text = CryptoHandler.Encrypt(TextBox1.Text, "CRYPTO_KEY_PLACEHOLDER")
    End Sub
End Class
