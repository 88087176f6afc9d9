' Fetches a Drive file's metadata by id, running the request on a thread-pool task that blocks on
' the service and the call, so callers await a single task.
Imports Google.Apis.Drive.v3.Data
Imports Google.Apis.Drive.v3
Imports System

Imports System.Web

Partial Friend Class InformacionArchivo
    ''' <summary>
    '''     Llama al servicio que trae la informacion de un archivo
    ''' </summary>
    ''' https://developers.google.com/apis-explorer/#p/drive/v2/drive.files.get
    ''' <returns></returns>    
    Public Async Function GetInformacion(ByVal idArchivo As String) As Task(Of File)
        Return Await Task.Run(Function()
                                  Try
                                      ' Each call builds a new DriveService, authorizing with the
                                      ' stored user credential first.
                                      Dim servicio = ServiceManager.Instancia.GetDriveService.Result
                                      Return servicio.Files.Get(idArchivo).ExecuteAsync.Result
                                  Catch ex As Exception
                                      Throw ex
                                  End Try

                              End Function)
    End Function

End Class
