Imports ValvoVex.Mails
Imports ValvoVex.Configuration

Namespace Mails
    ''' <summary>
    ''' One entry of a mail report. Both converters keep an entry only when Tipo &lt;= the requested
    ''' level. They mark Error and Warning entries differently.
    ''' </summary>
    Public Class ContenidoMensajeMail

        Private _Mensaje As String
        ''' <summary>
        ''' Printed as dd/MM/yyyy HH:mm:ss.fff when the converter is asked for timestamps.
        ''' </summary>
        Private _TimeStamp As DateTime
        Private _Tipo As TraceEventType

        ''' <summary>
        ''' Propiedad para obtener/modificar el Mensaje del elemento
        ''' </summary>
        ''' <returns>Propiedad para obtener/modificar el Mensaje del elemento</returns>
        Property Mensaje() As String
            Get
                Return _Mensaje
            End Get
            Set(ByVal value As String)
                _Mensaje = value
            End Set
        End Property

        ''' <summary>
        ''' Propiedad para obtener/modificar la Hora que ocurrio el evento
        ''' </summary>
        ''' <returns>Propiedad para obtener/modificar la Hora que ocurrio el evento</returns>
        Property TimeStamp() As DateTime
            Get
                Return _TimeStamp
            End Get
            Set(ByVal value As DateTime)
                _TimeStamp = value
            End Set
        End Property

        ''' <summary>
        ''' Propiedad para obtener/modificar el Tipo de elemento
        ''' </summary>
        ''' <returns>Propiedad para obtener/modificar el Tipo de elemento</returns>
        Property Tipo() As TraceEventType
            Get
                Return _Tipo
            End Get
            Set(ByVal value As TraceEventType)
                _Tipo = value
            End Set
        End Property
    End Class
End Namespace
