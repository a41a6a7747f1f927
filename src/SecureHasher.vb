Public Class SecureHasher

    ''' <summary>
    ''' Liefert den SHA-1 Hash (Secure Hash Algorithm) der UTF-8 Bytes eines Textes als 40 Hex-Ziffern in Großbuchstaben
    ''' </summary>
    Public Shared Function SecureHash(ByVal Text As String) As String
        Using sha As System.Security.Cryptography.SHA1 = System.Security.Cryptography.SHA1.Create()
            Return BitConverter.ToString(sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(Text))).Replace("-", "")
        End Using
    End Function

End Class
