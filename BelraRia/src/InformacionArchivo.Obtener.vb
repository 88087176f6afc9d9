' Fetches one Drive file's metadata by id by awaiting the shared Drive service and then executing
' the request synchronously.
Imports Google.Apis.Download
Imports Google.Apis.Drive.v3
Imports Google.Apis.Drive.v3.Data

Partial Class InformacionArchivo
    Public Shared Async Function ObtenerArchivoAsync(fileId As String) As Task(Of File)
        Dim ds As DriveService = Await ServiceManager.Instancia.GetDriveService()

        Return ds.Files.Get(fileId).Execute()
    End Function
End Class
