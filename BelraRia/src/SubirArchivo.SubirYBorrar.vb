' Uploads a local file to Drive and deletes Drive files by id, each through the shared Drive
' service. An upload is named after the local file, typed by the MIME mapping of its path and
' optionally placed under a parent folder. It returns the created file with only its id. Upload
' failures are logged as critical and then rethrown.
Imports Google.Apis.Drive.v3
Imports Google.Apis.Upload
Imports Google.Apis.Drive.v3.Data
Imports System.Web
Imports System.Threading.Tasks
Imports System.Threading
Partial Class SubirArchivo
    Public Shared Async Function SubirArchivoAsync(ficheroPath As String, DirectorioPadre As String) As Task(Of File)
        Dim infoFichero As New IO.FileInfo(ficheroPath)

        Dim ds As DriveService = Await ServiceManager.Instancia.GetDriveService()


        Dim fileMetadata As New File With {
                .Name = infoFichero.Name
            }
        ' A null or blank parent leaves Parents unset, so no parent folder is requested.
        If Not String.IsNullOrWhiteSpace(DirectorioPadre) Then
            fileMetadata.Parents = New List(Of String) From {DirectorioPadre}
        End If

        Dim request As FilesResource.CreateMediaUpload
        ' A missing local file makes this open throw before any request is built; the stream stays
        ' open until the upload has read it.
        Using stream As New IO.FileStream(infoFichero.FullName, IO.FileMode.Open)
            request = ds.Files.Create(fileMetadata, stream, MimeMapping.GetMimeMapping(ficheroPath))
            request.Fields = "id"
            Try
                AddHandler request.ProgressChanged, AddressOf uploadOnProgressChanged


                ' Upload reports a failure in its progress instead of throwing; it is thrown here
                ' so the catches below log it and the caller gets it.
                Dim progreso = request.Upload()
                If progreso.Exception IsNot Nothing Then Throw progreso.Exception

            Catch ex As TaskCanceledException
                ' A cancelled upload is logged as a possible timeout, framed by separator lines,
                ' before the same exception is rethrown with its stack intact.
                My.Application.Log.WriteEntry(New String("="c, 80), TraceEventType.Critical)
                My.Application.Log.WriteEntry("¿TIMEOUT?", TraceEventType.Critical)
                My.Application.Log.WriteEntry(New String("="c, 80), TraceEventType.Critical)
                My.Application.Log.WriteEntry(ex.ToString(), TraceEventType.Critical)
                My.Application.Log.WriteEntry(New String("="c, 80), TraceEventType.Critical)
                My.Application.Log.WriteEntry(New String("="c, 80), TraceEventType.Critical)

                Throw
            Catch ep As Exception
                My.Application.Log.WriteEntry(ep.ToString(), TraceEventType.Critical)
                Throw
            End Try
        End Using
        ' Because Fields was limited to "id", the returned file has only its id filled in.
        Return request.ResponseBody
    End Function


    ''' <summary>
    ''' Always returns Nothing, and a failed delete surfaces as the exception thrown by Execute.
    ''' </summary>
    Public Shared Async Function BorrarArchivoAsync(fileId As String) As Task(Of File)
        Dim ds As DriveService = Await ServiceManager.Instancia.GetDriveService()

        Dim delete As FilesResource.DeleteRequest = ds.Files.Delete(fileId)

        delete.Execute()

        Return Nothing
    End Function
End Class
