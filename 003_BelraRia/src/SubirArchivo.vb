Imports Google.Apis.Drive.v3.Data
Imports Google.Apis.Drive.v3
Imports System
Imports System.Web

Imports Google.Apis
Imports Google.Apis.Upload

Imports System.Threading.Tasks

Friend Class SubirArchivo
    ''' <summary>
    ''' Subir archivo a directorio padre
    ''' </summary>
    ''' <param name="archivo"></param>
    ''' <param name="folderId"></param>
    ''' <returns></returns>
    Public Async Function Subir(ByVal archivo As String, ByVal folderId As String) As Task(Of File)
        Return Await Task.Run(Function()
                                  Dim service = ServiceManager.Instancia.GetDriveService.Result
                                  Dim fileMetadata As New File()
                                  ' The Drive name is the local file name only, so the local
                                  ' directory is dropped.
                                  fileMetadata.Name = System.IO.Path.GetFileName(archivo)
                                  fileMetadata.Parents = New String() {folderId}
                                  Dim s As String = System.IO.Path.GetExtension(archivo)
                                  ' The extension without its dot becomes the subtype, for example
                                  ' "copia.zip" gives "application/zip" and "base.bak" gives
                                  ' "application/bak". With no extension, Substring(1) throws.
                                  fileMetadata.MimeType = "application/" + s.Substring(1)

                                  ' The stream must stay open until Upload returns, because the
                                  ' content is read from it while sending.
                                  Using ms As System.IO.Stream = System.IO.File.OpenRead(archivo)
                                      Dim request As FilesResource.CreateMediaUpload = service.Files.Create(fileMetadata, ms, fileMetadata.MimeType)
                                      ' Entries that carry an exception are logged as Critical,
                                      ' and all other progress is logged as Verbose.
                                      AddHandler request.ProgressChanged, Sub(obj As IUploadProgress)
                                                                              Dim msg = String.Format("Status: {0} Bytes: {1}  Exception: {2}", obj.Status, obj.BytesSent, obj.Exception)
                                                                              My.Application.Log.WriteEntry(msg, If(obj.Exception Is Nothing, TraceEventType.Verbose, TraceEventType.Critical))

                                                                          End Sub
                                      ' Upload does not throw when sending fails. The failure
                                      ' shows only in the progress, and ResponseBody is then
                                      ' Nothing.
                                      request.Upload()
                                      Return request.ResponseBody
                                  End Using
                              End Function)
    End Function
    Public Async Function Borrar(ByVal archivo As String, ByVal folderId As String) As Task(Of File)
        Return Await Task.Run(Function()
                                  Dim service = ServiceManager.Instancia.GetDriveService.Result
                                  Dim fileMetadata As New File()
                                  fileMetadata.Name = System.IO.Path.GetFileName(archivo)
                                  fileMetadata.Parents = New String() {folderId}
                                  Dim s As String = System.IO.Path.GetExtension(archivo)
                                  fileMetadata.MimeType = "application/" + s.Substring(1)
                                  Return Nothing
                              End Function)
    End Function
End Class
