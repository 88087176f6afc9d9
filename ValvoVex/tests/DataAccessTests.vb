Imports Xunit
Imports ValvoVex.Configuration

''' <summary>
''' DataAccess contra el stand-in de SQL Server que levanta pruebas.sh, con la cadena de conexion
''' encriptada de ServiceConfig.xml.
''' </summary>
Public Class DataAccessTests
    Private Shared Function Nueva() As DataAccess
        Return New DataAccess(New ConfigProvider("ServiceConfig.xml").LoadConfiguration().DataBase)
    End Function

    Private Shared Function Tabla() As String
        Dim nombre = "Bitacora" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Nueva().Execute("CREATE TABLE " & nombre & " (Id INTEGER, Archivo NVARCHAR(100), Tamano REAL)")
        Return nombre
    End Function

    ''' <summary>
    ''' Execute escribe y GetDataTable lee lo escrito; un error de SQL llega como SqlException.
    ''' </summary>
    <Fact>
    Public Sub EscribeYLee()
        Dim nombre = Tabla()
        Dim da = Nueva()
        da.Execute("INSERT INTO " & nombre & " VALUES (1, 'copia.zip', 1.5); INSERT INTO " & nombre & " VALUES (2, NULL, NULL)")
        Dim dt = da.GetDataTable("SELECT Id, Archivo, Tamano FROM " & nombre & " ORDER BY Id")
        Assert.Equal(2, dt.Rows.Count)
        Assert.Equal(1L, dt.Rows(0)("Id"))
        Assert.Equal("copia.zip", dt.Rows(0)("Archivo"))
        Assert.Equal(1.5, dt.Rows(0)("Tamano"))
        Assert.Equal(DBNull.Value, dt.Rows(1)("Archivo"))
        Assert.Throws(Of SqlClient.SqlException)(Sub() da.GetDataTable("SELECT * FROM NoExiste"))
        Assert.Equal(2, da.GetDataTable("SELECT COUNT(*) AS n FROM " & nombre).Rows(0)("n"))
    End Sub

    ''' <summary>
    ''' Lo confirmado queda y lo revertido no; Execute no cierra la conexion que abrio
    ''' OpenConection.
    ''' </summary>
    <Fact>
    Public Sub TransaccionConfirmadaYRevertida()
        Dim nombre = Tabla()
        For Each confirmar In {True, False}
            Dim da = Nueva()
            da.OpenConection()
            da.BeginTransaction()
            da.Execute("INSERT INTO " & nombre & " VALUES (" & If(confirmar, 1, 2) & ", 'a', 0)")
            da.Execute("INSERT INTO " & nombre & " VALUES (" & If(confirmar, 1, 2) & ", 'b', 0)")
            Assert.Equal(2, da.GetDataTable("SELECT * FROM " & nombre & " WHERE Id = " & If(confirmar, 1, 2)).Rows.Count)
            If confirmar Then da.CommitTransaction() Else da.RollbakTransaction()
            da.CloseConection()
        Next
        Dim ids = Nueva().GetDataTable("SELECT Id FROM " & nombre).Rows.Cast(Of DataRow).Select(Function(f) CLng(f("Id")))
        Assert.Equal({1L, 1L}, ids)
    End Sub

    ''' <summary>
    ''' Una cadena que no se puede desencriptar o no sirve da el error generico de DataAccess;
    ''' la cadena se desencripta con la clave del setting ClaveConexion, no con una fija.
    ''' </summary>
    <Fact>
    Public Sub CadenaInservibleDaErrorGenerico()
        Dim encriptada = New ConfigProvider("ServiceConfig.xml").LoadConfiguration().DataBase.ConnectionString
        For Each cadena In {"Data Source=127.0.0.1,14330", "+k4qSnZtAYaTtPdG+PArdmCYviPI+jKXfJ7qtVmOmbU=", encriptada}
            If cadena = encriptada Then Global.ValvoVex.My.MySettings.Default("ClaveConexion") = "otra clave"
            Try
                Dim ex = Assert.Throws(Of Exception)(Function() New DataAccess(New ConfigDB With {.ConnectionString = cadena}))
                Assert.Equal("Ocurrio un error en el acceso a la base de datos.  Por favor, intente otra vez.", ex.Message)
            Finally
                Global.ValvoVex.My.MySettings.Default("ClaveConexion") = "clave"
            End Try
        Next
    End Sub
End Class
