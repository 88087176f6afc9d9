Imports BelraRia
Imports ValvoVex
Imports ValvoVex.Configuration
Imports ValvoVex.Mails

''' <summary>
''' Ejemplo: lee la configuracion, pregunta al horario si toca correr, lee la base, sube un archivo
''' a la carpeta del dia en Google Drive y manda el informe por correo.
''' Uso: Ejemplo.exe [ServiceConfig.xml]
''' </summary>
Module Ejemplo
    Sub Main(args As String())
        Dim config = ServiceConfig.GetInstancia(If(args.Length > 0, args(0), "ServiceConfig.xml"))
        Dim informe As New MensajeMailConLog With {.Asunto = "Respaldo del {0:dd/MM/yyyy}"}

        If Not New Schedule(ConfigSchedule.GetInstancia()).ShouldExecute() Then
            Console.WriteLine("El horario dice que no toca correr.")
            Return
        End If

        Dim bases = New DataAccess(ConfigDB.GetInstancia()).GetDataTable("SELECT Nombre FROM Bases")
        For Each fila As DataRow In bases.Rows
            informe.AgregarContenido("Base leida: " & CStr(fila("Nombre")))
        Next

        Dim archivo = IO.Path.Combine(IO.Path.GetTempPath(), "respaldo-" & Today.ToString("yyyyMMdd") & ".txt")
        IO.File.WriteAllLines(archivo, bases.Rows.Cast(Of DataRow).Select(Function(f) CStr(f("Nombre"))))
        Dim gd As New GDriveManager
        Dim sinergia = gd.buscarCarpeta("Sinergia Backup", "root").Result
        Dim dia = gd.PathHijo(Today.DayOfWeek.ToString(), sinergia).Result
        Dim subido = gd.Subir(archivo, dia).Result
        informe.AgregarContenido("Subido " & IO.Path.GetFileName(archivo) & " a Google Drive con ID " & subido.Id)

        Call New MailSender().SendMail(informe, TraceEventType.Information, False)
        Console.Write(informe.ContenidoToString(TraceEventType.Information, False))
        Console.WriteLine("Correo enviado a " & String.Join(", ", ConfigMail.GetInstancia().To))
    End Sub
End Module
