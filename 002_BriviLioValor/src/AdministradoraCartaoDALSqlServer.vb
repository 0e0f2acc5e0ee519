' Implements IAdministradoraCartaoDAL for SQL Server. Each operation takes a BancoDeDados, gets
' SQL text from AdministradoraCartaoDALSQL (or from FornecedorDALSQL and PessoaDALSQL for some
' checks), binds typed SqlClient parameters, and runs the command on BDados.Conexao. Queries
' either hand back an open data reader or turn a scalar result into a Boolean or an Integer;
' writes use ExecuteNonQuery. The person-related methods and the record checksum methods send the
' administrator's key, CdAdministradoraCartao, as the person key, so an administrator and its
' person data share one number. Every SqlException is wrapped in an ExecuteSqlException whose text
' comes from MergeSqlEParametro, and no method here opens, closes or transacts the connection.
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Linq.Expressions

'ATENCAO: Todas as pessoas são consultadas primeiramente pela tabela Pessoa, para pessoa Fisica ou Juridica devem ser tratadas posteriormente
Public Class AdministradoraCartaoDALSqlServer
    Implements IAdministradoraCartaoDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAdministradoraCartao As Integer = 0, Optional ByVal NmAdministradoraCartao As String = "", Optional ByVal CdCgcCpf As String = "", Optional ByVal CdIEstRg As String = "") As System.Data.Common.DbDataReader Implements IAdministradoraCartaoDAL._consultar

        'Define comando SQL
        Dim strComandoSQL As String = AdministradoraCartaoDALSQL._consultarSQLSelect(CdAdministradoraCartao, NmAdministradoraCartao, CdCgcCpf, CdIEstRg)
        ' The command takes the caller's connection as it is, and no transaction is set on it
        ' here, so the caller must open the connection beforehand and attach any transaction it
        ' needs.
        Dim comando As New SqlCommand(strComandoSQL, BDados.Conexao)

        'Define parametros para garantir que tipo de campo esteja correto
        If CdAdministradoraCartao <> 0 Then
            With comando
                ' Added with an explicit SqlDbType.Int so the value reaches the server as an
                ' integer and is not sent as inferred text.
                .Parameters.Add("@CdAdministradoraCartao", SqlDbType.Int)
                .Parameters("@CdAdministradoraCartao").Value = CdAdministradoraCartao
            End With
        End If
        ' In Visual Basic a Nothing string compares equal to String.Empty, so both Nothing and ""
        ' leave the name filter out.
        If NmAdministradoraCartao <> String.Empty Then
            With comando
                ' No size is given for this VarChar parameter, so SqlClient takes the length from
                ' the value that is assigned on the next line.
                .Parameters.Add("@NmAdministradoraCartao", SqlDbType.VarChar)
                .Parameters("@NmAdministradoraCartao").Value = NmAdministradoraCartao
            End With
        End If
        If CdCgcCpf <> String.Empty Then
            With comando
                ' Document numbers are bound as text, not numbers, so any leading zeros and
                ' punctuation in the value reach the query unchanged.
                .Parameters.Add("@CdCgcCpf", SqlDbType.VarChar)
                .Parameters("@CdCgcCpf").Value = CdCgcCpf
            End With
        End If
        If CdIEstRg <> String.Empty Then
            With comando
                ' This parameter name ends with a space, and the lookup on the next line uses
                ' exactly the same text. Keep both lines, and the placeholder that
                ' _consultarSQLSelect writes for this filter, in step whenever any of them
                ' changes.
                .Parameters.Add("@CdIEstRg ", SqlDbType.VarChar)
                .Parameters("@CdIEstRg ").Value = CdIEstRg
            End With
        End If

        'Tenta executar instrução SQL
        Try
            'Executa comando
            Dim leitor As SqlDataReader = comando.ExecuteReader()
            ' The reader comes back still open, and the caller owns it. A SqlConnection normally
            ' allows only one open reader at a time unless multiple active result sets is enabled,
            ' so the caller must close it before it runs other commands on BDados. Only
            ' ExecuteReader is inside this Try, so errors raised later while rows are read are not
            ' wrapped in ExecuteSqlException.
            Return leitor

        Catch ex As SqlException

            'Lança excessão
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception

            'Lança excessão
            Throw ex
        End Try
    End Function

    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Integer) As System.Data.Common.DbDataReader Implements IAdministradoraCartaoDAL._obter

        'Define comando SQL
        Dim strComandoSQL As String = AdministradoraCartaoDALSQL._obterSQLSelect(CdAdministradoraCartao)
        ' Uses the caller's connection with no transaction set, as in _consultar.
        Dim comando As New SqlCommand(strComandoSQL, BDados.Conexao)

        'Define parametros para garantir que tipo de campo esteja correto
        If CdAdministradoraCartao <> 0 Then
            With comando
                .Parameters.Add("@CdAdministradoraCartao", SqlDbType.Int)
                .Parameters("@CdAdministradoraCartao").Value = CdAdministradoraCartao
            End With
        End If

        'Tenta executar instrução SQL
        Try
            'Executa comando
            Return comando.ExecuteReader()

        Catch ex As SqlException

            'Lança excessão
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception

            'Lança excessão
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Creates the insert command, with its eight named parameters, before assigning any values.
    ''' Assigning .Value through a name that is not in the collection throws
    ''' IndexOutOfRangeException, so every name used below must match one added in
    ''' _consultarComandoIncluir.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef AdministradoraCartaoBO As AdministradoraCartaoBO) Implements IAdministradoraCartaoDAL._incluir

        'Define comando SQL
        Dim comando As System.Data.Common.DbCommand
        ' Every call builds a new command from scratch, so nothing is shared between inserts.
        comando = _consultarComandoIncluir(BDados.Conexao)

        'Define parametros com valores dos campos
        With AdministradoraCartaoBO
            ' A key of 0 counts as "no key" and is sent as NULL. For example,
            ' CdAdministradoraCartao = 0 gives @Cd_AdministradoraCartao = DBNull.
            If .CdAdministradoraCartao <> 0 Then comando.Parameters("@Cd_AdministradoraCartao").Value = .CdAdministradoraCartao Else comando.Parameters("@Cd_AdministradoraCartao").Value = Convert.DBNull
            ' IsDBNull is True only when the property itself holds DBNull.Value. Any other value,
            ' 0 included, is passed through unchanged, which differs from the zero checks used for
            ' the key and the EDI code.
            If Not IsDBNull(.CdAgencia) Then comando.Parameters("@Cd_Agencia").Value = .CdAgencia Else comando.Parameters("@Cd_Agencia").Value = Convert.DBNull
            If Not IsDBNull(.CdBanco) Then comando.Parameters("@Cd_Banco").Value = .CdBanco Else comando.Parameters("@Cd_Banco").Value = Convert.DBNull
            If Not IsDBNull(.CdConta) Then comando.Parameters("@Cd_Conta").Value = .CdConta Else comando.Parameters("@Cd_Conta").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            ' Only Nothing becomes NULL here. An empty string is stored as an empty string, unlike
            ' the filters in _consultar, where "" and Nothing are treated alike.
            If .NmObservacao IsNot Nothing Then comando.Parameters("@Nm_Observacao").Value = .NmObservacao Else comando.Parameters("@Nm_Observacao").Value = Convert.DBNull
            ' The EDI code follows the key's rule, so 0 is sent as NULL rather than as the number
            ' 0.
            If .CdAdministradoraCartaoEDI <> 0 Then comando.Parameters("@Cd_AdministradoraCartaoEDI").Value = .CdAdministradoraCartaoEDI Else comando.Parameters("@Cd_AdministradoraCartaoEDI").Value = Convert.DBNull
            ' This is the same DBNull-only test used for the bank fields, so a value of 0 is sent
            ' as the number 0.
            If Not IsDBNull(.NoAdquirenteNaConciliadoraCartao) Then comando.Parameters("@No_AdquirenteNaConciliadoraCartao").Value = .NoAdquirenteNaConciliadoraCartao Else comando.Parameters("@No_AdquirenteNaConciliadoraCartao").Value = Convert.DBNull
        End With

        'Tenta executar instrução SQL
        Try
            'Executa comando
            comando.ExecuteNonQuery()

        Catch ex As SqlException

            'Lança excessão
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception

            'Lança excessão
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Binds the same eight parameters as _incluir, under the same rules, but uses the update text
    ''' from _consultarSQLUpdate. When a column is added or removed, _incluir, _alterar and both
    ''' command builders must all change together.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef AdministradoraCartaoBO As AdministradoraCartaoBO) Implements IAdministradoraCartaoDAL._alterar

        'Define comando SQL
        Dim comando As System.Data.Common.DbCommand
        ' Builds a new update command on every call. Its parameter names must match those used in
        ' the assignments that follow.
        comando = _consultarComandoAtualizar(BDados.Conexao)

        'Define parametros com valores dos campos
        With AdministradoraCartaoBO
            ' The key follows the same zero-to-NULL rule as in the insert, so a BO with
            ' CdAdministradoraCartao = 0 sends NULL for the key.
            If .CdAdministradoraCartao <> 0 Then comando.Parameters("@Cd_AdministradoraCartao").Value = .CdAdministradoraCartao Else comando.Parameters("@Cd_AdministradoraCartao").Value = Convert.DBNull
            If Not IsDBNull(.CdAgencia) Then comando.Parameters("@Cd_Agencia").Value = .CdAgencia Else comando.Parameters("@Cd_Agencia").Value = Convert.DBNull
            If Not IsDBNull(.CdBanco) Then comando.Parameters("@Cd_Banco").Value = .CdBanco Else comando.Parameters("@Cd_Banco").Value = Convert.DBNull
            If Not IsDBNull(.CdConta) Then comando.Parameters("@Cd_Conta").Value = .CdConta Else comando.Parameters("@Cd_Conta").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            ' As in the insert, Nothing becomes NULL and an empty string is kept as it is.
            If .NmObservacao IsNot Nothing Then comando.Parameters("@Nm_Observacao").Value = .NmObservacao Else comando.Parameters("@Nm_Observacao").Value = Convert.DBNull
            If .CdAdministradoraCartaoEDI <> 0 Then comando.Parameters("@Cd_AdministradoraCartaoEDI").Value = .CdAdministradoraCartaoEDI Else comando.Parameters("@Cd_AdministradoraCartaoEDI").Value = Convert.DBNull
            If Not IsDBNull(.NoAdquirenteNaConciliadoraCartao) Then comando.Parameters("@No_AdquirenteNaConciliadoraCartao").Value = .NoAdquirenteNaConciliadoraCartao Else comando.Parameters("@No_AdquirenteNaConciliadoraCartao").Value = Convert.DBNull
        End With

        'Tenta executar instrução SQL
        Try
            'Executa comando
            comando.ExecuteNonQuery()

        Catch ex As SqlException

            'Lança excessão
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception

            'Lança excessão
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by key. The value is assigned with no zero check, unlike the other methods, so 0 is
    ''' sent as the integer 0 and not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Integer) Implements IAdministradoraCartaoDAL._excluir

        'Define comando SQL
        Dim comando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdAdministradoraCartao)

        'Define parametros com valores dos campos
        comando.Parameters("@Cd_AdministradoraCartao").Value = CdAdministradoraCartao

        'Tenta executar instrução SQL
        Try
            'Executa comando
            comando.ExecuteNonQuery()

        Catch ex As SqlException

            'Lança excessão
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception

            'Lança excessão
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the scalar result, turned into a string, is not empty. If no row matches,
    ''' ExecuteScalar returns Nothing, CStr gives Nothing, and Nothing &lt;&gt; "" is False in
    ''' Visual Basic, so the result is False. A first column holding 7 becomes "7", which gives
    ''' True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Integer) As Boolean Implements IAdministradoraCartaoDAL._existe

        'Define comando SQL
        Dim strComandoSQL As String = AdministradoraCartaoDALSQL._existeSQLSelect(CdAdministradoraCartao)
        ' As in _obter, the parameter is added only for a key other than 0, so the SQL built for 0
        ' must not need it.
        Dim comando As New SqlCommand(strComandoSQL, BDados.Conexao)
        Dim dadoExistente As String

        'Define parametros para garantir que tipo de campo esteja correto
        If CdAdministradoraCartao <> 0 Then
            With comando
                .Parameters.Add("@CdAdministradoraCartao", SqlDbType.Int)
                ' The key is bound as an Int so that the comparison in the existence query is made
                ' on an integer value.
                .Parameters("@CdAdministradoraCartao").Value = CdAdministradoraCartao
            End With
        End If

        'Tenta executar instrução SQL
        Try
            'Executa comando
            dadoExistente = CStr(comando.ExecuteScalar())

            'Retorna o valor existente
            If dadoExistente <> String.Empty Then Return True
            ' Reached only when the scalar text is empty or Nothing.
            Return False

        Catch ex As SqlException

            'Lança excessão
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception

            'Lança excessão
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs a query with no parameters and converts its single value with CInt. If the query
    ''' returns no row, ExecuteScalar gives Nothing and CInt(Nothing) is 0, so callers receive 0
    ''' rather than an error.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IAdministradoraCartaoDAL._consultarIdentificador

        'Define comando SQL
        Dim strComandoSQL As String = AdministradoraCartaoDALSQL._consultarSQLSelectIdentificador()
        ' No parameters are added, because _consultarSQLSelectIdentificador takes no arguments.
        Dim comando As New SqlCommand(strComandoSQL, BDados.Conexao)

        'Tenta executar instrução SQL
        Try
            'Executa comando
            Return CInt(comando.ExecuteScalar())

        Catch ex As SqlException

            'Lança excessão
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception

            'Lança excessão
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum for one administrator. A NULL result maps to 0, so a checksum that
    ''' was never set and a checksum of 0 look the same to callers.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Integer) As Integer Implements IAdministradoraCartaoDAL._obterNoCheckSum

        'Define comando SQL
        Dim strComandoSQL As String = AdministradoraCartaoDALSQL._obterNoCheckSumSQLSelect(CdAdministradoraCartao)
        ' The parameter is added only for a key other than 0, following the same pattern as _obter
        ' and _existe.
        Dim comando As New SqlCommand(strComandoSQL, BDados.Conexao)

        'Define parametros para garantir que tipo de campo esteja correto
        If CdAdministradoraCartao <> 0 Then
            With comando
                .Parameters.Add("@CdAdministradoraCartao", SqlDbType.Int)
                .Parameters("@CdAdministradoraCartao").Value = CdAdministradoraCartao
            End With
        End If

        'Tenta executar instrução SQL
        Try
            'Executa comando
            If IsDBNull(comando.ExecuteScalar()) Then Return 0
            ' The query runs a second time here and its new result is converted. The earlier
            ' DBNull test applies to the first run only, and an empty result (Nothing) becomes 0
            ' through CInt.
            Return CInt(comando.ExecuteScalar())

        Catch ex As SqlException

            'Lança excessão
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception

            'Lança excessão
            Throw ex
        End Try
    End Function

    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AdministradoraCartaoBO As AdministradoraCartaoBO) Implements IAdministradoraCartaoDAL._atualizarCheckSumDeRegistroPAF

        'Define comando SQL
        Dim comando As System.Data.Common.DbCommand
        ' _obterComandoCheckSumDeRegistroPAF creates @Cd_Pessoa, and the next step fills it.
        comando = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        'Define parametros com valores dos campos
        With AdministradoraCartaoBO
            ' A key of 0 is sent as NULL, as in the insert.
            If .CdAdministradoraCartao <> 0 Then comando.Parameters("@Cd_Pessoa").Value = .CdAdministradoraCartao Else comando.Parameters("@Cd_Pessoa").Value = Convert.DBNull
        End With

        'Tenta executar instrução SQL
        Try
            'Executa comando
            comando.ExecuteNonQuery()

        Catch ex As SqlException

            'Lança excessão
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception

            'Lança excessão
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the table-level checksum. The command has no parameters and the caller's data is
    ''' not involved.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IAdministradoraCartaoDAL._atualizarCheckSumDeTabelaPAF

        'Define comando SQL
        Dim comando As System.Data.Common.DbCommand
        ' The command is built from _selectUpDateCheckSumDeTabelaPAFSQL with no parameters.
        comando = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        'Tenta executar instrução SQL
        Try
            'Executa comando
            comando.ExecuteNonQuery()

        Catch ex As SqlException

            'Lança excessão
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception

            'Lança excessão
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Checks the table checksum using SQL text from FornecedorDALSQL. The result is valid only
    ''' when the scalar equals 0, and any other value gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IAdministradoraCartaoDAL._validarCheckSumDeTabelaPAF

        'Define comando SQL
        Dim strComandoSQL As String = FornecedorDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlCommand(strComandoSQL, BDados.Conexao)
        ' Starts as False so that any result other than 0 leaves the method returning invalid.
        Dim valido As Boolean = False

        'Tenta executar instrução SQL
        Try
            'Executa comando
            If comando.ExecuteScalar() = 0 Then valido = True
            ' The comparison on the previous line is late-bound between an Object and 0, which
            ' relies on Option Strict being off.
            Return valido

        Catch ex As SqlException

            'Lança excessão
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception

            'Lança excessão
            Throw ex
        End Try
    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AdministradoraCartaoBO As AdministradoraCartaoBO) As Boolean Implements IAdministradoraCartaoDAL._validarCheckSumDeRegistroPAF

        'Define comando SQL
        Dim strComandoSQL As String = FornecedorDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlCommand(strComandoSQL, BDados.Conexao)
        ' Not initialised here, but a Boolean defaults to False, so any result other than 0
        ' returns invalid.
        Dim valido As Boolean

        'Define parametros para garantir que tipo de campo esteja correto
        With AdministradoraCartaoBO
            ' With a key of 0 no @Cd_Pessoa parameter exists, so the statement runs without it.
            If .CdAdministradoraCartao <> 0 Then
                comando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int)
                comando.Parameters("@Cd_Pessoa").Value = .CdAdministradoraCartao
            End If
        End With

        'Tenta executar instrução SQL
        Try
            'Executa comando
            If comando.ExecuteScalar() = 0 Then valido = True
            Return valido

        Catch ex As SqlException

            'Lança excessão
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception

            'Lança excessão
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Creates the insert command with its eight typed parameters and no values yet; _incluir fills
    ''' them by name. The fourth argument of each Add is a source column, which only a data adapter
    ''' uses. It plays no part here, because values are assigned directly.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        'Define comando SQL
        Dim strComando As String

        'Define comando SQL (Incluir)
        strComando = AdministradoraCartaoDALSQL._consultarSQLInsert()

        'Define comando SQL
        Dim comando As New SqlClient.SqlCommand(strComando, conexao)

        'Define parametros para garantir que tipo de campo esteja correto
        comando.Parameters.Add("@Cd_AdministradoraCartao", SqlDbType.Int, 10, "Cd_AdministradoraCartao")
        ' The size argument has no effect for fixed-size types such as Int, so the 10 here does
        ' not limit the value.
        comando.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
        comando.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        comando.Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
        ' Bit is a fixed-size type too, so the size of 6 has no effect.
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' For this VarChar input, a value longer than 30 characters is cut to 30 by the provider
        ' before it is sent. Nm_Observacao is therefore limited to 30 characters.
        comando.Parameters.Add("@Nm_Observacao", SqlDbType.VarChar, 30, "Nm_Observacao")
        comando.Parameters.Add("@Cd_AdministradoraCartaoEDI", SqlDbType.Int, 10, "Cd_AdministradoraCartaoEDI")
        ' Declared as Int, so whatever _incluir assigns from NoAdquirenteNaConciliadoraCartao must
        ' convert to an integer when the command runs.
        comando.Parameters.Add("@No_AdquirenteNaConciliadoraCartao", SqlDbType.Int, 10, "No_AdquirenteNaConciliadoraCartao")

        'Retorno o comando
        Return comando
    End Function

    ''' <summary>
    ''' Has the same parameter list as _consultarComandoIncluir, built over the update text, and
    ''' _alterar fills it by name. Column changes must be made in both builders.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        'Define comando SQL
        Dim strComando As String

        'Define comando SQL (Atualizar)
        strComando = AdministradoraCartaoDALSQL._consultarSQLUpdate()

        'Define comando SQL
        Dim comando As New SqlClient.SqlCommand(strComando, conexao)

        'Define parametros para garantir que tipo de campo esteja correto
        comando.Parameters.Add("@Cd_AdministradoraCartao", SqlDbType.Int, 10, "Cd_AdministradoraCartao")
        comando.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
        comando.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        comando.Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' Limited to 30 characters here as well, so an update truncates long observations in the
        ' same way as an insert.
        comando.Parameters.Add("@Nm_Observacao", SqlDbType.VarChar, 30, "Nm_Observacao")
        comando.Parameters.Add("@Cd_AdministradoraCartaoEDI", SqlDbType.Int, 10, "Cd_AdministradoraCartaoEDI")
        comando.Parameters.Add("@No_AdquirenteNaConciliadoraCartao", SqlDbType.Int, 10, "No_AdquirenteNaConciliadoraCartao")

        'Retorno o comando
        Return comando
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdAdministradoraCartao As Integer) As System.Data.Common.DbCommand

        'Define comando SQL
        Dim strComando As String

        'Define comando SQL (Excluir)
        strComando = AdministradoraCartaoDALSQL._consultarSQLDelete()

        'Define comando SQL
        Dim comando As New SqlCommand(strComando, conexao)

        'Define parametros para garantir que tipo de campo esteja correto
        comando.Parameters.Add("@Cd_AdministradoraCartao", SqlDbType.Int, 10, "Cd_AdministradoraCartao")

        'Retorno o comando
        Return comando
    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        'Define comando SQL
        Dim strComando As String

        'Define comando SQL (Atualizar checksum do registro)
        strComando = AdministradoraCartaoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        'Define comando SQL
        Dim comando As New SqlCommand(strComando, conexao)

        'Define parametros para garantir que tipo de campo esteja correto
        comando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")

        'Retorno o comando
        Return comando
    End Function

    ''' <summary>
    ''' Builds the table checksum update, which has no parameters, so it can be executed as soon as
    ''' it is returned.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        'Define comando SQL
        Dim strComando As String

        'Define comando SQL (Atualizar checksum da tabela)
        strComando = AdministradoraCartaoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        'Define comando SQL
        Dim comando As New SqlCommand(strComando, conexao)

        'Retorno o comando
        Return comando
    End Function

#Region "Pessoa"

    ''' <summary>
    ''' Creates the person insert command with all of the person columns and no values;
    ''' _incluirPessoa fills them by name from a PessoaBO. The parameter names must match the
    ''' placeholders in _consultarPessoaSQLInsert.
    ''' </summary>
    Private Function _consultarPessoaComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        'Define comando SQL
        Dim strComando As String

        'Define comando SQL (Incluir)
        strComando = AdministradoraCartaoDALSQL._consultarPessoaSQLInsert()

        'Define comando SQL
        Dim comando As New SqlClient.SqlCommand(strComando, conexao)

        'Define parametros para garantir que tipo de campo esteja correto
        comando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        comando.Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")
        comando.Parameters.Add("@Cd_BairroCob", SqlDbType.Int, 10, "Cd_BairroCob")
        ' Document numbers are capped at 18 characters, and longer text is truncated when it is
        ' sent.
        comando.Parameters.Add("@Cd_CgcCpf", SqlDbType.VarChar, 18, "Cd_CgcCpf")
        comando.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
        comando.Parameters.Add("@Cd_CidadeCob", SqlDbType.Int, 10, "Cd_CidadeCob")
        comando.Parameters.Add("@Cd_Ep", SqlDbType.VarChar, 9, "Cd_Ep")
        comando.Parameters.Add("@Cd_EpCob", SqlDbType.VarChar, 9, "Cd_EpCob")
        comando.Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar, 25, "Cd_IEstRg")
        comando.Parameters.Add("@Cd_IMunicipal", SqlDbType.VarChar, 14, "Cd_IMunicipal")
        comando.Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")
        comando.Parameters.Add("@Cd_TipoLogradouroCob", SqlDbType.Int, 10, "Cd_TipoLogradouroCob")
        ' Phone text is capped at 59 characters in the same way.
        comando.Parameters.Add("@Cd_Telefone", SqlDbType.VarChar, 59, "Cd_Telefone")
        comando.Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
        comando.Parameters.Add("@Cd_UfCob", SqlDbType.Int, 10, "Cd_UfCob")
        comando.Parameters.Add("@Ds_Complemento", SqlDbType.VarChar, 60, "Ds_Complemento")
        comando.Parameters.Add("@Ds_ComplementoCob", SqlDbType.VarChar, 60, "Ds_ComplementoCob")
        ' DateTime is a fixed-size type, so the 10 has no effect on the date sent.
        comando.Parameters.Add("@Dt_FundNasc", SqlDbType.DateTime, 10, "Dt_FundNasc")
        comando.Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 10, "Dt_Inclusao")
        ' A VarChar size of 0 lets SqlClient take the length from the assigned value, so these
        ' flags are not truncated.
        comando.Parameters.Add("@Fl_IssRetido", SqlDbType.VarChar, 0, "Fl_IssRetido")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.VarChar, 0, "Ic_Sincronizado")
        comando.Parameters.Add("@Nm_Fantasia", SqlDbType.VarChar, 45, "Nm_Fantasia")
        comando.Parameters.Add("@Nm_Filiacao", SqlDbType.VarChar, 60, "Nm_Filiacao")
        comando.Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar, 100, "Nm_Pessoa")
        comando.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        comando.Parameters.Add("@No_Imovel", SqlDbType.Int, 10, "No_Imovel")
        comando.Parameters.Add("@No_ImovelCob", SqlDbType.Int, 10, "No_ImovelCob")
        comando.Parameters.Add("@No_TipoPessoa", SqlDbType.Int, 10, "No_TipoPessoa")
        comando.Parameters.Add("@Nm_Logradouro", SqlDbType.VarChar, 100, "Nm_Logradouro")
        comando.Parameters.Add("@Nm_LogradouroCob", SqlDbType.VarChar, 100, "Nm_LogradouroCob")
        ' The reference point allows up to 300 characters, the longest text in this command.
        comando.Parameters.Add("@Ds_PontoDeReferencia", SqlDbType.VarChar, 300, "Ds_PontoDeReferencia")

        'Retorn o comando
        Return comando
    End Function

    ''' <summary>
    ''' Has the same parameter list as the person insert, built over _consultarPessoaSQLUpdate.
    ''' _alterarPessoa fills it, and column changes must be made in both builders.
    ''' </summary>
    Private Function _consultarPessoaComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        'Define comando SQL
        Dim strComando As String

        'Define comando SQL (Atualizar)
        strComando = AdministradoraCartaoDALSQL._consultarPessoaSQLUpdate()

        'Define comando SQL
        Dim comando As New SqlClient.SqlCommand(strComando, conexao)

        'Define parametros para garantir que tipo de campo esteja correto
        comando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        comando.Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")
        comando.Parameters.Add("@Cd_BairroCob", SqlDbType.Int, 10, "Cd_BairroCob")
        comando.Parameters.Add("@Cd_CgcCpf", SqlDbType.VarChar, 18, "Cd_CgcCpf")
        comando.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
        comando.Parameters.Add("@Cd_CidadeCob", SqlDbType.Int, 10, "Cd_CidadeCob")
        comando.Parameters.Add("@Cd_Ep", SqlDbType.VarChar, 9, "Cd_Ep")
        comando.Parameters.Add("@Cd_EpCob", SqlDbType.VarChar, 9, "Cd_EpCob")
        comando.Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar, 25, "Cd_IEstRg")
        comando.Parameters.Add("@Cd_IMunicipal", SqlDbType.VarChar, 14, "Cd_IMunicipal")
        comando.Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")
        comando.Parameters.Add("@Cd_TipoLogradouroCob", SqlDbType.Int, 10, "Cd_TipoLogradouroCob")
        comando.Parameters.Add("@Cd_Telefone", SqlDbType.VarChar, 59, "Cd_Telefone")
        comando.Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
        comando.Parameters.Add("@Cd_UfCob", SqlDbType.Int, 10, "Cd_UfCob")
        comando.Parameters.Add("@Ds_Complemento", SqlDbType.VarChar, 60, "Ds_Complemento")
        comando.Parameters.Add("@Ds_ComplementoCob", SqlDbType.VarChar, 60, "Ds_ComplementoCob")
        comando.Parameters.Add("@Dt_FundNasc", SqlDbType.DateTime, 10, "Dt_FundNasc")
        comando.Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 10, "Dt_Inclusao")
        comando.Parameters.Add("@Fl_IssRetido", SqlDbType.VarChar, 0, "Fl_IssRetido")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.VarChar, 0, "Ic_Sincronizado")
        comando.Parameters.Add("@Nm_Fantasia", SqlDbType.VarChar, 45, "Nm_Fantasia")
        comando.Parameters.Add("@Nm_Filiacao", SqlDbType.VarChar, 60, "Nm_Filiacao")
        comando.Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar, 100, "Nm_Pessoa")
        comando.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        comando.Parameters.Add("@No_Imovel", SqlDbType.Int, 10, "No_Imovel")
        comando.Parameters.Add("@No_ImovelCob", SqlDbType.Int, 10, "No_ImovelCob")
        comando.Parameters.Add("@No_TipoPessoa", SqlDbType.Int, 10, "No_TipoPessoa")
        comando.Parameters.Add("@Nm_Logradouro", SqlDbType.VarChar, 100, "Nm_Logradouro")
        comando.Parameters.Add("@Nm_LogradouroCob", SqlDbType.VarChar, 100, "Nm_LogradouroCob")
        comando.Parameters.Add("@Ds_PontoDeReferencia", SqlDbType.VarChar, 300, "Ds_PontoDeReferencia")

        'Retorno o comando
        Return comando
    End Function

    Private Function _consultarPessoaComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoa As Integer) As System.Data.Common.DbCommand

        'Define comando SQL
        Dim strComando As String

        'Define comando SQL (Excluir)
        strComando = FornecedorDALSQL._consultarPessoaSQLDelete()

        'Define comando SQL
        Dim comando As New SqlCommand(strComando, conexao)

        'Define parametros para garantir que tipo de campo esteja correto
        comando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")

        'Retorno o comando
        Return comando
    End Function
    ''' <summary>
    ''' Works in two stages. First it copies and normalises the administrator's data into a new
    ''' PessoaBO, trimming text and converting numbers. Then it binds each PessoaBO property to the
    ''' person insert parameters, and the usual rule applies: 0 codes and Nothing text become NULL.
    ''' </summary>
    Private Sub _incluirPessoa(ByRef BDados As BancoDeDados, ByRef AdministradoraCartaoBO As AdministradoraCartaoBO) Implements IAdministradoraCartaoDAL._incluirPessoa


        'Define varavel a PessoaBO para guardar infomações da PessoaBO relacionada
        Dim pessoaBO As PessoaBO = New PessoaBO(BDados)
        Dim comando As System.Data.Common.DbCommand
        With AdministradoraCartaoBO
            ' The person row takes the administrator's key as its own, which links the two
            ' records.
            pessoaBO.CdPessoa = .CdAdministradoraCartao
            pessoaBO.CdCgcCpf = .CdCgcCpf
            pessoaBO.CdEp = .CdEp
            pessoaBO.CdIEstRg = .CdIEstRg
            pessoaBO.CdTelefone = .CdTelefone
            ' CByte rejects values outside 0 to 255 with an OverflowException, so a person type of
            ' 2 passes, while 300 stops the insert before any SQL runs.
            pessoaBO.NoTipoPessoa = CByte(.NoTipoPessoa)
            ' A Date that is Nothing is 01/01/0001, so that default is treated as "no date" and
            ' the PessoaBO value is left alone.
            If .DtFundNasc <> Nothing Then pessoaBO.DtFundNasc = CDate(.DtFundNasc)
            ' Empty names are not copied. Other names are trimmed, so "  ABC  " is stored as
            ' "ABC".
            If .NmAdministradoraCartao <> String.Empty Then pessoaBO.NmPessoa = .NmAdministradoraCartao.Trim
            If .NmFantasia <> String.Empty Then pessoaBO.NmFantasia = .NmFantasia.Trim
            If .NmFiliacao <> String.Empty Then pessoaBO.NmFiliacao = .NmFiliacao.Trim
            ' CInt throws InvalidCastException on text that is not numeric, so these fields must
            ' hold numbers or be convertible. For example, "12" becomes 12.
            pessoaBO.NoImovel = CInt(.NoImovel)
            pessoaBO.CdBairro = CInt(.CdBairro)
            pessoaBO.CdTipoLogradouro = CInt(.CdTipoLogradouro)
            pessoaBO.CdUF = CInt(.CdUF)
            pessoaBO.CdCidade = CInt(.CdCidade)
            If .DtInclusao <> Nothing Then pessoaBO.DtInclusao = CDate(.DtInclusao)
            pessoaBO.CdIMunicipal = .CdIMunicipal
            If .DsComplemento <> String.Empty Then pessoaBO.DsComplemento = .DsComplemento.Trim
            ' The checksum is copied only when it is not empty and is converted with CInt, so the
            ' text "123" is stored as 123 and non-numeric text raises an error.
            If .NoChecksumPAF <> String.Empty Then pessoaBO.NoChecksumPAF = CInt(.NoChecksumPAF)
            If .NmLogradouro <> String.Empty Then pessoaBO.NmLogradouro = .NmLogradouro.Trim
        End With

        ' The command is built only after PessoaBO is filled, because the bindings below read from
        ' PessoaBO and not from the administrator BO.
        comando = _consultarPessoaComandoIncluir(BDados.Conexao)

        'Define parametros com valores dos campos
        With pessoaBO
            ' --- Chave primaria ---
            If .CdPessoa <> 0 Then comando.Parameters("@Cd_Pessoa").Value = .CdPessoa Else comando.Parameters("@Cd_Pessoa").Value = Convert.DBNull
            ' --- Outros Campos ---
            If .CdBairro <> 0 Then comando.Parameters("@Cd_Bairro").Value = .CdBairro Else comando.Parameters("@Cd_Bairro").Value = Convert.DBNull
            ' CdBairroCob is never copied from the administrator, so it is NULL unless PessoaBO
            ' starts with a value other than 0.
            If .CdBairroCob <> 0 Then comando.Parameters("@Cd_BairroCob").Value = .CdBairroCob Else comando.Parameters("@Cd_BairroCob").Value = Convert.DBNull
            ' Nothing becomes NULL, while an empty document number is sent as an empty string.
            If .CdCgcCpf IsNot Nothing Then comando.Parameters("@Cd_CgcCpf").Value = .CdCgcCpf Else comando.Parameters("@Cd_CgcCpf").Value = Convert.DBNull
            If .CdCidade <> 0 Then comando.Parameters("@Cd_Cidade").Value = .CdCidade Else comando.Parameters("@Cd_Cidade").Value = Convert.DBNull
            If .CdCidadeCob <> 0 Then comando.Parameters("@Cd_CidadeCob").Value = .CdCidadeCob Else comando.Parameters("@Cd_CidadeCob").Value = Convert.DBNull
            If .CdEp IsNot Nothing Then comando.Parameters("@Cd_Ep").Value = .CdEp Else comando.Parameters("@Cd_Ep").Value = Convert.DBNull
            If .CdEpCob IsNot Nothing Then comando.Parameters("@Cd_EpCob").Value = .CdEpCob Else comando.Parameters("@Cd_EpCob").Value = Convert.DBNull
            If .CdIEstRg IsNot Nothing Then comando.Parameters("@Cd_IEstRg").Value = .CdIEstRg Else comando.Parameters("@Cd_IEstRg").Value = Convert.DBNull
            If .CdIMunicipal IsNot Nothing Then comando.Parameters("@Cd_IMunicipal").Value = .CdIMunicipal Else comando.Parameters("@Cd_IMunicipal").Value = Convert.DBNull
            If .CdTipoLogradouro <> 0 Then comando.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro Else comando.Parameters("@Cd_TipoLogradouro").Value = Convert.DBNull
            If .CdTipoLogradouroCob <> 0 Then comando.Parameters("@Cd_TipoLogradouroCob").Value = .CdTipoLogradouroCob Else comando.Parameters("@Cd_TipoLogradouroCob").Value = Convert.DBNull
            If .CdTelefone IsNot Nothing Then comando.Parameters("@Cd_Telefone").Value = .CdTelefone Else comando.Parameters("@Cd_Telefone").Value = Convert.DBNull
            If .CdUF <> 0 Then comando.Parameters("@Cd_UF").Value = .CdUF Else comando.Parameters("@Cd_UF").Value = Convert.DBNull
            If .CdUfCob <> 0 Then comando.Parameters("@Cd_UfCob").Value = .CdUfCob Else comando.Parameters("@Cd_UfCob").Value = Convert.DBNull
            If .DsComplemento IsNot Nothing Then comando.Parameters("@Ds_Complemento").Value = .DsComplemento Else comando.Parameters("@Ds_Complemento").Value = Convert.DBNull
            If .DsComplementoCob IsNot Nothing Then comando.Parameters("@Ds_ComplementoCob").Value = .DsComplementoCob Else comando.Parameters("@Ds_ComplementoCob").Value = Convert.DBNull
            ' The default date 01/01/0001 becomes NULL, so a birth or foundation date that was
            ' never set is stored as NULL and not as that date.
            If .DtFundNasc <> Nothing Then comando.Parameters("@Dt_FundNasc").Value = .DtFundNasc Else comando.Parameters("@Dt_FundNasc").Value = Convert.DBNull
            If .DtInclusao <> Nothing Then comando.Parameters("@Dt_Inclusao").Value = .DtInclusao Else comando.Parameters("@Dt_Inclusao").Value = Convert.DBNull
            ' These flags become NULL only when they hold DBNull.Value. Any other value is sent as
            ' it is.
            If Not IsDBNull(.FlIssRetido) Then comando.Parameters("@Fl_IssRetido").Value = .FlIssRetido Else comando.Parameters("@Fl_IssRetido").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If .NmFantasia IsNot Nothing Then comando.Parameters("@Nm_Fantasia").Value = .NmFantasia Else comando.Parameters("@Nm_Fantasia").Value = Convert.DBNull
            If .NmFiliacao IsNot Nothing Then comando.Parameters("@Nm_Filiacao").Value = .NmFiliacao Else comando.Parameters("@Nm_Filiacao").Value = Convert.DBNull
            If .NmPessoa IsNot Nothing Then comando.Parameters("@Nm_Pessoa").Value = .NmPessoa Else comando.Parameters("@Nm_Pessoa").Value = Convert.DBNull
            ' Only DBNull.Value becomes NULL here, so a checksum of 0 is sent as 0. The code
            ' columns behave differently: there, 0 becomes NULL.
            If Not IsDBNull(.NoChecksumPAF) Then comando.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF Else comando.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
            If Not IsDBNull(.NoImovel) Then comando.Parameters("@No_Imovel").Value = .NoImovel Else comando.Parameters("@No_Imovel").Value = Convert.DBNull
            If Not IsDBNull(.NoImovelCob) Then comando.Parameters("@No_ImovelCob").Value = .NoImovelCob Else comando.Parameters("@No_ImovelCob").Value = Convert.DBNull
            ' The person type was set by CByte above, so it always holds a number and is never
            ' NULL at this point.
            If Not IsDBNull(.NoTipoPessoa) Then comando.Parameters("@No_TipoPessoa").Value = .NoTipoPessoa Else comando.Parameters("@No_TipoPessoa").Value = Convert.DBNull
            If .NmLogradouro IsNot Nothing Then comando.Parameters("@Nm_Logradouro").Value = .NmLogradouro Else comando.Parameters("@Nm_Logradouro").Value = Convert.DBNull
            If .NmLogradouroCob IsNot Nothing Then comando.Parameters("@Nm_LogradouroCob").Value = .NmLogradouroCob Else comando.Parameters("@Nm_LogradouroCob").Value = Convert.DBNull
            If .DsPontoDeReferencia IsNot Nothing Then comando.Parameters("@Ds_PontoDeReferencia").Value = .DsPontoDeReferencia Else comando.Parameters("@Ds_PontoDeReferencia").Value = Convert.DBNull
        End With
        'Tenta executar instrução SQL
        Try
            'Executa comando
            comando.ExecuteNonQuery()

        Catch ex As SqlException

            'Lança excessão
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception

            'Lança excessão
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors _incluirPessoa exactly, except that it uses the person update command. The copy
    ''' block and the binding block must stay identical to those in _incluirPessoa, or inserts and
    ''' updates will store the same administrator differently.
    ''' </summary>
    Public Sub _alterarPessoa(ByRef BDados As BancoDeDados, ByRef AdministradoraCartaoBO As AdministradoraCartaoBO) Implements IAdministradoraCartaoDAL._alterarPessoa


        'Define varavel a PessoaBO para guardar infomações da PessoaBO relacionada
        Dim pessoaBO As PessoaBO = New PessoaBO(BDados)
        Dim comando As System.Data.Common.DbCommand
        With AdministradoraCartaoBO
            ' The same key mapping as in the insert, so the update targets the person whose key
            ' equals the administrator key.
            pessoaBO.CdPessoa = .CdAdministradoraCartao
            pessoaBO.CdCgcCpf = .CdCgcCpf
            pessoaBO.CdEp = .CdEp
            pessoaBO.CdIEstRg = .CdIEstRg
            pessoaBO.CdTelefone = .CdTelefone
            ' The same CByte range limit of 0 to 255 applies. Values outside it fail before the
            ' update runs.
            pessoaBO.NoTipoPessoa = CByte(.NoTipoPessoa)
            If .DtFundNasc <> Nothing Then pessoaBO.DtFundNasc = CDate(.DtFundNasc)
            If .NmAdministradoraCartao <> String.Empty Then pessoaBO.NmPessoa = .NmAdministradoraCartao.Trim
            If .NmFantasia <> String.Empty Then pessoaBO.NmFantasia = .NmFantasia.Trim
            If .NmFiliacao <> String.Empty Then pessoaBO.NmFiliacao = .NmFiliacao.Trim
            pessoaBO.NoImovel = CInt(.NoImovel)
            pessoaBO.CdBairro = CInt(.CdBairro)
            pessoaBO.CdTipoLogradouro = CInt(.CdTipoLogradouro)
            pessoaBO.CdUF = CInt(.CdUF)
            pessoaBO.CdCidade = CInt(.CdCidade)
            If .DtInclusao <> Nothing Then pessoaBO.DtInclusao = CDate(.DtInclusao)
            pessoaBO.CdIMunicipal = .CdIMunicipal
            If .DsComplemento <> String.Empty Then pessoaBO.DsComplemento = .DsComplemento.Trim
            ' The same CInt conversion as in the insert, so the checksum text must be numeric.
            If .NoChecksumPAF <> String.Empty Then pessoaBO.NoChecksumPAF = CInt(.NoChecksumPAF)
            If .NmLogradouro <> String.Empty Then pessoaBO.NmLogradouro = .NmLogradouro.Trim
        End With

        ' Created after PessoaBO is filled, because the bindings that follow read only from
        ' PessoaBO.
        comando = _consultarPessoaComandoAtualizar(BDados.Conexao)

        'Define parametros com valores dos campos
        With pessoaBO
            ' --- Chave primaria ---
            If .CdPessoa <> 0 Then comando.Parameters("@Cd_Pessoa").Value = .CdPessoa Else comando.Parameters("@Cd_Pessoa").Value = Convert.DBNull
            ' --- Outros Campos ---
            If .CdBairro <> 0 Then comando.Parameters("@Cd_Bairro").Value = .CdBairro Else comando.Parameters("@Cd_Bairro").Value = Convert.DBNull
            If .CdBairroCob <> 0 Then comando.Parameters("@Cd_BairroCob").Value = .CdBairroCob Else comando.Parameters("@Cd_BairroCob").Value = Convert.DBNull
            If .CdCgcCpf IsNot Nothing Then comando.Parameters("@Cd_CgcCpf").Value = .CdCgcCpf Else comando.Parameters("@Cd_CgcCpf").Value = Convert.DBNull
            If .CdCidade <> 0 Then comando.Parameters("@Cd_Cidade").Value = .CdCidade Else comando.Parameters("@Cd_Cidade").Value = Convert.DBNull
            If .CdCidadeCob <> 0 Then comando.Parameters("@Cd_CidadeCob").Value = .CdCidadeCob Else comando.Parameters("@Cd_CidadeCob").Value = Convert.DBNull
            If .CdEp IsNot Nothing Then comando.Parameters("@Cd_Ep").Value = .CdEp Else comando.Parameters("@Cd_Ep").Value = Convert.DBNull
            If .CdEpCob IsNot Nothing Then comando.Parameters("@Cd_EpCob").Value = .CdEpCob Else comando.Parameters("@Cd_EpCob").Value = Convert.DBNull
            If .CdIEstRg IsNot Nothing Then comando.Parameters("@Cd_IEstRg").Value = .CdIEstRg Else comando.Parameters("@Cd_IEstRg").Value = Convert.DBNull
            If .CdIMunicipal IsNot Nothing Then comando.Parameters("@Cd_IMunicipal").Value = .CdIMunicipal Else comando.Parameters("@Cd_IMunicipal").Value = Convert.DBNull
            If .CdTipoLogradouro <> 0 Then comando.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro Else comando.Parameters("@Cd_TipoLogradouro").Value = Convert.DBNull
            If .CdTipoLogradouroCob <> 0 Then comando.Parameters("@Cd_TipoLogradouroCob").Value = .CdTipoLogradouroCob Else comando.Parameters("@Cd_TipoLogradouroCob").Value = Convert.DBNull
            If .CdTelefone IsNot Nothing Then comando.Parameters("@Cd_Telefone").Value = .CdTelefone Else comando.Parameters("@Cd_Telefone").Value = Convert.DBNull
            If .CdUF <> 0 Then comando.Parameters("@Cd_UF").Value = .CdUF Else comando.Parameters("@Cd_UF").Value = Convert.DBNull
            If .CdUfCob <> 0 Then comando.Parameters("@Cd_UfCob").Value = .CdUfCob Else comando.Parameters("@Cd_UfCob").Value = Convert.DBNull
            If .DsComplemento IsNot Nothing Then comando.Parameters("@Ds_Complemento").Value = .DsComplemento Else comando.Parameters("@Ds_Complemento").Value = Convert.DBNull
            If .DsComplementoCob IsNot Nothing Then comando.Parameters("@Ds_ComplementoCob").Value = .DsComplementoCob Else comando.Parameters("@Ds_ComplementoCob").Value = Convert.DBNull
            If .DtFundNasc <> Nothing Then comando.Parameters("@Dt_FundNasc").Value = .DtFundNasc Else comando.Parameters("@Dt_FundNasc").Value = Convert.DBNull
            If .DtInclusao <> Nothing Then comando.Parameters("@Dt_Inclusao").Value = .DtInclusao Else comando.Parameters("@Dt_Inclusao").Value = Convert.DBNull
            If Not IsDBNull(.FlIssRetido) Then comando.Parameters("@Fl_IssRetido").Value = .FlIssRetido Else comando.Parameters("@Fl_IssRetido").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If .NmFantasia IsNot Nothing Then comando.Parameters("@Nm_Fantasia").Value = .NmFantasia Else comando.Parameters("@Nm_Fantasia").Value = Convert.DBNull
            If .NmFiliacao IsNot Nothing Then comando.Parameters("@Nm_Filiacao").Value = .NmFiliacao Else comando.Parameters("@Nm_Filiacao").Value = Convert.DBNull
            If .NmPessoa IsNot Nothing Then comando.Parameters("@Nm_Pessoa").Value = .NmPessoa Else comando.Parameters("@Nm_Pessoa").Value = Convert.DBNull
            ' As in the insert, a checksum of 0 is sent as 0; only DBNull.Value becomes NULL.
            If Not IsDBNull(.NoChecksumPAF) Then comando.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF Else comando.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
            If Not IsDBNull(.NoImovel) Then comando.Parameters("@No_Imovel").Value = .NoImovel Else comando.Parameters("@No_Imovel").Value = Convert.DBNull
            If Not IsDBNull(.NoImovelCob) Then comando.Parameters("@No_ImovelCob").Value = .NoImovelCob Else comando.Parameters("@No_ImovelCob").Value = Convert.DBNull
            If Not IsDBNull(.NoTipoPessoa) Then comando.Parameters("@No_TipoPessoa").Value = .NoTipoPessoa Else comando.Parameters("@No_TipoPessoa").Value = Convert.DBNull
            If .NmLogradouro IsNot Nothing Then comando.Parameters("@Nm_Logradouro").Value = .NmLogradouro Else comando.Parameters("@Nm_Logradouro").Value = Convert.DBNull
            If .NmLogradouroCob IsNot Nothing Then comando.Parameters("@Nm_LogradouroCob").Value = .NmLogradouroCob Else comando.Parameters("@Nm_LogradouroCob").Value = Convert.DBNull
            If .DsPontoDeReferencia IsNot Nothing Then comando.Parameters("@Ds_PontoDeReferencia").Value = .DsPontoDeReferencia Else comando.Parameters("@Ds_PontoDeReferencia").Value = Convert.DBNull
        End With
        'Tenta executar instrução SQL
        Try
            'Executa comando
            comando.ExecuteNonQuery()

        Catch ex As SqlException

            'Lança excessão
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception

            'Lança excessão
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the person row by key. CdPessoa is always bound, even when it is 0, which unlike
    ''' most methods here sends the integer 0 and not NULL.
    ''' </summary>
    Public Sub _excluirPessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) Implements IAdministradoraCartaoDAL._excluirPessoa

        'Define comando SQL
        Dim comando As System.Data.Common.DbCommand = _consultarPessoaComandoExcluir(BDados.Conexao, CdPessoa)

        'Define parametros com valores dos campos
        comando.Parameters("@Cd_Pessoa").Value = CdPessoa

        'Tenta executar instrução SQL
        Try
            'Executa comando
            comando.ExecuteNonQuery()

        Catch ex As SqlException

            'Lança excessão
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception

            'Lança excessão
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Checks whether a person exists using PessoaDALSQL text rather than administrator SQL, so
    ''' callers can test for the person half of an administrator on its own.
    ''' </summary>
    Public Function _existePessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As Boolean Implements IAdministradoraCartaoDAL._existePessoa

        'Define comando SQL
        Dim comando As SqlCommand
        Dim strComandoSQL As String
        ' Filled from ExecuteScalar by an implicit conversion, which needs Option Strict off. When
        ' no row matches, the scalar is Nothing, which compares equal to "", so the method returns
        ' False.
        Dim dadoExistente As String

        'Retorna comando SQL
        strComandoSQL = PessoaDALSQL._existeSQLSelect(CdPessoa)


        'Define comando SQL
        comando = New SqlCommand(strComandoSQL, BDados.Conexao)

        'Se o codigo da pessoa for informado
        If CdPessoa <> Nothing Then

            'Define parametros para garantir que tipo de campo esteja correto
            With comando.Parameters
                ' For an Integer, Nothing means 0, so the If above adds this parameter only when
                ' CdPessoa is not 0. The SQL that PessoaDALSQL builds for 0 must not refer to
                ' @CdPessoa.
                .Add("@CdPessoa", SqlDbType.Int)
                .Item("@CdPessoa").Value = CdPessoa
            End With
        End If

        'Tenta executar instrução SQL
        Try
            'Executa comando
            dadoExistente = comando.ExecuteScalar()

            'Retorna o valor existente
            If dadoExistente <> String.Empty Then Return True Else Return False

        Catch ex As SqlException

            'Lança excessão
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception

            'Lança excessão
            Throw ex
        End Try
    End Function
#End Region
End Class
