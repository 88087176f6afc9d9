''' <summary>
''' Inicio del programa: abre la seleccion de carpeta de Google Drive y escribe el ID elegido.
''' </summary>
Module Inicio
    Sub Main()
        Application.EnableVisualStyles()
        Using dialogo As New SeleccionaCarpetaGoogleDrive
            If dialogo.ShowDialog() = DialogResult.OK Then Console.WriteLine(dialogo.FolderId)
        End Using
    End Sub
End Module
