' Mail message that also writes each added line to the application log.
Namespace Mails
Public Class MensajeMailConLog
    Inherits MensajeMail

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Function AgregarContenido(ByVal mensaje As String, ByVal timeStamp As Date, ByVal tipo As TraceEventType) As MensajeMail
        ' Logged before storing, with the same trace type.
        My.Application.Log.WriteEntry(mensaje, tipo)
        Return MyBase.AgregarContenido(mensaje, timeStamp, tipo)
    End Function
End Class
End Namespace
