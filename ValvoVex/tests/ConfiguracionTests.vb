Imports Xunit
Imports ValvoVex.Configuration

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ConfiguracionTests
    ''' <summary>
    ''' Carga el archivo; las bases en blanco se descartan; las secciones son las de la instancia.
    ''' </summary>
    <Fact>
    Public Sub CargaArchivoYDescartaBasesEnBlanco()
        Dim sc = ServiceConfig.ResetInstacia("ServiceConfig.xml")
        Assert.Equal(New String() {"Respaldo"}, sc.DataBase.Bases.ToArray())
        Assert.Equal(TipoBackup.GoogleDrive, sc.DataBase.TipoBackUp)
        Assert.EndsWith("ServiceConfig.xml", sc.PathArchivo)
        Assert.Same(sc, ServiceConfig.GetInstancia("otro.xml"))
        Assert.Same(sc.Mail, ConfigMail.GetInstancia())
        Assert.Same(sc.DataBase, ConfigDB.GetInstancia())
        Assert.Same(sc.Schedule, ConfigSchedule.GetInstancia())
        Assert.Same(sc.AditionalFiles, ConfigAditionalFiles.GetInstancia())
        Assert.Equal(2525, ConfigMail.GetInstancia().SmtpServerPort)
    End Sub

    ''' <summary>
    ''' Un archivo que falta o que no se puede leer da la configuracion por omision y un
    ''' aviso en el log; MensajeMailConLog escribe cada linea en el log. Van en una prueba porque
    ''' el log de Mono abre su archivo una vez por hilo.
    ''' </summary>
    <Fact>
    Public Sub ArchivoFaltanteYConLogEscribenEnElLog()
        Dim ilegible = IO.Path.GetTempFileName()
        IO.File.WriteAllText(ilegible, "<ServiceConfig><DataBase>")
        For Each archivo In {"no-existe.xml", ilegible}
            Dim sc = ServiceConfig.ResetInstacia(archivo)
            Assert.Null(sc.PathArchivo)
            Assert.Empty(sc.DataBase.Bases)
            Assert.Null(sc.Mail.SmtpServer)
        Next
        ServiceConfig.ResetInstacia("ServiceConfig.xml")
        Assert.Contains("DefaultSource Warning", IO.File.ReadAllText("valvovex.log"))

        Dim m As New Mails.MensajeMailConLog
        Dim linea = "linea de log " & Guid.NewGuid().ToString()
        m.AgregarContenido(linea, TraceEventType.Error).AgregarContenido(linea & " 2", TraceEventType.Warning)
        Assert.True(m.ConError And m.ConWarning)
        Dim log = IO.File.ReadAllText("valvovex.log")
        Assert.Contains("Error: 2 : " & linea & vbLf, log.Replace(vbCr, ""))
        Assert.Contains(" : " & linea & " 2", log)
    End Sub

    ''' <summary>
    ''' Lo guardado se vuelve a cargar igual, y un archivo mas corto no deja restos del anterior.
    ''' </summary>
    <Fact>
    Public Sub GuardaYCargaLoMismo()
        Dim archivo = IO.Path.GetTempFileName()
        Dim cp As New ConfigProvider(archivo)
        Dim sc = New ConfigProvider("ServiceConfig.xml").LoadConfiguration()
        sc.Mail.To.Add("otro@localhost")
        sc.Schedule.HoraDesde = "8:30"
        sc.AditionalFiles.AditionalFiles.Add(New AdicionalFile With {.FullName = "/tmp/x.bak"})
        cp.SaveConfiguration(sc)
        cp.SaveConfiguration(New ServiceConfig)
        cp.SaveConfiguration(sc)
        Dim leida = cp.LoadConfiguration()
        Assert.Equal(sc.DataBase.ConnectionString, leida.DataBase.ConnectionString)
        Assert.Equal(sc.Mail.To, leida.Mail.To)
        Assert.Equal(sc.Mail.Pwd, leida.Mail.Pwd)
        Assert.Equal(sc.Mail.RequiereSSL, leida.Mail.RequiereSSL)
        Assert.Null(leida.Mail.RequiereAutenticacion)
        Assert.Equal("8:30", leida.Schedule.HoraDesde)
        Assert.True(leida.Schedule.EjecutaMiercoles)
        Assert.Equal(60D, leida.Schedule.Frecuencia)
        Assert.Equal({"ServiceConfig.xml", "/tmp/x.bak"}, leida.AditionalFiles.AditionalFiles.Select(Function(a) a.FullName).ToArray())
    End Sub

    ''' <summary>
    ''' Tipo, fecha y tamano salen del archivo; el XML guarda solo FullName.
    ''' </summary>
    <Fact>
    Public Sub ArchivoAdicionalDescribeElArchivo()
        Dim archivo = IO.Path.GetTempFileName()
        IO.File.WriteAllText(archivo, "12345")
        Dim af As New AdicionalFile With {.FullName = archivo}
        Assert.Equal(AdicionalFile.TiposValidos.Archivo, af.Tipo)
        Assert.Equal(5L, af.Length)
        Assert.Equal(IO.File.GetLastWriteTime(archivo), af.LastWriteTime)
        Dim dir As New AdicionalFile With {.FullName = IO.Path.GetTempPath().TrimEnd("/"c)}
        Assert.Equal(AdicionalFile.TiposValidos.Directorio, dir.Tipo)
        ' Una carpeta con otro atributo mas (oculta) sigue siendo carpeta.
        Dim oculta = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "." & Guid.NewGuid().ToString("N")))
        Assert.Equal(AdicionalFile.TiposValidos.Directorio, New AdicionalFile With {.FullName = oculta.FullName}.Tipo)

        Dim sc As New ServiceConfig
        sc.AditionalFiles.AditionalFiles.Add(af)
        Dim xml = IO.Path.GetTempFileName()
        Call New ConfigProvider(xml).SaveConfiguration(sc)
        Dim texto = IO.File.ReadAllText(xml)
        Assert.Contains("<FullName>" & archivo & "</FullName>", texto)
        Assert.DoesNotContain("Length", texto)
    End Sub
End Class
