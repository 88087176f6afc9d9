Imports Xunit

''' <summary>
''' GDriveManager contra el stand-in de Drive que levanta pruebas.sh, con la sesion guardada de stubs/.
''' </summary>
Public Class GDriveManagerTests
    Private Const Carpeta As String = "application/vnd.google-apps.folder"
    Private ReadOnly gd As New GDriveManager

    Public Sub New()
        ' Mono no lee los settings del .config de las pruebas: se apunta el setting aqui.
        Global.BelraRia.My.MySettings.Default("DriveBaseUri") = "http://127.0.0.1:8790/"
    End Sub

    Private Shared Function Unico(nombre As String) As String
        Return nombre & "-" & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    Private Shared Function Temporal(nombre As String, contenido As String) As String
        Dim ruta = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(ruta)
        ruta = IO.Path.Combine(ruta, nombre)
        IO.File.WriteAllText(ruta, contenido)
        Return ruta
    End Function

    ''' <summary>
    ''' El servicio apunta al stand-in; EliminarCredenciales borra la sesion guardada y la
    ''' siguiente llamada vuelve a leerla del almacen.
    ''' </summary>
    <Fact>
    Public Async Function ServicioYCredenciales() As Task
        Dim servicio = Await ServiceManager.Instancia.GetDriveService()
        Assert.Equal("http://127.0.0.1:8790/", servicio.BaseUri)
        Dim dir = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Credenciales")
        Dim token = IO.Directory.GetFiles(dir, "*", IO.SearchOption.AllDirectories).Single()
        Dim contenido = IO.File.ReadAllText(token)
        ServiceManager.Instancia.EliminarCredenciales()
        Assert.False(IO.Directory.Exists(dir))
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(token))
        IO.File.WriteAllText(token, contenido)
        Assert.NotNull(Await gd.ListaDirectoriosEnRoot())
    End Function

    ''' <summary>
    ''' Cada listado devuelve lo que su consulta pide.
    ''' </summary>
    <Fact>
    Public Async Function ListadosSegunSuConsulta() As Task
        Dim nombreA = Unico("A")
        Dim a = Await gd.crearCarpeta(nombreA, "root")
        Dim b = Await gd.crearCarpeta("B", a)
        Dim c = Await gd.crearCarpeta("C", b)
        Dim f = Await gd.Subir(Temporal("f.txt", "x"), a)

        Assert.Contains(nombreA, (Await gd.ListaDirectoriosEnRoot()).Select(Function(x) x.Name))
        Assert.Contains(Tuple.Create(a, nombreA), Await gd.ListaDirectoriosEnRootEntidad())
        Assert.Contains(Tuple.Create(a, nombreA), Await gd.GetFileRoot())
        Assert.Contains(a, (Await gd.ObtenerResourcesRoot()).Select(Function(x) x.Id))
        Assert.Contains(a, (Await gd.GetItemDir(CType(Nothing, Google.Apis.Drive.v3.Data.File))).Select(Function(x) x.Id))
        Assert.Contains(Tuple.Create(a, nombreA), Await gd.GetItemDir(" "))
        Assert.DoesNotContain(b, (Await gd.ListaDirectoriosEnRoot()).Select(Function(x) x.Id))
        For Each todas In {Await gd.ListaDirectorios(), Await gd.ListaDirectoriosprueba(), Await gd.ListaTodosDirectorios()}
            Assert.Contains(c, todas.Select(Function(x) x.Id))
            Assert.DoesNotContain(f.Id, todas.Select(Function(x) x.Id))
        Next
        Assert.Contains(c, (Await gd.GetAllFileDir()).Select(Function(x) x.Item1))
        Assert.Contains(c, (Await gd.ListaDirectoriosEntidad()).Select(Function(x) x.Item1))
        Assert.Equal({Tuple.Create(b, "B")}, Await gd.ListaDirectoriosEntidad(a))
        Assert.Equal({b}, (Await gd.GetItemDir(New Google.Apis.Drive.v3.Data.File With {.Id = a})).Select(Function(x) x.Id))
        Assert.Equal({Tuple.Create(b, "B")}, Await gd.GetItemDir(a))
        Assert.Equal({b, f.Id}, (Await gd.ListaArchivos(a)).Select(Function(x) x.Id).OrderBy(Function(x) x = f.Id))
        Assert.Equal({b, f.Id}, (Await gd.ListaDirectorios(New Google.Apis.Drive.v3.Data.File With {.Id = a})).Select(Function(x) x.Id).OrderBy(Function(x) x = f.Id))
        Dim archivos = Await gd.ListFileOfDir(a)
        Assert.Equal({f.Id}, archivos.Select(Function(x) x.Id))
        Assert.Equal({a}, archivos.Single().Parents)
    End Function

    ''' <summary>
    ''' El listado sigue todas las paginas (Drive da 100 por pagina).
    ''' </summary>
    <Fact>
    Public Async Function ListadoRecorreTodasLasPaginas() As Task
        Dim padre = Await gd.crearCarpeta(Unico("Paginas"), "root")
        For i = 1 To 105
            Await gd.crearCarpeta("Hija" & i, padre)
        Next
        Dim hijas = Await gd.ListaDirectoriosEntidad(padre)
        Assert.Equal(105, hijas.Count)
        Assert.Equal(105, hijas.Select(Function(x) x.Item1).Distinct().Count())
    End Function

    ''' <summary>
    ''' buscarCarpeta encuentra la que existe y crea la que falta, en la raiz si no se da padre;
    ''' PathHijo crea la carpeta del dia bajo el padre la primera vez y la encuentra la segunda, sin
    ''' hacerla dos veces.
    ''' </summary>
    <Fact>
    Public Async Function CreaOBuscaCarpetas() As Task
        Dim padre = Await gd.crearCarpeta(Unico("Respaldos"), "root")
        Dim existente = Await gd.crearCarpeta("Existente", padre)
        Assert.Equal(existente, Await gd.buscarCarpeta(" Existente ", padre))
        Dim nueva = Await gd.buscarCarpeta("Nueva", padre)
        Assert.NotEqual(existente, nueva)
        Assert.Equal(nueva, Await gd.buscarCarpeta("Nueva", padre))
        Dim nombreEnRaiz = Unico("EnRaiz")
        Dim carpetaEnRaiz = Await gd.buscarCarpeta(nombreEnRaiz)
        Assert.Contains(Tuple.Create(carpetaEnRaiz, nombreEnRaiz), Await gd.ListaDirectoriosEnRootEntidad())
        Assert.Equal(carpetaEnRaiz, Await gd.buscarCarpeta(nombreEnRaiz))

        Dim dia = Unico("Lunes")
        Dim idDia = Await gd.PathHijo(dia, padre)
        Assert.Equal(idDia, Await gd.PathHijo(dia, padre))
        Assert.Single((Await gd.ListaDirectoriosEntidad(padre)).Where(Function(x) x.Item2 = dia))
        Assert.Equal(Carpeta, (Await gd.InformacionArchivo(idDia)).MimeType)
        ' El mismo dia bajo otro padre, o bajo la raiz, es otra carpeta.
        Dim otro = Await gd.crearCarpeta(Unico("Otros"), "root")
        Assert.NotEqual(idDia, Await gd.PathHijo(dia, otro))
        Dim enRaiz = Await gd.PathHijo(dia, "root")
        Assert.Equal(enRaiz, Await gd.PathHijo(dia, "root"))
    End Function

    ''' <summary>
    ''' Subir a una carpeta y a la raiz (tambien sin extension), y leer la informacion del
    ''' archivo subido; una subida que falla (la carpeta ya no existe) lanza su error.
    ''' </summary>
    <Fact>
    Public Async Function SubeYLeeInformacion() As Task
        Dim padre = Await gd.crearCarpeta(Unico("Subidas"), "root")
        Dim zip = Await gd.Subir(Temporal("copia.zip", "zip"), padre)
        Dim bak = Await gd.SubirArchivo(Temporal("base.bak", "bak"), padre)
        Dim info = Await gd.InformacionArchivo(zip.Id)
        Assert.Equal("copia.zip", info.Name)
        Assert.Equal("application/zip", info.MimeType)
        Assert.Equal(Tuple.Create(bak.Id, "base.bak"), Await gd.InformacionArchivoEntidad(bak.Id))
        Assert.Equal("base.bak", (Await gd.GetInformacionArchivo(bak.Id)).Name)
        Assert.Equal(Tuple.Create(zip.Id, "copia.zip"), Await gd.GetInformacionArchivoGDToBD(zip.Id))
        Assert.Equal({zip.Id, bak.Id}, (Await gd.ListFileOfDir(padre)).Select(Function(x) x.Id))

        Dim sinExtension = Unico("respaldo")
        Dim raiz = Await gd.Subir(Temporal(sinExtension, "raiz"))
        Dim raiz2 = Await gd.SubirArchivoRaiz(Temporal(sinExtension & ".txt", "raiz"), padre)
        Dim enRaiz = (Await gd.ListFileOfDir("root")).Select(Function(x) x.Id).ToList()
        Assert.Contains(raiz.Id, enRaiz)
        Assert.Contains(raiz2.Id, enRaiz)
        Await gd.Borrar(padre)
        Await Assert.ThrowsAnyAsync(Of Exception)(Function() gd.Subir(Temporal("tarde.zip", "x"), padre))
    End Function

    ''' <summary>
    ''' El archivo borrado ya no esta.
    ''' </summary>
    <Fact>
    Public Async Function BorraArchivo() As Task
        Dim padre = Await gd.crearCarpeta(Unico("Borrar"), "root")
        Dim archivo = Await gd.Subir(Temporal("viejo.zip", "x"), padre)
        Await gd.Borrar(archivo.Id)
        Assert.Empty(Await gd.ListFileOfDir(padre))
        Await Assert.ThrowsAnyAsync(Of Exception)(Function() gd.InformacionArchivo(archivo.Id))
    End Function

    ''' <summary>
    ''' Vacio sin carpeta del dia o sin archivo en ella; el ID del respaldo cuando lo hay. No
    ''' crea la carpeta.
    ''' </summary>
    <Fact>
    Public Async Function VerificaRespaldoPrevio() As Task
        Dim padre = Await gd.crearCarpeta(Unico("Previo"), "root")
        Assert.Equal(String.Empty, gd.VerificaPrevioBackUp("Martes", padre))
        Assert.Empty(Await gd.ListaDirectoriosEntidad(padre))
        Dim dia = Await gd.PathHijo("Martes", padre)
        Assert.Equal(String.Empty, gd.VerificaPrevioBackUp("Martes", padre))
        Dim respaldo = Await gd.Subir(Temporal("martes.zip", "x"), dia)
        Assert.Equal(respaldo.Id, gd.VerificaPrevioBackUp("Martes", padre))
        Assert.Equal(String.Empty, gd.VerificaPrevioBackUp("Miercoles", padre))
    End Function
End Class
