' Stand-in de SQL Server para pruebas y corridas locales: habla la parte de TDS 7.4 que SqlClient
' usa aqui para DataAccess (prelogin sin encriptar, login, lote SQL, inicio/confirmacion/reversa de
' transaccion, errores como tokens ERROR) y corre cada lote en una base SQLite. No es SQL Server.
' Uso: TdsStub.exe [puerto] [archivo.db]
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports Mono.Data.Sqlite

''' <summary>
''' Speaks just enough TDS for SqlClient to connect and run text batches, executing them on SQLite,
''' so SQL must be in SQLite's dialect and T-SQL that SQLite lacks fails.
''' </summary>
Module ServidorTds
    Private Const TamanoPaquete As Integer = 8000
    Private ArchivoBase As String

    Sub Main(args As String())
        Dim puerto = If(args.Length > 0, Integer.Parse(args(0)), 14330)
        ArchivoBase = If(args.Length > 1, args(1), "respaldo.db")
        Dim listener As New TcpListener(IPAddress.Loopback, puerto)
        listener.Start()
        Console.WriteLine("SQL Server stand-in en 127.0.0.1," & puerto & " sobre " & Path.GetFullPath(ArchivoBase))
        Do
            Dim cliente = listener.AcceptTcpClient()
            Dim hilo As New Threading.Thread(Sub() Atender(cliente)) With {.IsBackground = True}
            hilo.Start()
        Loop
    End Sub

    Private Sub Atender(cliente As TcpClient)
        Using red = cliente.GetStream(), base As New SqliteConnection("Data Source=" & ArchivoBase)
            base.Open()
            Dim transaccion As SqliteTransaction = Nothing
            Dim descriptor As Long = 0
            Do
                Dim estado As Byte
                Dim tipo = LeerMensaje(red, estado)
                If tipo < 0 Then Exit Do
                Dim datos = UltimoMensaje
                ' Estado 0x08: la primera peticion tras abrir del pool reinicia la sesion.
                If (estado And &H8) <> 0 AndAlso transaccion IsNot Nothing Then transaccion.Rollback() : transaccion = Nothing
                Dim r As New MemoryStream
                Select Case tipo
                    Case &H12 ' PRELOGIN
                        Enviar(red, Prelogin())
                        Continue Do
                    ' Login is answered with success at once: the user name and password the
                    ' client sends are never checked, unlike SQL Server.
                    Case &H10 ' LOGIN7
                        CambioAmbiente(r, 1, Texto("Respaldo"), Texto("master"))
                        CambioAmbiente(r, 7, New Byte() {5, 9, 4, &HD0, 0, &H34}, New Byte() {0})
                        CambioAmbiente(r, 2, Texto("us_english"), Texto(""))
                        Dim prog = Texto("TdsStub")
                        r.WriteByte(&HAD)
                        Escribir(r, BitConverter.GetBytes(CShort(1 + 4 + prog.Length + 4)))
                        r.WriteByte(1)
                        Escribir(r, New Byte() {&H74, 0, 0, 4})
                        Escribir(r, prog)
                        Escribir(r, New Byte() {15, 0, 0, 0})
                        ' The packet size is fixed here regardless of what the client asked for in
                        ' its login.
                        CambioAmbiente(r, 4, Texto(TamanoPaquete.ToString()), Texto("4096"))
                        Terminado(r, 0, 0, 0)
                    Case &H1 ' SQL batch
                        Dim encabezados = BitConverter.ToInt32(datos, 0)
                        Dim sql = Encoding.Unicode.GetString(datos, encabezados, datos.Length - encabezados)
                        Lote(r, base, transaccion, sql)
                    Case &HE ' Transaction Manager
                        Dim encabezados = BitConverter.ToInt32(datos, 0)
                        Dim peticion = BitConverter.ToInt16(datos, encabezados)
                        If peticion = 5 Then
                            transaccion = base.BeginTransaction()
                            descriptor += 1
                            CambioAmbiente(r, 8, Concatenar(New Byte() {8}, BitConverter.GetBytes(descriptor)), New Byte() {0})
                        Else
                            ' Any request other than begin or commit is treated as a rollback, so
                            ' save points and other transaction-manager requests SQL Server
                            ' handles are not supported.
                            If peticion = 7 Then transaccion.Commit() Else transaccion.Rollback()
                            transaccion = Nothing
                            CambioAmbiente(r, If(peticion = 7, CByte(9), CByte(10)), New Byte() {0}, Concatenar(New Byte() {8}, BitConverter.GetBytes(descriptor)))
                        End If
                        Terminado(r, 0, 0, 0)
                    ' Other message types, including RPC calls such as parameterized queries and
                    ' attention signals, get no reply at all, whereas SQL Server answers them.
                    Case Else
                        Continue Do
                End Select
                Enviar(red, r.ToArray())
            Loop
        End Using
        cliente.Close()
    End Sub

    ''' <summary>
    ''' Corre cada sentencia del lote (separadas por ;) y escribe sus filas o su cuenta. Un error se
    ''' devuelve como token ERROR y detiene el lote.
    ''' </summary>
    Private Sub Lote(r As MemoryStream, base As SqliteConnection, transaccion As SqliteTransaction, sql As String)
        Dim sentencias = sql.Split(";"c).Select(Function(s) s.Trim()).Where(Function(s) s <> "").ToList()
        If sentencias.Count = 0 Then Terminado(r, 0, 0, 0)
        For i = 0 To sentencias.Count - 1
            Dim mas = If(i < sentencias.Count - 1, &H1, 0)
            ' SET statements are acknowledged without effect, so session options a client sets do
            ' not change behaviour as they would on SQL Server.
            If sentencias(i).StartsWith("SET ", StringComparison.OrdinalIgnoreCase) Then
                Terminado(r, mas, 0, 0)
                Continue For
            End If
            Try
                Using cmd As New SqliteCommand(sentencias(i), base, transaccion), lector = cmd.ExecuteReader()
                    If lector.FieldCount = 0 Then
                        Terminado(r, mas Or &H10, &HC3, lector.RecordsAffected)
                        Continue For
                    End If
                    Dim filas As New List(Of Object())
                    While lector.Read()
                        Dim valores(lector.FieldCount - 1) As Object
                        lector.GetValues(valores)
                        filas.Add(valores)
                    End While
                    ' Column types come from the returned values rather than a schema, so an empty
                    ' or all-null column goes out as text, and only integer, float and text types
                    ' are ever sent.
                    Dim tipos = Enumerable.Range(0, lector.FieldCount).Select(Function(c) TipoColumna(filas.Select(Function(f) f(c)))).ToArray()
                    r.WriteByte(&H81)
                    Escribir(r, BitConverter.GetBytes(CShort(lector.FieldCount)))
                    For c = 0 To lector.FieldCount - 1
                        Escribir(r, New Byte() {0, 0, 0, 0, 1, 0})
                        Select Case tipos(c)
                            Case "I" : Escribir(r, New Byte() {&H26, 8})
                            Case "F" : Escribir(r, New Byte() {&H6D, 8})
                            Case Else : Escribir(r, New Byte() {&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34})
                        End Select
                        Escribir(r, Texto(lector.GetName(c)))
                    Next
                    For Each fila In filas
                        r.WriteByte(&HD1)
                        For c = 0 To fila.Length - 1
                            Dim v = fila(c)
                            If tipos(c) = "S" Then
                                If v Is DBNull.Value Then
                                    Escribir(r, New Byte() {&HFF, &HFF})
                                Else
                                    Dim b = Encoding.Unicode.GetBytes(Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))
                                    Escribir(r, BitConverter.GetBytes(CShort(b.Length)))
                                    Escribir(r, b)
                                End If
                            ElseIf v Is DBNull.Value Then
                                r.WriteByte(0)
                            Else
                                r.WriteByte(8)
                                Escribir(r, If(tipos(c) = "I", BitConverter.GetBytes(Convert.ToInt64(v)), BitConverter.GetBytes(Convert.ToDouble(v))))
                            End If
                        Next
                    Next
                    Terminado(r, mas, &HC1, 0)
                End Using
            Catch ex As SqliteException
                Dim mensaje = Encoding.Unicode.GetBytes(ex.Message)
                Dim servidor = Texto("TdsStub")
                r.WriteByte(&HAA)
                Escribir(r, BitConverter.GetBytes(CShort(4 + 1 + 1 + 2 + mensaje.Length + servidor.Length + 1 + 4)))
                ' Every SQLite failure gets the same fixed error number, state and class, unlike
                ' SQL Server, whose numbers identify each error.
                Escribir(r, BitConverter.GetBytes(50000))
                Escribir(r, New Byte() {1, 16})
                Escribir(r, BitConverter.GetBytes(CShort(ex.Message.Length)))
                Escribir(r, mensaje)
                Escribir(r, servidor)
                r.WriteByte(0)
                Escribir(r, BitConverter.GetBytes(1))
                Terminado(r, &H2, 0, 0)
                Exit For
            End Try
        Next
    End Sub

    ''' <summary>
    ''' I entero, F real, S texto; lo decide el valor de las filas (SQLite no fija tipos).
    ''' </summary>
    Private Function TipoColumna(valores As IEnumerable(Of Object)) As String
        Dim presentes = valores.Where(Function(v) v IsNot DBNull.Value).ToList()
        If presentes.Count > 0 AndAlso presentes.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Integer) Then Return "I"
        If presentes.Count > 0 AndAlso presentes.All(Function(v) TypeOf v Is Double OrElse TypeOf v Is Long) Then Return "F"
        Return "S"
    End Function

    Private Function Prelogin() As Byte()
        ' VERSION, ENCRYPTION = 02 (no soportada), INSTOPT, THREADID vacio, MARS = 00.
        Dim opciones = {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim r As New MemoryStream
        Dim desplazamiento = opciones.Length * 5 + 1
        For i = 0 To opciones.Length - 1
            Escribir(r, New Byte() {CByte(i), CByte(desplazamiento >> 8), CByte(desplazamiento And &HFF), 0, CByte(opciones(i).Length)})
            desplazamiento += opciones(i).Length
        Next
        r.WriteByte(&HFF)
        For Each o In opciones
            Escribir(r, o)
        Next
        Return r.ToArray()
    End Function

    Private Sub CambioAmbiente(r As MemoryStream, tipo As Byte, nuevo As Byte(), anterior As Byte())
        r.WriteByte(&HE3)
        Escribir(r, BitConverter.GetBytes(CShort(1 + nuevo.Length + anterior.Length)))
        r.WriteByte(tipo)
        Escribir(r, nuevo)
        Escribir(r, anterior)
    End Sub

    Private Sub Terminado(r As MemoryStream, estado As Integer, comando As Integer, cuenta As Long)
        r.WriteByte(&HFD)
        Escribir(r, BitConverter.GetBytes(CShort(estado)))
        Escribir(r, BitConverter.GetBytes(CShort(comando)))
        Escribir(r, BitConverter.GetBytes(cuenta))
    End Sub

    ''' <summary>
    ''' B_VARCHAR: largo en caracteres (un byte) y el texto en UTF-16LE.
    ''' </summary>
    Private Function Texto(s As String) As Byte()
        Return Concatenar(New Byte() {CByte(s.Length)}, Encoding.Unicode.GetBytes(s))
    End Function

    Private Function Concatenar(a As Byte(), b As Byte()) As Byte()
        Return a.Concat(b).ToArray()
    End Function

    Private Sub Escribir(r As Stream, b As Byte())
        r.Write(b, 0, b.Length)
    End Sub

    <ThreadStatic> Private UltimoMensaje As Byte()

    ''' <summary>
    ''' Lee los paquetes de un mensaje hasta el que trae el bit de fin (0x01); -1 al cerrar.
    ''' </summary>
    Private Function LeerMensaje(red As Stream, ByRef estado As Byte) As Integer
        Dim datos As New MemoryStream
        Dim tipo = -1
        Do
            Dim encabezado = LeerExacto(red, 8)
            If encabezado Is Nothing Then Return -1
            If tipo < 0 Then estado = encabezado(1)
            tipo = encabezado(0)
            Dim largo = (CInt(encabezado(2)) << 8) Or encabezado(3)
            Escribir(datos, LeerExacto(red, largo - 8))
            If (encabezado(1) And 1) <> 0 Then Exit Do
        Loop
        UltimoMensaje = datos.ToArray()
        Return tipo
    End Function

    Private Function LeerExacto(red As Stream, n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Dim leidos = 0
        While leidos < n
            Dim k = red.Read(b, leidos, n - leidos)
            If k <= 0 Then Return Nothing
            leidos += k
        End While
        Return b
    End Function

    ''' <summary>
    ''' Respuesta en paquetes 0x04 de hasta 8000 bytes; el ultimo lleva el bit de fin.
    ''' </summary>
    Private Sub Enviar(red As Stream, datos As Byte())
        Dim enviados = 0, numero = 1
        Do
            Dim parte = Math.Min(TamanoPaquete - 8, datos.Length - enviados)
            Dim ultimo = enviados + parte >= datos.Length
            Dim largo = parte + 8
            Escribir(red, New Byte() {4, If(ultimo, CByte(1), CByte(0)), CByte(largo >> 8), CByte(largo And &HFF), 0, 0, CByte(numero And &HFF), 0})
            red.Write(datos, enviados, parte)
            enviados += parte
            numero += 1
            If ultimo Then Exit Do
        Loop
    End Sub
End Module
