' Reads and writes gift records in SQL Server through SqlCommand objects bound to the connection
' held by BancoDeDados, taking every SQL text from BrindeDALSQL. Query methods add a parameter
' only for filters left off their default, then run the command and return an open reader, a
' scalar or a Boolean. Insert, update, delete and checksum-update methods get a command with
' declared parameters from the factory functions at the end, fill the values from a BrindeBO or
' the keys, and run ExecuteNonQuery. Each SqlException is rethrown as ExecuteSqlException, with
' the command and the original exception passed to ParaString.MergeSqlEParametro and the original
' kept as inner exception.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Objeto de acesso a dados BrindeDAL
''' Contêm métodos de persistência de dados para SqlServer
''' </summary>
Public Class BrindeDALSqlServer
    Implements IBrindeDAL

#Region "SQL Select"

    '--- Consulta por Outros campos
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdBrinde As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NmBrinde As String = "", Optional ByVal IcDisponivelParaResgateDePontosFidelidade As Integer = -1) As System.Data.Common.DbDataReader Implements IBrindeDAL._consultar

        ' The defaults 0, empty string and -1 mean "no filter": such an argument adds no parameter
        ' below. The SQL text from BrindeDALSQL gets the same arguments and must name exactly the
        ' placeholders added here, or SQL Server reports an undeclared variable.
        Dim SQLSelect As String = BrindeDALSQL._consultarSQLSelect(CdBrinde, CdPessoaUsuaria, NmBrinde, IcDisponivelParaResgateDePontosFidelidade)

        Dim Comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)

        ' Example: CdBrinde = 5 with the other arguments at their defaults binds only @CdBrinde =
        ' 5. A code of 0 can never be searched for, because 0 means "any".
        If CdBrinde <> 0 Then : With Comando
                .Parameters.Add("@CdBrinde", SqlDbType.Int)
                .Parameters("@CdBrinde").Value = CdBrinde
            End With : End If

        If CdPessoaUsuaria <> 0 Then : With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With : End If

        ' Only an empty string skips the name filter. Any other text, even spaces, is sent as a
        ' VarChar parameter with no size given.
        If NmBrinde <> String.Empty Then : With Comando
                .Parameters.Add("@NmBrinde", SqlDbType.VarChar)
                .Parameters("@NmBrinde").Value = NmBrinde
            End With : End If

        ' -1 means "either value". Any other integer is bound as a Bit parameter, and SqlClient
        ' converts it to a bit value when the command runs.
        If IcDisponivelParaResgateDePontosFidelidade <> -1 Then : With Comando
                .Parameters.Add("@IcDisponivelParaResgateDePontosFidelidade", SqlDbType.Bit)
                .Parameters("@IcDisponivelParaResgateDePontosFidelidade").Value = IcDisponivelParaResgateDePontosFidelidade
            End With : End If

        ' The reader is returned still open and stays tied to BDados.Conexao. The caller must
        ' close it before another command can run on that connection, unless the connection allows
        ' multiple active result sets.
        Try : Dim Dr As SqlDataReader = Comando.ExecuteReader
            Return Dr
        Catch ex As SqlException
            ' Only SqlException is wrapped. The new message comes from
            ' ParaString.MergeSqlEParametro using this command and the exception, and the
            ' SqlException becomes the inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    '--- Consulta por PK
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdBrinde As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IBrindeDAL._obter

        ' This is the primary-key lookup and follows the same rule as _consultar: a key of 0 adds
        ' no parameter, so the SQL text for that case must not reference it.
        Dim SQLSelect As String = BrindeDALSQL._obterSQLSelect(CdBrinde, CdPessoaUsuaria)

        Dim Comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)

        With Comando
            If CdBrinde <> 0 Then : With Comando
                    .Parameters.Add("@CdBrinde", SqlDbType.Int)
                    .Parameters("@CdBrinde").Value = CdBrinde
                End With : End If
            If CdPessoaUsuaria <> 0 Then : With Comando
                    .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                    .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
                End With : End If
        End With

        Try : Dim Dr As SqlDataReader = Comando.ExecuteReader
            Return Dr
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The factory declares all six parameters, so each one must get a value here, either a real
    ''' value or DBNull. A declared parameter with no value assigned fails when the command runs.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef BrindeBO As BrindeBO) Implements IBrindeDAL._incluir
        Dim Comando As System.Data.Common.DbCommand
        With BDados : Comando = _consultarComandoIncluir(.Conexao) : End With

        With BrindeBO
            ' A key of 0 is sent as NULL rather than 0, so a BrindeBO with no code set inserts a
            ' NULL code.
            If .CdBrinde <> 0 Then
                Comando.Parameters("@Cd_Brinde").Value = .CdBrinde
            Else
                Comando.Parameters("@Cd_Brinde").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' IsDBNull is true only when the property holds DBNull.Value. Any other content,
            ' including False or 0, is passed through unchanged.
            If Not IsDBNull(.IcDisponivelParaResgateDePontosFidelidade) Then
                Comando.Parameters("@Ic_DisponivelParaResgateDePontosFidelidade").Value = .IcDisponivelParaResgateDePontosFidelidade
            Else
                Comando.Parameters("@Ic_DisponivelParaResgateDePontosFidelidade").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' Only Nothing becomes NULL. An empty name is stored as an empty string, unlike in
            ' _consultar, where an empty name means "no filter".
            If Not .NmBrinde Is Nothing Then
                Comando.Parameters("@Nm_Brinde").Value = .NmBrinde
            Else
                Comando.Parameters("@Nm_Brinde").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtPonto) Then
                Comando.Parameters("@Qt_Ponto").Value = .QtPonto
            Else
                Comando.Parameters("@Qt_Ponto").Value = Convert.DBNull
            End If
        End With

        ' The affected-row count from ExecuteNonQuery is discarded, so a statement that changes no
        ' rows is not reported as an error.
        Try : Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '--- Alterar
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef BrindeBO As BrindeBO) Implements IBrindeDAL._alterar

        ' The values are bound exactly as in _incluir, using the update text instead. If a column
        ' is added or its null rule changes in one method, the other must change the same way.
        Dim Comando As System.Data.Common.DbCommand
        With BDados : Comando = _consultarComandoAtualizar(.Conexao) : End With

        With BrindeBO

            If .CdBrinde <> 0 Then
                Comando.Parameters("@Cd_Brinde").Value = .CdBrinde
            Else
                Comando.Parameters("@Cd_Brinde").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcDisponivelParaResgateDePontosFidelidade) Then
                Comando.Parameters("@Ic_DisponivelParaResgateDePontosFidelidade").Value = .IcDisponivelParaResgateDePontosFidelidade
            Else
                Comando.Parameters("@Ic_DisponivelParaResgateDePontosFidelidade").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not .NmBrinde Is Nothing Then
                Comando.Parameters("@Nm_Brinde").Value = .NmBrinde
            Else
                Comando.Parameters("@Nm_Brinde").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtPonto) Then
                Comando.Parameters("@Qt_Ponto").Value = .QtPonto
            Else
                Comando.Parameters("@Qt_Ponto").Value = Convert.DBNull
            End If
        End With

        Try : Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '--- Exclusao
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBrinde As Integer, ByRef CdPessoaUsuaria As Integer) Implements IBrindeDAL._excluir
        Dim Comando As System.Data.Common.DbCommand
        ' The keys passed to the factory only go along with the call; the factory declares the
        ' parameters without values, and the values are assigned on the next two lines.
        With BDados : Comando = _consultarComandoExcluir(.Conexao, CdBrinde, CdPessoaUsuaria) : End With

        ' There is no zero check here, unlike in insert and update, so a key of 0 is sent as the
        ' literal 0, not as NULL.
        Comando.Parameters("@Cd_Brinde").Value = CdBrinde
        Comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try : Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    '--- Verificar SeJa Existe
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdBrinde As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IBrindeDAL._existe

        ' The filter rule is the same as in _obter: a key of 0 adds no parameter.
        Dim SQLSelect As String = BrindeDALSQL._existeSQLSelect(CdBrinde, CdPessoaUsuaria)

        Dim Comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)

        If CdBrinde <> 0 Then : With Comando
                .Parameters.Add("@CdBrinde", SqlDbType.Int)
                .Parameters("@CdBrinde").Value = CdBrinde
            End With : End If

        If CdPessoaUsuaria <> 0 Then : With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With : End If

        ' The scalar is converted implicitly to String. When no row comes back, ExecuteScalar
        ' gives Nothing, and VB treats Nothing as equal to the empty string, so the result is
        ' False. Example: a scalar of 1 becomes "1", and the method returns True.
        Dim retorno As String
        Try
            retorno = Comando.ExecuteScalar
            If retorno <> String.Empty Then
                Return True
            End If
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    '--- Consulta Identificador
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IBrindeDAL._consultarIdentificador

        ' The scalar result is converted implicitly to the Integer return type. A query that
        ' returns no rows gives Nothing, which converts to 0.
        Dim SQLSelect As String = BrindeDALSQL._consultarSQLSelectIdentificador()

        Dim Comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)

        Try
            Return Comando.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The same rule for optional key parameters applies here: a key of 0 adds no parameter.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBrinde As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IBrindeDAL._obterNoCheckSum

        Dim SQLSelect As String = BrindeDALSQL._obterNoCheckSumSQLSelect(CdBrinde, CdPessoaUsuaria)

        Dim Comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)

        If CdBrinde <> 0 Then : With Comando
                .Parameters.Add("@CdBrinde", SqlDbType.Int)
                .Parameters("@CdBrinde").Value = CdBrinde
            End With : End If

        If CdPessoaUsuaria <> 0 Then : With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With : End If

        Try
            ' ExecuteScalar runs twice. The first run only checks for DBNull and returns 0 in that
            ' case. The second run supplies the value, which is converted to Integer.
            If IsDBNull(Comando.ExecuteScalar) Then Return 0
            Return Comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Only the two keys are bound, each one sent as NULL when it is 0. The factory provides the
    ''' update text and declares both parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BrindeBO As BrindeBO) Implements IBrindeDAL._atualizarCheckSumDeRegistroPAF
        Dim Comando As System.Data.Common.DbCommand

        With BDados
            Comando = _obterComandoCheckSumDeRegistroPAF(.Conexao)
        End With

        With BrindeBO
            If .CdBrinde <> 0 Then
                Comando.Parameters("@Cd_Brinde").Value = .CdBrinde
            Else
                Comando.Parameters("@Cd_Brinde").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
        End With

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The command takes no parameters, so the whole action is defined by the SQL text from
    ''' BrindeDALSQL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IBrindeDAL._atualizarCheckSumDeTabelaPAF
        Dim Comando As System.Data.Common.DbCommand

        With BDados
            Comando = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
        End With

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The result is True only when the scalar equals 0. Example: a scalar of 3 makes the method
    ''' return False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IBrindeDAL._validarCheckSumDeTabelaPAF
        Dim SQLSelect As String = BrindeDALSQL._selectValidarCheckSumDeTabelaPAFSQL

        Dim Comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)

        Dim retorno As Boolean = False

        Try
            If Comando.ExecuteScalar = 0 Then
                retorno = True
            End If
            Return retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BrindeBO As BrindeBO) As Boolean Implements IBrindeDAL._validarCheckSumDeRegistroPAF
        Dim SQLSelect As String = BrindeDALSQL._selectValidarCheckSumDeRegistroPAFSQL

        Dim Comando As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)

        ' A Boolean starts as False, so only a scalar equal to 0 changes the result.
        Dim retorno As Boolean

        With Comando
            ' The parameters are declared here instead of in a factory. The size and source-column
            ' arguments matter only when a DataAdapter uses the command; here the values are
            ' assigned directly.
            .Parameters.Add("@Cd_Brinde", SqlDbType.Int, 10, "Cd_Brinde")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With

        With BrindeBO
            If .CdBrinde <> 0 Then
                Comando.Parameters("@Cd_Brinde").Value = .CdBrinde
            Else
                Comando.Parameters("@Cd_Brinde").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
        End With

        Try
            ' The comparison uses late binding on the Object that ExecuteScalar returns. Example:
            ' a scalar of 0 makes the method return True, and any other number makes it return
            ' False.
            If Comando.ExecuteScalar = 0 Then
                retorno = True
            End If
            Return retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "SQL Insert"

    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQLInsert As String = BrindeDALSQL._consultarSQLInsert()

        Dim Comando As New SqlClient.SqlCommand(SQLInsert, conexao)

        With Comando
            .Parameters.Add("@Cd_Brinde", SqlDbType.Int, 10, "Cd_Brinde")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            ' For Bit the size argument has no effect on the value sent. The source-column names
            ' are used only if a DataAdapter uses this command.
            .Parameters.Add("@Ic_DisponivelParaResgateDePontosFidelidade", SqlDbType.Bit, 6, "Ic_DisponivelParaResgateDePontosFidelidade")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Brinde", SqlDbType.VarChar, 50, "Nm_Brinde")
            ' Only a size is given for the Decimal parameter, not precision and scale. The value
            ' assigned in _incluir or _alterar is sent as given.
            .Parameters.Add("@Qt_Ponto", SqlDbType.Decimal, 15, "Qt_Ponto")
        End With

        Return Comando

    End Function

#End Region

#Region "SQL Update"

    ''' <summary>
    ''' The parameter set is identical to the insert factory. _alterar fills both through the same
    ''' rules, so the two lists must stay in step.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQLUpdate As String = BrindeDALSQL._consultarSQLUpdate()
        Dim Comando As New SqlClient.SqlCommand(SQLUpdate, conexao)

        With Comando
            .Parameters.Add("@Cd_Brinde", SqlDbType.Int, 10, "Cd_Brinde")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ic_DisponivelParaResgateDePontosFidelidade", SqlDbType.Bit, 6, "Ic_DisponivelParaResgateDePontosFidelidade")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Brinde", SqlDbType.VarChar, 50, "Nm_Brinde")
            .Parameters.Add("@Qt_Ponto", SqlDbType.Decimal, 15, "Qt_Ponto")
        End With

        Return Comando

    End Function

#End Region

#Region "SQL Delete"

    ''' <summary>
    ''' The command text comes from _consultarSQLDelete, and only the two key parameters are
    ''' declared. Their values are assigned by _excluir after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdBrinde As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbCommand
        Dim SQLUpdate As String = BrindeDALSQL._consultarSQLDelete()
        Dim Comando As New SqlClient.SqlCommand(SQLUpdate, conexao)
        With Comando
            .Parameters.Add("@Cd_Brinde", SqlDbType.Int, 10, "Cd_Brinde")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With

        Return Comando

    End Function

#End Region

#Region "Métodos complementares"

    ''' <summary>
    ''' This serves _atualizarCheckSumDeRegistroPAF, which assigns the two key values and treats 0
    ''' as NULL.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQLBrindeUpDate As String = BrindeDALSQL._selectUpDateCheckSumDeRegistroPAFSQL

        Dim Comando As New SqlClient.SqlCommand(SQLBrindeUpDate, conexao)

        With Comando
            .Parameters.Add("@Cd_Brinde", SqlDbType.Int, 10, "Cd_Brinde")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With

        Return Comando
    End Function

    ''' <summary>
    ''' The command is returned with no parameters, because the table-wide checksum update in
    ''' _atualizarCheckSumDeTabelaPAF binds nothing.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQLBrindeUpDate As String = BrindeDALSQL._selectUpDateCheckSumDeTabelaPAFSQL

        Dim Comando As New SqlClient.SqlCommand(SQLBrindeUpDate, conexao)

        Return Comando

    End Function

#End Region

End Class
' classe
