Imports Xunit

Public Class CriptografiaTests
    ''' <summary>
    ''' Un valor hecho con la linea de openssl del README (clave "clave").
    ''' </summary>
    <Fact>
    Public Sub DesencriptaValorDeOpenssl()
        Dim cripto As New Brivitia.Ayudantes.Criptografia
        Assert.Equal("secreto", cripto.DecryptString128Bit("S4SrE/Zc4X8u9TN1SRpphA==", "clave"))
        Assert.ThrowsAny(Of Exception)(Function() cripto.DecryptString128Bit("S4SrE/Zc4X8u9TN1SRpphA==", "otra"))
    End Sub
End Class
