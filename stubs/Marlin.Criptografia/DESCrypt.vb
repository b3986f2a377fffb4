' Stand-in for the maker's Marlin.Criptografia library, which can't be had here: real DES
' (System.Security.Cryptography) with a key of its own, the ciphertext as Base64 text.
Imports System.Security.Cryptography
Imports System.Text

Namespace Marlin
    Public Class DESCrypt
        Private ReadOnly Chave As Byte() = Encoding.ASCII.GetBytes("Ev1m@il!")

        Public Function Encrypt(texto As String) As String
            Using oDes = DES.Create()
                oDes.Key = Chave
                Return Convert.ToBase64String(oDes.EncryptCbc(Encoding.UTF8.GetBytes(texto), Chave))
            End Using
        End Function

        Public Function Decrypt(texto As String) As String
            Using oDes = DES.Create()
                oDes.Key = Chave
                Return Encoding.UTF8.GetString(oDes.DecryptCbc(Convert.FromBase64String(texto), Chave))
            End Using
        End Function
    End Class
End Namespace
