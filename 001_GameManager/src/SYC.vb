''' <summary>
''' Symmetric decryption of the stored account password: a base64 value, encrypted with the
''' chosen provider, whose key is the given text cut or padded with spaces to the provider's
''' key size; the IV is the same bytes as the key.
''' </summary>
Public Class SYC
    Public Enum SymmProvEnum
        DES
    End Enum

    Private Provider As Security.Cryptography.SymmetricAlgorithm

    Public Sub SymmProv(ByVal NetSelected As SymmProvEnum)
        Select Case NetSelected
            Case SymmProvEnum.DES
                Provider = New Security.Cryptography.DESCryptoServiceProvider
        End Select
    End Sub

    Public Function DESDecrypt(ByVal Source As String, ByVal Key As String) As String
        Dim Data() As Byte = Convert.FromBase64String(Source)
        Dim KeyBytes() As Byte = Text.Encoding.ASCII.GetBytes(Left(Key.PadRight(Provider.KeySize \ 8), Provider.KeySize \ 8))
        Using Decryptor As Security.Cryptography.ICryptoTransform = Provider.CreateDecryptor(KeyBytes, KeyBytes)
            Return Text.Encoding.UTF8.GetString(Decryptor.TransformFinalBlock(Data, 0, Data.Length))
        End Using
    End Function
End Class
