' Dialog that lets the user pick a subfolder of the root-level Google Drive folder named "Sinergia
' Backup". On load, CargarCarpetas looks for that folder through GDriveManager and creates it in
' root if it is missing. It then fills the grid with the folder's subfolders sorted by name, where
' each tuple holds an id (Item1) and a name (Item2). OK stores the selected row's Item1 in
' FolderId. The new-folder button creates a subfolder there and reloads the grid. Focus handlers
' swap AcceptButton so that Enter in the name box does not close the dialog.
Imports System.Linq
Imports BelraRia

Public Class SeleccionaCarpetaGoogleDrive
    Private _folderId As String
    Public ReadOnly Property FolderId As String
        Get
            Return _folderId
        End Get
    End Property
    ''' <summary>
    ''' This is an Async Sub, so errors from loading are caught here and shown rather than left to
    ''' escape to the UI thread.
    ''' </summary>
    Protected Overrides Async Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)

        Try
            Await CargarCarpetas()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If Me.DataGridView1.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        ' The grid's "Item1" column comes from binding the tuple list and holds the folder id.
        _folderId = Me.DataGridView1.SelectedRows(0).Cells("Item1").Value.ToString
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

    End Sub
    Private Async Function CargarCarpetas() As Task

        Me.TableLayoutPanel1.Enabled = False
        Dim directoryItems As List(Of Tuple(Of String, String))

        Dim gDriveManager = New GDriveManager


        ' The name must match exactly.
        directoryItems = (From x In Await gDriveManager.ListaDirectoriosEnRootEntidad() Where x.Item2 = "Sinergia Backup").ToList()

        If directoryItems.Count = 0 Then
            ' directoryItems is not queried again after the folder is created. The check below is
            ' then false, and the grid keeps its previous contents on this pass.
            Await gDriveManager.crearCarpeta("Sinergia Backup", "root")
        End If

        If Not directoryItems Is Nothing AndAlso directoryItems.Count > 0 Then
            ' If several root folders share the name, only the first one returned is used.
            Me.DataGridView1.DataSource = (From x In Await gDriveManager.ListaDirectoriosEntidad(directoryItems(0).Item1) Order By x.Item2).ToList
        End If

        Me.TableLayoutPanel1.Enabled = True


    End Function

    Private Async Sub btnNuevaCarpeta_Click(sender As System.Object, e As System.EventArgs) Handles btnNuevaCarpeta.Click
        Try
            If Not String.IsNullOrWhiteSpace(Me.txtNombreNuevaCarpeta.Text) Then


                Dim directoryItems As List(Of Tuple(Of String, String))

                Dim gDriveManager As GDriveManager = New GDriveManager


                directoryItems = (From x In Await gDriveManager.ListaDirectoriosEnRootEntidad() Where x.Item2 = "Sinergia Backup").ToList()

                ' Nothing is created when the backup folder is not found in root.
                If directoryItems.Count > 0 Then
                    Await gDriveManager.crearCarpeta(Me.txtNombreNuevaCarpeta.Text, directoryItems(0).Item1)
                    Await CargarCarpetas()
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub


    Private Sub txtNombreNuevaCarpeta_Enter(sender As System.Object, e As System.EventArgs) Handles txtNombreNuevaCarpeta.Enter, btnNuevaCarpeta.Enter
        ' Clearing AcceptButton while the name box or its button has focus keeps Enter from
        ' closing the dialog.
        Me.AcceptButton = Nothing
    End Sub

    Private Sub txtNombreNuevaCarpeta_Leave(sender As System.Object, e As System.EventArgs) Handles txtNombreNuevaCarpeta.Leave, btnNuevaCarpeta.Leave
        Me.AcceptButton = Me.OK_Button
    End Sub

    Private Sub txtNombreNuevaCarpeta_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles txtNombreNuevaCarpeta.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control instead.
            Me.ProcessTabKey(True)
            Exit Sub
        End If
    End Sub

    Private Sub DataGridView1_CellDoubleClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick
        ' Double-clicking a grid row goes through AcceptButton, which the Leave handler has set
        ' back to OK_Button once focus has moved to the grid.
        AcceptButton.PerformClick()
    End Sub
End Class
