' Holds the additional-files section of the service configuration: a copy path, a backup type, a
' folder identifier and the list of paths to include, all serialized with the rest of
' ServiceConfig. Each AdicionalFile stores only FullName in the XML. Its kind, size and last write
' time are read live from the file system through a FileInfo that is rebuilt whenever FullName
' changes. GetInstancia hands back the section owned by the ServiceConfig singleton, loading it on
' first use.
Imports ValvoVex.Configuration

Namespace Configuration
    <Serializable()> _
    Public Class ConfigAditionalFiles

        Private _PathCopia As String
        Private _TipoBackUp As TipoBackup
        Private _FolderID As String
        Private _AditionalFiles As List(Of AdicionalFile)

        ''' <summary>
        ''' The list is created here so a newly built section can be added to without a null check.
        ''' That includes the default one that the ServiceConfig constructor makes.
        ''' </summary>
        Public Sub New()
            AditionalFiles = New List(Of AdicionalFile)
        End Sub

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

        Property AditionalFiles() As List(Of AdicionalFile)
            Get
                Return _AditionalFiles
            End Get
            Set(ByVal value As List(Of AdicionalFile))
                _AditionalFiles = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the object held by the singleton, not a copy, so edits made through it are what
        ''' SaveConfiguration writes when it is given that singleton.
        ''' </summary>
        Public Shared Function GetInstancia() As ConfigAditionalFiles
            Return ServiceConfig.GetInstancia().AditionalFiles
        End Function
    End Class

    Public Class AdicionalFile
        Private _FullName As String
        Private _fileInfo As IO.FileInfo

        Public Property FullName() As String
            Get
                Return Me._FullName
            End Get
            Set(ByVal value As String)
                Me._FullName = value
            End Set
        End Property


        ''' <summary>
        ''' Computed from the file system, so it is left out of the XML and reflects the disk at the
        ''' moment of each read.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> _
        Public ReadOnly Property Tipo() As TiposValidos
            Get
                ' Directory is one flag among others (Hidden, ReadOnly...). A missing path reads as
                ' -1, every flag set, and stays Archivo.
                If Me.FileInfo.Attributes <> -1 AndAlso Me.FileInfo.Attributes.HasFlag(IO.FileAttributes.Directory) Then
                    Return TiposValidos.Directorio
                Else
                    Return TiposValidos.Archivo
                End If
            End Get
        End Property

        <Xml.Serialization.XmlIgnore()> _
        Public ReadOnly Property LastWriteTime() As DateTime
            Get
                Return Me.FileInfo.LastWriteTime
            End Get
        End Property

        <Xml.Serialization.XmlIgnore()> _
        Public ReadOnly Property Length() As Long
            Get
                Return Me.FileInfo.Length
            End Get
        End Property

        ''' <summary>
        ''' The FileInfo is created on first access from a non-blank FullName and replaced when its
        ''' FullName no longer matches, so a renamed entry never reports the old file's data. A
        ''' relative FullName never equals the absolute path that FileInfo reports, so such an entry
        ''' gets a new FileInfo on every read.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> _
        Public ReadOnly Property FileInfo() As IO.FileInfo
            Get
                If Me._fileInfo Is Nothing AndAlso Not String.IsNullOrWhiteSpace(FullName) Then Me._fileInfo = New IO.FileInfo(FullName)
                If Me._fileInfo.FullName <> FullName Then Me._fileInfo = New IO.FileInfo(FullName)

                Return Me._fileInfo
            End Get
        End Property

        Public Enum TiposValidos
            Archivo
            Directorio
        End Enum

    End Class
End Namespace
