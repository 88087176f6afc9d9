' Holds the mail section of the service configuration: SMTP server, port, connection timeout,
' credentials, sender and recipient list, plus two optional switches for SSL and authentication.
' It is serialized as the Mail element of ServiceConfig, and GetInstancia returns the section
' owned by that singleton.
Namespace Configuration
    <Serializable()> _
    Public Class ConfigMail

        Private _SmtpServer As String
        Private _SmtpServerPort As Integer
        Private _SmtpConnectionTimeout As Integer
        ''' <summary>
        ''' Starts empty rather than Nothing, so a section with no password element still reads as
        ''' an empty string.
        ''' </summary>
        Private _Pwd As String = String.Empty
        Private _User As String
        Private _From As String
        ''' <summary>
        ''' Filled lazily by the To property so the recipient list is never Nothing when read.
        ''' </summary>
        Private _to As List(Of String)


        ''' <summary>
        ''' Nullable, so a value absent from the file stays Nothing, which readers can tell apart
        ''' from an explicit False.
        ''' </summary>
        Private _RequiereSSL As Nullable(Of Boolean) = Nothing
        Private _RequiereAutenticacion As Nullable(Of Boolean) = Nothing

        Property SmtpServer() As String
            Get
                Return _SmtpServer
            End Get
            Set(ByVal value As String)
                _SmtpServer = value
            End Set
        End Property

        Property SmtpServerPort() As Integer
            Get
                Return _SmtpServerPort
            End Get
            Set(ByVal value As Integer)
                _SmtpServerPort = value
            End Set
        End Property
        Property SmtpConnectionTimeout() As Integer
            Get
                Return _SmtpConnectionTimeout
            End Get
            Set(ByVal value As Integer)
                _SmtpConnectionTimeout = value
            End Set
        End Property

        Property Pwd() As String
            Get
                Return _Pwd
            End Get
            Set(ByVal value As String)
                _Pwd = value
            End Set
        End Property

        Property User() As String
            Get
                Return _User
            End Get
            Set(ByVal value As String)
                _User = value
            End Set
        End Property

        Property From() As String
            Get
                Return _From
            End Get
            Set(ByVal value As String)
                _From = value
            End Set
        End Property
        ''' <summary>
        ''' The brackets escape To, a Visual Basic keyword. The getter creates the list on first
        ''' read so callers can add recipients directly.
        ''' </summary>
        Property [To]() As List(Of String)
            Get
                If _to Is Nothing Then
                    _to = New List(Of String)
                End If
                Return _to
            End Get
            Set(ByVal value As List(Of String))
                _to = value
            End Set
        End Property

        Property RequiereSSL() As Nullable(Of Boolean)
            Get
                Return _RequiereSSL
            End Get
            Set(ByVal value As Nullable(Of Boolean))
                _RequiereSSL = value
            End Set
        End Property

        Property RequiereAutenticacion() As Nullable(Of Boolean)
            Get
                Return _RequiereAutenticacion
            End Get
            Set(ByVal value As Nullable(Of Boolean))
                _RequiereAutenticacion = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the live object held by the singleton, so changes are shared with every other
        ''' reader of the configuration.
        ''' </summary>
        Public Shared Function GetInstancia() As ConfigMail
            Return ServiceConfig.GetInstancia().Mail
        End Function
    End Class
End Namespace
