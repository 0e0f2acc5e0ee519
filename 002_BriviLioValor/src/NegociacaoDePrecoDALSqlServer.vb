' Gives price-negotiation records (NegociacaoDePreco) their SQL Server reads and writes through
' INegociacaoDePrecoDAL, running every command on the connection held by the BancoDeDados passed
' in. Read methods take SQL text from NegociacaoDePrecoDALSQL, built from the same filter values
' they receive, and add a typed parameter only for each value that is not its "no filter"
' sentinel. Insert and update copy a NegociacaoDePrecoBO into a command pre-built by the private
' Criar Comando helpers, storing zero codes as NULL. Each method wraps a SqlException in
' ExecuteSqlException and rethrows any other exception.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor.ParaString

''' <summary>
''' Holds no fields, so each call builds its own command and shares nothing with other calls except
''' the caller's connection.
''' </summary>
Public Class NegociacaoDePrecoDALSqlServer
    Implements INegociacaoDePrecoDAL

#Region "Select"
    ''' <summary>
    ''' Each optional filter has a sentinel that means "do not filter": 0 for every code and for
    ''' NoPublicoAlvo, and -1 for IcAtivo, so IcAtivo 0 and 1 are both real filters. The open reader
    ''' is handed to the caller, who must close it.
    ''' </summary>
    Private Function NegociacaoDePrecoDAL_Consultar(ByRef BDados As BancoDeDados, Optional CdCliente As Integer = 0, Optional CdGrupoCliente As Integer = 0, Optional CdNegociacaoDePreco As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional CdTipoVenda As Integer = 0, Optional IcAtivo As Integer = -1, Optional NoPublicoAlvo As Integer = 0) As System.Data.Common.DbDataReader Implements INegociacaoDePrecoDAL._consultar
        Dim strSQL As String
        ' The text is built from the same arguments used below, so the builder and this method
        ' must skip the same sentinel values. A placeholder that the text uses but that is not
        ' added here makes SQL Server reject the command.
        strSQL = NegociacaoDePrecoDALSQL._consultarSQLSelect(CdCliente, CdGrupoCliente, CdNegociacaoDePreco, CdPessoaUsuaria, CdTipoVenda, IcAtivo, NoPublicoAlvo)

        ' The command is bound only to the connection; no transaction is assigned to it here.
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)
        If CdCliente <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdCliente", System.Data.SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If
        If CdGrupoCliente <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdGrupoCliente", System.Data.SqlDbType.Int)
                .Parameters("@CdGrupoCliente").Value = CdGrupoCliente
            End With
        End If
        If CdNegociacaoDePreco <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdNegociacaoDePreco", System.Data.SqlDbType.Int)
                .Parameters("@CdNegociacaoDePreco").Value = CdNegociacaoDePreco
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoVenda <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdTipoVenda", System.Data.SqlDbType.Int)
                .Parameters("@CdTipoVenda").Value = CdTipoVenda
            End With
        End If
        ' IcAtivo is sent as Bit. For example, IcAtivo = 0 still adds @IcAtivo = 0, while the
        ' default -1 adds no parameter.
        If IcAtivo <> -1 Then
            With cmdSQL
                .Parameters.Add("@IcAtivo", System.Data.SqlDbType.Bit)
                .Parameters("@IcAtivo").Value = IcAtivo
            End With
        End If
        If NoPublicoAlvo <> 0 Then
            With cmdSQL
                .Parameters.Add("@NoPublicoAlvo", System.Data.SqlDbType.Int)
                .Parameters("@NoPublicoAlvo").Value = NoPublicoAlvo
            End With
        End If

        ' Only the execution sits inside the Try, so errors raised while building the parameters
        ' propagate without being wrapped.
        Try
            Dim dr As SqlClient.SqlDataReader
            dr = cmdSQL.ExecuteReader
            NegociacaoDePrecoDAL_Consultar = dr
        Catch ex As SqlClient.SqlException
            ' The new exception carries a message that MergeSqlEParametro builds from the command
            ' and the SQL error, and it keeps the original SqlException as its inner exception.
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSQL, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Get"
    ''' <summary>
    ''' Fetches a single negotiation by its key pair. As in the query method, a zero key adds no
    ''' parameter, and the reader returned stays open until the caller closes it.
    ''' </summary>
    Private Function NegociacaoDePrecoDAL_Obter(ByRef BDados As BancoDeDados,
                                                ByRef CdNegociacaoDePreco As Integer,
                                                ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements INegociacaoDePrecoDAL._obter
        Dim strSQL As String
        ' The key values are passed to the builder so the text matches the parameters added below,
        ' where a zero key is left out.
        strSQL = NegociacaoDePrecoDALSQL._obterSQLSelect(CdNegociacaoDePreco,
                                                   CdPessoaUsuaria)

        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)
        If CdNegociacaoDePreco <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdNegociacaoDePreco", System.Data.SqlDbType.Int)
                .Parameters("@CdNegociacaoDePreco").Value = CdNegociacaoDePreco
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Dim dr As SqlClient.SqlDataReader
            dr = cmdSQL.ExecuteReader
            NegociacaoDePrecoDAL_Obter = dr
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSQL, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region "Insert"
    ''' <summary>
    ''' Inserts one row from the business object. Code properties equal to 0 are stored as NULL,
    ''' while flag and audience properties are stored as NULL only when they already hold DBNull.
    ''' </summary>
    Private Sub NegociacaoDePrecoDAL_Incluir(ByRef BDados As BancoDeDados,
                                             ByRef NegociacaoDePrecoBO As NegociacaoDePrecoBO) Implements INegociacaoDePrecoDAL._incluir
        Dim cmd As System.Data.Common.DbCommand
        ' The helper returns a new command whose parameters are already declared by name, so the
        ' lines below only assign values. A name that is not declared there would throw when
        ' indexed.
        cmd = _consultarComandoIncluir(BDados.Conexao)
        With NegociacaoDePrecoBO
            ' For example, CdCliente = 0 writes NULL into @Cd_Cliente, while CdCliente = 15 writes
            ' 15.
            If .CdCliente <> 0 Then
                cmd.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                cmd.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If
            If .CdGrupoCliente <> 0 Then
                cmd.Parameters("@Cd_GrupoCliente").Value = .CdGrupoCliente
            Else
                cmd.Parameters("@Cd_GrupoCliente").Value = Convert.DBNull
            End If
            If .CdNegociacaoDePreco <> 0 Then
                cmd.Parameters("@Cd_NegociacaoDePreco").Value = .CdNegociacaoDePreco
            Else
                cmd.Parameters("@Cd_NegociacaoDePreco").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdTipoVenda <> 0 Then
                cmd.Parameters("@Cd_TipoVenda").Value = .CdTipoVenda
            Else
                cmd.Parameters("@Cd_TipoVenda").Value = Convert.DBNull
            End If
            ' Here the test is IsDBNull instead of a zero check, so a value of 0 or False is
            ' written as-is rather than turned into NULL.
            If Not IsDBNull(.IcAtivo) Then
                cmd.Parameters("@Ic_Ativo").Value = .IcAtivo
            Else
                cmd.Parameters("@Ic_Ativo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoPublicoAlvo) Then
                cmd.Parameters("@No_PublicoAlvo").Value = .NoPublicoAlvo
            Else
                cmd.Parameters("@No_PublicoAlvo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcExigirIdentificacaoDoClienteNoAbastecimento) Then
                cmd.Parameters("@Ic_ExigirIdentificacaoDoClienteNoAbastecimento").Value = .IcExigirIdentificacaoDoClienteNoAbastecimento
            Else
                cmd.Parameters("@Ic_ExigirIdentificacaoDoClienteNoAbastecimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcAceitarProgramaFidelidadeAdministradora) Then
                cmd.Parameters("@Ic_AceitarProgramaFidelidadeAdministradora").Value = .IcAceitarProgramaFidelidadeAdministradora
            Else
                cmd.Parameters("@Ic_AceitarProgramaFidelidadeAdministradora").Value = Convert.DBNull
            End If
        End With
        ' ExecuteNonQuery's affected-row count is discarded, so an insert that touches no row does
        ' not raise an error here.
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
#End Region

#Region "Update"
    ''' <summary>
    ''' Applies the same value mapping as the insert, with the same NULL rules, to the update
    ''' command. CdNegociacaoDePreco and CdPessoaUsuaria are bound like every other column, so how
    ''' the row is located depends on the update SQL text.
    ''' </summary>
    Private Sub NegociacaoDePrecoDAL_Alterar(ByRef BDados As BancoDeDados,
                                             ByRef NegociacaoDePrecoBO As NegociacaoDePrecoBO) Implements INegociacaoDePrecoDAL._alterar
        Dim cmd As System.Data.Common.DbCommand
        ' This is a separate builder from the insert one, but it declares the same ten parameter
        ' names, so the two value-mapping blocks stay interchangeable.
        cmd = _consultarComandoAtualizar(BDados.Conexao)
        With NegociacaoDePrecoBO
            If .CdCliente <> 0 Then
                cmd.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                cmd.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If
            If .CdGrupoCliente <> 0 Then
                cmd.Parameters("@Cd_GrupoCliente").Value = .CdGrupoCliente
            Else
                cmd.Parameters("@Cd_GrupoCliente").Value = Convert.DBNull
            End If
            If .CdNegociacaoDePreco <> 0 Then
                cmd.Parameters("@Cd_NegociacaoDePreco").Value = .CdNegociacaoDePreco
            Else
                cmd.Parameters("@Cd_NegociacaoDePreco").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdTipoVenda <> 0 Then
                cmd.Parameters("@Cd_TipoVenda").Value = .CdTipoVenda
            Else
                cmd.Parameters("@Cd_TipoVenda").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcAtivo) Then
                cmd.Parameters("@Ic_Ativo").Value = .IcAtivo
            Else
                cmd.Parameters("@Ic_Ativo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoPublicoAlvo) Then
                cmd.Parameters("@No_PublicoAlvo").Value = .NoPublicoAlvo
            Else
                cmd.Parameters("@No_PublicoAlvo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcExigirIdentificacaoDoClienteNoAbastecimento) Then
                cmd.Parameters("@Ic_ExigirIdentificacaoDoClienteNoAbastecimento").Value = .IcExigirIdentificacaoDoClienteNoAbastecimento
            Else
                cmd.Parameters("@Ic_ExigirIdentificacaoDoClienteNoAbastecimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcAceitarProgramaFidelidadeAdministradora) Then
                cmd.Parameters("@Ic_AceitarProgramaFidelidadeAdministradora").Value = .IcAceitarProgramaFidelidadeAdministradora
            Else
                cmd.Parameters("@Ic_AceitarProgramaFidelidadeAdministradora").Value = Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
#End Region

#Region "Delete"
    Private Sub NegociacaoDePrecoDAL_Excluir(ByRef BDados As BancoDeDados,
                                             ByRef CdNegociacaoDePreco As Integer,
                                             ByRef CdPessoaUsuaria As Integer) Implements INegociacaoDePrecoDAL._excluir

        Dim cmd As Data.Common.DbCommand
        ' The keys passed to the builder are not used for values there; the two lines below assign
        ' the values.
        cmd = _consultarComandoExcluir(BDados.Conexao, CdNegociacaoDePreco, CdPessoaUsuaria)
        cmd.Parameters("@Cd_NegociacaoDePreco").Value = CdNegociacaoDePreco
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Exist"
    ''' <summary>
    ''' Returns whether the key pair matches something. The result is the first column of the first
    ''' row from ExecuteScalar, converted to String.
    ''' </summary>
    Private Function NegociacaoDePrecoDAL_Existe(ByRef BDados As BancoDeDados,
                                           ByRef CdNegociacaoDePreco As Integer,
                                           ByRef CdPessoaUsuaria As Integer) As Boolean Implements INegociacaoDePrecoDAL._existe
        Dim strSQL As String
        strSQL = NegociacaoDePrecoDALSQL._existeSQLSelect(CdNegociacaoDePreco,
                                                      CdPessoaUsuaria)

        ' A zero key is left out here too, so the text from _existeSQLSelect must not reference a
        ' parameter that is skipped.
        Dim cmdSQL As New SqlClient.SqlCommand(strSQL, BDados.Conexao)
        Dim strResul As String
        If CdNegociacaoDePreco <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdNegociacaoDePreco", System.Data.SqlDbType.Int)
                .Parameters("@CdNegociacaoDePreco").Value = CdNegociacaoDePreco
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' When no row comes back, ExecuteScalar returns Nothing. VB treats Nothing as equal to
            ' String.Empty, so the method returns False; any non-empty value returns True.
            strResul = cmdSQL.ExecuteScalar()
            If strResul <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSQL, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region "ConsultarIdentificador"

    ''' <summary>
    ''' Returns the scalar produced by the identifier query, converted implicitly to Integer. No
    ''' parameters are added, so that text must not reference any.
    ''' </summary>
    Private Function NegociacaoDePrecoDAL_ConsultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements INegociacaoDePrecoDAL._consultarIdentificador
        Dim strSQL As String
        strSQL = NegociacaoDePrecoDALSQL._consultarSQLSelectIdentificador()
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)
        Try
            Return cmdSQL.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSQL, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Obter No_CheckSum"
    ''' <summary>
    ''' Returns the stored checksum for the key pair, or 0 when the query yields DBNull. A zero key
    ''' adds no parameter, in the same way as the read methods.
    ''' </summary>
    Private Function NegociacaoDePrecoDAL_ObterNoCheckSum(ByRef BDados As BancoDeDados,
                                                          ByRef CdNegociacaoDePreco As Integer,
                                                          ByRef CdPessoaUsuaria As Integer) As Integer Implements INegociacaoDePrecoDAL._obterNoCheckSum
        Dim strSQL As String
        strSQL = NegociacaoDePrecoDALSQL._obterNoCheckSumSQLSelect(CdNegociacaoDePreco,
                                                               CdPessoaUsuaria)
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)
        If CdNegociacaoDePreco <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdNegociacaoDePreco", System.Data.SqlDbType.Int)
                .Parameters("@CdNegociacaoDePreco").Value = CdNegociacaoDePreco
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' The scalar query runs once to test for DBNull and, when it is not DBNull, runs a
            ' second time to produce the return value. Both runs use the same command and
            ' parameters.
            If IsDBNull(cmdSQL.ExecuteScalar()) Then
                Return 0
            End If
            Return cmdSQL.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSQL, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region


#Region "Criar Comando"
    ''' <summary>
    ''' Builds the insert command with all ten parameters declared and their values left unset, so
    ''' NegociacaoDePrecoDAL_Incluir must fill every one before executing. The SQL comes from
    ''' NegociacaoDePrecoDALSQL._consultarSQLInsert, whose placeholder names must match these.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String
        Dim comando As SqlClient.SqlCommand

        sql = NegociacaoDePrecoDALSQL._consultarSQLInsert

        comando = New SqlClient.SqlCommand(sql, conexao)
        ' The overload used is (name, type, size, source column). The source column matters only
        ' when the command is used with a DataAdapter, and the size does not limit Int or Bit
        ' values.
        comando.Parameters.Add("@Cd_Cliente", System.Data.SqlDbType.Int, 10, "Cd_Cliente")
        comando.Parameters.Add("@Cd_GrupoCliente", System.Data.SqlDbType.Int, 10, "Cd_GrupoCliente")
        comando.Parameters.Add("@Cd_NegociacaoDePreco", System.Data.SqlDbType.Int, 10, "Cd_NegociacaoDePreco")
        comando.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TipoVenda", System.Data.SqlDbType.Int, 10, "Cd_TipoVenda")
        comando.Parameters.Add("@Ic_Ativo", System.Data.SqlDbType.Bit, 6, "Ic_Ativo")
        comando.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@No_PublicoAlvo", System.Data.SqlDbType.Int, 10, "No_PublicoAlvo")
        comando.Parameters.Add("@Ic_ExigirIdentificacaoDoClienteNoAbastecimento", System.Data.SqlDbType.Bit, 6, "Ic_Ativo")
        comando.Parameters.Add("@Ic_AceitarProgramaFidelidadeAdministradora", System.Data.SqlDbType.Bit, 6, "Ic_Ativo")

        Return comando
    End Function

    ''' <summary>
    ''' Declares the same ten parameters as the insert builder but over the update SQL.
    ''' NegociacaoDePrecoDAL_Alterar assigns every one of them.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String
        Dim comando As SqlClient.SqlCommand

        sql = NegociacaoDePrecoDALSQL._consultarSQLUpdate

        comando = New SqlClient.SqlCommand(sql, conexao)
        comando.Parameters.Add("@Cd_Cliente", System.Data.SqlDbType.Int, 10, "Cd_Cliente")
        comando.Parameters.Add("@Cd_GrupoCliente", System.Data.SqlDbType.Int, 10, "Cd_GrupoCliente")
        comando.Parameters.Add("@Cd_NegociacaoDePreco", System.Data.SqlDbType.Int, 10, "Cd_NegociacaoDePreco")
        comando.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TipoVenda", System.Data.SqlDbType.Int, 10, "Cd_TipoVenda")
        comando.Parameters.Add("@Ic_Ativo", System.Data.SqlDbType.Bit, 6, "Ic_Ativo")
        comando.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@No_PublicoAlvo", System.Data.SqlDbType.Int, 10, "No_PublicoAlvo")
        comando.Parameters.Add("@Ic_ExigirIdentificacaoDoClienteNoAbastecimento", System.Data.SqlDbType.Bit, 6, "Ic_Ativo")
        comando.Parameters.Add("@Ic_AceitarProgramaFidelidadeAdministradora", System.Data.SqlDbType.Bit, 6, "Ic_Ativo")

        Return comando
    End Function

    ''' <summary>
    ''' Builds the delete command with only the two key parameters declared. The key arguments are
    ''' received but not read here; NegociacaoDePrecoDAL_Excluir sets the values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection,
                                              ByRef CdNegociacaoDePreco As Integer,
                                              ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbCommand
        Dim sql As String
        Dim comando As SqlClient.SqlCommand

        sql = NegociacaoDePrecoDALSQL._consultarSQLDelete

        comando = New SqlClient.SqlCommand(sql, conexao)
        ' These names must match both the placeholders in _consultarSQLDelete and the names that
        ' NegociacaoDePrecoDAL_Excluir indexes.
        comando.Parameters.Add("@Cd_NegociacaoDePreco", System.Data.SqlDbType.Int, 10, "Cd_NegociacaoDePreco")
        comando.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return comando
    End Function

#End Region

End Class
