' Reads and writes warehouse-transfer item rows in SQL Server, each row identified by three
' integer keys (user, transfer and item number). The SQL text comes from
' ItemTransferenciaAlmoxarifadoDALSQL, while this class creates a SqlCommand on the caller's
' BancoDeDados connection, binds the parameters and runs it. The lookup methods treat a zero key
' as "no filter" and bind a parameter only for nonzero keys, so the SQL builder, which gets the
' same three values, must emit matching placeholders. Every method wraps a SqlException in an
' ExecuteSqlException that carries the failing command, and the query methods hand back an open
' reader.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor


''' <summary>
''' Has no fields, so nothing is shared between calls; each method builds a new command on the
''' connection owned by the BancoDeDados passed in.
''' </summary>
Public Class ItemTransferenciaAlmoxarifadoDALSqlServer
    Implements IItemTransferenciaAlmoxarifadoDAL


    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim SQLInsert As String = ItemTransferenciaAlmoxarifadoDALSQL._consultarSQLInsert()
        ' The DbConnection is handed to the SqlCommand constructor, so at run time it has to be a
        ' SqlConnection.
        Dim commandInsert As New SqlCommand(SQLInsert,
         conexao)
        commandInsert.Parameters.Add("@Cd_KardexEntrada",
           SqlDbType.Int, 10, "Cd_KardexEntrada")
        commandInsert.Parameters.Add("@Cd_KardexSaida",
           SqlDbType.Int, 10, "Cd_KardexSaida")
        commandInsert.Parameters.Add("@Cd_PessoaUsuaria",
           SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        commandInsert.Parameters.Add("@Cd_Produto",
           SqlDbType.Int, 10, "Cd_Produto")
        commandInsert.Parameters.Add("@Cd_TransferenciaAlmoxarifado",
           SqlDbType.Int, 10, "Cd_TransferenciaAlmoxarifado")
        commandInsert.Parameters.Add("@Ic_Sincronizado",
           SqlDbType.Int, 10, "Ic_Sincronizado")
        commandInsert.Parameters.Add("@No_ItemTransferenciaAlmoxarifado",
           SqlDbType.Int, 10, "No_ItemTransferenciaAlmoxarifado")
        commandInsert.Parameters.Add("@Qt_Unidade",
           SqlDbType.Decimal, 15, "Qt_Unidade")
        Return commandInsert
    End Function

    ''' <summary>
    ''' Builds the update command with the same eight parameters, key columns included. Whatever
    ''' columns or row filter the update text uses must draw on these names, and _alterar fills them
    ''' exactly as _incluir does.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim SQLUpdate As String = ItemTransferenciaAlmoxarifadoDALSQL._consultarSQLUpdate()
        Dim commandUpdate As New SqlCommand(SQLUpdate,
         conexao)
        commandUpdate.Parameters.Add("@Cd_KardexEntrada",
           SqlDbType.Int, 10, "Cd_KardexEntrada")
        commandUpdate.Parameters.Add("@Cd_KardexSaida",
           SqlDbType.Int, 10, "Cd_KardexSaida")
        commandUpdate.Parameters.Add("@Cd_PessoaUsuaria",
           SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        commandUpdate.Parameters.Add("@Cd_Produto",
           SqlDbType.Int, 10, "Cd_Produto")
        commandUpdate.Parameters.Add("@Cd_TransferenciaAlmoxarifado",
           SqlDbType.Int, 10, "Cd_TransferenciaAlmoxarifado")
        commandUpdate.Parameters.Add("@Ic_Sincronizado",
           SqlDbType.Int, 10, "Ic_Sincronizado")
        commandUpdate.Parameters.Add("@No_ItemTransferenciaAlmoxarifado",
           SqlDbType.Int, 10, "No_ItemTransferenciaAlmoxarifado")
        commandUpdate.Parameters.Add("@Qt_Unidade",
           SqlDbType.Decimal, 15, "Qt_Unidade")
        Return commandUpdate
    End Function

    ''' <summary>
    ''' Builds the delete command with only the three key parameters and no values; _excluir assigns
    ''' them right after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer, ByRef NoItemTransferenciaAlmoxarifado As Integer) As Data.Common.DbCommand
        Dim SQLDelete As String = ItemTransferenciaAlmoxarifadoDALSQL._consultarSQLDelete()
        Dim commandDelete As New SqlCommand(SQLDelete,
         conexao)
        commandDelete.Parameters.Add("@Cd_PessoaUsuaria",
           SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        commandDelete.Parameters.Add("@Cd_TransferenciaAlmoxarifado",
           SqlDbType.Int, 10, "Cd_TransferenciaAlmoxarifado")
        commandDelete.Parameters.Add("@No_ItemTransferenciaAlmoxarifado",
           SqlDbType.Int, 10, "No_ItemTransferenciaAlmoxarifado")

        Return commandDelete
    End Function

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = 0, Optional CdTransferenciaAlmoxarifado As Integer = 0, Optional NoItemTransferenciaAlmoxarifado As Integer = 0) As Data.Common.DbDataReader Implements _
     IItemTransferenciaAlmoxarifadoDAL._consultar
        ' The builder receives the same three values that decide below which parameters exist,
        ' which keeps the SQL placeholders and the bound parameters in agreement.
        Dim SQLQuery As String = _
         ItemTransferenciaAlmoxarifadoDALSQL._consultarSQLSelect(CdPessoaUsuaria,CdTransferenciaAlmoxarifado,noItemTransferenciaAlmoxarifado)

        Dim Command As New SqlClient.SqlCommand(SQLQuery, BDados.Conexao)
       
        If CdPessoaUsuaria <> 0 Then
            With Command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
	If CdTransferenciaAlmoxarifado <> 0 Then
            With Command
                .Parameters.Add("@CdTransferenciaAlmoxarifado", SqlDbType.Int)
                .Parameters("@CdTransferenciaAlmoxarifado").Value = CdTransferenciaAlmoxarifado
            End With
        End If
	If NoItemTransferenciaAlmoxarifado <> 0 Then
            With Command
                .Parameters.Add("@NoItemTransferenciaAlmoxarifado", SqlDbType.Int)
                .Parameters("@NoItemTransferenciaAlmoxarifado").Value = NoItemTransferenciaAlmoxarifado
            End With
        End If

        ' The reader is returned still open on the shared connection, and the caller must close it
        ' before that connection runs another command, unless the connection allows multiple
        ' active result sets.
        Try
            Return Command.ExecuteReader()
        Catch ex As SqlException
            ' The text ParaString produces from the command and the error goes into the new
            ' exception, and the original SqlException is kept as its inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Command, ex), ex)
        Catch error1 As Exception
            Throw error1
        End Try
    End Function

    ''' <summary>
    ''' Follows the same zero-means-absent parameter rule as _consultar but takes its text from
    ''' _obterSQLSelect. The keys are passed ByRef yet only read, and the result is an open reader
    ''' that the caller must close.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer, ByRef NoItemTransferenciaAlmoxarifado As Integer) As Data.Common.DbDataReader Implements _
     IItemTransferenciaAlmoxarifadoDAL._obter
        Dim SQLQuery As String = _
         ItemTransferenciaAlmoxarifadoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdTransferenciaAlmoxarifado, NoItemTransferenciaAlmoxarifado)

        Dim Command As New SqlClient.SqlCommand(SQLQuery, BDados.Conexao)
       
        If CdPessoaUsuaria <> 0 Then
            With Command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
	If CdTransferenciaAlmoxarifado <> 0 Then
            With Command
                .Parameters.Add("@CdTransferenciaAlmoxarifado", SqlDbType.Int)
                .Parameters("@CdTransferenciaAlmoxarifado").Value = CdTransferenciaAlmoxarifado
            End With
        End If
	If NoItemTransferenciaAlmoxarifado <> 0 Then
            With Command
                .Parameters.Add("@NoItemTransferenciaAlmoxarifado", SqlDbType.Int)
                .Parameters("@NoItemTransferenciaAlmoxarifado").Value = NoItemTransferenciaAlmoxarifado
            End With
        End If

        Try
            Return Command.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Command, ex), ex)
        Catch error1 As Exception
            Throw error1
        End Try
    End Function

    ''' <summary>
    ''' Copies the object's fields into the insert parameters and runs the insert. The three key
    ''' fields use a zero test and the other fields use a DBNull test, so in both cases a missing
    ''' value reaches the database as NULL.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ItemTransferenciaAlmoxarifadoBO As ItemTransferenciaAlmoxarifadoBO) Implements _
    IItemTransferenciaAlmoxarifadoDAL._incluir
        Dim commandInsertTyped As Data.Common.DbCommand = _
            _consultarComandoIncluir(BDados.Conexao)
        With ItemTransferenciaAlmoxarifadoBO


            ' A field holding DBNull.Value is sent as NULL, and any other value is passed through
            ' unchanged.
            If Not IsDBNull(.CdKardexEntrada) Then
                commandInsertTyped.Parameters("@Cd_KardexEntrada").Value = .CdKardexEntrada
            Else
                commandInsertTyped.Parameters("@Cd_KardexEntrada").Value = Convert.DBNull
            End If
            If Not IsDBNull(.CdKardexSaida) Then
                commandInsertTyped.Parameters("@Cd_KardexSaida").Value = .CdKardexSaida
            Else
                commandInsertTyped.Parameters("@Cd_KardexSaida").Value = Convert.DBNull
            End If
            ' A zero key is sent as NULL, not as 0. For example, NoItemTransferenciaAlmoxarifado =
            ' 0 stores NULL in No_ItemTransferenciaAlmoxarifado.
            If .CdPessoaUsuaria <> 0 Then
                commandInsertTyped.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                commandInsertTyped.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.CdProduto) Then
                commandInsertTyped.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                commandInsertTyped.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            If .CdTransferenciaAlmoxarifado <> 0 Then
                commandInsertTyped.Parameters("@Cd_TransferenciaAlmoxarifado").Value = .CdTransferenciaAlmoxarifado
            Else
                commandInsertTyped.Parameters("@Cd_TransferenciaAlmoxarifado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                commandInsertTyped.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                commandInsertTyped.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoItemTransferenciaAlmoxarifado <> 0 Then
                commandInsertTyped.Parameters("@No_ItemTransferenciaAlmoxarifado").Value = .NoItemTransferenciaAlmoxarifado
            Else
                commandInsertTyped.Parameters("@No_ItemTransferenciaAlmoxarifado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtUnidade) Then
                commandInsertTyped.Parameters("@Qt_Unidade").Value = .QtUnidade
            Else
                commandInsertTyped.Parameters("@Qt_Unidade").Value = Convert.DBNull
            End If
        End With

        ' The affected-row count from ExecuteNonQuery is discarded, so success here only means the
        ' server raised no error.
        Try
            commandInsertTyped.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(commandInsertTyped, ex), ex)
        Catch error1 As Exception
            Throw error1
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same field-to-parameter mapping as _incluir, key by zero test and other fields by
    ''' DBNull test. Any column added to or changed in one method must be mirrored in the other and
    ''' in the command builders.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ItemTransferenciaAlmoxarifadoBO As ItemTransferenciaAlmoxarifadoBO) Implements _
     IItemTransferenciaAlmoxarifadoDAL._alterar
        Dim commandUpdateTyped As Data.Common.DbCommand = _
            _consultarComandoAtualizar(BDados.Conexao)
        
        With ItemTransferenciaAlmoxarifadoBO

            If Not IsDBNull(.CdKardexEntrada) Then
                commandUpdateTyped.Parameters("@Cd_KardexEntrada").Value = .CdKardexEntrada
            Else
                commandUpdateTyped.Parameters("@Cd_KardexEntrada").Value = Convert.DBNull
            End If
            If Not IsDBNull(.CdKardexSaida) Then
                commandUpdateTyped.Parameters("@Cd_KardexSaida").Value = .CdKardexSaida
            Else
                commandUpdateTyped.Parameters("@Cd_KardexSaida").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                commandUpdateTyped.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                commandUpdateTyped.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.CdProduto) Then
                commandUpdateTyped.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                commandUpdateTyped.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            If .CdTransferenciaAlmoxarifado <> 0 Then
                commandUpdateTyped.Parameters("@Cd_TransferenciaAlmoxarifado").Value = .CdTransferenciaAlmoxarifado
            Else
                commandUpdateTyped.Parameters("@Cd_TransferenciaAlmoxarifado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                commandUpdateTyped.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                commandUpdateTyped.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoItemTransferenciaAlmoxarifado <> 0 Then
                commandUpdateTyped.Parameters("@No_ItemTransferenciaAlmoxarifado").Value = .NoItemTransferenciaAlmoxarifado
            Else
                commandUpdateTyped.Parameters("@No_ItemTransferenciaAlmoxarifado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtUnidade) Then
                commandUpdateTyped.Parameters("@Qt_Unidade").Value = .QtUnidade
            Else
                commandUpdateTyped.Parameters("@Qt_Unidade").Value = Convert.DBNull
            End If
        End With

        Try
            commandUpdateTyped.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(commandUpdateTyped, ex), ex)
        Catch error1 As Exception
            Throw error1
        End Try
     End Sub

    ''' <summary>
    ''' Deletes by the three keys. Unlike the read and write methods, it assigns the values with no
    ''' zero check, so _excluir(b, 5, 12, 0) sends 0 for the item number rather than leaving the
    ''' parameter out or sending NULL.
    ''' </summary>
    Private Sub _excluir(
	        ByRef BDados As BancoDeDados,
       ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer, ByRef NoItemTransferenciaAlmoxarifado As Integer) _
     Implements IItemTransferenciaAlmoxarifadoDAL._excluir
       
        Dim commandDeleteTyped As Data.Common.DbCommand = _
            _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdTransferenciaAlmoxarifado, NoItemTransferenciaAlmoxarifado)
        
        With commandDeleteTyped
		            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Cd_TransferenciaAlmoxarifado").Value = CdTransferenciaAlmoxarifado
            .Parameters("@No_ItemTransferenciaAlmoxarifado").Value = NoItemTransferenciaAlmoxarifado
        End With

        Try
            commandDeleteTyped.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(commandDeleteTyped, ex), ex)
        Catch error1 As Exception
            Throw error1
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the existence query returns a value, binding only the nonzero keys as the
    ''' other lookups do.
    ''' </summary>
    Private Function _existe(
                      ByRef BDados As BancoDeDados,
                      ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer, ByRef NoItemTransferenciaAlmoxarifado As Integer) As Boolean _
     Implements IItemTransferenciaAlmoxarifadoDAL._existe
        Dim SQLQuery As String = _
          ItemTransferenciaAlmoxarifadoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdTransferenciaAlmoxarifado, NoItemTransferenciaAlmoxarifado)

        Dim Command As New SqlClient.SqlCommand(SQLQuery, BDados.Conexao)
        ' The scalar is held as a String, so a number such as 1 becomes "1" before the test below.
        Dim oRetorno As String
       
        If CdPessoaUsuaria <> 0 Then
            With Command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTransferenciaAlmoxarifado <> 0 Then
            With Command
                .Parameters.Add("@CdTransferenciaAlmoxarifado", SqlDbType.Int)
                .Parameters("@CdTransferenciaAlmoxarifado").Value = CdTransferenciaAlmoxarifado
            End With
        End If
	If NoItemTransferenciaAlmoxarifado <> 0 Then
            With Command
                .Parameters.Add("@NoItemTransferenciaAlmoxarifado", SqlDbType.Int)
                .Parameters("@NoItemTransferenciaAlmoxarifado").Value = NoItemTransferenciaAlmoxarifado
            End With
        End If
        Try
            oRetorno = Command.ExecuteScalar()
            ' In VB, Nothing compares equal to String.Empty. When the query returns no row,
            ' ExecuteScalar yields Nothing, the test fails and the result is False, and any
            ' non-empty text gives True.
            If oRetorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Command, ex), ex)
        Catch error1 As Exception
            Throw error1
        End Try
    End Function

    ''' <summary>
    ''' Returns the query's single value as an Integer, with 0 when that value is NULL. The same
    ''' zero-means-absent rule applies to the keys.
    ''' </summary>
    Private Function _obterNoCheckSum(
                      ByRef BDados As BancoDeDados,
                      ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer, ByRef NoItemTransferenciaAlmoxarifado As Integer) As Integer _
     Implements IItemTransferenciaAlmoxarifadoDAL._obterNoCheckSum
        Dim SQLQuery As String = _
         ItemTransferenciaAlmoxarifadoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdTransferenciaAlmoxarifado, NoItemTransferenciaAlmoxarifado)

        Dim Command As New SqlClient.SqlCommand(SQLQuery, BDados.Conexao)
       
        If CdPessoaUsuaria <> 0 Then
            With Command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
	If CdTransferenciaAlmoxarifado <> 0 Then
            With Command
                .Parameters.Add("@CdTransferenciaAlmoxarifado", SqlDbType.Int)
                .Parameters("@CdTransferenciaAlmoxarifado").Value = CdTransferenciaAlmoxarifado
            End With
        End If
	If NoItemTransferenciaAlmoxarifado <> 0 Then
            With Command
                .Parameters.Add("@NoItemTransferenciaAlmoxarifado", SqlDbType.Int)
                .Parameters("@NoItemTransferenciaAlmoxarifado").Value = NoItemTransferenciaAlmoxarifado
            End With
        End If

        Try
            ' The query runs twice, once for the NULL test and again for the value that is
            ' returned, so both runs must see the same data. If no row comes back, Nothing is not
            ' DBNull, and the conversion of Nothing to Integer returns 0.
            If IsDBNull(Command.ExecuteScalar()) Then
                Return 0
            Else
                Return Command.ExecuteScalar()
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Command, ex), ex)
        Catch error1 As Exception
            Throw error1
        End Try
    End Function

    ''' <summary>
    ''' Takes the keys ByVal and always binds both, even when they are zero, unlike the other
    ''' lookups. The SQL from _consultarSQLSelectIdentificador must therefore always use both
    ''' placeholders.
    ''' </summary>
    Private Function _obterNoItemTransferenciaAlmoxarifado(
                      ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTransferenciaAlmoxarifado As Integer) As Integer _
     Implements IItemTransferenciaAlmoxarifadoDAL._obterNoItemTransferenciaAlmoxarifado
        Dim SQLQuery As String = _
         ItemTransferenciaAlmoxarifadoDALSQL._consultarSQLSelectIdentificador(CdPessoaUsuaria, CdTransferenciaAlmoxarifado)

        Dim Command As New SqlClient.SqlCommand(SQLQuery, BDados.Conexao)
       
        
        With Command
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With Command
            .Parameters.Add("@CdTransferenciaAlmoxarifado", SqlDbType.Int)
            .Parameters("@CdTransferenciaAlmoxarifado").Value = CdTransferenciaAlmoxarifado
        End With

        Try
            ' The scalar is converted to the Integer return type, and when no row comes back,
            ' Nothing converts to 0.
            Return Command.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Command, ex), ex)
        Catch error1 As Exception
            Throw error1
        End Try
    End Function

End Class
