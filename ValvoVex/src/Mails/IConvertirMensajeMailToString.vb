' Contract for rendering a message's content as text, filtered by trace level.
Namespace Mails
Public Interface IConvertirMensajeMailToString
    Function ToString(ByVal mm As IMensajeMail, ByVal nivel As TraceEventType, ByVal conTimeStamp As Boolean) As String
End Interface
End Namespace
