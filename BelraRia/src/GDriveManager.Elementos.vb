Imports System.Threading.Tasks
Imports System.IO
Imports Google.Apis.Drive.v3
Imports Google.Apis.Drive.v3.Data
Imports System.Web

Partial Public Class GDriveManager


    ''' <summary>
    ''' Obtien una lista de archivos y carpetas que estan en el directorio principal (root)
    ''' </summary>
    ''' <returns></returns>
    Public Async Function ObtenerResourcesRoot() As Task(Of List(Of Data.File))
        Return Await New ListaDirectorios().Listar("mimeType='application/vnd.google-apps.folder' AND 'root' in parents")
    End Function

    ''' <summary>
    ''' Busca si existe una carpeta en google drive de lo contrario se crea.
    ''' </summary>
    ''' <param name="nombreCarpeta"></param>
    ''' <param name="idCarpeta">Carpeta padre; sin ella, la raiz</param>
    ''' <returns></returns>
    Public Async Function buscarCarpeta(nombreCarpeta As String, Optional idCarpeta As String = "root") As Task(Of String)
        Dim carpetas As List(Of Data.File)
        Dim file As Data.File
        Dim idString As String = String.Empty


        ' The query returns only folders directly under idCarpeta. The name is matched locally
        ' below, so folders deeper in the tree are never found.
        carpetas = Await New ListaDirectorios().Listar($"mimeType='application/vnd.google-apps.folder' AND '{idCarpeta}' in parents")

        Select Case carpetas.Count
            Case 0 'No existe la carpeta lo cual debo crearla
                ' The new folder gets nombreCarpeta untrimmed, exactly as passed in.
                idString = Await Me.crearCarpeta(nombreCarpeta, idCarpeta)
            Case Else
                For Each file In carpetas
                    ' Both sides are trimmed, so names that differ only in leading or trailing
                    ' spaces count as the same folder. With duplicate names, the first one
                    ' listed wins.
                    If file.Name.Trim = nombreCarpeta.Trim Then
                        Return file.Id
                    End If
                Next
                ' Folders exist under this parent but none has the name, so a new one is
                ' created, just as when the parent has no folders.
                idString = Await Me.crearCarpeta(nombreCarpeta, idCarpeta)
        End Select
        Return idString
    End Function

    ''' <summary>
    '''Borra un archivo o una carpeta de google drive
    ''' </summary>
    ''' <param name="fileID"></param>
    ''' <param name="directorioID"></param>
    ''' <returns></returns>
    Public Async Function Borrar(fileID As String, Optional directorioID As String = Nothing) As Task(Of Data.File)
        Return Await New SubirArchivo().Borrar(fileID, directorioID)
    End Function

    ''' <summary>
    ''' Obtiene una lista de archivos de un directorio especifico.
    ''' </summary>
    ''' <param name="idDirectorio"></param>
    ''' <returns></returns>
    Public Async Function ListFileOfDir(idDirectorio As String) As Task(Of List(Of Data.File))
        ' The mimeType filter excludes folders, so only plain files directly in this folder
        ' are returned. Files inside subfolders are not included.
        Return Await New ListaDirectorios().Listar($"mimeType!='application/vnd.google-apps.folder' AND '{idDirectorio}' in parents")

    End Function

    ''' <summary>
    ''' Obtiene la informacion de un archivo en google drive
    ''' </summary>
    ''' <param name="fileidGDrive"></param>
    ''' <returns></returns>
    Public Async Function GetInformacionArchivo(fileidGDrive As String) As Task(Of Data.File)
        Return Await New InformacionArchivo().GetInformacion(fileidGDrive)
    End Function

    ''' <summary>
    ''' Obtiene la informacion del archivo en Google Drive, lo convierte a una iformacion BD
    ''' </summary>
    ''' <param name="fileidGDrive"></param>
    ''' <returns></returns>
    Public Async Function GetInformacionArchivoGDToBD(fileidGDrive As String) As Task(Of Tuple(Of String, String))
        Return Me.ConvertToEntidad(Await New InformacionArchivo().GetInformacion(fileidGDrive))
    End Function

    ''' <summary>
    ''' Obtiene una lista de todas las carpetas de Google drive.
    ''' </summary>
    ''' <returns></returns>
    Public Async Function ListaTodosDirectorios() As Task(Of List(Of Data.File))
        ' There is no parent filter here either, so folders from every level are returned.
        Return Await New ListaDirectorios().Listar("mimeType='application/vnd.google-apps.folder'")
    End Function

    ''' <summary>
    ''' Obtiene una lista de Archivos y carpetas en google drive que se encuentran en el directorio root
    ''' </summary>
    ''' <returns></returns>
    Public Async Function GetFileRoot() As Task(Of List(Of Tuple(Of String, String)))
        ' The query matches folders only, so plain files in root are not returned.
        Return Me.ConvertToEntidad(Await New ListaDirectorios().Listar("mimeType='application/vnd.google-apps.folder' AND 'root' in parents"))
    End Function

    ''' <summary>
    ''' Obtiene una lista de archivos y carpetas de Google drive.
    ''' </summary>
    ''' <returns></returns>
    Public Async Function GetAllFileDir() As Task(Of List(Of Tuple(Of String, String)))
        ' There is no parent filter, so this returns folders at every level, not just root.
        Return Me.ConvertToEntidad(Await New ListaDirectorios().Listar("mimeType='application/vnd.google-apps.folder'"))
    End Function

    ''' <summary>
    ''' Obtiene los Elementos de un directorio
    ''' </summary>
    ''' <param name="directorio"></param>
    ''' <returns></returns>
    Public Async Function GetItemDir(directorio As Data.File) As Task(Of List(Of Data.File))
        ' A missing folder falls back to the folders in root.
        If directorio Is Nothing Then
            Return Await Me.ObtenerResourcesRoot()
        End If
        ' Only subfolders of the given folder are returned, not its files.
        Return Await New ListaDirectorios().Listar($"mimeType='application/vnd.google-apps.folder' AND '{directorio.Id}' in parents")
    End Function

    ''' <summary>
    ''' Obtiene los elementos de un directorio.
    ''' </summary>
    ''' <param name="idDirectorio"></param>
    ''' <returns></returns>
    Public Async Function GetItemDir(Optional idDirectorio As String = Nothing) As Task(Of List(Of Tuple(Of String, String)))
        ' Nothing, empty and whitespace-only ids are all treated as root.
        If String.IsNullOrWhiteSpace(idDirectorio) Then
            Return Me.ConvertToEntidad(Await Me.ObtenerResourcesRoot())
        End If
        ' As in the other overload, only subfolders are listed.
        Return Me.ConvertToEntidad(Await New ListaDirectorios().Listar($"mimeType='application/vnd.google-apps.folder' AND '{idDirectorio}' in parents"))
    End Function

    ''' <summary>
    ''' Sube un archivo a una direcotrio especifico en google drive.
    ''' </summary>
    ''' <param name="nombreArchivo"></param>
    ''' <param name="idDirectorio"></param>
    ''' <returns></returns>
    Public Async Function SubirArchivo(nombreArchivo As String, idDirectorio As String) As Task(Of Data.File)
        Return Await New SubirArchivo().Subir(nombreArchivo, idDirectorio)
    End Function

    ''' <summary>
    ''' Sube un archivo a la raiz de la carpeta de google drive.
    ''' </summary>
    ''' <param name="nombreArchivo"></param>
    ''' <param name="rutaArchivo"></param>
    ''' <returns></returns>
    Public Async Function SubirArchivoRaiz(nombreArchivo As String, rutaArchivo As String) As Task(Of Data.File)
        Return Await New SubirArchivo().Subir(nombreArchivo, Nothing)
    End Function

End Class
