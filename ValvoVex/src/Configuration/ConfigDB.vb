' Holds the database section of the service configuration: an encrypted connection string that
' DataAccess decrypts, the list of database names, a path and a copy path, a backup type, a folder
' identifier and a web service address. It is serialized as the DataBase element of ServiceConfig,
' and GetInstancia returns the live section of that singleton.
Imports ValvoVex.Configuration

Namespace Configuration
    <Serializable()> _
    Public Class ConfigDB

        Private _ConnectionString As String
        Private _bases As List(Of String)
        Private _Path As String
        Private _PathCopia As String
        Private _TipoBackUp As TipoBackup
        Private _FolderID As String
        Private _UrlServicioWeb As String

        Property ConnectionString() As String
            Get
                Return _ConnectionString
            End Get
            Set(ByVal value As String)
                _ConnectionString = value
            End Set
        End Property
        ''' <summary>
        ''' Created on demand so reading Bases never yields Nothing. LoadConfiguration relies on
        ''' this when it filters blank names out of the list after deserializing.
        ''' </summary>
        Property Bases() As List(Of String)
            Get
                If _bases Is Nothing Then
                    _bases = New List(Of String)
                End If
                Return _bases
            End Get
            Set(ByVal value As List(Of String))
                _bases = value
            End Set
        End Property

        Property Path() As String
            Get
                Return _Path
            End Get
            Set(ByVal value As String)
                _Path = value
            End Set
        End Property

        Property PathCopia() As String
            Get
                Return _PathCopia
            End Get
            Set(ByVal value As String)
                _PathCopia = value
            End Set
        End Property

        Property TipoBackUp() As TipoBackup
            Get
                Return _TipoBackUp
            End Get
            Set(ByVal value As TipoBackup)
                _TipoBackUp = value
            End Set
        End Property

        Property FolderID() As String
            Get
                Return _FolderID
            End Get
            Set(ByVal value As String)
                _FolderID = value
            End Set
        End Property

        Property UrlServicioWeb() As String
            Get
                Return _UrlServicioWeb
            End Get
            Set(ByVal value As String)
                _UrlServicioWeb = value
            End Set
        End Property

        ''' <summary>
        ''' On first use this triggers loading of the default configuration file through
        ''' ServiceConfig.GetInstancia.
        ''' </summary>
        Public Shared Function GetInstancia() As ConfigDB
            Return ServiceConfig.GetInstancia().DataBase
        End Function
    End Class
End Namespace
