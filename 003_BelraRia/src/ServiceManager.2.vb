Imports System.IO
Imports System.Threading
Imports Google.Apis.Auth.OAuth2
Imports Google.Apis.Drive.v3
Imports Google.Apis.Util.Store

Public Class ServiceManager
    Private Property servicioDrive As DriveService
    Public Shared Instancia As ServiceManager = New ServiceManager()

    ''' <summary>
    ''' The service is built on the first call and reused afterwards; every module reaches it
    ''' through Instancia.
    ''' </summary>
    Public Async Function GetDriveService() As Task(Of DriveService)
        If servicioDrive Is Nothing Then
            Await CrearDriveService().ConfigureAwait(False)
        End If

        Return servicioDrive
    End Function

    Private Async Function CrearDriveService() As Task
        'Compose the file path for the credential file.
        Dim mySecretJsonPath As String = "./Credenciales/client_id.json"
        ' Paths are relative to the working directory. The token folder keeps the granted
        ' authorization, so later runs skip the browser sign-in.
        Dim credPath As String = "./Credenciales/token.json"
        Dim scopes As String() = {DriveService.Scope.Drive}

        'Create the acess token based upon my client_id and the requested scope

        Using secret = New FileStream(mySecretJsonPath, FileMode.Open, FileAccess.Read)
            ' The user key selects which stored token is loaded; changing it forces a new sign-in.
            Dim credential = Await GoogleWebAuthorizationBroker.AuthorizeAsync(
                 GoogleClientSecrets.Load(secret).Secrets,
                 scopes,
                 "BELLEROBackup",
                 CancellationToken.None,
                 New FileDataStore(credPath, True))

            'Create the Google Drive service.
            servicioDrive = New DriveService(New Google.Apis.Drive.v3.DriveService.Initializer With {
                .HttpClientInitializer = credential,
                .ApplicationName = "Google Drive Backup Service"
            })
        End Using

    End Function
End Class
