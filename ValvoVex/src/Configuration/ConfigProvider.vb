' Reads and writes the whole ServiceConfig as XML with XmlSerializer, at one file path fixed at
' construction. A blank path falls back to ServiceConfig.xml, which is resolved against the
' process's current directory. ServiceConfig.GetInstancia uses LoadConfiguration to build its
' singleton and catches anything it throws.
Imports ValvoVex.Configuration
Imports System.Xml.Serialization

Namespace Configuration
    Public Class ConfigProvider

        Public Const NombreArchivoDefault As String = "ServiceConfig.xml"

        Dim _nombreArchivo As String

        Public Sub New()
            Me.New(String.Empty)
        End Sub
        ''' <summary>
        ''' Crea un objeto capaz de Leer y Escribir un archivo de configuracion
        ''' </summary>
        ''' <param name="nombreArchivo">Ruta y nombre del archivo de configuracion</param>
        Public Sub New(ByVal nombreArchivo As String)
            If String.IsNullOrWhiteSpace(nombreArchivo) Then nombreArchivo = NombreArchivoDefault
            _nombreArchivo = nombreArchivo
        End Sub

        Public Function LoadConfiguration() As ServiceConfig
            My.Application.Log.WriteEntry(String.Format("Directorio APPDATA: {0}", Environment.GetEnvironmentVariable("APPDATA")), TraceEventType.Verbose)
            My.Application.Log.WriteEntry(String.Format("Directorio HOME: {0}", Environment.GetEnvironmentVariable("HOME")), TraceEventType.Verbose)

            Dim sConfig As New XmlSerializer(GetType(ServiceConfig))
            Dim fiFile As New IO.FileInfo(_nombreArchivo)
            Dim oConfig As ServiceConfig = Nothing

            My.Application.Log.WriteEntry(String.Format("Archivo a Cargar: {0}", fiFile.FullName), TraceEventType.Verbose)

            If fiFile.Exists Then
                Using fs As IO.FileStream = fiFile.OpenRead()
                    oConfig = DirectCast(sConfig.Deserialize(fs), ServiceConfig)
                End Using
            End If

            ' The file path is set after loading because PathArchivo is excluded from the XML.
            ' Blank database names are then dropped, so whitespace-only entries in the file yield
            ' nothing.
            oConfig.PathArchivo = fiFile.FullName
            oConfig.DataBase.Bases = (From x In oConfig.DataBase.Bases
                                       Where Not String.IsNullOrWhiteSpace(x)).ToList

            Return oConfig

        End Function

        Public Sub SaveConfiguration(ByVal config As ServiceConfig)
            Dim sConfig As New XmlSerializer(GetType(ServiceConfig))
            Dim fiFile As New IO.FileInfo(_nombreArchivo)

            ' The old file is deleted first because OpenWrite does not truncate, so a shorter
            ' document would otherwise leave trailing bytes of the previous one. Delete does
            ' nothing when the file is absent.
            fiFile.Delete()

            Using fs As IO.FileStream = fiFile.OpenWrite()
                sConfig.Serialize(fs, config)
            End Using

        End Sub
    End Class
End Namespace
