' Implements IDesbloqueioBicoDAL for SQL Server by running the SQL text produced by
' DesbloqueioBicoDALSQL on the connection held in BDados.Conexao. Reads bind only the filters that
' carry a value and return an open reader or a scalar to the caller. Writes take a command whose
' parameters are already declared by one of the private builder methods, then fill those
' parameters from a DesbloqueioBicoBO or from key values. Numeric values of 0 and empty strings
' mean "absent" throughout. Every command wraps a SqlException in an ExecuteSqlException whose
' message is built from the command and the error.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class DesbloqueioBicoDALSqlServer
    Implements IDesbloqueioBicoDAL

#Region "Métodos de consulta/pesquisa"
    ''' <summary>
    ''' Each optional filter defaults to Nothing, which is 0 for the numeric types, so a filter of 0
    ''' is treated as not supplied. A record cannot be searched for by a code value of 0. The same
    ''' arguments go to the SQL text builder, so the parameters bound below must match the
    ''' placeholders that the text contains.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdBico As Byte = Nothing, Optional ByVal CdDesbloqueioBico As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal DsIdentificacaoCartaoCliente As String = "", Optional ByVal DsIdentificacaoCartaoFrentista As String = "") As System.Data.Common.DbDataReader Implements IDesbloqueioBicoDAL._consultar
        Dim sql As String = DesbloqueioBicoDALSQL._consultarSQLSelect(CdBico, CdDesbloqueioBico, CdPessoaUsuaria, DsIdentificacaoCartaoCliente, DsIdentificacaoCartaoFrentista)
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        ' CdBico is a Byte but is sent as SqlDbType.Int. For example, bico 3 is bound as integer
        ' 3, and bico 0 is not bound at all.
        If CdBico <> Nothing Then
            With cmd
                .Parameters.Add("@CdBico", SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If

        If CdDesbloqueioBico <> Nothing Then
            With cmd
                .Parameters.Add("@CdDesbloqueioBico", SqlDbType.Int)
                .Parameters("@CdDesbloqueioBico").Value = CdDesbloqueioBico
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' A value made only of spaces counts as absent. Any other value is bound untrimmed, so "
        ' 123" is sent with its leading space.
        If DsIdentificacaoCartaoCliente.Trim <> "" Then
            With cmd
                .Parameters.Add("@DsIdentificacaoCartaoCliente", SqlDbType.VarChar)
                .Parameters("@DsIdentificacaoCartaoCliente").Value = DsIdentificacaoCartaoCliente
            End With
        End If

        If DsIdentificacaoCartaoFrentista.Trim <> "" Then
            With cmd
                .Parameters.Add("@DsIdentificacaoCartaoFrentista", SqlDbType.VarChar)
                .Parameters("@DsIdentificacaoCartaoFrentista").Value = DsIdentificacaoCartaoFrentista
            End With
        End If

        Try
            ' The reader is returned still open on BDados.Conexao. The caller must read and close
            ' it before that connection can run another command that returns results.
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            ' The SQL error is wrapped, with a message built from the command and the exception.
            ' The original exception is kept as the inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Loads by the two keys. A key of 0 is left unbound, just as in _consultar, and the SQL text
    ''' is built from the same two values.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdDesbloqueioBico As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IDesbloqueioBicoDAL._obter
        Dim sql As String = DesbloqueioBicoDALSQL._obterSQLSelect(CdDesbloqueioBico, CdPessoaUsuaria)
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdDesbloqueioBico <> Nothing Then
            With cmd
                .Parameters.Add("@CdDesbloqueioBico", SqlDbType.Int)
                .Parameters("@CdDesbloqueioBico").Value = CdDesbloqueioBico
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Métodos de movimentação"
    ''' <summary>
    ''' Inserts one record. The command from _consultarComandoIncluir already declares all eight
    ''' parameters, so this method only assigns their values. A parameter name that is not declared
    ''' there would throw on lookup.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef DesbloqueioBicoBO As DesbloqueioBicoBO) Implements IDesbloqueioBicoDAL._incluir
        Dim cmd As DbCommand
        With BDados
            cmd = Me._consultarComandoIncluir(.Conexao)
        End With
        With DesbloqueioBicoBO

            ' Numeric codes of 0 are stored as NULL rather than 0. For example, CdBico = 0 writes
            ' NULL into Cd_Bico.
            If .CdBico <> Nothing Then
                cmd.Parameters("@Cd_Bico").Value = .CdBico
            Else
                cmd.Parameters("@Cd_Bico").Value = Convert.DBNull
            End If

            If .CdDesbloqueioBico <> Nothing Then
                cmd.Parameters("@Cd_DesbloqueioBico").Value = .CdDesbloqueioBico
            Else
                cmd.Parameters("@Cd_DesbloqueioBico").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            ' VB string comparison treats Nothing as equal to String.Empty, so both Nothing and ""
            ' are written as NULL. Unlike the search, a value of spaces is stored as it is.
            If .DsIdentificacaoCartaoCliente <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoCartaoCliente").Value = .DsIdentificacaoCartaoCliente
            Else
                cmd.Parameters("@Ds_IdentificacaoCartaoCliente").Value = Convert.DBNull
            End If

            If .DsIdentificacaoCartaoFrentista <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoCartaoFrentista").Value = .DsIdentificacaoCartaoFrentista
            Else
                cmd.Parameters("@Ds_IdentificacaoCartaoFrentista").Value = Convert.DBNull
            End If

            ' These three properties are tested with IsDBNull rather than compared with Nothing. A
            ' value of 0 is therefore stored as 0, and only DBNull.Value becomes NULL.
            If Not IsDBNull(.QtLitros) Then
                cmd.Parameters("@Qt_Litros").Value = .QtLitros
            Else
                cmd.Parameters("@Qt_Litros").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTotal) Then
                cmd.Parameters("@Vl_Total").Value = .VlTotal
            Else
                cmd.Parameters("@Vl_Total").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoSituacaoDesbloqueioDoBico) Then
                cmd.Parameters("@No_SituacaoDesbloqueioDoBico").Value = .NoSituacaoDesbloqueioDoBico
            Else
                cmd.Parameters("@No_SituacaoDesbloqueioDoBico").Value = Convert.DBNull
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fills the update command with the same mapping as _incluir: 0 or empty becomes NULL, and
    ''' DBNull stays NULL. The two mappings must be changed together. Which columns identify the row
    ''' to update is decided by the SQL text.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef DesbloqueioBicoBO As DesbloqueioBicoBO) Implements IDesbloqueioBicoDAL._alterar
        Dim cmd As DbCommand
        With BDados
            cmd = Me._consultarComandoAtualizar(.Conexao)
        End With

        With DesbloqueioBicoBO

            If .CdBico <> Nothing Then
                cmd.Parameters("@Cd_Bico").Value = .CdBico
            Else
                cmd.Parameters("@Cd_Bico").Value = Convert.DBNull
            End If

            If .CdDesbloqueioBico <> Nothing Then
                cmd.Parameters("@Cd_DesbloqueioBico").Value = .CdDesbloqueioBico
            Else
                cmd.Parameters("@Cd_DesbloqueioBico").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .DsIdentificacaoCartaoCliente <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoCartaoCliente").Value = .DsIdentificacaoCartaoCliente
            Else
                cmd.Parameters("@Ds_IdentificacaoCartaoCliente").Value = Convert.DBNull
            End If

            If .DsIdentificacaoCartaoFrentista <> String.Empty Then
                cmd.Parameters("@Ds_IdentificacaoCartaoFrentista").Value = .DsIdentificacaoCartaoFrentista
            Else
                cmd.Parameters("@Ds_IdentificacaoCartaoFrentista").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtLitros) Then
                cmd.Parameters("@Qt_Litros").Value = .QtLitros
            Else
                cmd.Parameters("@Qt_Litros").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTotal) Then
                cmd.Parameters("@Vl_Total").Value = .VlTotal
            Else
                cmd.Parameters("@Vl_Total").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoSituacaoDesbloqueioDoBico) Then
                cmd.Parameters("@No_SituacaoDesbloqueioDoBico").Value = .NoSituacaoDesbloqueioDoBico
            Else
                cmd.Parameters("@No_SituacaoDesbloqueioDoBico").Value = Convert.DBNull
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The two keys are passed to the builder but are only assigned here. Both are set
    ''' unconditionally, so a key of 0 is sent as 0, not NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdDesbloqueioBico As Integer, ByRef CdPessoaUsuaria As Integer) Implements IDesbloqueioBicoDAL._excluir
        Dim cmd As DbCommand
        With BDados
            cmd = Me._consultarComandoExcluir(.Conexao, CdDesbloqueioBico, CdPessoaUsuaria)
        End With

        cmd.Parameters("@Cd_DesbloqueioBico").Value = CdDesbloqueioBico
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''-----------------------------------------------------------------------------------
    ''' <sumary>
    ''' Verifica se um registro já foi cadastrado
    ''' </sumary>
    ''' <param name="BDados" FlgTipo="Alterar">Banco de Dados</param>
    ''' <returns>Retorna um valor boleano para indicar se o registro já existe</returns>
    ''-----------------------------------------------------------------------------------
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdDesbloqueioBico As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IDesbloqueioBicoDAL._existe
        ' Unlike the lookups, both keys are always bound, even when they are 0, and the SQL text
        ' takes no arguments.
        Dim sql As String = DesbloqueioBicoDALSQL._existeSQLSelect()
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)
        Dim str As String

        With cmd
            .Parameters.Add("@CdDesbloqueioBico", SqlDbType.Int)
            .Parameters("@CdDesbloqueioBico").Value = CdDesbloqueioBico

            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

        End With

        Try
            ' ExecuteScalar returns the first column of the first row, converted implicitly to
            ' String. When no row matches, the result is Nothing.
            str = cmd.ExecuteScalar
            ' Nothing compares equal to String.Empty in VB, so no row gives False. A row whose
            ' first column converts to a non-empty string gives True.
            If str <> String.Empty Then Return True Else Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs a query with no parameters and converts its scalar result implicitly to Integer. No row
    ''' at all yields Nothing, which converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IDesbloqueioBicoDAL._consultarIdentificador
        Dim sql As String = DesbloqueioBicoDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Binds the keys conditionally, with 0 meaning unbound, just like _obter. It returns the
    ''' scalar result as an Integer.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdDesbloqueioBico As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IDesbloqueioBicoDAL._obterNoCheckSum
        Dim sql As String = DesbloqueioBicoDALSQL._obterNoCheckSumSQLSelect(CdDesbloqueioBico, CdPessoaUsuaria)
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdDesbloqueioBico <> Nothing Then
            With cmd
                .Parameters.Add("@CdDesbloqueioBico", SqlDbType.Int)
                .Parameters("@CdDesbloqueioBico").Value = CdDesbloqueioBico
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The query is executed twice: once to test for a NULL column, which returns 0, and
            ' once more to return the value. If no row matches, the second call returns Nothing,
            ' which also converts to 0.
            If IsDBNull(cmd.ExecuteScalar) Then Return 0
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


#End Region

#Region "comandos (Connection) parametrizados"
    ''' <summary>
    ''' Builds the insert command with each parameter's type, size and source column declared but no
    ''' value set. _incluir must assign every value before executing it.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = DesbloqueioBicoDALSQL._consultarSQLInsert()
        Dim cmd As New SqlClient.SqlCommand(sql, conexao)

        ' These names use underscores, such as @Cd_Bico, while the search methods bind @CdBico.
        ' The insert and update SQL text must therefore use the underscore form.
        cmd.Parameters.Add("@Cd_Bico", SqlDbType.Int, 10, "Cd_Bico")
        ' Cd_DesbloqueioBico is declared as BigInt here, whereas the search, load and existence
        ' methods bind the same key as Int.
        cmd.Parameters.Add("@Cd_DesbloqueioBico", SqlDbType.BigInt, 15, "Cd_DesbloqueioBico")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' With a size of 16 on a VarChar input parameter, SqlClient sends at most 16 characters. A
        ' longer card identifier reaches the database cut to its first 16 characters.
        cmd.Parameters.Add("@Ds_IdentificacaoCartaoCliente", SqlDbType.VarChar, 16, "Ds_IdentificacaoCartaoCliente")
        cmd.Parameters.Add("@Ds_IdentificacaoCartaoFrentista", SqlDbType.VarChar, 16, "Ds_IdentificacaoCartaoFrentista")
        cmd.Parameters.Add("@Qt_Litros", SqlDbType.Decimal, 15, "Qt_Litros")
        cmd.Parameters.Add("@Vl_Total", SqlDbType.Decimal, 15, "Vl_Total")
        cmd.Parameters.Add("@No_SituacaoDesbloqueioDoBico", SqlDbType.Int, 10, "No_SituacaoDesbloqueioDoBico")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same eight parameters, with the same types and sizes, as the insert builder,
    ''' because _alterar fills them with the same mapping.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = DesbloqueioBicoDALSQL._consultarSQLUpdate()
        Dim cmd As New SqlClient.SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_Bico", SqlDbType.Int, 10, "Cd_Bico")
        cmd.Parameters.Add("@Cd_DesbloqueioBico", SqlDbType.BigInt, 15, "Cd_DesbloqueioBico")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ds_IdentificacaoCartaoCliente", SqlDbType.VarChar, 16, "Ds_IdentificacaoCartaoCliente")
        cmd.Parameters.Add("@Ds_IdentificacaoCartaoFrentista", SqlDbType.VarChar, 16, "Ds_IdentificacaoCartaoFrentista")
        cmd.Parameters.Add("@Qt_Litros", SqlDbType.Decimal, 15, "Qt_Litros")
        cmd.Parameters.Add("@Vl_Total", SqlDbType.Decimal, 15, "Vl_Total")
        cmd.Parameters.Add("@No_SituacaoDesbloqueioDoBico", SqlDbType.Int, 10, "No_SituacaoDesbloqueioDoBico")

        Return cmd
    End Function

    ''' <summary>
    ''' The key arguments are not used here. Only the parameter declarations are built, and _excluir
    ''' sets the values afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdDesbloqueioBico As Integer, ByRef CdPessoaUsuaria As Integer) As DbCommand
        Dim sql As String = DesbloqueioBicoDALSQL._consultarSQLDelete()
        Dim cmd As New SqlClient.SqlCommand(sql, conexao)

        ' The delete binds the same two keys, with the same types, as the insert and update
        ' commands, so BigInt for Cd_DesbloqueioBico and Int for Cd_PessoaUsuaria.
        cmd.Parameters.Add("@Cd_DesbloqueioBico", SqlDbType.BigInt, 15, "Cd_DesbloqueioBico")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return cmd
    End Function
#End Region

End Class
