Imports System.Security.Cryptography
Imports System.Text

Namespace Global.Brivitia.Ayudantes
    ''' <summary>
    ''' Desencripta los valores de la configuracion: AES-128 CBC, relleno PKCS7, llave = MD5 del
    ''' texto de la clave (UTF-8), vector inicial de 16 bytes en cero, texto en Base64.
    ''' </summary>
    Public Class Criptografia
        ''' <summary>
        ''' Devuelve el texto original del valor encriptado en Base64
        ''' </summary>
        ''' <param name="texto">Valor encriptado en Base64</param>
        ''' <param name="clave">Texto de la clave</param>
        Public Function DecryptString128Bit(ByVal texto As String, ByVal clave As String) As String
            Using md5 As MD5 = MD5.Create(), aes As Aes = Aes.Create()
                aes.KeySize = 128
                aes.Mode = CipherMode.CBC
                aes.Padding = PaddingMode.PKCS7
                aes.Key = md5.ComputeHash(Encoding.UTF8.GetBytes(clave))
                aes.IV = New Byte(15) {}
                Dim datos = Convert.FromBase64String(texto)
                Using desencriptador = aes.CreateDecryptor()
                    Return Encoding.UTF8.GetString(desencriptador.TransformFinalBlock(datos, 0, datos.Length))
                End Using
            End Using
        End Function
    End Class
End Namespace
