' Wraps one SQL Server connection, built through the SqlClient provider factory from the encrypted
' connection string in ConfigDB, and runs text commands on it either for a DataTable or for their
' side effects. To run several commands in one transaction, call OpenConection, then
' BeginTransaction, then GetDataTable or Execute, then CommitTransaction or RollbakTransaction,
' and finally CloseConection. The command methods pick up the stored transaction themselves. After
' CloseConection the connection field is Nothing, so the instance cannot run further commands.
Imports ValvoVex.Configuration
Imports System.Data.Common

Public Class DataAccess
    Private myConnection As DbConnection
    Private myProvider As DbProviderFactory
    Private myTransaction As DbTransaction
    Private myCommand As DbCommand
    ''' <summary>
    ''' Command timeout in seconds: 10 * 60 gives 600, so each command may run for up to ten
    ''' minutes.
    ''' </summary>
    Private _timeout As Int32 = 10 * 60
    Public Sub New(ByVal db As ConfigDB)
        Try
            Me.CreateConnection(db)
        Catch ex As Exception
            ' Any failure while building the connection, including decryption, comes out as this
            ' generic message.
            Throw New Exception("Ocurrio un error en el acceso a la base de datos.  Por favor, intente otra vez.")
        End Try
    End Sub
    Private Sub CreateConnection(ByVal db As ConfigDB)
        myProvider = DbProviderFactories.GetFactory("System.Data.SqlClient")
        myConnection = myProvider.CreateConnection()

        With myConnection
            Dim cripto As New Brivitia.Ayudantes.Criptografia

            ' The stored connection string is decrypted with the key in the application setting
            ' ClaveConexion before use.
            .ConnectionString = cripto.DecryptString128Bit(db.ConnectionString, My.Settings.ClaveConexion)
        End With

    End Sub
    Public Sub OpenConection()
        Me.myConnection.Open()
    End Sub
    Public Sub CloseConection()
        Me.myConnection.Close()
        Me.myConnection.Dispose()
        Me.myConnection = Nothing
    End Sub
    Public Sub BeginTransaction()
        ' Needs an open connection, so OpenConection must come first; without it, the command
        ' methods would open and close their own.
        Me.myTransaction = Me.myConnection.BeginTransaction
    End Sub
    Public Sub CommitTransaction()
        Me.myTransaction.Commit()
    End Sub
    Public Sub RollbakTransaction()
        Me.myTransaction.Rollback()
    End Sub

    Public Function GetDataTable(ByVal query As String) As DataTable
        Dim ClosedConnection As Boolean = False

        Try


            ' ClosedConnection records that this call opened the connection. The Finally block
            ' then closes only what this call opened, and leaves a connection the caller opened,
            ' with its transaction, to the caller.
            If Me.myConnection.State <> ConnectionState.Open Then
                ClosedConnection = True
                Me.myConnection.Open()
            End If
            Dim myadapter As System.Data.Common.DbDataAdapter = Me.myProvider.CreateDataAdapter
            Me.myCommand = Me.myProvider.CreateCommand

            With Me.myCommand
                .CommandTimeout = _timeout
            End With
            Dim dt As New DataTable("Datos")
            Me.myCommand.Connection = Me.myConnection
            'si estoy en transaccion
            If Not Me.myTransaction Is Nothing Then
                'asigno a command
                Me.myCommand.Transaction = Me.myTransaction
            End If

            Me.myCommand.CommandText = query
            myadapter.SelectCommand = Me.myCommand

            'llenamos la tabla
            myadapter.Fill(dt)
            Return dt

        Catch ex As Exception
            Throw ex
        Finally
            If ClosedConnection Then Me.myConnection.Close()
        End Try


    End Function
    ''' <summary>
    ''' Runs the text with ExecuteNonQuery. As GetDataTable does, it closes the connection only
    ''' when this call opened it.
    ''' </summary>
    Public Sub Execute(ByVal sp As String)
        Dim ClosedConnection As Boolean = False
        Try



            If Me.myConnection.State <> ConnectionState.Open Then
                ClosedConnection = True
                Me.myConnection.Open()
            End If
            Me.myCommand = Me.myProvider.CreateCommand

            With Me.myCommand
                .CommandTimeout = _timeout

            End With
            Me.myCommand.Connection = Me.myConnection
            'si estoy en transaccion
            If Not Me.myTransaction Is Nothing Then

                'asigno a command
                Me.myCommand.Transaction = Me.myTransaction
            End If
            'dejo como text
            Me.myCommand.CommandType = CommandType.Text
            'le paso el sp a la secuencia
            Me.myCommand.CommandText = sp
            'y la ejecuto
            Me.myCommand.ExecuteNonQuery()

        Catch ex As Exception
            Throw ex
        Finally
            If ClosedConnection Then Me.myConnection.Close()

        End Try

    End Sub


End Class
