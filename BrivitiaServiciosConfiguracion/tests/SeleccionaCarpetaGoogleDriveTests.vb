Imports Xunit
Imports BelraRia

''' <summary>
''' SeleccionaCarpetaGoogleDrive bajo xvfb-run contra el stand-in de Drive que levanta pruebas.sh.
''' </summary>
Public Class SeleccionaCarpetaGoogleDriveTests
    ''' <summary>
    ''' Reads the Item2 (name) cell of each grid row, skipping the grid's blank new-entry row so it
    ''' is not counted.
    ''' </summary>
    Private Shared Function Nombres(grid As DataGridView) As List(Of String)
        Return grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells("Item2").Value)).ToList()
    End Function

    ''' <summary>
    ''' Lista por nombre las carpetas de "Sinergia Backup", crea una con "Nueva Carpeta" (un
    ''' nombre en blanco no hace nada) y Aceptar da el ID de la fila elegida.
    ''' </summary>
    <Fact>
    Public Sub EligeCarpetaDeSinergiaBackup()
        ' Points the library's Drive settings at the local server before the test makes any Drive
        ' call.
        Global.BelraRia.My.MySettings.Default("DriveBaseUri") = "http://127.0.0.1:8790/"
        Dim gd As New GDriveManager
        Dim sinergia = gd.buscarCarpeta("Sinergia Backup", "root").Result
        ' Six hex characters from a fresh Guid keep this run's folder names apart from folders
        ' left by earlier runs on the same server.
        Dim marca = Guid.NewGuid().ToString("N").Substring(0, 6)
        ' Zeta is created before Alfa, so the order check at the end shows sorting by name, not by
        ' creation order.
        gd.crearCarpeta("Zeta " & marca, sinergia).Wait()
        gd.crearCarpeta("Alfa " & marca, sinergia).Wait()

        ' These are filled on the window thread and read only after Ejecutar has returned.
        Dim lista As List(Of String) = Nothing, elegida As String = Nothing, folderId As String = Nothing
        Dim total As Integer, resultado As DialogResult
        HiloVentanas.Ejecutar(Sub()
            Using dialogo As New Brivitia.Servicios.Configuracion.SeleccionaCarpetaGoogleDrive
                Dim grid = DirectCast(dialogo.Controls.Find("DataGridView1", True).Single(), DataGridView)
                Dim texto = dialogo.Controls.Find("txtNombreNuevaCarpeta", True).Single()
                Dim nueva = DirectCast(dialogo.Controls.Find("btnNuevaCarpeta", True).Single(), Button)
                ' The 30-second deadline stops the test from waiting forever if the folders never
                ' appear.
                Dim limite = Now.AddSeconds(30)
                ' Pasos dentro del ciclo de mensajes del dialogo, como los haria el usuario.
                Dim reloj As New Timer With {.Interval = 100}
                ' Runs on each timer tick inside the dialog's message loop. It first waits for the
                ' grid to load the Zeta folder and takes a snapshot of the list. It then clicks
                ' with a blank name, which must add nothing, and next with a real name. A later
                ' tick selects the new row.
                AddHandler reloj.Tick, Sub()
                                           If lista Is Nothing AndAlso Nombres(grid).Contains("Zeta " & marca) Then
                                               lista = Nombres(grid)
                                               texto.Text = "  "
                                               nueva.PerformClick()
                                               texto.Text = "Nueva " & marca
                                               nueva.PerformClick()
                                           ElseIf lista IsNot Nothing AndAlso Nombres(grid).Contains("Nueva " & marca) Then
                                               ' Stops the timer before clicking OK so that no tick
                                               ' fires against a closing dialog.
                                               reloj.Stop()
                                               ' Item1 holds the folder ID. Clearing the selection
                                               ' first leaves only this row selected for OK to
                                               ' report.
                                               Dim fila = grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("Item2").Value) = "Nueva " & marca)
                                               elegida = CStr(fila.Cells("Item1").Value)
                                               grid.ClearSelection()
                                               fila.Selected = True
                                               DirectCast(dialogo.Controls.Find("OK_Button", True).Single(), Button).PerformClick()
                                           ElseIf Now > limite Then
                                               ' On timeout the dialog closes without OK, so the
                                               ' result check fails instead of the test hanging.
                                               reloj.Stop()
                                               dialogo.Close()
                                           End If
                                       End Sub
                reloj.Start()
                ' The modal loop runs on this thread, and the timer ticks above fire inside it.
                resultado = dialogo.ShowDialog()
                ' The grid is read after the dialog closes but before the Using block disposes it.
                total = Nombres(grid).Count
                folderId = dialogo.FolderId
            End Using
        End Sub)
        Assert.Equal(DialogResult.OK, resultado)
        Assert.True(lista.IndexOf("Alfa " & marca) < lista.IndexOf("Zeta " & marca))
        ' One more row than the snapshot shows that the blank name added nothing and the named one
        ' added one row.
        Assert.Equal(lista.Count + 1, total)
        Assert.Equal(elegida, folderId)
        ' Asks Drive for the returned ID, which confirms that it names the newly created folder.
        Assert.Equal("Nueva " & marca, gd.InformacionArchivo(folderId).Result.Name)
    End Sub
End Class
