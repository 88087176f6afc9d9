Imports System.Web
Imports System.Threading
Imports System.Threading.Tasks
Imports System.IO

Imports Google.Apis
Imports Google.Apis.Auth.OAuth2
Imports Google.Apis.Drive.v3
Imports Google.Apis.Util.Store
Imports Google.Apis.Services

''' <summary>
''' The private constructor makes Instancia the only instance. All Drive access goes through it and
''' through the one stored sign-in.
''' </summary>
Public Class ServiceManager
    ''' <summary>
    '''     Construye el servicio de Google Drive, la primera ejecución
    '''     se abre un explorador y nos pide permiso de acceso.
    '''     Requiere del archivo "client_secrets.json" el cual nos genera
    '''     google APIs.
    ''' </summary>
    ''' <see href="https://console.developers.google.com/project">
    '''   Google APIs Console
    ''' </see>
    ''' <remarks>
    '''     La primera ejecución nos abrirá una hoja de explorador
    '''     ya que necesita solicitar el permiso de acceso.
    ''' </remarks>
    Public Shared ReadOnly Property Instancia As New ServiceManager
    Private Shared ReadOnly DirectorioCredenciales As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Credenciales")
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Each call reloads the embedded secrets and builds a new service, with nothing cached. With
    ''' no stored token, the broker opens a browser and waits for consent. "user" is the key the
    ''' token is saved under.
    ''' </summary>
    Public Async Function GetDriveService() As Task(Of DriveService)
        Dim Credencial As UserCredential
        ' Obtiene la credencial del almacen de archivos
        ' Checar el código 
        ' https://github.com/google/google-api-dotnet-client/blob/master/Tools/GeneratorCodeSample/Auth.cs
        Using memS As New MemoryStream(My.Resources.client_secrets)
            Dim savePath = Path.Combine(DirectorioCredenciales, "Drive.API.Auth.Store")
            ' Passing True makes FileDataStore treat savePath as a full path rather than a folder
            ' under the user's application data.
            Credencial = Await GoogleWebAuthorizationBroker.AuthorizeAsync(
                    GoogleClientSecrets.Load(memS).Secrets, {DriveService.Scope.Drive},
                    "user", CancellationToken.None,
                    New FileDataStore(savePath, True))
        End Using
        Return New DriveService(New BaseClientService.Initializer() With {
            .HttpClientInitializer = Credencial, .ApplicationName = "BELLEROServicioDrive",
            .BaseUri = If(String.IsNullOrWhiteSpace(My.Settings.DriveBaseUri), Nothing, My.Settings.DriveBaseUri)
        })
    End Function
    ''' <summary>
    ''' Borra los datos de autorizacion
    ''' </summary>
    Public Sub EliminarCredenciales()
        ' This removes the stored token, so the next GetDriveService asks for consent again. The
        ' recursive delete also removes anything else kept in that directory.
        Dim df As New DirectoryInfo(ServiceManager.DirectorioCredenciales)
        If df.Exists Then
            df.Delete(True)
        End If
    End Sub
End Class
