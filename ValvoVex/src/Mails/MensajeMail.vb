Namespace Mails
''' <summary>
''' Collects timestamped content lines and records whether any were errors or warnings. MailSender
''' picks the subject prefix from those flags.
''' </summary>
Public Class MensajeMail
    Implements IMensajeMail

    ''' <summary>
    ''' Indica si el contenido del mensaje tiene contenido tipo error
    ''' </summary>
    ''' <remarks>Esto parece casi superfluo, debería usarse la lista de contenidos y solicitar información</remarks>
    Public Property ConError() As Boolean
        Get
            ' Set only by AgregarContenido and never reset, so a single Error line marks the whole
            ' message.
            Return _ConError
        End Get
        Private Set(ByVal Value As Boolean)
            _ConError = Value
        End Set
    End Property
    Private _ConError As Boolean

    ''' <summary>
    ''' Indica si el contenido del mensaje tiene contenido tipo Warning
    ''' </summary>
    ''' <remarks>Esto parece casi superfluo, debería usarse la lista de contenidos y solicitar información</remarks>
    Public Property ConWarning() As Boolean
        Get
            Return _ConWarning
        End Get
        Private Set(ByVal Value As Boolean)
            _ConWarning = Value
        End Set
    End Property
    Private _ConWarning As Boolean

    ''' <summary>
    ''' Asunto del mensaje
    ''' </summary>
    ''' <remarks>Debería enviarse en el constructor</remarks>
    Public Property Asunto() As String
        Get
            Return _Asunto
        End Get
        Set(ByVal Value As String)
            _Asunto = Value
        End Set
    End Property
    Private _Asunto As String

    ''' <summary>
    ''' Contenido del mensaje
    ''' </summary>
    ''' <remarks></remarks>
    Private Property Contenido() As List(Of ContenidoMensajeMail) Implements IMensajeMail.Contenido
        Get
            Return _Contenido
        End Get
        Set(ByVal Value As List(Of ContenidoMensajeMail))
            _Contenido = Value
        End Set
    End Property
    ''' <summary>
    ''' Through IMensajeMail the list can be replaced, and ConError and ConWarning are not
    ''' recomputed when that happens.
    ''' </summary>
    Private _Contenido As List(Of ContenidoMensajeMail)

    ''' <summary>
    ''' Converter para devolver el contenido en cadena de caracteres
    ''' </summary>
    ''' <remarks></remarks>
    Private Property ToStringConverter() As IConvertirMensajeMailToString
        Get
            Return _ToStringConverter
        End Get
        Set(ByVal Value As IConvertirMensajeMailToString)
            _ToStringConverter = Value
        End Set
    End Property
    Private _ToStringConverter As IConvertirMensajeMailToString

    ''' <summary>
    ''' Crea una nueva instancia del mensaje de correo con un conversor a cadena por defecto
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        Me.New(New ConvertirMensajeMailToString)
    End Sub

    ''' <summary>
    ''' Crea una nueva instancia del mensaje de correo empleando el IConvertirMensajeMailToString recibido
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal converter As IConvertirMensajeMailToString)
        ' The flags start False and change only as lines are added.
        Me.Contenido = New List(Of ContenidoMensajeMail)
        Me.ConError = False
        Me.ConWarning = False
        ' The converter is not checked here. A Nothing converter fails only when ContenidoToString
        ' runs.
        Me.ToStringConverter = converter
    End Sub

    ''' <summary>
    ''' Agrega una nueva línea de contenido al mensaje
    ''' </summary>
    ''' <param name="mensaje"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AgregarContenido(ByVal mensaje As String) As MensajeMail
        ' Defaults to the current time and Information, which sets neither flag.
        Return AgregarContenido(mensaje, Now)
    End Function

    ''' <summary>
    ''' Agrega una nueva línea de contenido al mensaje con una marca de tiempo especificada
    ''' </summary>
    ''' <param name="mensaje"></param>
    ''' <param name="timeStamp"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function AgregarContenido(ByVal mensaje As String, ByVal timeStamp As DateTime) As MensajeMail
        Return AgregarContenido(mensaje, timeStamp, TraceEventType.Information)
    End Function

    ''' <summary>
    ''' Agrega una nueva línea de contenido al mensaje con un tipo de mensaje determinado
    ''' </summary>
    ''' <param name="mensaje"></param>
    ''' <param name="tipo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AgregarContenido(ByVal mensaje As String, ByVal tipo As TraceEventType) As MensajeMail
        Return AgregarContenido(mensaje, Now, tipo)
    End Function

    ''' <summary>
    ''' Agrega una nueva línea de contenido al mensaje con una marca de tiempo y un tipo de contenido determinado
    ''' </summary>
    ''' <param name="mensaje"></param>
    ''' <param name="timeStamp"></param>
    ''' <param name="tipo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function AgregarContenido(ByVal mensaje As String, ByVal timeStamp As DateTime, ByVal tipo As TraceEventType) As MensajeMail
        ' Every overload ends here, so overriding this method catches all additions.
        Contenido.Add(New ContenidoMensajeMail() With {.Mensaje = mensaje, .TimeStamp = timeStamp, .Tipo = tipo})
        ' Only Error and Warning set flags. Critical, for example, leaves ConError False.
        If tipo = TraceEventType.Error Then
            Me.ConError = True
        ElseIf tipo = TraceEventType.Warning Then
            Me.ConWarning = True
        End If
        ' Returning Me allows chaining, e.g. m.AgregarContenido("a").AgregarContenido("b",
        ' TraceEventType.Warning).
        Return Me
    End Function

    ''' <summary>
    ''' Retorna una cadena de caracteres que representa el contenido del mensaje para un nivel de log determinado
    ''' </summary>
    ''' <param name="nivel"></param>
    ''' <param name="conTimeStamp">Incluye o no una marca de tiempo</param>
    ''' <returns></returns>
    ''' <remarks>Para facilitar el manejo, el nivel debe ser suministrado en el constructor del Mensaje y el converter tambien</remarks>
    Public Function ContenidoToString(ByVal nivel As TraceEventType, ByVal conTimeStamp As Boolean) As String
        ' Uses the converter given to the constructor.
        Return ContenidoToString(nivel, conTimeStamp, ToStringConverter)
    End Function

    ''' <summary>
    ''' Retorna una cadena de caracteres que representa el contenido del mensaje para un nivel de log determinado
    ''' </summary>
    ''' <param name="nivel"></param>
    ''' <param name="conTimeStamp">Incluye o no una marca de tiempo</param>
    ''' <param name="converter">Convertidor (Inversion de control)</param>
    ''' <returns></returns>
    ''' <remarks>Para facilitar el manejo, el nivel debe ser suministrado en el constructor del Mensaje y el converter tambien</remarks>
    Public Function ContenidoToString(ByVal nivel As TraceEventType, ByVal conTimeStamp As Boolean, ByVal converter As IConvertirMensajeMailToString) As String
        Return converter.ToString(Me, nivel, conTimeStamp)
    End Function

End Class
End Namespace
