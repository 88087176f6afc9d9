Imports Xunit
Imports ValvoVex.Configuration
Imports ValvoVex.Mails

''' <summary>
''' MailSender contra el servidor SMTP de aiosmtpd que levanta pruebas.sh; lo recibido queda en el
''' Maildir de la variable BUZON.
''' </summary>
Public Class MailSenderTests
    Private Shared Function Recibido(marca As String) As String
        Dim carpeta = IO.Path.Combine(Environment.GetEnvironmentVariable("BUZON"), "new")
        For intento = 1 To 50
            For Each archivo In IO.Directory.GetFiles(carpeta)
                Dim texto = IO.File.ReadAllText(archivo)
                If texto.Contains(marca) Then Return texto
            Next
            Threading.Thread.Sleep(100)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' El informe con error y el solo informativo: prefijo del asunto, fecha y cuerpo al nivel.
    ''' </summary>
    <Fact>
    Public Sub EnviaInformeConPrefijoYFecha()
        ServiceConfig.ResetInstacia("ServiceConfig.xml")
        Dim marca = Guid.NewGuid().ToString("N")
        Dim conError As New MensajeMail With {.Asunto = "Respaldo " & marca & " {0:yyyy-MM-dd}"}
        conError.AgregarContenido("copiado", TraceEventType.Information).AgregarContenido("sin espacio", TraceEventType.Error)
        Call New MailSender().SendMail(conError, TraceEventType.Error, False)
        Dim correo = Recibido(marca)
        Assert.Contains("Subject: ERROR - Respaldo " & marca & " " & Today.ToString("yyyy-MM-dd"), correo)
        Assert.Contains("ERROR - " & Today.ToString("dd/MM/yyyy"), correo)
        Assert.Contains(" - sin espacio", correo)
        Assert.DoesNotContain("copiado", correo)
        Assert.Contains("To: admin@localhost", correo)

        Dim marca2 = Guid.NewGuid().ToString("N")
        Dim exitoso As New MensajeMail With {.Asunto = "Respaldo " & marca2}
        exitoso.AgregarContenido("copiado")
        Call New MailSender().SendMail(exitoso, TraceEventType.Information, True)
        correo = Recibido(marca2)
        Assert.Contains("Subject: EXITOSO - Respaldo " & marca2, correo)
        Assert.Contains("copiado", correo)
        Assert.Contains("text/html", correo)
    End Sub

    ''' <summary>
    ''' Con adjunto, y con la clave guardada en claro en lugar de encriptada.
    ''' </summary>
    <Fact>
    Public Sub EnviaConAdjuntoYClaveEnClaro()
        ServiceConfig.ResetInstacia("ServiceConfig.xml").Mail.Pwd = "clave en claro"
        Dim marca = Guid.NewGuid().ToString("N")
        Dim adjunto = New Net.Mail.Attachment(New IO.MemoryStream(Text.Encoding.ASCII.GetBytes("contenido " & marca)), "respaldo.txt")
        Call New MailSender().SendMail("Adjunto " & marca, "cuerpo", adjunto, False)
        Dim correo = Recibido(marca)
        Assert.Contains("Subject: Adjunto " & marca, correo)
        Assert.Contains("respaldo.txt", correo)
        Assert.Contains(Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("contenido " & marca)), correo)
        ServiceConfig.ResetInstacia("ServiceConfig.xml")
    End Sub

    ''' <summary>
    ''' Sin servidor configurado no se envia nada y no falla.
    ''' </summary>
    <Fact>
    Public Sub SinServidorNoEnvia()
        ServiceConfig.ResetInstacia("ServiceConfig.xml").Mail.SmtpServer = " "
        Dim marca = Guid.NewGuid().ToString("N")
        Call New MailSender().SendMail("Nada " & marca, "cuerpo", Nothing, False)
        ServiceConfig.ResetInstacia("ServiceConfig.xml")
        Call New MailSender().SendMail("Despues " & marca, "cuerpo", Nothing, False)
        Assert.Null(Recibido("Nada " & marca))
    End Sub
End Class
