' Exposes a message's content list so converters can read its entries.
Namespace Mails
Public Interface IMensajeMail
    Property Contenido() As List(Of ContenidoMensajeMail)

End Interface
End Namespace
