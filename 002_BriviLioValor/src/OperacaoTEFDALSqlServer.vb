' Provides the SQL Server side of IOperacaoTEFDAL: each public member takes SQL text from
' OperacaoTEFDALSQL, builds a SqlCommand on BDados.Conexao, adds parameters and runs the command
' as a reader, a scalar or a non-query. The query methods pass the same arguments to the SQL
' builder and to their parameter code, and treat a Byte of 0 or a blank or whitespace-only network
' name as not informed. Insert, update and delete use the private command factories at the end,
' which declare the parameter set that the callers then fill by name. Each method wraps a
' SqlException in ExecuteSqlException and throws other exceptions again.
Imports BriviLio.Valor.Comum.Conversor

Public Class OperacaoTEFDALSqlServer
    Implements IOperacaoTEFDAL


#Region "Métodos Publicos"

    ''' <summary>
    ''' Metodo responsavel por buscar as Operacao TEF Cadastradas, de acordo com os parametros informados
    ''' </summary>
    ''' <param name="BDados">Conexao e Transacao.</param>
    ''' <param name="CdTipoRecebimento">Chave de Consulta</param>
    ''' <param name="NmRede">Chave de Consulta</param>
    ''' <param name="NoTipoTransacao">Chave de Consulta</param>
    ''' <returns>Retorna as Operacao TEF Cadastradas.</returns>
    ''' <remarks>Esse Metodo utiliza a variavel SQL na Consulta da Tabela, os parametros so sao adicionados quando informados.</remarks>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoRecebimento As Byte = Nothing, Optional ByVal NmRede As String = "", Optional ByVal NoTipoTransacao As Byte = Nothing) As System.Data.Common.DbDataReader Implements IOperacaoTEFDAL._consultar

        '-- String de SQL
        Dim tsSQL As String = OperacaoTEFDALSQL._consultarSQLSelect(CdTipoRecebimento, NmRede, NoTipoTransacao)

        '-- Objeto Command
        Dim toSQL As New System.Data.SqlClient.SqlCommand(tsSQL, BDados.Conexao)

        '-- Criando Parametro
        If Not CdTipoRecebimento = Nothing Then
            ' Byte defaults to 0, so a CdTipoRecebimento of 0 counts as not informed. For example,
            ' 0 adds no parameter, while 3 adds @CdTipoRecebimento as Int with the value 3. Each
            ' placeholder in the text from _consultarSQLSelect needs a matching parameter here, or
            ' execution fails.
            With toSQL
                .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
                .Parameters.Item("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If

        ' Trim is called on NmRede, so it must not be Nothing. A whitespace-only name counts as
        ' not informed, but a name that passes the test is sent untrimmed, so " REDE " keeps its
        ' spaces.
        If Not NmRede.Trim() = "" Then
            With toSQL
                .Parameters.Add("@NmRede", SqlDbType.VarChar)
                .Parameters.Item("@NmRede").Value = NmRede
            End With
        End If

        ' The same 0-means-absent rule as CdTipoRecebimento applies, so a transaction type of 0
        ' cannot be passed as a filter value.
        If Not NoTipoTransacao = Nothing Then
            With toSQL
                .Parameters.Add("@NoTipoTransacao", SqlDbType.Int)
                .Parameters.Item("@NoTipoTransacao").Value = NoTipoTransacao
            End With
        End If

        Try
            ' The reader is returned open on BDados.Conexao. The caller must read and close it
            ' before that connection runs another command, unless the connection allows multiple
            ' active result sets.
            Return toSQL.ExecuteReader
        Catch teException As SqlClient.SqlException
            ' The message of the wrapping exception is built by ParaString.MergeSqlEParametro from
            ' the command and the error, and the original SqlException is kept as the inner
            ' exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(toSQL, teException), teException)
        Catch tException As Exception
            Throw tException
        End Try

    End Function

    ''' <summary>
    ''' This follows the same build-and-read pattern as _consultar, but it is keyed only by network
    ''' name and transaction type through _obterSQLSelect. The same blank and zero rules decide
    ''' which parameters exist, and the open reader goes back to the caller.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef NmRede As String, ByRef NoTipoTransacao As Byte) As System.Data.Common.DbDataReader Implements IOperacaoTEFDAL._obter

        '-- String de SQL
        Dim tsSQL As String = OperacaoTEFDALSQL._obterSQLSelect(NmRede, NoTipoTransacao)

        '-- Objeto Command
        Dim toSQL As New System.Data.SqlClient.SqlCommand(tsSQL, BDados.Conexao)

        '-- Criando Parametro
        If Not NmRede.Trim() = "" Then
            With toSQL
                .Parameters.Add("@NmRede", SqlDbType.VarChar)
                .Parameters.Item("@NmRede").Value = NmRede
            End With
        End If

        If Not NoTipoTransacao = Nothing Then
            With toSQL
                .Parameters.Add("@NoTipoTransacao", SqlDbType.Int)
                .Parameters.Item("@NoTipoTransacao").Value = NoTipoTransacao
            End With
        End If

        Try
            Return toSQL.ExecuteReader
        Catch teException As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(toSQL, teException), teException)
        Catch tException As Exception
            Throw tException
        End Try

    End Function


    ''' <summary>
    ''' Metodo responsavel por Incluir Operacao TEF.
    ''' </summary>
    ''' <param name="BDados">Conexao e Transacao.</param>
    ''' <param name="OperacaoTEFBO">Operacao TEF que sera incluida.</param>
    ''' <remarks>Esse Metodo utiliza a variavel SQL Consulta da Tabela.</remarks>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef OperacaoTEFBO As OperacaoTEFBO) Implements IOperacaoTEFDAL._incluir
        ' Builds the insert command with all four parameters already declared, then fills each
        ' one. A value equal to its type default is written as database NULL rather than as 0 or
        ' an empty string.
        With BDados
            '------
            Dim toSQL As System.Data.Common.DbCommand = _consultarComandoIncluir(.Conexao())
            '------
            With toSQL
                ' Inside this block the dot refers to OperacaoTEFBO, so the command is named
                ' explicitly as toSQL. After End With, the dot refers to the command again.
                With OperacaoTEFBO
                    '-------------------------------------------------
                    If Not .CdTipoRecebimento = Nothing Then
                        toSQL.Parameters.Item("@Cd_TipoRecebimento").Value = .CdTipoRecebimento
                    Else
                        toSQL.Parameters.Item("@Cd_TipoRecebimento").Value = System.Convert.DBNull
                    End If

                    ' IcSincronizado is tested with IsDBNull rather than against Nothing, so only
                    ' a DBNull value becomes NULL. Unlike the other three fields, a default value
                    ' here is sent as it is.
                    If Not IsDBNull(.IcSincronizado) Then
                        toSQL.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
                    Else
                        toSQL.Parameters.Item("@Ic_Sincronizado").Value = System.Convert.DBNull
                    End If

                    ' In Visual Basic a Nothing string equals String.Empty, so both Nothing and ""
                    ' become NULL. A whitespace-only name is not caught by this test and is sent
                    ' as it is.
                    If Not .NmRede = String.Empty Then
                        toSQL.Parameters.Item("@Nm_Rede").Value = .NmRede
                    Else
                        toSQL.Parameters.Item("@Nm_Rede").Value = System.Convert.DBNull
                    End If

                    If Not .NoTipoTransacao = Nothing Then
                        toSQL.Parameters.Item("@No_TipoTransacao").Value = .NoTipoTransacao
                    Else
                        toSQL.Parameters.Item("@No_TipoTransacao").Value = System.Convert.DBNull
                    End If
                End With

                '-----
                Try
                    ' The connection must already be open. The affected-row count is discarded, so
                    ' an insert that changes no rows raises nothing here.
                    .ExecuteNonQuery()
                Catch tSqlException As SqlClient.SqlException
                    Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(toSQL, tSqlException), tSqlException)
                Catch tException As Exception
                    Throw tException
                End Try
                '-----
            End With
        End With
    End Sub


    ''' <summary>
    ''' Metodo responsavel por Alterar o Operacao TEF cadastrado.
    ''' </summary>
    ''' <param name="BDados">Conexao e Transacao.</param>
    ''' <param name="OperacaoTEFBO">Operacao TEF que sera alterada.</param>
    ''' <remarks>Esse Metodo utiliza a variavel SQL Consulta da Tabela.</remarks>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef OperacaoTEFBO As OperacaoTEFBO) Implements IOperacaoTEFDAL._alterar
        ' Fills the command from _consultarComandoAtualizar with the same NULL-for-default rules
        ' as _incluir. Which rows change is decided by the text from _consultarSQLUpdate, which
        ' sees only these four parameters.
        With BDados
            '------
            Dim toSQL As System.Data.Common.DbCommand

            '-- Inicializando com o Comando de Update
            toSQL = _consultarComandoAtualizar(.Conexao())

            '------
            With toSQL
                '------------------------------
                With OperacaoTEFBO
                    '-------------------------------------------------
                    If Not .CdTipoRecebimento = Nothing Then
                        toSQL.Parameters.Item("@Cd_TipoRecebimento").Value = .CdTipoRecebimento
                    Else
                        toSQL.Parameters.Item("@Cd_TipoRecebimento").Value = System.Convert.DBNull
                    End If

                    If Not IsDBNull(.IcSincronizado) Then
                        toSQL.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
                    Else
                        toSQL.Parameters.Item("@Ic_Sincronizado").Value = System.Convert.DBNull
                    End If

                    If Not .NmRede = String.Empty Then
                        toSQL.Parameters.Item("@Nm_Rede").Value = .NmRede
                    Else
                        toSQL.Parameters.Item("@Nm_Rede").Value = System.Convert.DBNull
                    End If

                    If Not .NoTipoTransacao = Nothing Then
                        toSQL.Parameters.Item("@No_TipoTransacao").Value = .NoTipoTransacao
                    Else
                        toSQL.Parameters.Item("@No_TipoTransacao").Value = System.Convert.DBNull
                    End If
                End With

                '-----
                Try
                    ' The row count is ignored, so an update that matches no row completes without
                    ' error.
                    .ExecuteNonQuery()
                Catch tSqlException As SqlClient.SqlException
                    Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(toSQL, tSqlException), tSqlException)
                Catch tException As Exception
                    Throw tException
                End Try
                '-----
            End With
        End With
    End Sub


    ''' <summary>
    ''' Metodo responsavel por Excluir a Operacao TEF Cadastrada.
    ''' </summary>
    ''' <param name="BDados">Conexao e Transacao.</param>
    ''' <remarks>Esse Metodo utiliza a variavel SQL Consulta da Tabela.</remarks>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef NmRede As String, ByRef NoTipoTransacao As Byte) Implements IOperacaoTEFDAL._excluir

        ' Unlike insert and update, the keys are assigned directly without the default checks, so
        ' a transaction type of 0 is sent as 0 rather than as NULL.
        With BDados
            '------
            Dim toSQL As System.Data.Common.DbCommand

            ' -- Inicializando com o Comando de Delete
            toSQL = _consultarComandoExcluir(.Conexao(), NmRede, NoTipoTransacao)

            '------
            With toSQL
                ' The keys passed to _consultarComandoExcluir are not read there. The values are
                ' set only here, and these names must match the two parameters that method
                ' declares.
                .Parameters.Item("@Nm_Rede").Value = NmRede
                .Parameters.Item("@No_TipoTransacao").Value = NoTipoTransacao
                '-----
                Try
                    .ExecuteNonQuery()
                Catch tSqlException As SqlClient.SqlException
                    Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(toSQL, tSqlException), tSqlException)
                Catch tException As Exception
                    Throw tException
                End Try
                '-----
            End With
        End With
    End Sub


    ''' <summary>
    ''' Metodo responsavel por verificar a existencia de um Operacao TEF pelo seu Cod.
    ''' </summary>
    ''' <param name="BDados">Conexao e Transacao.</param>
    ''' <param name="NmRede">Chave de Consulta.</param>
    ''' <param name="NoTipoTransacao">Chave de Consulta.</param>
    ''' <returns>Retorna Verdadeiro quando Existe ou Falso caso contrario.</returns>
    ''' <remarks>Esse Metodo utiliza a variavel SQL na Consulta da Tabela.</remarks>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef NmRede As String, ByRef NoTipoTransacao As Byte) As Boolean Implements IOperacaoTEFDAL._existe

        '-- String de SQL
        Dim tsSQL As String
        ' The SQL text comes from the same keys, and the parameters below follow the blank and
        ' zero rules used by _consultar.
        tsSQL = OperacaoTEFDALSQL._existeSQLSelect(NmRede, NoTipoTransacao)

        '-- Objeto Command
        Dim toSQL As New System.Data.SqlClient.SqlCommand(tsSQL, BDados.Conexao)

        '-- Criando Parametro
        If Not NmRede.Trim() = "" Then
            With toSQL
                .Parameters.Add("@NmRede", SqlDbType.VarChar)
                .Parameters.Item("@NmRede").Value = NmRede
            End With
        End If

        '-- Criando Parametro
        If Not NoTipoTransacao = Nothing Then
            With toSQL
                .Parameters.Add("@NoTipoTransacao", SqlDbType.Int)
                .Parameters.Item("@NoTipoTransacao").Value = NoTipoTransacao
            End With
        End If

        '------
        Dim tsIdentificador As String

        Try
            ' ExecuteScalar yields the first column of the first row, or Nothing when no row
            ' matches. Assigning the result to a String converts it, so 12 becomes "12".
            tsIdentificador = toSQL.ExecuteScalar()

            '-- Verifica se foi encontrado algum Identificador com Cod informado
            If Not tsIdentificador = String.Empty Then
                ' Nothing compares equal to String.Empty in Visual Basic, so no matching row gives
                ' False. A row whose first column is an empty string also gives False.
                Return True
            Else
                Return False
            End If
        Catch teException As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(toSQL, teException), teException)
        Catch tException As Exception
            Throw tException
        End Try

    End Function


    ''' <summary>
    ''' Metodo Responsavel por buscar o proximo Indentificador a ser usado em uma Operacao TEF.
    ''' </summary>
    ''' <param name="BDados">Conexao e Transacao.</param>
    ''' <returns>Retorna um Numerico contendo o proximo Indentificador.</returns>
    ''' <remarks>Esse Metodo utiliza uma SQL muito compativel com SQLServer.</remarks>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IOperacaoTEFDAL._consultarIdentificador
        ' Runs the parameterless text from _consultarSQLSelectIdentificador and returns its scalar
        ' as the next identifier. No parameters are added, so that text must need none.
        Dim tsSQL As String
        Dim tiIdentificador As Integer

        '-- String de SQL
        tsSQL = OperacaoTEFDALSQL._consultarSQLSelectIdentificador()

        '-- Objeto Command
        Dim toSQL As New System.Data.SqlClient.SqlCommand(tsSQL, BDados.Conexao)

        Try
            ' The scalar is converted to Integer on assignment, and Nothing from an empty result
            ' becomes 0.
            tiIdentificador = toSQL.ExecuteScalar()
            '------
            Return tiIdentificador
        Catch teException As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(toSQL, teException), teException)
        Catch tException As Exception
            Throw tException
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar from _obterNoCheckSumSQLSelect for the given keys, using the same blank
    ''' and zero rules for parameters as the other queries.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef NmRede As String, ByRef NoTipoTransacao As Byte) As Integer Implements IOperacaoTEFDAL._obterNoCheckSum

        '-- String de SQL
        Dim tsSQL As String = OperacaoTEFDALSQL._obterNoCheckSumSQLSelect(NmRede, NoTipoTransacao)

        '-- Objeto Command
        Dim toSQL As New System.Data.SqlClient.SqlCommand(tsSQL, BDados.Conexao)

        '-- Criando Parametro
        If Not NmRede.Trim() = "" Then
            With toSQL
                .Parameters.Add("@NmRede", SqlDbType.VarChar)
                .Parameters.Item("@NmRede").Value = NmRede
            End With
        End If

        If Not NoTipoTransacao = Nothing Then
            With toSQL
                .Parameters.Add("@NoTipoTransacao", SqlDbType.Int)
                .Parameters.Item("@NoTipoTransacao").Value = NoTipoTransacao
            End With
        End If

        Try
            ' The query is executed up to twice: once to test for DBNull, which returns 0, and
            ' again to read the value. With no matching row, both calls return Nothing, which also
            ' converts to 0, so the caller sees 0 in either case.
            If IsDBNull((toSQL.ExecuteScalar())) Then
                Return 0
            Else
                Return toSQL.ExecuteScalar()
            End If

        Catch teException As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(toSQL, teException), teException)
        Catch tException As Exception
            Throw tException
        End Try

    End Function


#End Region

#Region "Métodos Privados"

    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim tsSQL As String

        tsSQL = OperacaoTEFDALSQL._consultarSQLInsert()

        Dim toSQL As SqlClient.SqlCommand
        toSQL = New SqlClient.SqlCommand(tsSQL, conexao)

        With toSQL
            .Parameters.Add("@Cd_TipoRecebimento", System.Data.SqlDbType.Int, 10, "Cd_TipoRecebimento")
            .Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Rede", SqlDbType.VarChar, 30, "Nm_Rede")
            .Parameters.Add("@No_TipoTransacao", System.Data.SqlDbType.Int, 10, "No_TipoTransacao")

        End With

        Return toSQL
    End Function


    ''' <summary>
    ''' Declares the same parameter set as the insert command, so _alterar can fill it the same way;
    ''' only the SQL text from _consultarSQLUpdate differs.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim tsSQL As String

        tsSQL = OperacaoTEFDALSQL._consultarSQLUpdate()

        Dim toSQL As SqlClient.SqlCommand
        toSQL = New SqlClient.SqlCommand(tsSQL, conexao)

        With toSQL
            .Parameters.Add("@Cd_TipoRecebimento", System.Data.SqlDbType.Int, 10, "Cd_TipoRecebimento")
            .Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Rede", SqlDbType.VarChar, 30, "Nm_Rede")
            .Parameters.Add("@No_TipoTransacao", System.Data.SqlDbType.Int, 10, "No_TipoTransacao")
        End With

        Return toSQL
    End Function


    ''' <summary>
    ''' NmRede and NoTipoTransacao are accepted but not read; _excluir assigns their values after
    ''' this returns. Only the two key parameters are declared.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef NmRede As String, ByRef NoTipoTransacao As Byte) As System.Data.Common.DbCommand
        Dim tsSQL As String

        tsSQL = OperacaoTEFDALSQL._consultarSQLDelete()

        Dim toSQL As SqlClient.SqlCommand
        toSQL = New SqlClient.SqlCommand(tsSQL, conexao)

        With toSQL
            .Parameters.Add("@Nm_Rede", SqlDbType.VarChar, 30, "Nm_Rede")
            .Parameters.Add("@No_TipoTransacao", System.Data.SqlDbType.Int, 10, "No_TipoTransacao")
        End With

        Return toSQL
    End Function


#End Region

End Class
