' Reads, writes and checks TermoLMC records on SQL Server through the ITermoLMCDAL contract. Every
' operation takes the connection from BDados.Conexao and gets its SQL text from TermoLMCDALSQL.
' The write paths use the private command builders at the end, which declare the parameter sets
' that _incluir, _alterar, _excluir and the checksum update then fill by name. Nothing here opens,
' closes or disposes the connection, so it must already be open and the caller owns its lifetime.
' Each SqlException is rethrown as ExecuteSqlException with the original as its inner exception.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports System.Transactions

Public Class TermoLMCDALSqlServer
    Implements ITermoLMCDAL

#Region "Consultar"


    ''' <summary>
    ''' Consulta dados da tabela TermoLMC, com filtro, se necessário
    ''' </summary>
    ''' <param name="BDados">Acesso ao Banco de Dados</param>
    ''' <param name="DsTermo">PK STRING(40)</param>
    Private Function _consultar(ByRef BDados As BancoDeDados, _
              Optional ByVal DsTermo As String = "") As DbDataReader Implements ITermoLMCDAL._consultar

        ' The SQL text is built from the same DsTermo that decides below whether @DsTermo gets
        ' bound. For a blank value no parameter exists, so the text must not reference it, or SQL
        ' Server raises an undeclared-variable error.
        Dim strSQL As String = TermoLMCDALSQL._consultarSQLSelect(DsTermo)

        ' The SqlCommand constructor needs a SqlConnection, and Conexao is converted to one
        ' implicitly here. A connection of any other provider fails with an InvalidCastException
        ' at this line.
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        ' The Optional default of "" keeps Trim from failing when the argument is omitted. An
        ' explicit Nothing would still throw a NullReferenceException here. A value of only
        ' spaces, such as "   ", counts as blank and binds no parameter.
        If DsTermo.Trim <> "" Then
            With cmd
                .Parameters.Add("@DsTermo", SqlDbType.VarChar)
                .Parameters("@DsTermo").Value = DsTermo
            End With
        End If

        Try
            ' The returned reader stays open on the shared connection and belongs to the caller.
            ' It must be closed before another command runs on that connection, unless the
            ' connection allows multiple active result sets.
            Return cmd.ExecuteReader
        Catch ex As SqlException
            ' MergeSqlEParametro builds the new message from the command and the error. The
            ' SqlException itself is kept as the inner exception, so callers can still read its
            ' error numbers.
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Obter"

    ''' <summary>
    ''' Obtém do banco de dados os dados da tabela TermoLMC
    ''' </summary>
    ''' <param name="BDados">Configuração de acesso aos dados</param>
    ''' <param name="DsTermo">PK STRING(40)</param>
    Private Function _obter(ByRef BDados As BancoDeDados, _
ByRef DsTermo As String) As DbDataReader Implements ITermoLMCDAL._obter

        ' Same binding rule as _consultar, but DsTermo is ByRef and has no default. The caller
        ' must pass a string rather than Nothing, since Trim is called on it.
        Dim strSQL As String = TermoLMCDALSQL._obterSQLSelect(DsTermo)

        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        If DsTermo.Trim <> "" Then
            With cmd
                .Parameters.Add("@DsTermo", SqlDbType.VarChar)
                .Parameters("@DsTermo").Value = DsTermo
            End With
        End If

        Try
            ' The reader is positioned before the first row, so the caller must call Read before
            ' taking values. An unmatched key gives a reader for which Read returns False.
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Incluir"


    ''' <summary>
    ''' Insere um(a) TermoLMCBO no banco de dados.
    ''' </summary>
    ''' <param name="BDados">Configuração de acesso ao Banco de Dados</param>
    ''' <param name="TermoLMCBO">Objeto a ser inserido</param>
    Private Sub _incluir(ByRef BDados As BancoDeDados, _
        ByRef TermoLMCBO As TermoLMCBO) Implements ITermoLMCDAL._incluir

        ' The command arrives with all sixteen parameters already declared and no values set. Each
        ' name indexed below must match one added in _consultarComandoIncluir, or the collection
        ' indexer throws.
        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With TermoLMCBO

            ' Reference-typed fields map Nothing to DBNull.Value, which sends SQL NULL. A null
            ' parameter Value would instead be treated as not supplied.
            If Not .CdCgcCpf Is Nothing Then
                cmd.Parameters("@Cd_CgcCpf").Value = .CdCgcCpf
            Else
                cmd.Parameters("@Cd_CgcCpf").Value = DBNull.Value
            End If

            If Not .CdIEstRg Is Nothing Then
                cmd.Parameters("@Cd_IEstRg").Value = .CdIEstRg
            Else
                cmd.Parameters("@Cd_IEstRg").Value = DBNull.Value
            End If

            If Not .DsDataExtenso Is Nothing Then
                cmd.Parameters("@Ds_DataExtenso").Value = .DsDataExtenso
            Else
                cmd.Parameters("@Ds_DataExtenso").Value = DBNull.Value
            End If

            If Not .DsEndereco Is Nothing Then
                cmd.Parameters("@Ds_Endereco").Value = .DsEndereco
            Else
                cmd.Parameters("@Ds_Endereco").Value = DBNull.Value
            End If

            ' In VB a Nothing string compares equal to String.Empty, so both Nothing and "" reach
            ' the else branch and store NULL. A value of "ABC" is sent as "ABC".
            If .DsTermo <> String.Empty Then
                cmd.Parameters("@Ds_Termo").Value = .DsTermo
            Else
                cmd.Parameters("@Ds_Termo").Value = DBNull.Value
            End If

            ' IsDBNull is true only for DBNull.Value itself. Any other value, including a type's
            ' default, is passed through unchanged.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            If Not .NmCidade Is Nothing Then
                cmd.Parameters("@Nm_Cidade").Value = .NmCidade
            Else
                cmd.Parameters("@Nm_Cidade").Value = DBNull.Value
            End If

            If Not .NmCombustivel Is Nothing Then
                cmd.Parameters("@Nm_Combustivel").Value = .NmCombustivel
            Else
                cmd.Parameters("@Nm_Combustivel").Value = DBNull.Value
            End If

            If Not .NmDistribuidora Is Nothing Then
                cmd.Parameters("@Nm_Distribuidora").Value = .NmDistribuidora
            Else
                cmd.Parameters("@Nm_Distribuidora").Value = DBNull.Value
            End If

            If Not .NmPessoa Is Nothing Then
                cmd.Parameters("@Nm_Pessoa").Value = .NmPessoa
            Else
                cmd.Parameters("@Nm_Pessoa").Value = DBNull.Value
            End If

            If Not .NmUF Is Nothing Then
                cmd.Parameters("@Nm_UF").Value = .NmUF
            Else
                cmd.Parameters("@Nm_UF").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoLivro) Then
                cmd.Parameters("@No_Livro").Value = .NoLivro
            Else
                cmd.Parameters("@No_Livro").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoPaginaFinal) Then
                cmd.Parameters("@No_PaginaFinal").Value = .NoPaginaFinal
            Else
                cmd.Parameters("@No_PaginaFinal").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoPaginaInicial) Then
                cmd.Parameters("@No_PaginaInicial").Value = .NoPaginaInicial
            Else
                cmd.Parameters("@No_PaginaInicial").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtCapacidadeTanque) Then
                cmd.Parameters("@Qt_CapacidadeTanque").Value = .QtCapacidadeTanque
            Else
                cmd.Parameters("@Qt_CapacidadeTanque").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtPaginas) Then
                cmd.Parameters("@Qt_Paginas").Value = .QtPaginas
            Else
                cmd.Parameters("@Qt_Paginas").Value = DBNull.Value
            End If

        End With

        Try
            ' The row count returned by ExecuteNonQuery is discarded, so a statement that affects
            ' no rows completes without error.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "Alterar"


    ''' <summary>
    ''' Uses the update command and exactly the same field-to-parameter rules as _incluir. A change
    ''' to one mapping has to be mirrored in the other and in both command builders.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, _
        ByRef TermoLMCBO As TermoLMCBO) Implements ITermoLMCDAL._alterar
        Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With TermoLMCBO

            If Not .CdCgcCpf Is Nothing Then
                cmd.Parameters("@Cd_CgcCpf").Value = .CdCgcCpf
            Else
                cmd.Parameters("@Cd_CgcCpf").Value = DBNull.Value
            End If

            If Not .CdIEstRg Is Nothing Then
                cmd.Parameters("@Cd_IEstRg").Value = .CdIEstRg
            Else
                cmd.Parameters("@Cd_IEstRg").Value = DBNull.Value
            End If

            If Not .DsDataExtenso Is Nothing Then
                cmd.Parameters("@Ds_DataExtenso").Value = .DsDataExtenso
            Else
                cmd.Parameters("@Ds_DataExtenso").Value = DBNull.Value
            End If

            If Not .DsEndereco Is Nothing Then
                cmd.Parameters("@Ds_Endereco").Value = .DsEndereco
            Else
                cmd.Parameters("@Ds_Endereco").Value = DBNull.Value
            End If

            ' As in _incluir, both Nothing and "" send NULL for @Ds_Termo.
            If .DsTermo <> String.Empty Then
                cmd.Parameters("@Ds_Termo").Value = .DsTermo
            Else
                cmd.Parameters("@Ds_Termo").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            If Not .NmCidade Is Nothing Then
                cmd.Parameters("@Nm_Cidade").Value = .NmCidade
            Else
                cmd.Parameters("@Nm_Cidade").Value = DBNull.Value
            End If

            If Not .NmCombustivel Is Nothing Then
                cmd.Parameters("@Nm_Combustivel").Value = .NmCombustivel
            Else
                cmd.Parameters("@Nm_Combustivel").Value = DBNull.Value
            End If

            If Not .NmDistribuidora Is Nothing Then
                cmd.Parameters("@Nm_Distribuidora").Value = .NmDistribuidora
            Else
                cmd.Parameters("@Nm_Distribuidora").Value = DBNull.Value
            End If

            If Not .NmPessoa Is Nothing Then
                cmd.Parameters("@Nm_Pessoa").Value = .NmPessoa
            Else
                cmd.Parameters("@Nm_Pessoa").Value = DBNull.Value
            End If

            If Not .NmUF Is Nothing Then
                cmd.Parameters("@Nm_UF").Value = .NmUF
            Else
                cmd.Parameters("@Nm_UF").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoLivro) Then
                cmd.Parameters("@No_Livro").Value = .NoLivro
            Else
                cmd.Parameters("@No_Livro").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoPaginaFinal) Then
                cmd.Parameters("@No_PaginaFinal").Value = .NoPaginaFinal
            Else
                cmd.Parameters("@No_PaginaFinal").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoPaginaInicial) Then
                cmd.Parameters("@No_PaginaInicial").Value = .NoPaginaInicial
            Else
                cmd.Parameters("@No_PaginaInicial").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtCapacidadeTanque) Then
                cmd.Parameters("@Qt_CapacidadeTanque").Value = .QtCapacidadeTanque
            Else
                cmd.Parameters("@Qt_CapacidadeTanque").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtPaginas) Then
                cmd.Parameters("@Qt_Paginas").Value = .QtPaginas
            Else
                cmd.Parameters("@Qt_Paginas").Value = DBNull.Value
            End If

        End With

        Try
            ' No check is made on the number of rows affected. A DsTermo with no matching row
            ' therefore passes silently, as far as this code goes.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
#End Region

#Region "Excluir"

    Private Sub _excluir(ByRef BDados As BancoDeDados, _
       ByRef DsTermo As String) Implements ITermoLMCDAL._excluir

        ' The command comes back with @Ds_Termo declared but holding no value. The assignment on
        ' the next line is what binds the key.
        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, DsTermo)
        cmd.Parameters("@Ds_Termo").Value = DsTermo
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
#End Region

#Region "Existe"
    ''' <summary>
    ''' Indica se existe determinado(a) TermoLMC ao banco de dados.
    ''' </summary>
    ''' <param name="BDados">Configuração de acesso ao Banco de Dados</param>
    ''' <param name="DsTermo">PK STRING(40)</param>
    Private Function _existe(ByRef BDados As BancoDeDados, _
ByRef DsTermo As String) As Boolean Implements ITermoLMCDAL._existe

        ' Unlike the write paths, the parameter name here is @DsTermo without an underscore. This
        ' matches the other read queries, so the SQL text from _existeSQLSelect must use that
        ' spelling.
        Dim strSQL As String = TermoLMCDALSQL._existeSQLSelect(DsTermo)

        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        If DsTermo.Trim <> "" Then
            With cmd
                .Parameters.Add("@DsTermo", SqlDbType.VarChar)
                .Parameters("@DsTermo").Value = DsTermo
            End With
        End If

        ' ExecuteScalar returns the first column of the first row, converted implicitly to String.
        Dim result As String

        Try
            result = cmd.ExecuteScalar
            ' With no row, ExecuteScalar returns Nothing, which VB treats as equal to "", so the
            ' result is False. A row whose first column is "X" gives True. A first column holding
            ' an empty string also gives False.
            If result <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region "Consulta o identificador gerado"

    ''' <summary>
    ''' Consulta o identificador gerado
    ''' </summary>
    ''' <param name="BDados">Configuração de acesso ao Banco de Dados</param>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITermoLMCDAL._consultarIdentificador

        ' The query takes no parameters, so whatever it reads must be visible on this same
        ' connection. This matters when it is run right after an insert.
        Dim strSQL As String = TermoLMCDALSQL._consultarSQLSelectIdentificador

        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ' The scalar is converted implicitly to Integer. With no row, ExecuteScalar returns
            ' Nothing, which converts to 0.
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region "Obter numero de CheckSum"

    ''' <summary>
    ''' Obtém do banco de dados os dados da tabela TermoLMC
    ''' </summary>
    ''' <param name="BDados">Configuração de acesso aos dados</param>
    ''' <param name="DsTermo">PK STRING(40)</param>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
ByRef DsTermo As String) As Integer Implements ITermoLMCDAL._obterNoCheckSum

        ' Binds @DsTermo under the same blank-value rule as the other read methods.
        Dim strSQL As String = TermoLMCDALSQL._obterNoCheckSumSQLSelect(DsTermo)

        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        If DsTermo.Trim <> "" Then
            With cmd
                .Parameters.Add("@DsTermo", SqlDbType.VarChar)
                .Parameters("@DsTermo").Value = DsTermo
            End With
        End If

        Try
            ' The query runs twice: once to test for DBNull and once more to produce the value. A
            ' NULL column returns 0. With no row, the first call gives Nothing, which is not
            ' DBNull, so the second call's Nothing converts to 0 as well.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return 0
            Else
                Return cmd.ExecuteScalar
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region "Update numero de CheckSum de Registros PAF"

    ''' <summary>
    ''' Update numero de CheckSum de Registros PAF
    ''' </summary>
    ''' <param name="BDados">Configuração de acesso ao Banco de Dados</param>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
ByRef TermoLMCBO As TermoLMCBO) Implements ITermoLMCDAL._atualizarCheckSumDeRegistroPAF

        ' The command declares only @Ds_Termo. Its SQL comes from
        ' _selectUpDateCheckSumDeRegistroPAFSQL.
        Dim cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With TermoLMCBO

            ' This check uses Is Nothing rather than a comparison with String.Empty. So "" is sent
            ' as an empty string here, whereas _incluir and _alterar send NULL for it.
            If Not .DsTermo Is Nothing Then
                cmd.Parameters("@Ds_Termo").Value = .DsTermo
            Else
                cmd.Parameters("@Ds_Termo").Value = DBNull.Value
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
#End Region

#Region "Update numero de CheckSum de Tabela PAF"

    ''' <summary>
    ''' Update numero de CheckSum de Tabela PAF
    ''' </summary>
    ''' <param name="BDados">Configuração de acesso ao Banco de Dados</param>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITermoLMCDAL._atualizarCheckSumDeTabelaPAF

        ' The command carries no parameters, so the statement applies to whatever rows its SQL
        ' text selects.
        Dim cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
#End Region

#Region "Validar numero de CheckSum da tabela PAF"

    ''' <summary>
    ''' Validar numero de CheckSum da tabela PAF
    ''' </summary>
    ''' <param name="BDados">Configuração de acesso aos dados</param>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITermoLMCDAL._validarCheckSumDeTabelaPAF

        Dim strSQL As String = TermoLMCDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)
        ' Starts as False and is overwritten on every path that doesn't throw.
        Dim result As Boolean = False
        Try
            ' The scalar is compared to 0 through late binding, and only a value equal to zero
            ' makes the result True. A scalar of 3, for example, gives False.
            If cmd.ExecuteScalar() = 0 Then
                result = True
            Else
                result = False
            End If


        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        Return result
    End Function
#End Region

#Region "Validar numero de CheckSum da tabela Registro PAF"

    ''' <summary>
    ''' Validar numero de CheckSum da tabela Registro PAF
    ''' </summary>
    ''' <param name="BDados">Configuração de acesso ao Banco de Dados</param>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
ByRef TermoLMCBO As TermoLMCBO) As Boolean Implements ITermoLMCDAL._validarCheckSumDeRegistroPAF


        ' Binds @Ds_Termo with an underscore, unlike the @DsTermo used by _obterNoCheckSum. The
        ' SQL from _selectValidarCheckSumDeRegistroPAFSQL is expected to use that spelling.
        Dim strSQL As String = TermoLMCDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)
        ' A Boolean local starts as False, so False is returned unless the scalar equals 0.
        Dim result As Boolean
        With TermoLMCBO

            ' When DsTermo is Nothing no parameter is added at all. Execution then fails if the
            ' SQL references @Ds_Termo, and that failure surfaces as ExecuteSqlException.
            If Not .DsTermo Is Nothing Then
                cmd.Parameters.Add("@Ds_Termo", SqlDbType.VarChar)
                cmd.Parameters("@Ds_Termo").Value = .DsTermo
            End If

        End With

        Try
            ' Only an exact 0 sets True, with no else branch. Any other value leaves the default
            ' of False, so 1 returns False.
            If cmd.ExecuteScalar() = 0 Then
                result = True
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        Return result
    End Function
#End Region


#Region "Métodos Privados"


    ''' <summary>
    ''' Cria e configura o SqlCommand para a inserção de Termo
    ''' </summary>
    ''' <param name="conexao">Conexão com o BD</param>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        ' The fourth argument of each Parameters.Add is the SourceColumn. It is used only for
        ' DataAdapter mapping, since _incluir assigns the values directly.
        Dim strSQL As String = TermoLMCDALSQL._consultarSQLInsert()

        Dim cmd As SqlCommand = New SqlCommand(strSQL, conexao)

        With cmd

            ' The declared sizes cap each VarChar field. For example, @Cd_CgcCpf is limited to 18
            ' characters and @Ds_Endereco to 100.
            .Parameters.Add("@Cd_CgcCpf", SqlDbType.VarChar, 18, "Cd_CgcCpf")
            .Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar, 25, "Cd_IEstRg")
            .Parameters.Add("@Ds_DataExtenso", SqlDbType.VarChar, 60, "Ds_DataExtenso")
            .Parameters.Add("@Ds_Endereco", SqlDbType.VarChar, 100, "Ds_Endereco")
            .Parameters.Add("@Ds_Termo", SqlDbType.VarChar, 40, "Ds_Termo")
            ' Bit and Int parameters have fixed widths, so the sizes passed for them do not limit
            ' what is sent.
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Cidade", SqlDbType.VarChar, 50, "Nm_Cidade")
            .Parameters.Add("@Nm_Combustivel", SqlDbType.VarChar, 60, "Nm_Combustivel")
            .Parameters.Add("@Nm_Distribuidora", SqlDbType.VarChar, 60, "Nm_Distribuidora")
            .Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar, 60, "Nm_Pessoa")
            .Parameters.Add("@Nm_UF", SqlDbType.VarChar, 25, "Nm_UF")
            .Parameters.Add("@No_Livro", SqlDbType.Int, 10, "No_Livro")
            .Parameters.Add("@No_PaginaFinal", SqlDbType.Int, 10, "No_PaginaFinal")
            .Parameters.Add("@No_PaginaInicial", SqlDbType.Int, 10, "No_PaginaInicial")
            ' The Decimal parameter is declared with a size but with no Precision or Scale set.
            .Parameters.Add("@Qt_CapacidadeTanque", SqlDbType.Decimal, 15, "Qt_CapacidadeTanque")
            .Parameters.Add("@Qt_Paginas", SqlDbType.Int, 10, "Qt_Paginas")

        End With

        Return cmd

    End Function


    ''' <summary>
    ''' Cria e configura o SqlCommand para a atualização dos dados
    ''' </summary>
    ''' <param name="conexao">Conexão com o BD</param>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        ' The parameter list here must stay identical in names to the one in
        ' _consultarComandoIncluir. _alterar fills it with the same code as _incluir and looks
        ' each parameter up by name.
        Dim strSQL As String = TermoLMCDALSQL._consultarSQLUpdate()

        Dim cmd As SqlCommand = New SqlCommand(strSQL, conexao)

        With cmd

            .Parameters.Add("@Cd_CgcCpf", SqlDbType.VarChar, 18, "Cd_CgcCpf")
            .Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar, 25, "Cd_IEstRg")
            .Parameters.Add("@Ds_DataExtenso", SqlDbType.VarChar, 60, "Ds_DataExtenso")
            .Parameters.Add("@Ds_Endereco", SqlDbType.VarChar, 100, "Ds_Endereco")
            .Parameters.Add("@Ds_Termo", SqlDbType.VarChar, 40, "Ds_Termo")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Cidade", SqlDbType.VarChar, 50, "Nm_Cidade")
            .Parameters.Add("@Nm_Combustivel", SqlDbType.VarChar, 60, "Nm_Combustivel")
            .Parameters.Add("@Nm_Distribuidora", SqlDbType.VarChar, 60, "Nm_Distribuidora")
            .Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar, 60, "Nm_Pessoa")
            .Parameters.Add("@Nm_UF", SqlDbType.VarChar, 25, "Nm_UF")
            .Parameters.Add("@No_Livro", SqlDbType.Int, 10, "No_Livro")
            .Parameters.Add("@No_PaginaFinal", SqlDbType.Int, 10, "No_PaginaFinal")
            .Parameters.Add("@No_PaginaInicial", SqlDbType.Int, 10, "No_PaginaInicial")
            .Parameters.Add("@Qt_CapacidadeTanque", SqlDbType.Decimal, 15, "Qt_CapacidadeTanque")
            .Parameters.Add("@Qt_Paginas", SqlDbType.Int, 10, "Qt_Paginas")

        End With

        Return cmd

    End Function

    ''' <summary>
    ''' Cria e configura o SqlCommand para a exclusão dos dados
    ''' </summary>
    ''' <param name="conexao">Conexão com o BD</param>
    ''' <param name="DsTermo">PK STRING(40)</param>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef DsTermo As String) As DbCommand

        ' The DsTermo argument is not used to build the command. The value is bound afterwards by
        ' _excluir.
        Dim strSQL As String = TermoLMCDALSQL._consultarSQLDelete()

        Dim cmd As SqlCommand = New SqlCommand(strSQL, conexao)

        With cmd
            ' VarChar(40) matches the key length given in the documentation of DsTermo.
            .Parameters.Add("@Ds_Termo", SqlDbType.VarChar, 40, "Ds_Termo")
        End With

        Return cmd

    End Function

#End Region
#Region "Comando para Update de CheckSum"

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        ' Unlike the other builders, this one gets a statement whose only input is @Ds_Termo. The
        ' value is assigned by _atualizarCheckSumDeRegistroPAF.
        Dim strSQL As String = TermoLMCDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim cmd As SqlCommand = New SqlCommand(strSQL, conexao)

        With cmd
            .Parameters.Add("@Ds_Termo", SqlDbType.VarChar, 40, "Ds_Termo")
        End With

        Return cmd

    End Function

#End Region
#Region "Comando para Update de CheckSum de Uma tabela PAF"

    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        Dim strSQL As String = TermoLMCDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        ' The command is returned with no parameters, because _atualizarCheckSumDeTabelaPAF
        ' executes it as is.
        Return New SqlCommand(strSQL, conexao)

    End Function

#End Region
End Class
