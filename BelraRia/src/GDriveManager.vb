Imports Google.Apis.Drive.v3.Data
Imports Google.Apis.Drive.v3
Imports System
Imports System.Collections.Generic
Imports System.Linq

Imports System.Web

''' <summary>
''' Every call builds a new helper, and through it a new DriveService from ServiceManager.Instancia.
''' Listings send a single Drive query string, and callers get back whatever that request returns.
''' </summary>
Partial Public Class GDriveManager
    ''' <summary>
    ''' Obtiene los directorios
    ''' </summary>
    ''' <returns></returns>
    Public Async Function ListaDirectoriosprueba() As Task(Of List(Of File))
        ' This query has no trashed filter, unlike ListaDirectorios(), so folders in the trash are
        ' listed as well.
        Return Await New ListaDirectorios().Listar("mimeType='application/vnd.google-apps.folder'")
    End Function
    ''' <summary>
    ''' 'Retorno el ID del directorio del dia
    ''' Si no existe entonces lo crea
    ''' </summary>
    ''' <param name="diaSemana"></param>
    ''' <returns></returns>
    Public Async Function PathHijo(ByVal diaSemana As String, ByVal IdPadre As String) As Task(Of String)

        Dim carpetas As List(Of File) = Await New ListaDirectorios().Listar("name='" + diaSemana + "' and '" + IdPadre + "' in parents and trashed=false and mimeType='application/vnd.google-apps.folder'")
        ' A folder is created only when IdPadre has none with that name.
        If Not carpetas Is Nothing AndAlso carpetas.Count > 0 Then
            'hay una, suponemos que solo hay una
            Return carpetas(0).Id
        Else
            Return Await crearCarpeta(diaSemana, IdPadre)
        End If
    End Function
    ''' <summary>
    ''' Crea una nueva carpeta en el directorio padre
    ''' que puede ser el ID del directorio root
    ''' </summary>
    ''' <param name="diaSemana"></param>
    ''' <param name="IdPadre"></param>
    ''' <returns></returns>
    Public Async Function crearCarpeta(ByVal diaSemana As String, ByVal IdPadre As String) As Task(Of String)

        ' Drive does not enforce unique names, so calling this twice with the same name and parent
        ' gives two folders.
        Dim service As DriveService = Await ServiceManager.Instancia.GetDriveService

        Dim body As New File()
        body.Name = diaSemana
        ' The folder MIME type is what makes the new item a folder rather than an empty file.
        body.MimeType = "application/vnd.google-apps.folder"
        ' The new folder gets exactly one parent. The alias "root" is accepted for the top level.
        body.Parents = New String() {IdPadre}
        Dim carpeta = Await service.Files.Create(body).ExecuteAsync
        Return carpeta.Id

    End Function
    ''' <summary>
    ''' Retorna el ID de un respaldo ya guardado en la carpeta del dia bajo IdPadre,
    ''' String.Empty si no existe la carpeta o no tiene archivos. No crea nada.
    ''' </summary>
    Public Function VerificaPrevioBackUp(ByVal diaSemana As String, ByVal IdPadre As String) As String
        Dim carpetas = New ListaDirectorios().Listar("name='" + diaSemana + "' and '" + IdPadre + "' in parents and trashed=false and mimeType='application/vnd.google-apps.folder'").Result
        If carpetas.Count = 0 Then Return String.Empty
        Dim archivos = New ListaDirectorios().Listar("'" + carpetas(0).Id + "' in parents and trashed=false and mimeType!='application/vnd.google-apps.folder'").Result
        Return If(archivos.Count = 0, String.Empty, archivos(0).Id)
    End Function
    ''' <summary>
    ''' Lista de archivos que contiene un carpeta en especifico
    ''' </summary>
    ''' <param name="IDparent"></param>
    ''' <returns></returns>
    Public Async Function ListaArchivos(ByVal IDparent As String) As Task(Of List(Of File))
        ' There is no mimeType or trashed filter here, so subfolders and trashed items inside the
        ' folder come back too.
        Return Await New ListaDirectorios().Listar("'" + IDparent + "' in parents")
    End Function
    ''' <summary>
    ''' Retorna la referencia del archivo
    ''' </summary>
    ''' <param name="idArchivo"></param>
    ''' <returns></returns>
    Public Async Function InformacionArchivo(ByVal idArchivo As String) As Task(Of File)
        Return Await New InformacionArchivo().GetInformacion(idArchivo)
    End Function
    ''' <summary>
    ''' Retorna datos minimos que ocupamos para registrar en la tabla TAD
    ''' </summary>
    ''' <param name="idArchivo"></param>
    ''' <returns></returns>
    Public Async Function InformacionArchivoEntidad(ByVal idArchivo As String) As Task(Of Tuple(Of String, String))
        Dim File = Await InformacionArchivo(idArchivo)
        ' Gives the same (Id, Name) pair as the list variants, for a single file.
        Return ConvertToEntidad(File)
    End Function
    ''' <summary>
    ''' Llama al servicio de google y retorna una lista de directorios a partir del root
    '''El ID del Root es °root°
    ''' </summary>
    ''' <returns></returns>         
    Public Async Function ListaDirectoriosEnRoot() As Task(Of List(Of File))
        ' 'root' is the Drive alias for the top of My Drive. Only direct children are returned,
        ' trashed ones included.
        Return Await New ListaDirectorios().Listar("'root' in parents and mimeType='application/vnd.google-apps.folder'")
    End Function
    ''' <summary>
    ''' Llama al servicio que trae los directorios pero que no estan en la papelera
    ''' </summary>
    ''' <returns></returns>
    Public Async Function ListaDirectorios() As Task(Of List(Of File))
        ' This covers folders at any depth, not only those in root. It is the same query as
        ' ListaDirectoriosEntidad(), so keep the two in step.
        Return Await New ListaDirectorios().Listar("trashed=false and mimeType='application/vnd.google-apps.folder'")

    End Function
    ''' <summary>
    ''' Muestra los subdirectorios 
    ''' </summary>
    ''' <param name="parent"></param>
    ''' <returns></returns>
    Public Async Function ListaDirectorios(ByVal parent As File) As Task(Of List(Of File))
        ' Unlike ListaDirectoriosEntidad(parent), there is no folder filter here, so files in the
        ' folder are returned too.
        Return Await New ListaDirectorios().Listar("'" + parent.Id + "' in parents")
    End Function
    ''' <summary>
    ''' Lista de directorios en el root pero en modelo Tuple	
    ''' </summary>
    ''' <returns></returns>                                                                                                                                                                                                                   
    Public Async Function ListaDirectoriosEnRootEntidad() As Task(Of List(Of Tuple(Of String, String)))
        Return Me.ConvertToEntidad(Await New ListaDirectorios().Listar("'root' in parents and mimeType='application/vnd.google-apps.folder'"))
    End Function
    ''' <summary>
    ''' Lista de directorios de toda la cuenta
    ''' </summary>
    ''' <returns></returns>
    Public Async Function ListaDirectoriosEntidad() As Task(Of List(Of Tuple(Of String, String)))
        Return Me.ConvertToEntidad(Await New ListaDirectorios().Listar("trashed=false and mimeType='application/vnd.google-apps.folder'"))
    End Function
    ''' <summary>
    ''' Obtiene una lista de directorios en el parent
    ''' Si el parent es root esta tambien debe enviarse como parametro
    ''' </summary>
    ''' <param name="parent"></param>
    ''' <returns></returns>
    Public Async Function ListaDirectoriosEntidad(ByVal parent As String) As Task(Of List(Of Tuple(Of String, String)))
        ' For the top level, pass "root" as parent. The value goes straight into the query between
        ' single quotes.
        Return Me.ConvertToEntidad(Await New ListaDirectorios().Listar("'" + parent + "' in parents and mimeType='application/vnd.google-apps.folder'"))
    End Function
    ''' <summary>
    ''' Order is kept one to one with the input, and an empty list gives an empty result.
    ''' </summary>
    Private Function ConvertToEntidad(ByVal lista As List(Of File)) As List(Of Tuple(Of String, String))
        Dim res As New List(Of Tuple(Of String, String))
        For Each item In lista
            res.Add(Me.ConvertToEntidad(item))
        Next
        Return res
    End Function
    Private Function ConvertToEntidad(ByVal archivo As File) As Tuple(Of String, String)
        ' Item1 is the Drive Id and Item2 is the name. Callers depend on that order.
        Return New Tuple(Of String, String)(archivo.Id, archivo.Name)
    End Function
    ''' <summary>
    ''' Sube un archivo a un folderId
    ''' </summary>
    ''' <param name="archivo">archivo</param>
    ''' <param name="folderId">Directorio</param>
    Public Async Function Subir(ByVal archivo As String, ByVal folderId As String) As Task(Of File)
        Return Await New SubirArchivo().Subir(archivo, folderId)
    End Function
    ''' <summary>
    ''' subir un archivo a raiz
    ''' </summary>
    ''' <param name="archivo"></param>
    ''' <returns></returns>
    Public Async Function Subir(ByVal archivo As String) As Task(Of File)
        ' An empty folder id uploads to the root.
        Return Await New SubirArchivo().Subir(archivo, "")

    End Function
End Class
