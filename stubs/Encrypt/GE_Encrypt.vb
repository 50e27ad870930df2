' Stand-in for the outside Encrypt library, which can't be had here: only Decrypt_Txt, which
' really decrypts Base64 text of AES-128-CBC (PKCS7) made with the key and IV below, e.g.
' echo -n 'text' | openssl enc -aes-128-cbc -K 44616C72656E6978456E637279707421 -iv 53544C5365727669636F57656249563F -base64
Public Class GE_Encrypt
    Private Shared ReadOnly _Clv() As Byte = Text.Encoding.ASCII.GetBytes("DalrenixEncrypt!")
    Private Shared ReadOnly _VctIni() As Byte = Text.Encoding.ASCII.GetBytes("STLServicoWebIV?")

    Public Shared Function Decrypt_Txt(ByVal Txt As String) As String
        Using Aes As Security.Cryptography.Aes = Security.Cryptography.Aes.Create()
            Dim Dats() As Byte = Convert.FromBase64String(Txt)

            Return Text.Encoding.UTF8.GetString(Aes.CreateDecryptor(_Clv, _VctIni).TransformFinalBlock(Dats, 0, Dats.Length))
        End Using
    End Function
End Class
