' Reads and writes loyalty-customer rows and their matching person rows on SQL Server, using
' SqlCommand objects bound to the connection held by a BancoDeDados. Read methods take their SQL
' text from ClienteFidelidadeDALSQL, most of it built from the same filter arguments, and attach a
' typed parameter only for filters that carry a value. Write methods get a command with its full
' parameter set from a private builder, then fill every parameter, sending DBNull for zero codes,
' Nothing references and default dates. Person writes first copy selected fields from a
' ClienteFidelidadeBO into a new PessoaBO, which supplies the values. Every SqlException is
' rethrown as ExecuteSqlException with the command attached, and readers are returned open for the
' caller to consume and close.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Most members are Private yet implement IClienteFidelidadeDAL, so they can only be reached
''' through the interface; the three person methods _alterarPessoa, _excluirPessoa and _existePessoa
''' are Public as well. The class keeps no fields, and every call builds a new command on the
''' caller's connection, so the caller owns the connection's lifetime.
''' </summary>
Public Class ClienteFidelidadeDALSqlServer
    Implements IClienteFidelidadeDAL
#Region "IClienteFidelidadeDAL"
#Region "CRUD"
    ''' <summary>
    ''' Implementação do consulta a partir da persistência de dados do ClienteFidelidade
    ''' </summary>
    ''' <param name="BDados">BancoDeDados</param>
    ''' <returns>DbDataReader</returns>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdClienteFidelidade As Int32 = 0,
                        Optional ByVal CdGrupoCliente As Int32 = 0, Optional ByVal NmClienteFidelidade As String = "",
                        Optional ByVal CdCgcCpf As String = "", Optional ByVal CdTelefone As String = "") As DbDataReader Implements IClienteFidelidadeDAL._consultar
        'Preenchendo o comando com o comando para consulta
        Dim ComandoSql As String
        ' The SQL text is built from the same five values that decide below which parameters are
        ' added, so a placeholder and its parameter must be present or absent together; here a
        ' zero code or an empty string adds no parameter.
        ComandoSql = ClienteFidelidadeDALSQL._consultarSQLSelect(CdClienteFidelidade, CdGrupoCliente, NmClienteFidelidade, CdCgcCpf, CdTelefone)
        ' Nothing in this class opens or closes BDados.Conexao, and SqlClient will not execute a
        ' command on a closed connection, so the caller must open it before calling any method
        ' here.
        Dim Comando As New SqlCommand(ComandoSql, BDados.Conexao)

        'Montando os parametros
        If CdClienteFidelidade <> 0 Then
            ' Example: CdClienteFidelidade = 42 adds @CdClienteFidelidade as Int with value 42,
            ' while the default 0 adds no parameter for that filter.
            With Comando
                .Parameters.Add("@CdClienteFidelidade", SqlDbType.Int)
                .Parameters("@CdClienteFidelidade").Value = CdClienteFidelidade
            End With
        End If
        ' Group code follows the same rule: 0 means no parameter, any other value, negative
        ' included, is sent as an Int.
        If CdGrupoCliente <> 0 Then
            With Comando
                .Parameters.Add("@CdGrupoCliente", SqlDbType.Int)
                .Parameters("@CdGrupoCliente").Value = CdGrupoCliente
            End With
        End If
        ' In VB a Nothing string compares equal to String.Empty, so both Nothing and an empty name
        ' skip this parameter, and a name containing only spaces is still sent.
        If NmClienteFidelidade <> String.Empty Then
            With Comando
                ' No size is given, so SqlClient sizes this VarChar parameter from the assigned
                ' value.
                .Parameters.Add("@NmClienteFidelidade", SqlDbType.VarChar)
                .Parameters("@NmClienteFidelidade").Value = NmClienteFidelidade
            End With
        End If
        ' The CdCgcCpf text is sent exactly as received, with no trimming or reformatting in this
        ' method.
        If CdCgcCpf <> String.Empty Then
            With Comando
                .Parameters.Add("@CdCgcCpf", SqlDbType.VarChar)
                .Parameters("@CdCgcCpf").Value = CdCgcCpf
            End With
        End If
        ' The phone filter is the last optional parameter; each of the five filters is
        ' independent, so any combination of them can be sent.
        If CdTelefone <> String.Empty Then
            With Comando
                .Parameters.Add("@CdTelefone", SqlDbType.VarChar)
                .Parameters("@CdTelefone").Value = CdTelefone
            End With
        End If

        ' A SqlException is replaced by ExecuteSqlException whose message is built by
        ' Conversor.ParaString.MergeSqlEParametro from the command and the exception, keeping the
        ' original as the inner exception.
        Try
            ' The reader stays open on the shared connection; the caller must read and close it,
            ' and SqlClient allows no other command on that connection while it is open unless
            ' multiple active result sets are enabled.
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            ' Exceptions other than SqlException, such as a closed connection, leave through this
            ' branch with their original type.
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Implementação do consulta a partir da persistência de dados do ClienteFidelidade
    ''' </summary>
    ''' <param name="BDados">BancoDeDados</param>
    ''' <returns>DbDataReader</returns>
    Private Function _obter(ByRef BDados As BancoDeDados, Optional ByVal CdClienteFidelidade As Int32 = 0, Optional CdCgcCpf As String = "") As DbDataReader Implements IClienteFidelidadeDAL._obter
        'Preenchendo o comando com o comando para consulta
        Dim ComandoSql As String
        ' Only two lookup keys are taken here, the code and CdCgcCpf; either may be left at its
        ' default, and the SQL text built from the same pair must match the parameters added
        ' below.
        ComandoSql = ClienteFidelidadeDALSQL._obterSQLSelect(CdClienteFidelidade, CdCgcCpf)
        Dim Comando As New SqlCommand(ComandoSql, BDados.Conexao)

        'Montando os parametros
        If CdClienteFidelidade <> 0 Then
            ' A code of 0 adds no parameter, so a call with only CdCgcCpf sends just @CdCgcCpf.
            With Comando
                .Parameters.Add("@CdClienteFidelidade", SqlDbType.Int)
                .Parameters("@CdClienteFidelidade").Value = CdClienteFidelidade
            End With
        End If

        ' Empty or Nothing CdCgcCpf adds nothing; with both keys at their defaults the command
        ' runs with no parameters at all.
        If CdCgcCpf <> String.Empty Then
            With Comando
                .Parameters.Add("@CdCgcCpf", SqlDbType.VarChar)
                .Parameters("@CdCgcCpf").Value = CdCgcCpf
            End With
        End If

        Try
            ' As in _consultar, the caller owns the returned reader and must close it before
            ' reusing the connection.
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Implementação do inclui a partir da persistência de dados do ClienteFidelidade
    ''' </summary>
    ''' <param name="BDados">BancoDeDados</param>
    ''' <param name="ClienteFidelidadeBO">ClienteFidelidadeBO</param>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ClienteFidelidadeBO As ClienteFidelidadeBO) Implements IClienteFidelidadeDAL._incluir
        'Preenchendo o comando com o comando para consulta
        With BDados
            ' The builder returns a command already holding all six parameters, so the lookups by
            ' name below only set values; a name the builder did not declare would make the
            ' collection indexer throw.
            Dim Comando As DbCommand = _consultarComandoIncluir(.Conexao)

            'Preenchendo os parametros
            With ClienteFidelidadeBO
                ' Zero codes are sent as NULL rather than 0: CdClienteFidelidade = 0 with
                ' CdGrupoCliente = 7 sends NULL and 7.
                If .CdClienteFidelidade <> 0 Then
                    Comando.Parameters("@Cd_ClienteFidelidade").Value = .CdClienteFidelidade
                Else
                    Comando.Parameters("@Cd_ClienteFidelidade").Value = Convert.DBNull
                End If
                If .CdGrupoCliente <> 0 Then
                    Comando.Parameters("@Cd_GrupoCliente").Value = .CdGrupoCliente
                Else
                    Comando.Parameters("@Cd_GrupoCliente").Value = Convert.DBNull
                End If
                ' Reference fields use Nothing as the absent marker; an empty string is not
                ' Nothing and is sent as an empty value rather than NULL.
                If Not .DsCriptoSenha Is Nothing Then
                    Comando.Parameters("@Ds_CriptoSenha").Value = .DsCriptoSenha
                Else
                    Comando.Parameters("@Ds_CriptoSenha").Value = Convert.DBNull
                End If
                If Not .DsEmail Is Nothing Then
                    Comando.Parameters("@Ds_Email").Value = .DsEmail
                Else
                    Comando.Parameters("@Ds_Email").Value = Convert.DBNull
                End If
                ' IsDBNull returns True only when the value is DBNull itself, so any other
                ' IcSincronizado value is passed to the Bit parameter as it is.
                If Not IsDBNull(.IcSincronizado) Then
                    Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                ' Image data is passed through unchanged apart from the 3000000 size declared on
                ' the parameter by the builder.
                If Not .ImClienteFidelidade Is Nothing Then
                    Comando.Parameters("@Im_ClienteFidelidade").Value = .ImClienteFidelidade
                Else
                    Comando.Parameters("@Im_ClienteFidelidade").Value = Convert.DBNull
                End If
            End With

            Try
                ' The row count returned by ExecuteNonQuery is discarded, so this method reports
                ' success whenever the server raises no error.
                Comando.ExecuteNonQuery()
            Catch ex As SqlException
                ' Same wrapping as the read methods: the exception carries the command, with its
                ' six values already set, for the message.
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With


    End Sub
    ''' <summary>
    ''' Implementação do altera a partir da persistência de dados do ClienteFidelidade
    ''' </summary>
    ''' <param name="BDados">BancoDeDados</param>
    ''' <param name="ClienteFidelidadeBO">ClienteFidelidadeBO</param>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ClienteFidelidadeBO As ClienteFidelidadeBO) Implements IClienteFidelidadeDAL._alterar
        'Preenchendo o comando com o comando para consulta
        With BDados
            ' The update command declares the same six parameters as the insert; which of them
            ' select the row and which are written is decided by the SQL text of
            ' _consultarSQLUpdate.
            Dim Comando As DbCommand = _consultarComandoAtualizar(.Conexao)

            'Preenchendo os parametros
            With ClienteFidelidadeBO
                ' The code is filled like every other field, so a BO whose CdClienteFidelidade is
                ' 0 sends NULL as its value.
                If .CdClienteFidelidade <> 0 Then
                    Comando.Parameters("@Cd_ClienteFidelidade").Value = .CdClienteFidelidade
                Else
                    Comando.Parameters("@Cd_ClienteFidelidade").Value = Convert.DBNull
                End If
                If .CdGrupoCliente <> 0 Then
                    Comando.Parameters("@Cd_GrupoCliente").Value = .CdGrupoCliente
                Else
                    Comando.Parameters("@Cd_GrupoCliente").Value = Convert.DBNull
                End If
                ' Nothing sends NULL, so an update writes NULL over the stored value rather than
                ' leaving the column untouched.
                If Not .DsCriptoSenha Is Nothing Then
                    Comando.Parameters("@Ds_CriptoSenha").Value = .DsCriptoSenha
                Else
                    Comando.Parameters("@Ds_CriptoSenha").Value = Convert.DBNull
                End If
                If Not .DsEmail Is Nothing Then
                    Comando.Parameters("@Ds_Email").Value = .DsEmail
                Else
                    Comando.Parameters("@Ds_Email").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                ' Image follows the same rule: a BO without an image sends NULL for
                ' Im_ClienteFidelidade.
                If Not .ImClienteFidelidade Is Nothing Then
                    Comando.Parameters("@Im_ClienteFidelidade").Value = .ImClienteFidelidade
                Else
                    Comando.Parameters("@Im_ClienteFidelidade").Value = Convert.DBNull
                End If
            End With

            Try
                ' The affected-row count is ignored, so an update whose key matches no row
                ' completes without any error.
                Comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub
    ''' <summary>
    ''' Implementação do exclui a partir da persistência de dados do ClienteFidelidade
    ''' </summary>
    ''' <param name="BDados">BancoDeDados</param>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdClienteFidelidade As Int32) Implements IClienteFidelidadeDAL._excluir
        'Preenchendo o comando com o comando para consulta
        With BDados
            ' The builder only declares @Cd_ClienteFidelidade; its value is assigned on the next
            ' statement, before execution.
            Dim Comando As DbCommand = _consultarComandoExcluir(.Conexao, CdClienteFidelidade)

            'Preenchendo os parametros
            Comando.Parameters("@Cd_ClienteFidelidade").Value = CdClienteFidelidade

            Try
                ' Deleting a code that does not exist affects no rows and raises nothing here,
                ' since the count is not checked.
                Comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub
    ''' <summary>
    ''' Implementação do verificação de itens a partir da persistência de dados do ClienteFidelidade
    ''' </summary>
    ''' <param name="BDados">BancoDeDados</param>
    ''' <returns>Boolean</returns>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdClienteFidelidade As Int32) As Boolean Implements IClienteFidelidadeDAL._existe
        'Preenchendo o comando com o comando para consulta
        Dim ComandoSql As String
        ' Only the code is passed to the SQL builder; for 0 no parameter is added below, so the
        ' text must not need one in that case.
        ComandoSql = ClienteFidelidadeDALSQL._existeSQLSelect(CdClienteFidelidade)
        Dim Comando As New SqlCommand(ComandoSql, BDados.Conexao)

        'Montando os parametros
        If CdClienteFidelidade <> 0 Then
            With Comando
                .Parameters.Add("@CdClienteFidelidade", SqlDbType.Int)
                .Parameters("@CdClienteFidelidade").Value = CdClienteFidelidade
            End With
        End If

        ' The scalar object is assigned to a String by implicit conversion; no row gives Nothing,
        ' which VB compares equal to String.Empty, so the method returns False.
        Dim strInseridoBanco As String
        Try
            strInseridoBanco = Comando.ExecuteScalar()
            ' Any non-empty first value returns True; for example a scalar of 1 becomes the string
            ' "1" and the method reports that the row exists.
            If strInseridoBanco <> String.Empty Then
                Return True
            End If
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Implementação do consulta a partir da persistência de dados do identificador do ClienteFidelidade
    ''' </summary>
    ''' <param name="BDados">BancoDeDados</param>
    ''' <returns>Int32</returns>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IClienteFidelidadeDAL._consultarIdentificador
        'Preenchendo o comando com o comando para consulta
        Dim ComandoSql As String
        ' The SQL text takes no arguments and no parameters are added, so this command always runs
        ' the same query.
        ComandoSql = ClienteFidelidadeDALSQL._consultarSQLSelectIdentificador()
        Dim Comando As New SqlCommand(ComandoSql, BDados.Conexao)

        Try
            ' The scalar object is converted to Int32 on return; a query that returns no row gives
            ' Nothing, which converts to 0.
            Return Comando.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Implementação do consulta a partir da persistência de dados do NoCheckSum do ClienteFidelidade
    ''' </summary>
    ''' <param name="BDados">BancoDeDados</param>
    ''' <returns>Int32</returns>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdClienteFidelidade As Int32) As Int32 Implements IClienteFidelidadeDAL._obterNoCheckSum
        'Preenchendo o comando com o comando para consulta
        Dim ComandoSql As String
        ' The SQL text is built from the code, and the parameter below is added only when that
        ' code is non-zero.
        ComandoSql = ClienteFidelidadeDALSQL._obterNoCheckSumSQLSelect(CdClienteFidelidade)
        Dim Comando As New SqlCommand(ComandoSql, BDados.Conexao)

        'Montando os parametros
        If CdClienteFidelidade <> 0 Then
            With Comando
                .Parameters.Add("@CdClienteFidelidade", SqlDbType.Int)
                .Parameters("@CdClienteFidelidade").Value = CdClienteFidelidade
            End With
        End If

        Try
            ' A DBNull result, such as a NULL column value, yields 0; otherwise the query is
            ' executed a second time and that second result is returned.
            If IsDBNull(Comando.ExecuteScalar()) Then
                Return 0
            Else
                ' This second result is converted to Int32 on return; a Nothing result from a
                ' query with no row converts to 0.
                Return Comando.ExecuteScalar()
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Implementação da obtenção do cliente fidelidade pelo cpf ou cnpj
    ''' </summary>
    ''' <param name="BDados">BancoDeDados</param>
    ''' <returns>DbDataReader</returns>
    Private Function _obterClienteFidelidadePeloCgcCpf(ByRef BDados As BancoDeDados, ByRef CdCgcCpf As String) As DbDataReader Implements IClienteFidelidadeDAL._obterClienteFidelidadePeloCgcCpf
        'Preenchendo o comando com o comando para consulta
        Dim ComandoSql As String
        ' This lookup uses SelecClienteFidelidadePeloCgcCpfSQL, a different SQL builder from the
        ' one _obter uses, though both bind @CdCgcCpf.
        ComandoSql = ClienteFidelidadeDALSQL.SelecClienteFidelidadePeloCgcCpfSQL(CdCgcCpf)
        Dim Comando As New SqlCommand(ComandoSql, BDados.Conexao)

        ' Empty or Nothing CdCgcCpf adds no parameter, matching how the SQL builder received the
        ' same value.
        If CdCgcCpf <> String.Empty Then
            With Comando
                .Parameters.Add("@CdCgcCpf", SqlDbType.VarChar)
                .Parameters("@CdCgcCpf").Value = CdCgcCpf
            End With
        End If

        Try
            ' The returned reader is open on the caller's connection and must be closed by the
            ' caller.
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Implementação da obtenção do cliente a partir do DsIdentificadorRfidCliente
    ''' </summary>
    ''' <param name="BDados">BancoDeDados</param>
    ''' <returns>Int32</returns>
    Private Function _obterClienteFidelidade(ByRef BDados As BancoDeDados, ByVal DsIdentificadorRfidCliente As String) As Integer Implements IClienteFidelidadeDAL._obterClienteFidelidade
        'Preenchendo o comando com o comando para consulta
        Dim ComandoSql As String
        ' The SQL text here is a fixed property value independent of the argument, while the
        ' parameter below is added only for a non-empty identifier.
        ComandoSql = ClienteFidelidadeDALSQL._obterClienteFidelidadeSQL
        Dim Comando As New SqlCommand(ComandoSql, BDados.Conexao)

        ' Nothing and an empty string are both treated as empty by this comparison, so neither
        ' adds the parameter.
        If DsIdentificadorRfidCliente <> String.Empty Then
            With Comando
                .Parameters.Add("@DsIdentificadorRfidCliente", SqlDbType.VarChar)
                .Parameters("@DsIdentificadorRfidCliente").Value = DsIdentificadorRfidCliente
            End With
        End If

        Try
            ' The scalar is converted to Integer on return: a first column of 15 returns 15, and
            ' no row gives Nothing, which converts to 0.
            Return Comando.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Implementação do inclui a partir da persistência de dados do ClienteFidelidade
    ''' </summary>
    ''' <param name="BDados">BancoDeDados</param>
    ''' <param name="ClienteFidelidadeBO">ClienteFidelidadeBO</param>
    Private Sub _incluirPessoa(ByRef BDados As BancoDeDados, ByRef ClienteFidelidadeBO As ClienteFidelidadeBO) Implements IClienteFidelidadeDAL._incluirPessoa
        'Preenchendo o comando com o comando para consulta
        Dim PessoaBO As New PessoaBO(BDados)
        ' The person row is keyed by the loyalty-customer code: CdPessoa takes
        ' CdClienteFidelidade, so both rows share one identifier.
        With ClienteFidelidadeBO
            PessoaBO.CdPessoa = .CdClienteFidelidade
            PessoaBO.CdCgcCpf = .CdCgcCpf
            PessoaBO.CdEp = .CdEp
            PessoaBO.CdIEstRg = .CdIEstRg
            PessoaBO.CdTelefone = .CdTelefone
            PessoaBO.NoTipoPessoa = .NoTipoPessoa
            ' Comparing a Date with Nothing tests for the default Date, 1 January of year 1; only
            ' a set birth or foundation date is copied, otherwise PessoaBO keeps its own value.
            If Not .DtfundNasc = Nothing Then
                PessoaBO.DtFundNasc = .DtfundNasc
            End If
            ' Nothing also compares equal to String.Empty here, which keeps Trim from being called
            ' on Nothing; a name such as " ABC " is stored as "ABC".
            If Not .NmPessoa = String.Empty Then
                PessoaBO.NmPessoa = .NmPessoa.Trim
            End If
            ' The …Cob fields, NmFantasia, NmFiliacao, CdIMunicipal, DtInclusao, FlIssRetido,
            ' IcSincronizado and NoChecksumPAF are not copied and keep whatever PessoaBO already
            ' holds.
            PessoaBO.NoImovel = .NoImovel
            PessoaBO.CdBairro = .CdBairro
            PessoaBO.CdTipoLogradouro = .CdTipoLogradouro
            PessoaBO.CdUF = .CdUF
            PessoaBO.CdCidade = .CdCidade
            ' Complement and street name are trimmed like the name; an empty or Nothing value is
            ' not copied at all.
            If Not .DsComplemento = String.Empty Then
                PessoaBO.DsComplemento = .DsComplemento.Trim
            End If
            If Not .NmLogradouro = String.Empty Then
                PessoaBO.NmLogradouro = .NmLogradouro.Trim
            End If
        End With
        With BDados
            ' The builder declares all 30 person parameters, and each is filled below from
            ' PessoaBO, never directly from ClienteFidelidadeBO.
            Dim Comando As DbCommand = _consultarPessoaComandoIncluir(.Conexao)

            'Preenchendo os parametros
            With PessoaBO
                ' Numeric codes use 0 as absent: CdBairro = 0 and CdCidade = 12 send NULL and 12.
                If .CdPessoa <> 0 Then
                    Comando.Parameters("@Cd_Pessoa").Value = .CdPessoa
                Else
                    Comando.Parameters("@Cd_Pessoa").Value = Convert.DBNull
                End If
                If .CdBairro <> 0 Then
                    Comando.Parameters("@Cd_Bairro").Value = .CdBairro
                Else
                    Comando.Parameters("@Cd_Bairro").Value = Convert.DBNull
                End If
                If .CdBairroCob <> 0 Then
                    Comando.Parameters("@Cd_BairroCob").Value = .CdBairroCob
                Else
                    Comando.Parameters("@Cd_BairroCob").Value = Convert.DBNull
                End If
                ' String fields send NULL only for Nothing; an empty string reaches the server as
                ' an empty value.
                If Not .CdCgcCpf Is Nothing Then
                    Comando.Parameters("@Cd_CgcCpf").Value = .CdCgcCpf
                Else
                    Comando.Parameters("@Cd_CgcCpf").Value = Convert.DBNull
                End If
                If .CdCidade <> 0 Then
                    Comando.Parameters("@Cd_Cidade").Value = .CdCidade
                Else
                    Comando.Parameters("@Cd_Cidade").Value = Convert.DBNull
                End If
                If .CdCidadeCob <> 0 Then
                    Comando.Parameters("@Cd_CidadeCob").Value = .CdCidadeCob
                Else
                    Comando.Parameters("@Cd_CidadeCob").Value = Convert.DBNull
                End If
                ' The Cd_Ep value was copied from ClienteFidelidadeBO above, while CdEpCob comes
                ' only from PessoaBO's own state.
                If Not .CdEp Is Nothing Then
                    Comando.Parameters("@Cd_Ep").Value = .CdEp
                Else
                    Comando.Parameters("@Cd_Ep").Value = Convert.DBNull
                End If
                If Not .CdEpCob Is Nothing Then
                    Comando.Parameters("@Cd_EpCob").Value = .CdEpCob
                Else
                    Comando.Parameters("@Cd_EpCob").Value = Convert.DBNull
                End If
                If Not .CdIEstRg Is Nothing Then
                    Comando.Parameters("@Cd_IEstRg").Value = .CdIEstRg
                Else
                    Comando.Parameters("@Cd_IEstRg").Value = Convert.DBNull
                End If
                If Not .CdIMunicipal Is Nothing Then
                    Comando.Parameters("@Cd_IMunicipal").Value = .CdIMunicipal
                Else
                    Comando.Parameters("@Cd_IMunicipal").Value = Convert.DBNull
                End If
                If .CdTipoLogradouro <> 0 Then
                    Comando.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
                Else
                    Comando.Parameters("@Cd_TipoLogradouro").Value = Convert.DBNull
                End If
                If .CdTipoLogradouroCob <> 0 Then
                    Comando.Parameters("@Cd_TipoLogradouroCob").Value = .CdTipoLogradouroCob
                Else
                    Comando.Parameters("@Cd_TipoLogradouroCob").Value = Convert.DBNull
                End If
                If Not .CdTelefone Is Nothing Then
                    Comando.Parameters("@Cd_Telefone").Value = .CdTelefone
                Else
                    Comando.Parameters("@Cd_Telefone").Value = Convert.DBNull
                End If
                If .CdUF <> 0 Then
                    Comando.Parameters("@Cd_UF").Value = .CdUF
                Else
                    Comando.Parameters("@Cd_UF").Value = Convert.DBNull
                End If
                If .CdUfCob <> 0 Then
                    Comando.Parameters("@Cd_UfCob").Value = .CdUfCob
                Else
                    Comando.Parameters("@Cd_UfCob").Value = Convert.DBNull
                End If
                If Not .DsComplemento Is Nothing Then
                    Comando.Parameters("@Ds_Complemento").Value = .DsComplemento
                Else
                    Comando.Parameters("@Ds_Complemento").Value = Convert.DBNull
                End If
                If Not .DsComplementoCob Is Nothing Then
                    Comando.Parameters("@Ds_ComplementoCob").Value = .DsComplementoCob
                Else
                    Comando.Parameters("@Ds_ComplementoCob").Value = Convert.DBNull
                End If
                ' The default Date is sent as NULL, so an unset birth or foundation date is stored
                ' as NULL rather than as year 1.
                If Not .DtFundNasc = Nothing Then
                    Comando.Parameters("@Dt_FundNasc").Value = .DtFundNasc
                Else
                    Comando.Parameters("@Dt_FundNasc").Value = Convert.DBNull
                End If
                ' DtInclusao is not taken from ClienteFidelidadeBO, so it is NULL unless PessoaBO
                ' holds a non-default date of its own.
                If Not .DtInclusao = Nothing Then
                    Comando.Parameters("@Dt_Inclusao").Value = .DtInclusao
                Else
                    Comando.Parameters("@Dt_Inclusao").Value = Convert.DBNull
                End If
                ' IsDBNull is True only for DBNull itself, so FlIssRetido and the following flags
                ' pass any other value through.
                If Not IsDBNull(.FlIssRetido) Then
                    Comando.Parameters("@Fl_IssRetido").Value = .FlIssRetido
                Else
                    Comando.Parameters("@Fl_IssRetido").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                If Not .NmFantasia Is Nothing Then
                    Comando.Parameters("@Nm_Fantasia").Value = .NmFantasia
                Else
                    Comando.Parameters("@Nm_Fantasia").Value = Convert.DBNull
                End If
                If Not .NmFiliacao Is Nothing Then
                    Comando.Parameters("@Nm_Filiacao").Value = .NmFiliacao
                Else
                    Comando.Parameters("@Nm_Filiacao").Value = Convert.DBNull
                End If
                If Not .NmPessoa Is Nothing Then
                    Comando.Parameters("@Nm_Pessoa").Value = .NmPessoa
                Else
                    Comando.Parameters("@Nm_Pessoa").Value = Convert.DBNull
                End If
                ' NoChecksumPAF is not copied from ClienteFidelidadeBO, so the value sent is
                ' whatever PessoaBO holds.
                If Not IsDBNull(.NoChecksumPAF) Then
                    Comando.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
                Else
                    Comando.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoImovel) Then
                    Comando.Parameters("@No_Imovel").Value = .NoImovel
                Else
                    Comando.Parameters("@No_Imovel").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoImovelCob) Then
                    Comando.Parameters("@No_ImovelCob").Value = .NoImovelCob
                Else
                    Comando.Parameters("@No_ImovelCob").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoTipoPessoa) Then
                    Comando.Parameters("@No_TipoPessoa").Value = .NoTipoPessoa
                Else
                    Comando.Parameters("@No_TipoPessoa").Value = Convert.DBNull
                End If
                ' Street names go to VarChar parameters of size 100; the trimmed value copied
                ' above is what is sent.
                If Not .NmLogradouro Is Nothing Then
                    Comando.Parameters("@Nm_Logradouro").Value = .NmLogradouro
                Else
                    Comando.Parameters("@Nm_Logradouro").Value = Convert.DBNull
                End If
                If Not .NmLogradouroCob Is Nothing Then
                    Comando.Parameters("@Nm_LogradouroCob").Value = .NmLogradouroCob
                Else
                    Comando.Parameters("@Nm_LogradouroCob").Value = Convert.DBNull
                End If
            End With

            Try
                ' The row count is discarded; success only means the server raised no error.
                Comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Implementação do altera pessoa a partir da persistência de dados do ClienteFidelidade
    ''' </summary>
    ''' <param name="BDados">BancoDeDados</param>
    ''' <param name="ClienteFidelidadeBO">ClienteFidelidadeBO</param>
    Public Sub _alterarPessoa(ByRef BDados As BancoDeDados, ByRef ClienteFidelidadeBO As ClienteFidelidadeBO) Implements IClienteFidelidadeDAL._alterarPessoa
        'Preenchendo o comando com o comando para consulta
        Dim PessoaBO As New PessoaBO(BDados)
        ' The field copy repeats the one in _incluirPessoa, so insert and update write the same
        ' set of person columns; changing one without the other makes them diverge.
        With ClienteFidelidadeBO
            PessoaBO.CdPessoa = .CdClienteFidelidade
            PessoaBO.CdCgcCpf = .CdCgcCpf
            PessoaBO.CdEp = .CdEp
            PessoaBO.CdIEstRg = .CdIEstRg
            PessoaBO.CdTelefone = .CdTelefone
            PessoaBO.NoTipoPessoa = .NoTipoPessoa
            ' An unset Date is skipped here and then sent as NULL by the parameter rule below.
            If Not .DtfundNasc = Nothing Then
                PessoaBO.DtFundNasc = .DtfundNasc
            End If
            ' Guarding with the empty comparison keeps Trim away from Nothing and leaves
            ' PessoaBO's own name when the source name is empty.
            If Not .NmPessoa = String.Empty Then
                PessoaBO.NmPessoa = .NmPessoa.Trim
            End If
            PessoaBO.NoImovel = .NoImovel
            PessoaBO.CdBairro = .CdBairro
            PessoaBO.CdTipoLogradouro = .CdTipoLogradouro
            PessoaBO.CdUF = .CdUF
            PessoaBO.CdCidade = .CdCidade
            If Not .DsComplemento = String.Empty Then
                PessoaBO.DsComplemento = .DsComplemento.Trim
            End If
            If Not .NmLogradouro = String.Empty Then
                PessoaBO.NmLogradouro = .NmLogradouro.Trim
            End If
        End With
        With BDados
            ' Same 30 parameters as the insert; which columns select the row and which are written
            ' is decided by _consultarPessoaSQLUpdate.
            Dim Comando As DbCommand = _consultarPessoaComandoAtualizar(.Conexao)

            'Preenchendo os parametros
            With PessoaBO
                ' A CdPessoa of 0, coming from a ClienteFidelidadeBO without a code, is sent as
                ' NULL.
                If .CdPessoa <> 0 Then
                    Comando.Parameters("@Cd_Pessoa").Value = .CdPessoa
                Else
                    Comando.Parameters("@Cd_Pessoa").Value = Convert.DBNull
                End If
                If .CdBairro <> 0 Then
                    Comando.Parameters("@Cd_Bairro").Value = .CdBairro
                Else
                    Comando.Parameters("@Cd_Bairro").Value = Convert.DBNull
                End If
                If .CdBairroCob <> 0 Then
                    Comando.Parameters("@Cd_BairroCob").Value = .CdBairroCob
                Else
                    Comando.Parameters("@Cd_BairroCob").Value = Convert.DBNull
                End If
                ' For an update, a Nothing reference writes NULL over the stored column instead of
                ' keeping its old value.
                If Not .CdCgcCpf Is Nothing Then
                    Comando.Parameters("@Cd_CgcCpf").Value = .CdCgcCpf
                Else
                    Comando.Parameters("@Cd_CgcCpf").Value = Convert.DBNull
                End If
                If .CdCidade <> 0 Then
                    Comando.Parameters("@Cd_Cidade").Value = .CdCidade
                Else
                    Comando.Parameters("@Cd_Cidade").Value = Convert.DBNull
                End If
                If .CdCidadeCob <> 0 Then
                    Comando.Parameters("@Cd_CidadeCob").Value = .CdCidadeCob
                Else
                    Comando.Parameters("@Cd_CidadeCob").Value = Convert.DBNull
                End If
                If Not .CdEp Is Nothing Then
                    Comando.Parameters("@Cd_Ep").Value = .CdEp
                Else
                    Comando.Parameters("@Cd_Ep").Value = Convert.DBNull
                End If
                If Not .CdEpCob Is Nothing Then
                    Comando.Parameters("@Cd_EpCob").Value = .CdEpCob
                Else
                    Comando.Parameters("@Cd_EpCob").Value = Convert.DBNull
                End If
                If Not .CdIEstRg Is Nothing Then
                    Comando.Parameters("@Cd_IEstRg").Value = .CdIEstRg
                Else
                    Comando.Parameters("@Cd_IEstRg").Value = Convert.DBNull
                End If
                If Not .CdIMunicipal Is Nothing Then
                    Comando.Parameters("@Cd_IMunicipal").Value = .CdIMunicipal
                Else
                    Comando.Parameters("@Cd_IMunicipal").Value = Convert.DBNull
                End If
                If .CdTipoLogradouro <> 0 Then
                    Comando.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
                Else
                    Comando.Parameters("@Cd_TipoLogradouro").Value = Convert.DBNull
                End If
                If .CdTipoLogradouroCob <> 0 Then
                    Comando.Parameters("@Cd_TipoLogradouroCob").Value = .CdTipoLogradouroCob
                Else
                    Comando.Parameters("@Cd_TipoLogradouroCob").Value = Convert.DBNull
                End If
                If Not .CdTelefone Is Nothing Then
                    Comando.Parameters("@Cd_Telefone").Value = .CdTelefone
                Else
                    Comando.Parameters("@Cd_Telefone").Value = Convert.DBNull
                End If
                If .CdUF <> 0 Then
                    Comando.Parameters("@Cd_UF").Value = .CdUF
                Else
                    Comando.Parameters("@Cd_UF").Value = Convert.DBNull
                End If
                If .CdUfCob <> 0 Then
                    Comando.Parameters("@Cd_UfCob").Value = .CdUfCob
                Else
                    Comando.Parameters("@Cd_UfCob").Value = Convert.DBNull
                End If
                If Not .DsComplemento Is Nothing Then
                    Comando.Parameters("@Ds_Complemento").Value = .DsComplemento
                Else
                    Comando.Parameters("@Ds_Complemento").Value = Convert.DBNull
                End If
                If Not .DsComplementoCob Is Nothing Then
                    Comando.Parameters("@Ds_ComplementoCob").Value = .DsComplementoCob
                Else
                    Comando.Parameters("@Ds_ComplementoCob").Value = Convert.DBNull
                End If
                ' Dates follow the insert rule: the default Date becomes NULL, any other date is
                ' sent as it is.
                If Not .DtFundNasc = Nothing Then
                    Comando.Parameters("@Dt_FundNasc").Value = .DtFundNasc
                Else
                    Comando.Parameters("@Dt_FundNasc").Value = Convert.DBNull
                End If
                If Not .DtInclusao = Nothing Then
                    Comando.Parameters("@Dt_Inclusao").Value = .DtInclusao
                Else
                    Comando.Parameters("@Dt_Inclusao").Value = Convert.DBNull
                End If
                If Not IsDBNull(.FlIssRetido) Then
                    Comando.Parameters("@Fl_IssRetido").Value = .FlIssRetido
                Else
                    Comando.Parameters("@Fl_IssRetido").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                If Not .NmFantasia Is Nothing Then
                    Comando.Parameters("@Nm_Fantasia").Value = .NmFantasia
                Else
                    Comando.Parameters("@Nm_Fantasia").Value = Convert.DBNull
                End If
                If Not .NmFiliacao Is Nothing Then
                    Comando.Parameters("@Nm_Filiacao").Value = .NmFiliacao
                Else
                    Comando.Parameters("@Nm_Filiacao").Value = Convert.DBNull
                End If
                If Not .NmPessoa Is Nothing Then
                    Comando.Parameters("@Nm_Pessoa").Value = .NmPessoa
                Else
                    Comando.Parameters("@Nm_Pessoa").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoChecksumPAF) Then
                    Comando.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
                Else
                    Comando.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoImovel) Then
                    Comando.Parameters("@No_Imovel").Value = .NoImovel
                Else
                    Comando.Parameters("@No_Imovel").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoImovelCob) Then
                    Comando.Parameters("@No_ImovelCob").Value = .NoImovelCob
                Else
                    Comando.Parameters("@No_ImovelCob").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoTipoPessoa) Then
                    Comando.Parameters("@No_TipoPessoa").Value = .NoTipoPessoa
                Else
                    Comando.Parameters("@No_TipoPessoa").Value = Convert.DBNull
                End If
                If Not .NmLogradouro Is Nothing Then
                    Comando.Parameters("@Nm_Logradouro").Value = .NmLogradouro
                Else
                    Comando.Parameters("@Nm_Logradouro").Value = Convert.DBNull
                End If
                If Not .NmLogradouroCob Is Nothing Then
                    Comando.Parameters("@Nm_LogradouroCob").Value = .NmLogradouroCob
                Else
                    Comando.Parameters("@Nm_LogradouroCob").Value = Convert.DBNull
                End If
            End With

            Try
                ' No check of affected rows follows, so updating a person who does not exist is
                ' silent.
                Comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Implementação do exclui pessoa a partir da persistência de dados do ClienteFidelidade
    ''' </summary>
    ''' <param name="BDados">BancoDeDados</param>
    Public Sub _excluirPessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) Implements IClienteFidelidadeDAL._excluirPessoa
        'Preenchendo o comando com o comando para consulta
        With BDados
            ' The builder declares @Cd_Pessoa only; the value is set on the next statement.
            Dim Comando As DbCommand = _consultarPessoaComandoExcluir(.Conexao, CdPessoa)

            'Preenchendo os parametros
            Comando.Parameters("@Cd_Pessoa").Value = CdPessoa

            Try
                ' Deleting a code with no matching row raises no error, since the row count is not
                ' examined.
                Comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Implementação do verifica existência a partir da persistência de dados do ClienteFidelidade
    ''' </summary>
    ''' <param name="BDados">BancoDeDados</param>
    Public Function _existePessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As Boolean Implements IClienteFidelidadeDAL._existePessoa
        'Preenchendo o comando com o comando para consulta
        Dim ComandoSql As String
        ' SQL text is built from CdPessoa, and the parameter is added below only when the code is
        ' non-zero.
        ComandoSql = ClienteFidelidadeDALSQL._existePessoaSQLSelect(CdPessoa)
        Dim Comando As New SqlCommand(ComandoSql, BDados.Conexao)

        'Montando os parametros
        If CdPessoa <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If

        ' The scalar is turned into a String: no row gives Nothing, equal to String.Empty in VB,
        ' so the result is False.
        Dim strInseridoBanco As String
        Try
            strInseridoBanco = Comando.ExecuteScalar()
            ' Any non-empty first value, for example 1 converted to "1", makes the person count as
            ' existing.
            If strInseridoBanco <> String.Empty Then
                Return True
            End If
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region


#Region "privados"
    ''' <summary>
    ''' Definição da estrutura do comando de inclusão
    ''' </summary>
    ''' <param name="conexao">Parâmetros de conexão com o Banco de Dados</param>
    ''' <returns></returns>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        'Preenchendo o comando com o comando para consulta
        Dim ComandoSql As String
        ' Each parameter gets a type, a size and a source column; the source column only matters
        ' when the command is used by a data adapter, while the @ name must match the placeholder
        ' in _consultarSQLInsert.
        ComandoSql = ClienteFidelidadeDALSQL._consultarSQLInsert
        Dim Comando As New SqlCommand(ComandoSql, conexao)

        'Montando os parametros
        Comando.Parameters.Add("@Cd_ClienteFidelidade", SqlDbType.Int, 10, "Cd_ClienteFidelidade")
        ' SqlClient ignores the size on fixed-length types such as Int and Bit, so the 10 and 6
        ' here have no effect.
        Comando.Parameters.Add("@Cd_GrupoCliente", SqlDbType.Int, 10, "Cd_GrupoCliente")
        ' For VarChar the size caps what is sent: a 40-character value reaches the server as its
        ' first 32 characters.
        Comando.Parameters.Add("@Ds_CriptoSenha", SqlDbType.VarChar, 32, "Ds_CriptoSenha")
        Comando.Parameters.Add("@Ds_Email", SqlDbType.VarChar, 50, "Ds_Email")
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' The same cap applies to the image: binary data longer than 3000000 bytes is cut to that
        ' length when sent.
        Comando.Parameters.Add("@Im_ClienteFidelidade", SqlDbType.Image, 3000000, "Im_ClienteFidelidade")

        ' The command is returned without values; callers must set every parameter before
        ' executing it.
        Return Comando
    End Function

    ''' <summary>
    ''' Definição da estrutura do comando de alteração
    ''' </summary>
    ''' <param name="conexao">Parâmetros de conexão com o Banco de Dados</param>
    ''' <returns></returns>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        'Preenchendo o comando com o comando para consulta
        Dim ComandoSql As String
        ' Same six declarations as the insert builder, so both commands are filled by identical
        ' code in _incluir and _alterar.
        ComandoSql = ClienteFidelidadeDALSQL._consultarSQLUpdate
        Dim Comando As New SqlCommand(ComandoSql, conexao)

        'Montando os parametros
        Comando.Parameters.Add("@Cd_ClienteFidelidade", SqlDbType.Int, 10, "Cd_ClienteFidelidade")
        Comando.Parameters.Add("@Cd_GrupoCliente", SqlDbType.Int, 10, "Cd_GrupoCliente")
        Comando.Parameters.Add("@Ds_CriptoSenha", SqlDbType.VarChar, 32, "Ds_CriptoSenha")
        Comando.Parameters.Add("@Ds_Email", SqlDbType.VarChar, 50, "Ds_Email")
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Comando.Parameters.Add("@Im_ClienteFidelidade", SqlDbType.Image, 3000000, "Im_ClienteFidelidade")

        Return Comando
    End Function

    ''' <summary>
    ''' Definição da estrutura do comando de exclusão
    ''' </summary>
    ''' <param name="conexao">Parâmetros de conexão com o Banco de Dados</param>
    ''' <param name="CdClienteFidelidade">Código do Cliente indentificador</param>
    ''' <returns></returns>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdClienteFidelidade As Int32) As DbCommand
        'Preenchendo o comando com o comando para consulta
        Dim ComandoSql As String
        ' The delete needs only @Cd_ClienteFidelidade; the CdClienteFidelidade argument is not
        ' read here, and the value is set by the caller.
        ComandoSql = ClienteFidelidadeDALSQL._consultarSQLDelete
        Dim Comando As New SqlCommand(ComandoSql, conexao)

        'Montando os parametros
        Comando.Parameters.Add("@Cd_ClienteFidelidade", SqlDbType.Int, 10, "Cd_ClienteFidelidade")

        Return Comando
    End Function

    ''' <summary>
    ''' Definição da estrutura do comando de inclusão
    ''' </summary>
    ''' <param name="conexao">Parâmetros de conexão com o Banco de Dados</param>
    ''' <returns></returns>
    Private Function _consultarPessoaComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        'Preenchendo o comando com o comando para consulta
        Dim ComandoSql As String
        ' All 30 person parameters are declared here and must match the placeholders in
        ' _consultarPessoaSQLInsert.
        ComandoSql = ClienteFidelidadeDALSQL._consultarPessoaSQLInsert
        Dim Comando As New SqlCommand(ComandoSql, conexao)

        'Montando os parametros
        Comando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        Comando.Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")
        Comando.Parameters.Add("@Cd_BairroCob", SqlDbType.Int, 10, "Cd_BairroCob")
        ' CdCgcCpf is capped at 18 characters and Cd_Ep at 9; longer values are cut when sent.
        Comando.Parameters.Add("@Cd_CgcCpf", SqlDbType.VarChar, 18, "Cd_CgcCpf")
        Comando.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
        Comando.Parameters.Add("@Cd_CidadeCob", SqlDbType.Int, 10, "Cd_CidadeCob")
        Comando.Parameters.Add("@Cd_Ep", SqlDbType.VarChar, 9, "Cd_Ep")
        Comando.Parameters.Add("@Cd_EpCob", SqlDbType.VarChar, 9, "Cd_EpCob")
        ' Longer identity numbers are cut to 25 characters, municipal ones to 14.
        Comando.Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar, 25, "Cd_IEstRg")
        Comando.Parameters.Add("@Cd_IMunicipal", SqlDbType.VarChar, 14, "Cd_IMunicipal")
        Comando.Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")
        Comando.Parameters.Add("@Cd_TipoLogradouroCob", SqlDbType.Int, 10, "Cd_TipoLogradouroCob")
        ' The phone is capped at 59 characters, the complement at 60, names at 45, 60 and 100.
        Comando.Parameters.Add("@Cd_Telefone", SqlDbType.VarChar, 59, "Cd_Telefone")
        Comando.Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
        Comando.Parameters.Add("@Cd_UfCob", SqlDbType.Int, 10, "Cd_UfCob")
        Comando.Parameters.Add("@Ds_Complemento", SqlDbType.VarChar, 60, "Ds_Complemento")
        Comando.Parameters.Add("@Ds_ComplementoCob", SqlDbType.VarChar, 60, "Ds_ComplementoCob")
        ' DateTime is fixed-length, so the size of 10 is ignored.
        Comando.Parameters.Add("@Dt_FundNasc", SqlDbType.DateTime, 10, "Dt_FundNasc")
        Comando.Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 10, "Dt_Inclusao")
        ' Size 0 lets SqlClient size the VarChar from the assigned value; these two flags are
        ' declared as VarChar here, unlike @Ic_Sincronizado as Bit in the loyalty-customer
        ' commands.
        Comando.Parameters.Add("@Fl_IssRetido", SqlDbType.VarChar, 0, "Fl_IssRetido")
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.VarChar, 0, "Ic_Sincronizado")
        Comando.Parameters.Add("@Nm_Fantasia", SqlDbType.VarChar, 45, "Nm_Fantasia")
        Comando.Parameters.Add("@Nm_Filiacao", SqlDbType.VarChar, 60, "Nm_Filiacao")
        Comando.Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar, 100, "Nm_Pessoa")
        ' Checksum and numeric address fields are Int parameters, so their size argument is
        ' ignored.
        Comando.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        Comando.Parameters.Add("@No_Imovel", SqlDbType.Int, 10, "No_Imovel")
        Comando.Parameters.Add("@No_ImovelCob", SqlDbType.Int, 10, "No_ImovelCob")
        Comando.Parameters.Add("@No_TipoPessoa", SqlDbType.Int, 10, "No_TipoPessoa")
        Comando.Parameters.Add("@Nm_Logradouro", SqlDbType.VarChar, 100, "Nm_Logradouro")
        Comando.Parameters.Add("@Nm_LogradouroCob", SqlDbType.VarChar, 100, "Nm_LogradouroCob")

        ' Returned without values; _incluirPessoa assigns all 30 before execution.
        Return Comando
    End Function

    ''' <summary>
    ''' Definição da estrutura do comando de alteração
    ''' </summary>
    ''' <param name="conexao">Parâmetros de conexão com o Banco de Dados</param>
    ''' <returns></returns>
    Private Function _consultarPessoaComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        'Preenchendo o comando com o comando para consulta
        Dim ComandoSql As String
        ' The update builder repeats the insert declarations one for one, so a change to a
        ' column's type or size must be made in both.
        ComandoSql = ClienteFidelidadeDALSQL._consultarPessoaSQLUpdate
        Dim Comando As New SqlCommand(ComandoSql, conexao)

        'Montando os parametros
        Comando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        Comando.Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")
        Comando.Parameters.Add("@Cd_BairroCob", SqlDbType.Int, 10, "Cd_BairroCob")
        Comando.Parameters.Add("@Cd_CgcCpf", SqlDbType.VarChar, 18, "Cd_CgcCpf")
        Comando.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
        Comando.Parameters.Add("@Cd_CidadeCob", SqlDbType.Int, 10, "Cd_CidadeCob")
        Comando.Parameters.Add("@Cd_Ep", SqlDbType.VarChar, 9, "Cd_Ep")
        Comando.Parameters.Add("@Cd_EpCob", SqlDbType.VarChar, 9, "Cd_EpCob")
        Comando.Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar, 25, "Cd_IEstRg")
        Comando.Parameters.Add("@Cd_IMunicipal", SqlDbType.VarChar, 14, "Cd_IMunicipal")
        Comando.Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")
        Comando.Parameters.Add("@Cd_TipoLogradouroCob", SqlDbType.Int, 10, "Cd_TipoLogradouroCob")
        Comando.Parameters.Add("@Cd_Telefone", SqlDbType.VarChar, 59, "Cd_Telefone")
        Comando.Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
        Comando.Parameters.Add("@Cd_UfCob", SqlDbType.Int, 10, "Cd_UfCob")
        Comando.Parameters.Add("@Ds_Complemento", SqlDbType.VarChar, 60, "Ds_Complemento")
        Comando.Parameters.Add("@Ds_ComplementoCob", SqlDbType.VarChar, 60, "Ds_ComplementoCob")
        Comando.Parameters.Add("@Dt_FundNasc", SqlDbType.DateTime, 10, "Dt_FundNasc")
        Comando.Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 10, "Dt_Inclusao")
        ' Same VarChar declarations with size 0 as in the insert builder, so the value decides the
        ' size sent.
        Comando.Parameters.Add("@Fl_IssRetido", SqlDbType.VarChar, 0, "Fl_IssRetido")
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.VarChar, 0, "Ic_Sincronizado")
        Comando.Parameters.Add("@Nm_Fantasia", SqlDbType.VarChar, 45, "Nm_Fantasia")
        Comando.Parameters.Add("@Nm_Filiacao", SqlDbType.VarChar, 60, "Nm_Filiacao")
        Comando.Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar, 100, "Nm_Pessoa")
        Comando.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        Comando.Parameters.Add("@No_Imovel", SqlDbType.Int, 10, "No_Imovel")
        Comando.Parameters.Add("@No_ImovelCob", SqlDbType.Int, 10, "No_ImovelCob")
        Comando.Parameters.Add("@No_TipoPessoa", SqlDbType.Int, 10, "No_TipoPessoa")
        Comando.Parameters.Add("@Nm_Logradouro", SqlDbType.VarChar, 100, "Nm_Logradouro")
        Comando.Parameters.Add("@Nm_LogradouroCob", SqlDbType.VarChar, 100, "Nm_LogradouroCob")

        ' Returned without values; _alterarPessoa assigns all 30 before execution.
        Return Comando
    End Function

    ''' <summary>
    ''' Definição da estrutura do comando de exclusão
    ''' </summary>
    ''' <param name="conexao">Parâmetros de conexão com o Banco de Dados</param>
    ''' <returns></returns>
    Private Function _consultarPessoaComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoa As Integer) As DbCommand
        'Preenchendo o comando com o comando para consulta
        Dim ComandoSql As String
        ' SQL text comes from _consultarPessoaSQLDelete; the CdPessoa argument is not read here,
        ' and its value is assigned by _excluirPessoa.
        ComandoSql = ClienteFidelidadeDALSQL._consultarPessoaSQLDelete
        Dim Comando As New SqlCommand(ComandoSql, conexao)

        'Montando os parametros
        Comando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")

        ' The command carries a single Int parameter and no value until the caller sets it.
        Return Comando
    End Function
#End Region

End Class
