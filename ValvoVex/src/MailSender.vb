Imports Brivitia.Ayudantes
Imports ValvoVex.Configuration
Imports System.Net.Mail
Imports System.Text
Imports ValvoVex.Mails
''' <summary>
''' Sends report mail with the settings from ConfigMail.GetInstancia(). Each send builds and
''' disposes its own SmtpClient.
''' </summary>
Public Class MailSender

    Private _config As ConfigMail

    ''' <summary>
    ''' Configuración del envío de correos
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Config() As ConfigMail
        Get
            Return _config
        End Get
    End Property


    ''' <summary>
    ''' Crea una nueva instancia de la clase . Configuración de correos por omisión
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        _config = Configuration.ConfigMail.GetInstancia()
    End Sub
    ''' <summary>
    ''' Envía un mensaje con el contenido especificado
    ''' </summary>
    ''' <param name="subject">Asunto del mensaje</param>
    ''' <param name="body">Cuerpo del mensaje</param>
    ''' <param name="attach">Archivos adjuntos, Nothing si no se especifican</param>
    ''' <remarks></remarks>
    Public Sub SendMail(ByVal subject As String, ByVal body As String, ByVal attach As System.Net.Mail.Attachment, ByVal isBodyHtml As Boolean)
        ' With no SMTP server configured, the send is skipped silently and the caller gets no
        ' exception.
        If String.IsNullOrWhiteSpace(Config.SmtpServer) Then Exit Sub

        Using mail As New System.Net.Mail.MailMessage()
            mail.From() = New System.Net.Mail.MailAddress(Config.From)

            ' Blank recipient entries are skipped. A malformed address still throws from
            ' MailAddress before anything is sent.
            For Each dir As String In Config.To
                If Not String.IsNullOrWhiteSpace(dir) Then
                    mail.To.Add(New System.Net.Mail.MailAddress(dir))
                End If
            Next

            mail.Subject = subject
            mail.Body = body
            mail.IsBodyHtml = isBodyHtml

            ' The attachment joins the message and is disposed with it when the Using block ends.
            If attach IsNot Nothing Then
                mail.Attachments.Add(attach)
            End If


            ' Send errors reach the caller unchanged, and the client is disposed either way.
            Dim smtp As SmtpClient = GetSmtpClient()
            Try
                smtp.Send(mail)
            Catch ex As Exception
                Throw
            Finally
                If smtp IsNot Nothing Then
                    smtp.Dispose()
                End If
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Retorna el objeto SmtpClient que puede usarse para enviar correos electrónicos
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetSmtpClient() As SmtpClient
        Dim smtp = New SmtpClient
        smtp.Host = Config.SmtpServer
        smtp.Timeout = Config.SmtpConnectionTimeout
        smtp.Port = Config.SmtpServerPort
        ' SSL and default credentials are changed only when the config gives a value. Otherwise
        ' SmtpClient keeps its own defaults.
        If Config.RequiereSSL.HasValue Then smtp.EnableSsl = Config.RequiereSSL

        ' Explicit credentials are assigned below in every case, whatever this flag says.
        If Config.RequiereAutenticacion.HasValue Then smtp.UseDefaultCredentials = Not Config.RequiereAutenticacion
        Dim clave As String
        ' If decryption throws, the stored value is used as the plain password. This way both
        ' encrypted and unencrypted config values work.
        Try
            Dim cripto = New Criptografia
            clave = cripto.DecryptString128Bit(Config.Pwd, "YOUR_ENCRYPTION_KEY")
        Catch ex As Exception
            ' Si no se puede desencriptar la clave,
            ' se envía la clave del archivo de configuración sin procesar
            clave = Config.Pwd
        End Try

        smtp.Credentials = New System.Net.NetworkCredential(Config.User, clave)
        Return smtp
    End Function
    ''' <summary>
    ''' Envío de mensaje de Correo
    ''' </summary>
    ''' <param name="mensajeMail">Contenido del mensaje</param>
    ''' <param name="nivel">Filtro de nivel para el envío de logs</param>
    ''' <param name="isBodyHtml">Indica el formato HTML del cuerpo del mensaje</param>
    ''' <remarks>Esto parece superfluo, no debería hacerse así. Cambiar eventualmente</remarks>
    Public Sub SendMail(ByVal mensajeMail As MensajeMail,
                        ByVal nivel As TraceEventType,
                        ByVal isBodyHtml As Boolean)
        ' The subject prefix follows severity. An error outranks a warning, and anything else is
        ' reported as success.
        Dim Asunto As New StringBuilder
        If mensajeMail.ConError Then
            Asunto.Append("ERROR - ")
        ElseIf mensajeMail.ConWarning Then
            Asunto.Append("ADVERTENCIA - ")
        Else
            Asunto.Append("EXITOSO - ")
        End If
        ' Asunto is a format string where {0} becomes today's date. Literal braces in it must be
        ' doubled, or AppendFormat throws FormatException.
        Asunto.AppendFormat(mensajeMail.Asunto, Today)
        ' The body always carries timestamps and has no attachment.
        SendMail(Asunto.ToString,
                 mensajeMail.ContenidoToString(nivel, True),
                 Nothing,
                 isBodyHtml)
    End Sub
End Class
