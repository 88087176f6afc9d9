' Holds the single shared configuration object, made of the database, additional-files, mail and
' schedule sections, and controls when it is loaded from disk. The first GetInstancia call loads
' it through ConfigProvider under a lock. Later calls return the same object, and ResetInstacia
' discards it to force a reload.
Imports ValvoVex.Configuration
Imports System.Xml.Serialization

Namespace Configuration
    <Serializable()> _
    Public Class ServiceConfig

        Private Shared _instancia As ServiceConfig
        Private Shared [syncLock] As New Object

        Public Shared Function GetInstancia() As ServiceConfig
            Return GetInstancia(String.Empty)
        End Function

        Public Shared Function GetInstancia(ByVal nombreArchivo As String) As ServiceConfig
            ' The outer test skips the lock once loading is done, and the inner test stops a
            ' thread that waited on the lock from loading a second time. The file name matters
            ' only to the call that loads; later callers get the cached instance whatever name
            ' they pass.
            If _instancia Is Nothing Then
                SyncLock [syncLock]
                    If _instancia Is Nothing Then
                        Try
                            Dim cp As New ConfigProvider(nombreArchivo)
                            _instancia = cp.LoadConfiguration()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.ToString, TraceEventType.Warning)
                            _instancia = Nothing
                        End Try

                        ' Any load failure, such as a malformed file, ends here with a fresh
                        ' object whose four sections the constructor creates empty.
                        If _instancia Is Nothing Then _instancia = New ServiceConfig

                    End If
                End SyncLock
            End If
            Return _instancia
        End Function
        Public Shared Function ResetInstacia() As ServiceConfig
            Return ResetInstacia(String.Empty)
        End Function
        Public Shared Function ResetInstacia(ByVal nombreArchivo As String) As ServiceConfig
            SyncLock [syncLock]
                _instancia = Nothing
            End SyncLock
            Return GetInstancia(nombreArchivo)
        End Function
        Sub New()
            DataBase = New ConfigDB
            AditionalFiles = New ConfigAditionalFiles
            Mail = New ConfigMail
            Schedule = New ConfigSchedule
        End Sub

        Property DataBase() As ConfigDB
        Property AditionalFiles() As ConfigAditionalFiles
        Property Mail() As ConfigMail
        Property Schedule() As ConfigSchedule
        <XmlIgnore()> _
        Property PathArchivo() As String
    End Class
End Namespace
