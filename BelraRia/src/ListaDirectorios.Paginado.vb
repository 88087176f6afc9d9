' Lists Drive items matching a caller-given query, collecting every result page into one list
' whose items carry only id, name and parents.
Imports Google.Apis.Drive.v3
Imports Google.Apis.Drive.v3.Data
Partial Class ListaDirectorios

    Public Shared Async Function ListarDirectoriosAsync(queryString As String) As Task(Of List(Of File))
        Dim ds As DriveService = Await ServiceManager.Instancia.GetDriveService()

        Dim request As FilesResource.ListRequest
        Dim result As FileList
        Dim pageToken As String = Nothing
        Dim files As New List(Of File)

        ' Each pass sends the previous page's token, which is Nothing at first, and the loop ends
        ' once no next token comes back.
        Do
            request = ds.Files.List()
            request.Q = queryString
            request.Spaces = "drive"
            request.Fields = "nextPageToken, files(id, name, parents)"
            request.PageToken = pageToken
            result = request.Execute()
            files.AddRange(result.Files)
            pageToken = result.NextPageToken
        Loop While pageToken IsNot Nothing

        Return files
    End Function
End Class
