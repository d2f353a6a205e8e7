Imports System.Security.Cryptography
Imports System.Text

' Encrypts a text for ConfigDoc.InfoKey: its UTF-8 bytes with AES-256-CBC (PKCS7), keyed by the
' SHA-256 hash of the UTF-8 key, a random 16-byte IV written before the cipher text, all in Base64.
Public Class cls2004Criptar
    Public Valido As Boolean
    Public Texto As String

    Public Sub DoEncrypta(ByVal sTexto As String, ByVal sChave As String)
        Valido = False
        Texto = ""
        Try
            Using _aes As Aes = Aes.Create(), _sha As SHA256 = SHA256.Create()
                _aes.Key = _sha.ComputeHash(Encoding.UTF8.GetBytes(sChave))
                Dim _dados() As Byte = Encoding.UTF8.GetBytes(sTexto)
                Dim _cifra() As Byte = _aes.CreateEncryptor().TransformFinalBlock(_dados, 0, _dados.Length)
                Texto = Convert.ToBase64String(_aes.IV.Concat(_cifra).ToArray())
                Valido = True
            End Using
        Catch ex As Exception
            ' Valido stays False.
        End Try
    End Sub

End Class
