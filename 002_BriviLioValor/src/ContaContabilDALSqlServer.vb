' Runs create, read, update, delete and lookup operations for ContaContabilBO records against SQL
' Server through SqlClient commands on the connection held by a BancoDeDados. The SQL text always
' comes from ContaContabilDALSQL, and this class only binds parameters to it, so parameter names
' and the conditions for adding them must stay in step with that text. Reads hand back an open
' DbDataReader or a scalar; writes take a command from a private builder that declares typed
' parameters, then fill each one from the BO, sending DBNull for absent values. A SqlException
' from any command is rethrown as an ExecuteSqlException carrying the SQL and parameter values.
Imports BriviLio.Valor.Comum
Imports System.Data.SqlClient

''' <summary>
''' Every member is Private and tied to IContaContabilDAL through Implements, so callers can reach
''' these operations only through a reference typed as that interface.
''' </summary>
Public Class ContaContabilDALSqlServer
    Implements IContaContabilDAL
    '''<summary>
    ''' Consulta a tabela e retorna um dataReader com os dados.
    '''</summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsContaReferenciadoRFB As String = "", Optional ByVal DsIdentificacaoContaContabil As String = "", Optional ByVal DsIdentificacaoContaContabil2 As String = "", Optional ByVal DsIndicadorConta As String = "", Optional ByVal DtInclusaoOuAlteracao As DateTime = Nothing, Optional ByVal NmContaContabil As String = "", Optional ByVal NoNatureza As Integer = 0, Optional ByVal NoNivelConta As Integer = 0) _
                                             As System.Data.Common.DbDataReader _
                                             Implements IContaContabilDAL._consultar
        ' O comando retorna uma tabela contendo um registro.
        Dim sql = ContaContabilDALSQL._consultarSQLSelect(CdPessoaUsuaria, DsContaReferenciadoRFB, DsIdentificacaoContaContabil, DsIdentificacaoContaContabil2, DsIndicadorConta, DtInclusaoOuAlteracao, NmContaContabil, NoNatureza, NoNivelConta)
        ' Filtered query: the SQL text is built from the same filter values, and a parameter is
        ' then added only for each filter that was given. The builder's placeholders and the
        ' parameters added below must therefore follow the same "is this filter present" tests, or
        ' the command fails with an undeclared or unused parameter. BDados.Conexao must hold an
        ' open SqlConnection.
        Dim Comando As SqlCommand = New SqlCommand(sql,
                                                 BDados.Conexao)
        ' Atribuição de parâmetros para consulta na base em busca de um ou mais resultados.
        If CdPessoaUsuaria <> Nothing Then
            ' Comparing an Integer with Nothing compares it with 0, so 0 means "no filter". For
            ' example, CdPessoaUsuaria = 0 adds no parameter, and a value of 0 can never be
            ' searched for. NoNatureza and NoNivelConta below follow the same rule.
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            End With
        End If
        ' Trim is called on each string filter, so these arguments must not be Nothing. A
        ' whitespace-only value such as "  " counts as absent. A value that is not blank is sent
        ' untrimmed, so " 1.1 " is bound with its spaces.
        If Not DsContaReferenciadoRFB.Trim = "" Then
            With Comando
                .Parameters.Add("@DsContaReferenciadoRFB", SqlDbType.VarChar)
                .Parameters("@DsContaReferenciadoRFB").Value = DsContaReferenciadoRFB

            End With
        End If
        If Not DsIdentificacaoContaContabil.Trim = "" Then
            With Comando
                .Parameters.Add("@DsIdentificacaoContaContabil", SqlDbType.VarChar)
                .Parameters("@DsIdentificacaoContaContabil").Value = DsIdentificacaoContaContabil

            End With
        End If
        If Not DsIdentificacaoContaContabil2.Trim = "" Then
            With Comando
                .Parameters.Add("@DsIdentificacaoContaContabil2", SqlDbType.VarChar)
                .Parameters("@DsIdentificacaoContaContabil2").Value = DsIdentificacaoContaContabil2

            End With
        End If
        If Not DsIndicadorConta.Trim = "" Then
            With Comando
                .Parameters.Add("@DsIndicadorConta", SqlDbType.VarChar)
                .Parameters("@DsIndicadorConta").Value = DsIndicadorConta

            End With
        End If
        ' A DateTime compared with Nothing is compared with DateTime.MinValue, so only a date
        ' other than MinValue adds this parameter.
        If Not DtInclusaoOuAlteracao = Nothing Then
            With Comando
                .Parameters.Add("@DtInclusaoOuAlteracao", SqlDbType.DateTime)
                .Parameters("@DtInclusaoOuAlteracao").Value = DtInclusaoOuAlteracao

            End With
        End If
        If Not NmContaContabil.Trim = "" Then
            With Comando
                .Parameters.Add("@NmContaContabil", SqlDbType.VarChar)
                .Parameters("@NmContaContabil").Value = NmContaContabil

            End With
        End If
        If Not NoNatureza = Nothing Then
            With Comando
                .Parameters.Add("@NoNatureza", SqlDbType.Int)
                .Parameters("@NoNatureza").Value = NoNatureza

            End With
        End If
        If Not NoNivelConta = Nothing Then
            With Comando
                .Parameters.Add("@NoNivelConta", SqlDbType.Int)
                .Parameters("@NoNivelConta").Value = NoNivelConta

            End With
        End If

        Try
            ' The reader is returned still open on BDados.Conexao, and the command is not disposed
            ' here. The caller must read and close it before the connection is reused for another
            ' command.
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            ' The wrapped exception's message is built by MergeSqlEParametro from the command and
            ' the SqlException, so it shows the failing SQL alongside its parameter values. The
            ' original exception is kept as the inner exception. Any other exception type is
            ' rethrown unchanged.
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    '''<summary>
    ''' Consulta a tabela uma chave primária e retorna um datareader com os dados do registro encontrado.
    '''</summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsIdentificacaoContaContabil As String) _
                             As System.Data.Common.DbDataReader _
                             Implements IContaContabilDAL._obter
        ' O comando retorna uma tabela contendo um registro.
        Dim sql = ContaContabilDALSQL._obterSQLSelect(CdPessoaUsuaria, DsIdentificacaoContaContabil)
        ' Key lookup with the same presence rules as _consultar: a key part of 0, or a blank
        ' description, adds no parameter. _obterSQLSelect must leave out the matching placeholder
        ' in exactly those cases.
        Dim Comando As SqlCommand = New SqlCommand(sql,
                                                 BDados.Conexao)
        ' Atribuição de parâmetros para consulta na base em busca de um resultado.
        If Not CdPessoaUsuaria = Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            End With
        End If
        If Not DsIdentificacaoContaContabil.Trim = "" Then
            With Comando
                .Parameters.Add("@DsIdentificacaoContaContabil", SqlDbType.VarChar)
                .Parameters("@DsIdentificacaoContaContabil").Value = DsIdentificacaoContaContabil

            End With
        End If

        Try
            ' As in _consultar, the reader comes back open, and the caller owns closing it.
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Insert
    ''' </summary>
    ''' <param name="BDados">Database.</param>
    ''' <param name="ContaContabilBO">ContaContabilBO para chave.</param>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ContaContabilBO As ContaContabilBO) _
                      Implements IContaContabilDAL._incluir
        ' O comando insere um registro e retorna uma linha afetada na base.
        Dim Comando = _consultarComandoIncluir(BDados.Conexao)
        ' _consultarComandoIncluir has already declared all ten parameters with no values. This
        ' block gives every one a value, either the BO field or DBNull. A parameter left without a
        ' value would make ExecuteNonQuery fail, so a new column needs both a declaration and an
        ' assignment here.
        With ContaContabilBO
            ' CdPessoaUsuaria = 0 is sent as NULL, not as 0.
            If Not .CdPessoaUsuaria = Nothing Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not .DsContaReferenciadoRFB Is Nothing Then
                Comando.Parameters("@Ds_ContaReferenciadoRFB").Value = .DsContaReferenciadoRFB
            Else
                Comando.Parameters("@Ds_ContaReferenciadoRFB").Value = Convert.DBNull
            End If
            ' In VB, comparing a string with String.Empty with = is also true when the string is
            ' Nothing, so both Nothing and "" become NULL here. The other string fields use Is
            ' Nothing, so for them an empty string is sent as "" and only Nothing becomes NULL.
            If Not .DsIdentificacaoContaContabil = String.Empty Then
                Comando.Parameters("@Ds_IdentificacaoContaContabil").Value = .DsIdentificacaoContaContabil
            Else
                Comando.Parameters("@Ds_IdentificacaoContaContabil").Value = Convert.DBNull
            End If
            If Not .DsIdentificacaoContaContabil2 Is Nothing Then
                Comando.Parameters("@Ds_IdentificacaoContaContabil2").Value = .DsIdentificacaoContaContabil2
            Else
                Comando.Parameters("@Ds_IdentificacaoContaContabil2").Value = Convert.DBNull
            End If
            If Not .DsIndicadorConta Is Nothing Then
                Comando.Parameters("@Ds_IndicadorConta").Value = .DsIndicadorConta
            Else
                Comando.Parameters("@Ds_IndicadorConta").Value = Convert.DBNull
            End If
            ' An unset date (DateTime.MinValue) is sent as NULL. For example, a BO whose date was
            ' never assigned writes NULL rather than year 1.
            If Not .DtInclusaoOuAlteracao = Nothing Then
                Comando.Parameters("@Dt_InclusaoOuAlteracao").Value = .DtInclusaoOuAlteracao
            Else
                Comando.Parameters("@Dt_InclusaoOuAlteracao").Value = Convert.DBNull
            End If
            ' IsDBNull is true only when the value is DBNull.Value. Zero or False values of
            ' IcSincronizado, NoNatureza and NoNivelConta are therefore sent as they are, unlike
            ' CdPessoaUsuaria, where 0 becomes NULL.
            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not .NmContaContabil Is Nothing Then
                Comando.Parameters("@Nm_ContaContabil").Value = .NmContaContabil
            Else
                Comando.Parameters("@Nm_ContaContabil").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoNatureza) Then
                Comando.Parameters("@No_Natureza").Value = .NoNatureza
            Else
                Comando.Parameters("@No_Natureza").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoNivelConta) Then
                Comando.Parameters("@No_NivelConta").Value = .NoNivelConta
            Else
                Comando.Parameters("@No_NivelConta").Value = Convert.DBNull
            End If
        End With

        Try
            ' The affected-row count returned by ExecuteNonQuery is discarded, so success means
            ' only that SQL Server raised no error.
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Update
    ''' </summary>
    ''' <param name="BDados">Database.</param>
    ''' <param name="ContaContabilBO">ContaContabilBO com valores para atualizar.</param>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ContaContabilBO As ContaContabilBO) _
                      Implements IContaContabilDAL._alterar
        ' O comando atualiza um registro e retorna uma linha afetada na base.
        Dim Comando = _consultarComandoAtualizar(BDados.Conexao)

        ' The mapping is identical to _incluir, field by field, including which tests turn a value
        ' into NULL. A change to one block should be mirrored in the other, and in both command
        ' builders.
        With ContaContabilBO
            If Not .CdPessoaUsuaria = Nothing Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not .DsContaReferenciadoRFB Is Nothing Then
                Comando.Parameters("@Ds_ContaReferenciadoRFB").Value = .DsContaReferenciadoRFB
            Else
                Comando.Parameters("@Ds_ContaReferenciadoRFB").Value = Convert.DBNull
            End If
            If Not .DsIdentificacaoContaContabil = String.Empty Then
                Comando.Parameters("@Ds_IdentificacaoContaContabil").Value = .DsIdentificacaoContaContabil
            Else
                Comando.Parameters("@Ds_IdentificacaoContaContabil").Value = Convert.DBNull
            End If
            If Not .DsIdentificacaoContaContabil2 Is Nothing Then
                Comando.Parameters("@Ds_IdentificacaoContaContabil2").Value = .DsIdentificacaoContaContabil2
            Else
                Comando.Parameters("@Ds_IdentificacaoContaContabil2").Value = Convert.DBNull
            End If
            If Not .DsIndicadorConta Is Nothing Then
                Comando.Parameters("@Ds_IndicadorConta").Value = .DsIndicadorConta
            Else
                Comando.Parameters("@Ds_IndicadorConta").Value = Convert.DBNull
            End If
            If Not .DtInclusaoOuAlteracao = Nothing Then
                Comando.Parameters("@Dt_InclusaoOuAlteracao").Value = .DtInclusaoOuAlteracao
            Else
                Comando.Parameters("@Dt_InclusaoOuAlteracao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not .NmContaContabil Is Nothing Then
                Comando.Parameters("@Nm_ContaContabil").Value = .NmContaContabil
            Else
                Comando.Parameters("@Nm_ContaContabil").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoNatureza) Then
                Comando.Parameters("@No_Natureza").Value = .NoNatureza
            Else
                Comando.Parameters("@No_Natureza").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoNivelConta) Then
                Comando.Parameters("@No_NivelConta").Value = .NoNivelConta
            Else
                Comando.Parameters("@No_NivelConta").Value = Convert.DBNull
            End If
        End With

        Try
            ' If the update text matches no row, ExecuteNonQuery returns 0 and this method still
            ' completes without an error.
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <param name="BDados">Database.</param>
    ''' <param name="CdPessoaUsuaria">Chave primária para delete.</param>
    ''' <param name="DsIdentificacaoContaContabil">Chave primária para delete.</param>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsIdentificacaoContaContabil As String) _
                      Implements IContaContabilDAL._excluir
        ' O comando exclui um registro e retorna uma linha afetada na base.
        Dim Comando = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, DsIdentificacaoContaContabil)

        ' Unlike the lookup methods, both key values are always assigned here, even 0 or an empty
        ' string. _consultarComandoExcluir receives the same arguments but only declares the
        ' parameters, so the values are set at this point.
        With Comando
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Ds_IdentificacaoContaContabil").Value = DsIdentificacaoContaContabil
        End With

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    '''<summary>
    ''' Consulta a tabela uma chave primária e retorna um valor indicando se o registro está presente na base.
    '''</summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsIdentificacaoContaContabil As String) _
                             As Boolean _
                             Implements IContaContabilDAL._existe
        ' The text for the existence check is built from the key parts, and the same 0 and blank
        ' rules then decide which parameters are added.
        Dim sql = ContaContabilDALSQL._existeSQLSelect(CdPessoaUsuaria, DsIdentificacaoContaContabil)
        Dim Comando As SqlCommand = New SqlCommand(sql,
                                                 BDados.Conexao)
        If Not CdPessoaUsuaria = Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not DsIdentificacaoContaContabil.Trim = "" Then
            With Comando
                .Parameters.Add("@DsIdentificacaoContaContabil", SqlDbType.VarChar)
                .Parameters("@DsIdentificacaoContaContabil").Value = DsIdentificacaoContaContabil
            End With
        End If

        Try
            ' ExecuteScalar returns the first column of the first row, or Nothing when no row
            ' comes back. CType turns Nothing into a Nothing string, and VB treats that as equal
            ' to String.Empty. So no row gives False, a returned value such as "1" gives True, and
            ' a returned empty string also gives False.
            Dim campoConsultado As String = CType(Comando.ExecuteScalar(), String)
            If Not campoConsultado = String.Empty Then
                Return True
            End If
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer _
                             Implements IContaContabilDAL._consultarIdentificador

        ' This runs a fixed query with no parameters. The first column of the first row is
        ' converted to Integer, and when no row is returned the Nothing from ExecuteScalar
        ' converts to 0.
        Dim sql = ContaContabilDALSQL._consultarSQLSelectIdentificador
        Dim Comando As SqlCommand = New SqlCommand(sql,
                                                 BDados.Conexao)
        Try
            Return CType(Comando.ExecuteScalar(), Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsIdentificacaoContaContabil As String) _
                             As Integer _
                             Implements IContaContabilDAL._obterNoCheckSum
        ' Parameters are bound with the same 0 and blank rules as _obter and _existe, so the text
        ' from _obterNoCheckSumSQLSelect must agree on which placeholders exist.
        Dim sql = ContaContabilDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DsIdentificacaoContaContabil)
        Dim Comando As SqlCommand = New SqlCommand(sql,
                                                 BDados.Conexao)
        If Not CdPessoaUsuaria = Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not DsIdentificacaoContaContabil.Trim = "" Then
            With Comando
                .Parameters.Add("@DsIdentificacaoContaContabil", SqlDbType.VarChar)
                .Parameters("@DsIdentificacaoContaContabil").Value = DsIdentificacaoContaContabil
            End With
        End If

        Try
            ' The query is sent to the server twice, once to test for DBNull and once to read the
            ' value. A NULL result returns Nothing, which is 0 for Integer. No row makes both
            ' calls return Nothing, which also converts to 0. A caller therefore cannot tell a
            ' stored 0 from a missing row or a NULL.
            If Not IsDBNull(Comando.ExecuteScalar()) Then
                Return CType(Comando.ExecuteScalar(), Integer)
            End If
            Return Nothing
        Catch ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql = ContaContabilDALSQL._consultarSQLInsert()
        ' O comando insere um registro e retorna uma linha afetada na base.
        Dim Comando As SqlCommand = New SqlCommand(sql,
                                                 conexao)
        ' Atribuição de parâmetros para execução do comando na base na inclusão de um registro.
        With Comando
            ' The third argument is the parameter Size, which limits how much of a VarChar value
            ' is sent: 60, 30 or 1 characters. The fourth names the source column that a data
            ' adapter would use; here values are assigned directly instead.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_ContaReferenciadoRFB", SqlDbType.VarChar, 60, "Ds_ContaReferenciadoRFB")
            .Parameters.Add("@Ds_IdentificacaoContaContabil", SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabil")
            .Parameters.Add("@Ds_IdentificacaoContaContabil2", SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabil2")
            .Parameters.Add("@Ds_IndicadorConta", SqlDbType.VarChar, 1, "Ds_IndicadorConta")
            .Parameters.Add("@Dt_InclusaoOuAlteracao", SqlDbType.DateTime, 10, "Dt_InclusaoOuAlteracao")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_ContaContabil", SqlDbType.VarChar, 60, "Nm_ContaContabil")
            .Parameters.Add("@No_Natureza", SqlDbType.Int, 10, "No_Natureza")
            .Parameters.Add("@No_NivelConta", SqlDbType.Int, 10, "No_NivelConta")

        End With

        Return Comando
    End Function
    ''' <summary>
    ''' This declares the same ten parameters, with the same types and sizes, as the insert builder,
    ''' to match the placeholders in the text from _consultarSQLUpdate. _alterar fills in every
    ''' value.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql = ContaContabilDALSQL._consultarSQLUpdate()
        ' O comando atualiza um registro e retorna uma linha afetada na base.
        Dim Comando As SqlCommand = New SqlCommand(sql,
                                                 conexao)
        ' Atribuição de parâmetros para execução do comando na base na alteração de um registro.
        With Comando
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_ContaReferenciadoRFB", SqlDbType.VarChar, 60, "Ds_ContaReferenciadoRFB")
            .Parameters.Add("@Ds_IdentificacaoContaContabil", SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabil")
            .Parameters.Add("@Ds_IdentificacaoContaContabil2", SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabil2")
            .Parameters.Add("@Ds_IndicadorConta", SqlDbType.VarChar, 1, "Ds_IndicadorConta")
            .Parameters.Add("@Dt_InclusaoOuAlteracao", SqlDbType.DateTime, 10, "Dt_InclusaoOuAlteracao")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_ContaContabil", SqlDbType.VarChar, 60, "Nm_ContaContabil")
            .Parameters.Add("@No_Natureza", SqlDbType.Int, 10, "No_Natureza")
            .Parameters.Add("@No_NivelConta", SqlDbType.Int, 10, "No_NivelConta")

        End With

        Return Comando
    End Function
    ''' <summary>
    ''' The key arguments are not used here. Only the two key parameters are declared, and _excluir
    ''' assigns their values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef DsIdentificacaoContaContabil As String) As System.Data.Common.DbCommand
        Dim sql = ContaContabilDALSQL._consultarSQLDelete()
        ' O comando exclui um registro e retorna uma linha afetada na base.
        Dim Comando As SqlCommand = New SqlCommand(sql,
                                                 conexao)
        ' Atribuição de parâmetros para execução do comando na base na exclusão de um registro.
        With Comando
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_IdentificacaoContaContabil", SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabil")

        End With

        Return Comando
    End Function

End Class
