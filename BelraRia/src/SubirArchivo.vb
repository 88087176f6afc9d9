' Wraps the partial class's upload and delete helpers as awaitable methods and logs upload
' progress to the application log.
Imports Google.Apis.Drive.v3.Data
Imports Google.Apis.Drive.v3
Imports System
Imports System.Web

Imports Google.Apis
Imports Google.Apis.Upload

Imports System.Threading.Tasks

Partial Friend Class SubirArchivo
    ''' <summary>
    ''' Subir archivo a directorio padre
    ''' </summary>
    ''' <param name="archivo"></param>
    ''' <param name="folderId"></param>
    ''' <returns></returns>
    Public Async Function Subir(ByVal archivo As String, ByVal folderId As String) As Task(Of File)
        Return Await SubirArchivoAsync(archivo, folderId)
    End Function
    Public Async Function Borrar(ByVal archivo As String, ByVal folderId As String) As Task(Of File)
        ' Only the file is passed on; folderId is not used here.
        Return Await BorrarArchivoAsync(archivo)
    End Function
    Private Shared Sub uploadOnProgressChanged(obj As IUploadProgress)
        ' Exception prints empty when the upload has none; the level below switches to Critical
        ' only when one is set.
        Dim msg = String.Format("Status: {0} Bytes: {1}  Exception: {2}", obj.Status, obj.BytesSent, obj.Exception)
        My.Application.Log.WriteEntry(msg, If(obj.Exception Is Nothing, TraceEventType.Verbose, TraceEventType.Critical))
    End Sub
End Class
