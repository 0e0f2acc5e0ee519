' Implements the data-access contract for the records keyed by CdPessoaUsuaria and
' CdRegraProgramaFidelidade on SQL Server. Every method takes the connection held by a
' BancoDeDados, asks RegraProgramaFidelidadeDALSQL for the statement text, creates a fresh
' SqlCommand, binds integer parameters and executes it. Reads hand back either an open
' DbDataReader or a single scalar, while inclusion, alteration and deletion use private factories
' that declare every parameter before the calling method fills the values. The class keeps no
' fields, so calls share nothing but the connection they are given, and nothing here opens that
' connection. Any SqlException is rethrown as ExecuteSqlException, with a message built from the
' failing command.
Imports System.Data.SqlClient

Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor


''' <summary>
''' The class holds no state of its own. Its Private members are reachable from outside only through
''' IRegraProgramaFidelidadeDAL, because each one is bound to an interface member with Implements.
''' </summary>
Public Class RegraProgramaFidelidadeDALSqlServer
    Implements IRegraProgramaFidelidadeDAL

#Region "Métodos Públicos"

    Private Function _consultar(ByRef BDados As BancoDeDados,
                             Optional ByVal CdCliente As Integer = 0,
                             Optional ByVal CdClienteFidelidade As Integer = 0,
                             Optional ByVal CdGrupoCliente As Integer = 0,
                             Optional ByVal CdPessoaUsuaria As Integer = 0,
                             Optional ByVal CdRegraProgramaFidelidade As Integer = 0,
                             Optional ByVal CdTipoVenda As Integer = 0,
                             Optional ByVal IcAtivo As Integer = 0,
                             Optional ByVal NoPublicoAlvo As Integer = 0 _
                             ) As Common.DbDataReader Implements IRegraProgramaFidelidadeDAL._consultar
        ' The text is built from the same arguments that decide below which parameters are added.
        ' If the text refers to a parameter that is not added, execution fails with a
        ' SqlException, which then surfaces as ExecuteSqlException.
        Dim sql As String = RegraProgramaFidelidadeDALSQL._consultarSQLSelect(CdCliente, CdClienteFidelidade, CdGrupoCliente, CdPessoaUsuaria, CdRegraProgramaFidelidade, CdTipoVenda, IcAtivo, NoPublicoAlvo)
        Dim comando As New SqlCommand(sql, BDados.Conexao)

        ' These names have no underscore, unlike the @Cd_ names used by the insert, update and
        ' delete commands, and each command has to use the spelling its own SQL text expects.
        If CdCliente <> 0 Then
            With comando
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        If CdClienteFidelidade <> 0 Then
            With comando
                .Parameters.Add("@CdClienteFidelidade", SqlDbType.Int)
                .Parameters("@CdClienteFidelidade").Value = CdClienteFidelidade
            End With
        End If

        If CdGrupoCliente <> 0 Then
            With comando
                .Parameters.Add("@CdGrupoCliente", SqlDbType.Int)
                .Parameters("@CdGrupoCliente").Value = CdGrupoCliente
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdRegraProgramaFidelidade <> 0 Then
            With comando
                .Parameters.Add("@CdRegraProgramaFidelidade", SqlDbType.Int)
                .Parameters("@CdRegraProgramaFidelidade").Value = CdRegraProgramaFidelidade
            End With
        End If

        If CdTipoVenda <> 0 Then
            With comando
                .Parameters.Add("@CdTipoVenda", SqlDbType.Int)
                .Parameters("@CdTipoVenda").Value = CdTipoVenda
            End With
        End If

        ' IcAtivo is bound as an integer and, like the codes, only when nonzero, so a value of
        ' zero can never be requested as a filter through this method.
        If IcAtivo <> 0 Then
            With comando
                .Parameters.Add("@IcAtivo", SqlDbType.Int)
                .Parameters("@IcAtivo").Value = IcAtivo
            End With
        End If

        If NoPublicoAlvo <> 0 Then
            With comando
                .Parameters.Add("@NoPublicoAlvo", SqlDbType.Int)
                .Parameters("@NoPublicoAlvo").Value = NoPublicoAlvo
            End With
        End If

        ' Neither the command nor the reader is disposed here, and the returned reader keeps the
        ' connection busy until the caller closes it.
        Try
            Return comando.ExecuteReader
        Catch ex As SqlException
            ' Database errors become ExecuteSqlException, whose message MergeSqlEParametro
            ' produces from the command and the original error. The SqlException stays attached as
            ' the inner exception for callers that need its number or state.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Fetches by the two key codes and, like _consultar, returns an open reader that the caller
    ''' must close. Each key is bound only when nonzero, so a zero key leaves its parameter
    ''' undeclared; the ByRef arguments are only read, so callers never see them change.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRegraProgramaFidelidade As Integer) As Common.DbDataReader Implements IRegraProgramaFidelidadeDAL._obter
        '-------------------------------------------------------------------------------------
        ' Monta o Select
        '-------------------------------------------------------------------------------------
        Dim sql As String = RegraProgramaFidelidadeDALSQL._obterSQLSelect(CdPessoaUsuaria, CdRegraProgramaFidelidade)

        '-------------------------------------------------------------------------------------
        ' Cria um objeto Command do .Net
        '-------------------------------------------------------------------------------------
        Dim comando As New SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdRegraProgramaFidelidade <> 0 Then
            With comando
                .Parameters.Add("@CdRegraProgramaFidelidade", SqlDbType.Int)
                .Parameters("@CdRegraProgramaFidelidade").Value = CdRegraProgramaFidelidade
            End With
        End If

        Try
            '-------------------------------------------------------------------------------------
            ' Executa o comando SQL
            '-------------------------------------------------------------------------------------
            '-------------------------------------------------------------------------------------
            ' Retorna o objeto DataReader
            '-------------------------------------------------------------------------------------
            Return comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Writes a new record from the business object using the command from
    ''' _consultarComandoIncluir, which already declares all ten parameters. Each one is then given
    ''' either a value or DBNull before execution, so none reaches SQL Server unset. The key codes
    ''' come from the object; nothing here generates them.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef RegraProgramaFidelidadeBO As RegraProgramaFidelidadeBO) Implements IRegraProgramaFidelidadeDAL._incluir
        '-------------------------------
        ' Declara a conexão
        '-------------------------------
        Dim comando As Common.DbCommand = Me._consultarComandoIncluir(BDados.Conexao)

        ' Two null rules apply. The codes CdClienteFidelidade, CdGrupoCliente, CdPessoaUsuaria,
        ' CdRegraProgramaFidelidade and CdTipoVenda are written as NULL when they are zero.
        ' CdCliente, IcAtivo, IcSincronizado, NoPublicoAlvo and QtCasaDecimaisParaPontosFidelidade
        ' become NULL only when the property holds DBNull. Example: CdGrupoCliente = 0 stores
        ' NULL, but CdCliente = 0 stores 0.
        With RegraProgramaFidelidadeBO
            '-------------------------------------------------------------------------------------
            'Verifica se deve salvar como nulo
            '-------------------------------------------------------------------------------------
            If Not IsDBNull(.CdCliente) Then
                comando.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                comando.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If
            '-------------------------------------------------------------------------------------
            'Verifica se deve salvar como nulo
            '-------------------------------------------------------------------------------------
            If .CdClienteFidelidade <> 0 Then
                ' Because zero means absent for this code, a CdClienteFidelidade of 0 is never
                ' stored as a real 0.
                comando.Parameters("@Cd_ClienteFidelidade").Value = .CdClienteFidelidade
            Else
                comando.Parameters("@Cd_ClienteFidelidade").Value = Convert.DBNull
            End If
            '-------------------------------------------------------------------------------------
            'Verifica se deve salvar como nulo
            '-------------------------------------------------------------------------------------
            If .CdGrupoCliente <> 0 Then
                comando.Parameters("@Cd_GrupoCliente").Value = .CdGrupoCliente
            Else
                comando.Parameters("@Cd_GrupoCliente").Value = Convert.DBNull
            End If
            '-------------------------------------------------------------------------------------
            'Verifica se deve salvar como nulo
            '-------------------------------------------------------------------------------------
            If .CdPessoaUsuaria <> 0 Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            '-------------------------------------------------------------------------------------
            'Verifica se deve salvar como nulo
            '-------------------------------------------------------------------------------------
            If .CdRegraProgramaFidelidade <> 0 Then
                comando.Parameters("@Cd_RegraProgramaFidelidade").Value = .CdRegraProgramaFidelidade
            Else
                comando.Parameters("@Cd_RegraProgramaFidelidade").Value = Convert.DBNull
            End If
            '-------------------------------------------------------------------------------------
            'Verifica se deve salvar como nulo
            '-------------------------------------------------------------------------------------
            If .CdTipoVenda <> 0 Then
                comando.Parameters("@Cd_TipoVenda").Value = .CdTipoVenda
            Else
                comando.Parameters("@Cd_TipoVenda").Value = Convert.DBNull
            End If
            '-------------------------------------------------------------------------------------
            'Verifica se deve salvar como nulo
            '-------------------------------------------------------------------------------------
            If Not IsDBNull(.IcAtivo) Then
                comando.Parameters("@Ic_Ativo").Value = .IcAtivo
            Else
                comando.Parameters("@Ic_Ativo").Value = Convert.DBNull
            End If
            '-------------------------------------------------------------------------------------
            'Verifica se deve salvar como nulo
            '-------------------------------------------------------------------------------------
            If Not IsDBNull(.IcSincronizado) Then
                ' IcSincronizado feeds the only Bit parameter, so the value assigned here must be
                ' convertible to a bit when the command runs; every other column is an Int
                ' parameter.
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            '-------------------------------------------------------------------------------------
            'Verifica se deve salvar como nulo
            '-------------------------------------------------------------------------------------
            If Not IsDBNull(.NoPublicoAlvo) Then
                comando.Parameters("@No_PublicoAlvo").Value = .NoPublicoAlvo
            Else
                comando.Parameters("@No_PublicoAlvo").Value = Convert.DBNull
            End If
            '-------------------------------------------------------------------------------------
            'Verifica se deve salvar como nulo
            '-------------------------------------------------------------------------------------
            If Not IsDBNull(.QtCasaDecimaisParaPontosFidelidade) Then
                ' This column follows the DBNull rule, so a count of zero decimal places is stored
                ' as 0 rather than NULL.
                comando.Parameters("@Qt_CasaDecimaisParaPontosFidelidade").Value = .QtCasaDecimaisParaPontosFidelidade
            Else
                comando.Parameters("@Qt_CasaDecimaisParaPontosFidelidade").Value = Convert.DBNull
            End If
        End With

        ' The affected-row count from ExecuteNonQuery is discarded, so an insert that writes no
        ' row raises nothing here; only database errors surface, wrapped as in the read methods.
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Repeats _incluir step for step, with the same ten values and the same two null rules, but
    ''' runs the statement built by _consultarComandoAtualizar. The key codes are bound like the
    ''' other codes, so a zero CdPessoaUsuaria or CdRegraProgramaFidelidade is sent as NULL.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef RegraProgramaFidelidadeBO As RegraProgramaFidelidadeBO) Implements IRegraProgramaFidelidadeDAL._alterar
        '-------------------------------
        ' Declara a conexão
        '-------------------------------
        Dim comando As Common.DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)

        ' A change to the null handling or parameter list here must be copied to _incluir and to
        ' both command factories, because all four repeat the same ten names, and looking up a
        ' name the factory did not declare throws before anything runs.
        With RegraProgramaFidelidadeBO
            '-------------------------------------------------------------------------------------
            'Verifica se deve salvar como nulo
            '-------------------------------------------------------------------------------------
            If Not IsDBNull(.CdCliente) Then
                comando.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                comando.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If
            '-------------------------------------------------------------------------------------
            'Verifica se deve salvar como nulo
            '-------------------------------------------------------------------------------------
            If .CdClienteFidelidade <> 0 Then
                comando.Parameters("@Cd_ClienteFidelidade").Value = .CdClienteFidelidade
            Else
                comando.Parameters("@Cd_ClienteFidelidade").Value = Convert.DBNull
            End If
            '-------------------------------------------------------------------------------------
            'Verifica se deve salvar como nulo
            '-------------------------------------------------------------------------------------
            If .CdGrupoCliente <> 0 Then
                comando.Parameters("@Cd_GrupoCliente").Value = .CdGrupoCliente
            Else
                comando.Parameters("@Cd_GrupoCliente").Value = Convert.DBNull
            End If
            '-------------------------------------------------------------------------------------
            'Verifica se deve salvar como nulo
            '-------------------------------------------------------------------------------------
            If .CdPessoaUsuaria <> 0 Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            '-------------------------------------------------------------------------------------
            'Verifica se deve salvar como nulo
            '-------------------------------------------------------------------------------------
            If .CdRegraProgramaFidelidade <> 0 Then
                comando.Parameters("@Cd_RegraProgramaFidelidade").Value = .CdRegraProgramaFidelidade
            Else
                comando.Parameters("@Cd_RegraProgramaFidelidade").Value = Convert.DBNull
            End If
            '-------------------------------------------------------------------------------------
            'Verifica se deve salvar como nulo
            '-------------------------------------------------------------------------------------
            If .CdTipoVenda <> 0 Then
                comando.Parameters("@Cd_TipoVenda").Value = .CdTipoVenda
            Else
                comando.Parameters("@Cd_TipoVenda").Value = Convert.DBNull
            End If
            '-------------------------------------------------------------------------------------
            'Verifica se deve salvar como nulo
            '-------------------------------------------------------------------------------------
            If Not IsDBNull(.IcAtivo) Then
                comando.Parameters("@Ic_Ativo").Value = .IcAtivo
            Else
                comando.Parameters("@Ic_Ativo").Value = Convert.DBNull
            End If
            '-------------------------------------------------------------------------------------
            'Verifica se deve salvar como nulo
            '-------------------------------------------------------------------------------------
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            '-------------------------------------------------------------------------------------
            'Verifica se deve salvar como nulo
            '-------------------------------------------------------------------------------------
            If Not IsDBNull(.NoPublicoAlvo) Then
                comando.Parameters("@No_PublicoAlvo").Value = .NoPublicoAlvo
            Else
                comando.Parameters("@No_PublicoAlvo").Value = Convert.DBNull
            End If
            '-------------------------------------------------------------------------------------
            'Verifica se deve salvar como nulo
            '-------------------------------------------------------------------------------------
            If Not IsDBNull(.QtCasaDecimaisParaPontosFidelidade) Then
                comando.Parameters("@Qt_CasaDecimaisParaPontosFidelidade").Value = .QtCasaDecimaisParaPontosFidelidade
            Else
                comando.Parameters("@Qt_CasaDecimaisParaPontosFidelidade").Value = Convert.DBNull
            End If
        End With

        ' As in _incluir, the number of affected rows is not checked, so an update that matches no
        ' row completes silently.
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes by the two key codes. Unlike the read methods, it binds both values even when zero,
    ''' so a zero reaches the database as 0 rather than leaving the parameter out.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRegraProgramaFidelidade As Integer) Implements IRegraProgramaFidelidadeDAL._excluir
        Dim comando As Common.DbCommand = Me._consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdRegraProgramaFidelidade)
        comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        comando.Parameters("@Cd_RegraProgramaFidelidade").Value = CdRegraProgramaFidelidade
        Try
            ' The affected-row count is discarded, so deleting a record that is not there is not
            ' reported.
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Verifica se um registro existe. Se um valor foi informado para 
    ''' algum dos parâmetros somente este será testado.
    ''' </summary>
    ''' <param name="BDados">Uma conexão com o banco de dados</param>
    ''' <returns>Retorna True se existir um registro com os 
    ''' parâmetros informados e False caso contrário.</returns>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRegraProgramaFidelidade As Integer) As Boolean Implements IRegraProgramaFidelidadeDAL._existe
        '-------------------------------------------------------------------------------------
        ' Monta o Select
        '-------------------------------------------------------------------------------------
        Dim sql As String = RegraProgramaFidelidadeDALSQL._existeSQLSelect(CdPessoaUsuaria, CdRegraProgramaFidelidade)

        '-------------------------------------------------------------------------------------
        ' Cria um objeto Command do .Net
        '-------------------------------------------------------------------------------------
        Dim comando As New SqlCommand(sql, BDados.Conexao)

        ' As in the read methods, a zero key leaves its parameter out, so the statement from
        ' _existeSQLSelect can only refer to the keys given here as nonzero.
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdRegraProgramaFidelidade <> 0 Then
            With comando
                .Parameters.Add("@CdRegraProgramaFidelidade", SqlDbType.Int)
                .Parameters("@CdRegraProgramaFidelidade").Value = CdRegraProgramaFidelidade
            End With
        End If
        ' The scalar is held as text, so whatever the first column of the first row contains is
        ' converted to a string before the test below.
        Dim retorno As String
        Try
            ' ExecuteScalar yields Nothing when the query returns no row, and VB's string
            ' comparison treats Nothing like an empty string, so that case ends in False.
            retorno = comando.ExecuteScalar()
            ' Any row whose first column converts to non-empty text makes the method answer True.
            If retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the single value produced by the statement from _consultarSQLSelectIdentificador,
    ''' implicitly converted to Integer. No parameters are bound, so the result depends only on that
    ''' statement and the data it reads.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IRegraProgramaFidelidadeDAL._consultarIdentificador
        '-------------------------------------------------------------------------------------
        ' Monta o Select
        '-------------------------------------------------------------------------------------
        Dim sql As String = RegraProgramaFidelidadeDALSQL._consultarSQLSelectIdentificador()
        '-------------------------------------------------------------------------------------
        ' Cria um objeto Command do .Net
        '-------------------------------------------------------------------------------------
        Dim comando As New SqlCommand(sql, BDados.Conexao)


        Try
            Return comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the value selected by _obterNoCheckSumSQLSelect for the two key codes, each bound
    ''' only when nonzero, or 0 when that value is DBNull.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRegraProgramaFidelidade As Integer) As Integer Implements IRegraProgramaFidelidadeDAL._obterNoCheckSum
        '-------------------------------------------------------------------------------------
        ' Monta o Select
        '-------------------------------------------------------------------------------------
        Dim sql As String = RegraProgramaFidelidadeDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdRegraProgramaFidelidade)

        '-------------------------------------------------------------------------------------
        ' Cria um objeto Command do .Net
        '-------------------------------------------------------------------------------------
        Dim comando As New SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdRegraProgramaFidelidade <> 0 Then
            With comando
                .Parameters.Add("@CdRegraProgramaFidelidade", SqlDbType.Int)
                .Parameters("@CdRegraProgramaFidelidade").Value = CdRegraProgramaFidelidade
            End With
        End If

        Try
            ' The command is executed twice: the first result is tested for DBNull, and if it is
            ' not DBNull the query runs again and that second result is returned as Integer.
            ' Example: a NULL result returns 0, and no row at all yields Nothing, which also
            ' converts to 0.
            If IsDBNull(comando.ExecuteScalar) Then
                Return 0
            End If
            Return comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Builds the insert command but does not execute it. All ten parameters are declared with a
    ''' type and a source column name, and their values stay unset until _incluir fills them. The
    ''' source column names matter only to a data adapter; here values are assigned directly.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        '-------------------------------------------------------------------------------------
        ' Monta o Insert
        '-------------------------------------------------------------------------------------
        Dim sql As String = RegraProgramaFidelidadeDALSQL._consultarSQLInsert()
        Dim comando As New SqlCommand(sql, conexao)
        ' The sizes given here, 10 for Int and 6 for Bit, are ignored for these fixed-length
        ' types. What _incluir relies on are the parameter names, not their order.
        comando.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        comando.Parameters.Add("@Cd_ClienteFidelidade", SqlDbType.Int, 10, "Cd_ClienteFidelidade")
        comando.Parameters.Add("@Cd_GrupoCliente", SqlDbType.Int, 10, "Cd_GrupoCliente")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_RegraProgramaFidelidade", SqlDbType.Int, 10, "Cd_RegraProgramaFidelidade")
        comando.Parameters.Add("@Cd_TipoVenda", SqlDbType.Int, 10, "Cd_TipoVenda")
        comando.Parameters.Add("@Ic_Ativo", SqlDbType.Int, 10, "Ic_Ativo")
        ' Ic_Sincronizado is the only Bit parameter; every other one is Int, including Ic_Ativo.
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@No_PublicoAlvo", SqlDbType.Int, 10, "No_PublicoAlvo")
        comando.Parameters.Add("@Qt_CasaDecimaisParaPontosFidelidade", SqlDbType.Int, 10, "Qt_CasaDecimaisParaPontosFidelidade")
        Return comando
    End Function

    ''' <summary>
    ''' Declares the same ten parameters as the insert factory, paired with the update text from
    ''' _consultarSQLUpdate. This list must stay in step with _alterar, since a name absent here
    ''' makes the lookup in _alterar throw before anything runs.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        '-------------------------------------------------------------------------------------
        ' Monta o Update
        '-------------------------------------------------------------------------------------
        Dim sql As String = RegraProgramaFidelidadeDALSQL._consultarSQLUpdate()
        Dim comando As New SqlCommand(sql, conexao)
        comando.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        comando.Parameters.Add("@Cd_ClienteFidelidade", SqlDbType.Int, 10, "Cd_ClienteFidelidade")
        comando.Parameters.Add("@Cd_GrupoCliente", SqlDbType.Int, 10, "Cd_GrupoCliente")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_RegraProgramaFidelidade", SqlDbType.Int, 10, "Cd_RegraProgramaFidelidade")
        comando.Parameters.Add("@Cd_TipoVenda", SqlDbType.Int, 10, "Cd_TipoVenda")
        comando.Parameters.Add("@Ic_Ativo", SqlDbType.Int, 10, "Ic_Ativo")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@No_PublicoAlvo", SqlDbType.Int, 10, "No_PublicoAlvo")
        comando.Parameters.Add("@Qt_CasaDecimaisParaPontosFidelidade", SqlDbType.Int, 10, "Qt_CasaDecimaisParaPontosFidelidade")
        Return comando
    End Function

    ''' <summary>
    ''' Declares only the two key parameters for the delete text, and _excluir assigns their values
    ''' after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdRegraProgramaFidelidade As Integer) As Common.DbCommand
        '-------------------------------------------------------------------------------------
        ' Monta o Delete
        '-------------------------------------------------------------------------------------
        Dim sql As String = RegraProgramaFidelidadeDALSQL._consultarSQLDelete()
        Dim comando As New SqlCommand(sql, conexao)
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_RegraProgramaFidelidade", SqlDbType.Int, 10, "Cd_RegraProgramaFidelidade")
        Return comando
    End Function

#End Region

End Class
