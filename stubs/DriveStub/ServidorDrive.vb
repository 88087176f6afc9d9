' Stand-in del API de Google Drive v3 para pruebas y corridas locales: guarda en memoria carpetas y
' archivos y contesta las llamadas que hace BelraRia (files list/get/create/delete y la subida
' resumible). No es Google Drive: solo lo que el codigo usa. Uso: DriveStub.exe [puerto]
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

''' <summary>
''' Answers the Drive v3 calls listed above from dictionaries held in memory, so every file, folder
''' and upload session is lost when the process stops, unlike Drive, which keeps them.
''' </summary>
Module ServidorDrive
    Private Const Carpeta As String = "application/vnd.google-apps.folder"
    Private Const Raiz As String = "0AraizMiUnidad"
    Private ReadOnly Archivos As New Dictionary(Of String, JObject)
    Private ReadOnly Contenidos As New Dictionary(Of String, Byte())
    Private ReadOnly Subidas As New Dictionary(Of String, JObject)
    Private Consecutivo As Integer

    Sub Main(args As String())
        Dim puerto = If(args.Length > 0, args(0), "8790")
        Archivos(Raiz) = New JObject From {{"kind", "drive#file"}, {"id", Raiz}, {"name", "My Drive"}, {"mimeType", Carpeta}, {"parents", New JArray()}}
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & puerto & "/")
        listener.Start()
        Console.WriteLine("Drive stand-in en http://127.0.0.1:" & puerto & "/")
        Do
            Dim ctx = listener.GetContext()
            Try
                Atender(ctx)
            Catch ex As Exception
                Responder(ctx, 500, Falla(500, ex.Message))
            End Try
        Loop
    End Sub

    Private Sub Atender(ctx As HttpListenerContext)
        Dim req = ctx.Request
        Dim ruta = req.Url.AbsolutePath
        Console.WriteLine("{0} {1}", req.HttpMethod, req.Url.PathAndQuery)
        ' Any bearer token is accepted whatever its value, while Drive checks the token and
        ' rejects one that is invalid or expired.
        If Not (req.Headers("Authorization") & "").StartsWith("Bearer ") Then
            Responder(ctx, 401, Falla(401, "Request is missing required authentication credential."))
            Return
        End If
        Dim campos = req.QueryString("fields")
        Dim m = Regex.Match(ruta, "/files/([^/]+)$")
        ' The whole content is taken from one request whatever its HTTP method, and Content-Range
        ' is ignored, so chunked uploads that Drive accepts are not supported here.
        If ruta.StartsWith("/subida/") Then
            ' Segunda parte de la subida resumible: el contenido.
            Dim meta = Subidas(ruta)
            Subidas.Remove(ruta)
            Dim nuevo = Crear(meta)
            If nuevo Is Nothing Then Return404(ctx, meta("parents")(0).ToString()) : Return
            Contenidos(nuevo("id").ToString()) = LeerCuerpo(req)
            nuevo("size") = Contenidos(nuevo("id").ToString()).Length.ToString()
            Responder(ctx, 200, Filtrar(nuevo, campos, "kind,id,name,mimeType"))
        ElseIf req.HttpMethod = "POST" AndAlso ruta.EndsWith("/files") AndAlso req.QueryString("uploadType") = "resumable" Then
            Dim meta = JObject.Parse(Encoding.UTF8.GetString(LeerCuerpo(req)))
            If meta("mimeType") Is Nothing Then meta("mimeType") = req.Headers("X-Upload-Content-Type")
            Dim sesion = "/subida/" & Guid.NewGuid().ToString("N")
            Subidas(sesion) = meta
            ctx.Response.AddHeader("Location", "http://" & req.Url.Authority & sesion & "?fields=" & Uri.EscapeDataString(If(campos, "")))
            Responder(ctx, 200, Nothing)
        ElseIf req.HttpMethod = "POST" AndAlso ruta.EndsWith("/files") Then
            Dim nuevo = Crear(JObject.Parse(Encoding.UTF8.GetString(LeerCuerpo(req))))
            If nuevo Is Nothing Then Responder(ctx, 404, Falla(404, "File not found.")) : Return
            Responder(ctx, 200, Filtrar(nuevo, campos, "kind,id,name,mimeType"))
        ElseIf req.HttpMethod = "GET" AndAlso ruta.EndsWith("/files") Then
            Listar(ctx, campos)
        ElseIf m.Success AndAlso Not Archivos.ContainsKey(Id(m.Groups(1).Value)) Then
            Return404(ctx, m.Groups(1).Value)
        ElseIf m.Success AndAlso req.HttpMethod = "GET" Then
            Responder(ctx, 200, Filtrar(Archivos(Id(m.Groups(1).Value)), campos, "kind,id,name,mimeType"))
        ElseIf m.Success AndAlso req.HttpMethod = "DELETE" Then
            Borrar(Id(m.Groups(1).Value))
            Responder(ctx, 204, Nothing)
        Else
            Responder(ctx, 404, Falla(404, "Not Found"))
        End If
    End Sub

    Private Function Id(valor As String) As String
        Return If(valor = "root", Raiz, Uri.UnescapeDataString(valor))
    End Function

    Private Function Crear(meta As JObject) As JObject
        Dim padres = If(meta("parents") Is Nothing, New List(Of String) From {Raiz}, meta("parents").Select(Function(p) Id(p.ToString())).ToList())
        If padres.Any(Function(p) Not Archivos.ContainsKey(p)) Then Return Nothing
        Consecutivo += 1
        ' A new file carries only these properties, so even fields=* returns none of the times,
        ' owners or other metadata Drive adds.
        Dim nuevo As New JObject From {
            {"kind", "drive#file"}, {"id", "id" & Consecutivo.ToString("0000") & Guid.NewGuid().ToString("N").Substring(0, 8)},
            {"name", If(meta("name"), "Untitled").ToString()}, {"mimeType", If(meta("mimeType"), "application/octet-stream").ToString()},
            {"parents", New JArray(padres)}, {"trashed", False}}
        Archivos(nuevo("id").ToString()) = nuevo
        Console.WriteLine("  guardado {0} '{1}' ({2}) en {3}", nuevo("id"), nuevo("name"), nuevo("mimeType"), String.Join(",", padres))
        Return nuevo
    End Function

    Private Sub Borrar(idArchivo As String)
        ' Como en Drive, borrar una carpeta borra lo que contiene.
        For Each hijo In Archivos.Values.Where(Function(a) a("parents").Any(Function(p) p.ToString() = idArchivo)).Select(Function(a) a("id").ToString()).ToList()
            Borrar(hijo)
        Next
        Archivos.Remove(idArchivo)
        Contenidos.Remove(idArchivo)
    End Sub

    ''' <summary>
    ''' files.list: filtra con q, pagina de pageSize (100 por omision) con nextPageToken.
    ''' </summary>
    Private Sub Listar(ctx As HttpListenerContext, campos As String)
        Dim filtro As Func(Of JObject, Boolean)
        Try
            filtro = Consulta(If(ctx.Request.QueryString("q"), ""))
        Catch ex As ArgumentException
            Responder(ctx, 400, Falla(400, "Invalid Value"))
            Return
        End Try
        ' pageSize is used as sent with no upper limit, where Drive caps it, and the page token is
        ' a plain decimal offset rather than an opaque token.
        Dim tamano = If(ctx.Request.QueryString("pageSize") Is Nothing, 100, Integer.Parse(ctx.Request.QueryString("pageSize")))
        Dim desde = If(ctx.Request.QueryString("pageToken") Is Nothing, 0, Integer.Parse(ctx.Request.QueryString("pageToken")))
        Dim todos = Archivos.Values.Where(Function(a) a("id").ToString() <> Raiz AndAlso filtro(a)).ToList()
        Dim pagina = todos.Skip(desde).Take(tamano).ToList()
        Dim lista As New JObject From {{"kind", "drive#fileList"}, {"incompleteSearch", False}}
        If desde + tamano < todos.Count Then lista("nextPageToken") = (desde + tamano).ToString()
        Dim camposArchivo = "kind,id,name,mimeType"
        Dim camposLista = "kind,nextPageToken,incompleteSearch,files"
        If Not String.IsNullOrEmpty(campos) Then
            Dim mf = Regex.Match(campos, "files\(([^)]*)\)")
            If mf.Success Then camposArchivo = mf.Groups(1).Value
            camposLista = Regex.Replace(campos, "files\([^)]*\)", "files")
        End If
        lista("files") = New JArray(pagina.Select(Function(a) Filtrar(a, camposArchivo, camposArchivo)))
        Responder(ctx, 200, Filtrar(lista, camposLista, camposLista))
    End Sub

    ''' <summary>
    ''' Las clausulas de q que usa el codigo, unidas por and: name, mimeType = y !=, 'id' in
    ''' parents y trashed. Un campo desconocido da ArgumentException (400, como Drive).
    ''' </summary>
    Private Function Consulta(q As String) As Func(Of JObject, Boolean)
        Dim condiciones As New List(Of Func(Of JObject, Boolean))
        For Each clausula In Regex.Split(q.Trim(), "\s+and\s+", RegexOptions.IgnoreCase)
            If clausula = "" Then Continue For
            Dim c = Regex.Match(clausula, "^'((?:[^'\\]|\\.)*)'\s+in\s+parents$")
            If c.Success Then
                Dim padre = Id(Regex.Unescape(c.Groups(1).Value))
                condiciones.Add(Function(a) a("parents").Any(Function(p) p.ToString() = padre))
                Continue For
            End If
            c = Regex.Match(clausula, "^(\w+)\s*(!=|=)\s*(?:'((?:[^'\\]|\\.)*)'|(true|false))$")
            ' Other Drive query terms, such as contains or modifiedTime, are rejected with 400
            ' here though Drive accepts them.
            If Not c.Success OrElse Not {"name", "mimeType", "trashed"}.Contains(c.Groups(1).Value) Then Throw New ArgumentException(clausula)
            Dim campo = c.Groups(1).Value, igual = c.Groups(2).Value = "="
            Dim valor = If(c.Groups(3).Success, Regex.Unescape(c.Groups(3).Value), c.Groups(4).Value)
            condiciones.Add(Function(a) (a(campo).ToString().ToLowerInvariant() = valor.ToLowerInvariant() OrElse (campo <> "trashed" AndAlso a(campo).ToString() = valor)) = igual)
        Next
        Return Function(a) condiciones.All(Function(f) f(a))
    End Function

    ''' <summary>
    ''' Deja solo los campos pedidos (o los de omision); "*" los deja todos.
    ''' </summary>
    Private Function Filtrar(o As JObject, campos As String, omision As String) As JObject
        If String.IsNullOrWhiteSpace(campos) Then campos = omision
        If campos.Trim() = "*" Then Return o
        Dim nombres = campos.Split(","c).Select(Function(x) x.Trim()).ToList()
        Return New JObject(o.Properties().Where(Function(p) nombres.Contains(p.Name)).Select(Function(p) New JProperty(p.Name, p.Value)))
    End Function

    Private Function LeerCuerpo(req As HttpListenerRequest) As Byte()
        Using ms As New MemoryStream
            If (req.Headers("Content-Encoding") & "").Contains("gzip") Then
                Using gz As New GZipStream(req.InputStream, CompressionMode.Decompress)
                    gz.CopyTo(ms)
                End Using
            Else
                req.InputStream.CopyTo(ms)
            End If
            Return ms.ToArray()
        End Using
    End Function

    Private Sub Return404(ctx As HttpListenerContext, idArchivo As String)
        Responder(ctx, 404, Falla(404, "File not found: " & idArchivo & "."))
    End Sub

    Private Function Falla(codigo As Integer, mensaje As String) As JObject
        Return New JObject From {{"error", New JObject From {{"code", codigo}, {"message", mensaje},
            {"errors", New JArray(New JObject From {{"domain", "global"}, {"reason", If(codigo = 404, "notFound", "invalid")}, {"message", mensaje}})}}}}
    End Function

    Private Sub Responder(ctx As HttpListenerContext, codigo As Integer, cuerpo As JObject)
        ctx.Response.StatusCode = codigo
        If cuerpo IsNot Nothing Then
            Dim datos = Encoding.UTF8.GetBytes(cuerpo.ToString())
            ctx.Response.ContentType = "application/json; charset=UTF-8"
            ctx.Response.ContentLength64 = datos.Length
            ctx.Response.OutputStream.Write(datos, 0, datos.Length)
        End If
        ctx.Response.Close()
    End Sub
End Module
