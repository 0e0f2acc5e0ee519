' Reads, inserts, updates, deletes and checks rows identified by three integers (a user code, a
' year and a month), and refreshes and validates checksums for one row or for the whole table.
' Each member takes its statement text from ApuracaoPISDALSQL, builds a new SqlCommand on the
' connection held by BancoDeDados, binds parameters and runs it. The code shares two conventions.
' An integer key equal to zero counts as "not given", while the other fields become NULL only when
' they already hold DBNull. Every SqlException raised while running a statement is rewrapped as
' ExecuteSqlException. The class keeps no state between calls.
#Region " Imports "

Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

#End Region

''' <summary>
''' Every interface member is implemented by a Private method bound through Implements, so callers
''' reach them only through an IApuracaoPISDAL reference. Nothing here opens, closes or disposes the
''' connection or starts a transaction. BDados.Conexao must therefore already be open before any
''' member runs, and commit or rollback stays with the caller.
''' </summary>
Public Class ApuracaoPISDALSqlServer
    Implements IApuracaoPISDAL

#Region " Métodos membros de IApuracaoPISDAL "

    ''' <summary>
    ''' Executa a consulta de IApuracaoPISDAL e retorna um DataReader contendo o resultado.
    ''' </summary>
    ''' <param name="BDados">Conexão ativa com o banco de dados.</param>
    ''' <returns>DataReader contendo o resultado.</returns>
    Private Function _consultar(
            ByRef BDados As BancoDeDados,
            Optional ByVal CdPessoaUsuaria As Integer = Nothing,
            Optional ByVal NoAno As Integer = Nothing,
            Optional ByVal NoMes As Integer = Nothing
            ) As Common.DbDataReader Implements IApuracaoPISDAL._consultar

        'Armazena a instrução SELECT.
        Dim SQL As String = ApuracaoPISDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoAno, NoMes)

        'cria e configura o comando 
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        ' The optional Integer parameters default to Nothing, which for Integer is 0, so this test
        ' really compares with zero. An explicit 0 filter is treated the same as an omitted one
        ' and gets no parameter. Example: NoAno = 0 and NoMes = 5 add only @NoMes. The same three
        ' values were passed to _consultarSQLSelect, so the text and this parameter list must
        ' agree: a placeholder left in the text without a matching parameter makes ExecuteReader
        ' fail.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoAno <> Nothing Then
            With Comando
                .Parameters.Add("@NoAno", SqlDbType.Int)
                .Parameters("@NoAno").Value = NoAno
            End With
        End If

        If NoMes <> Nothing Then
            With Comando
                .Parameters.Add("@NoMes", SqlDbType.Int)
                .Parameters("@NoMes").Value = NoMes
            End With
        End If

        'cria o dataReader para receber os dados retornados
        Try
            'retorna o dataReader com os dados
            Return Comando.ExecuteReader
        Catch Ex As SqlException
            ' On success the open reader goes back to the caller. The caller must read and close
            ' it before the same connection runs another command, unless multiple active result
            ' sets are enabled. A server error is rethrown as ExecuteSqlException, whose message
            ' is built by MergeSqlEParametro from the command and the exception, with the
            ' SqlException kept as the inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, Ex), Ex)
        Catch Ex As Exception
            ' Anything other than a SqlException is not rewrapped and goes straight back to the
            ' caller.
            Throw Ex
        End Try

    End Function

    ''' <summary>
    ''' Executa a consulta de IApuracaoPISDAL e retorna um DataReader contendo o resultado.
    ''' </summary>
    ''' <param name="BDados">Conexão ativa com o banco de dados.</param>
    ''' <param name="CdPessoaUsuaria">Chave de IApuracaoPISDAL.</param>
    ''' <returns>DataReader contendo o resultado.</returns>
    Private Function _obter(
            ByRef BDados As BancoDeDados,
            ByRef CdPessoaUsuaria As Integer,
            ByRef NoAno As Integer,
            ByRef NoMes As Integer
            ) As Common.DbDataReader Implements IApuracaoPISDAL._obter

        'Armazena a instrução SELECT.
        Dim SQL As String = ApuracaoPISDALSQL._obterSQLSelect(CdPessoaUsuaria, NoAno, NoMes)

        'cria e configura o comando 
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        ' The same zero-means-absent rule as in _consultar applies to the key fields, but here all
        ' three arrive from the caller rather than as optional defaults. The arguments are ByRef
        ' yet never assigned, so the caller's variables keep their values.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoAno <> Nothing Then
            With Comando
                .Parameters.Add("@NoAno", SqlDbType.Int)
                .Parameters("@NoAno").Value = NoAno
            End With
        End If

        If NoMes <> Nothing Then
            With Comando
                .Parameters.Add("@NoMes", SqlDbType.Int)
                .Parameters("@NoMes").Value = NoMes
            End With
        End If

        'cria o dataReader para receber os dados retornados
        Try
            'retorna o dataReader com os dados
            Return Comando.ExecuteReader

        Catch Ex As SqlException
            ' Same error translation as the other readers. The caller sees ExecuteSqlException
            ' carrying the SQL context, not a bare SqlException.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Function

    ''' <summary>
    ''' Executa a inclusão de um novo IApuracaoPISDAL.
    ''' </summary>
    ''' <param name="BDados">Conexão ativa com o banco de dados.</param>
    ''' <param name="ApuracaoPISBO">IApuracaoPISDAL a ser incluída.</param>
    Private Sub _incluir(
            ByRef BDados As BancoDeDados,
            ByRef ApuracaoPISBO As ApuracaoPISBO
            ) Implements IApuracaoPISDAL._incluir

        'Armazena o comando da inserção.
        Dim Comando As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        ' Every parameter that _consultarComandoIncluir declared is given a value here,
        ' DBNull.Value in the empty case. SqlClient rejects a declared parameter whose Value was
        ' never set, so no branch can skip the assignment.
        With ApuracaoPISBO

            ' Key fields are Integer, so "empty" means zero. Example: CdPessoaUsuaria = 0 is
            ' written as NULL, while CdPessoaUsuaria = 12 is written as 12.
            If .CdPessoaUsuaria <> Nothing Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            ' The remaining fields use IsDBNull rather than a zero test. Only a field that
            ' actually holds DBNull becomes NULL, and a zero amount or a False flag is stored as
            ' is.
            If IsDBNull(.IcSincronizado) = False Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            If .NoAno <> Nothing Then
                Comando.Parameters("@No_Ano").Value = .NoAno
            Else
                Comando.Parameters("@No_Ano").Value = DBNull.Value
            End If

            If .NoMes <> Nothing Then
                Comando.Parameters("@No_Mes").Value = .NoMes
            Else
                Comando.Parameters("@No_Mes").Value = DBNull.Value
            End If

            ' Amounts follow the same rule: VlARecolher = 0 stores 0, not NULL. The value is
            ' passed to a Decimal parameter as it is, with no rounding here.
            If IsDBNull(.VlARecolher) = False Then
                Comando.Parameters("@Vl_ARecolher").Value = .VlARecolher
            Else
                Comando.Parameters("@Vl_ARecolher").Value = DBNull.Value
            End If

            If IsDBNull(.VlBCCreditoOperacoesPropriasComercializacao) = False Then
                Comando.Parameters("@Vl_BCCreditoOperacoesPropriasComercializacao").Value = .VlBCCreditoOperacoesPropriasComercializacao
            Else
                Comando.Parameters("@Vl_BCCreditoOperacoesPropriasComercializacao").Value = DBNull.Value
            End If

            If IsDBNull(.VlBCCreditoOperacoesPropriasDespesa) = False Then
                Comando.Parameters("@Vl_BCCreditoOperacoesPropriasDespesa").Value = .VlBCCreditoOperacoesPropriasDespesa
            Else
                Comando.Parameters("@Vl_BCCreditoOperacoesPropriasDespesa").Value = DBNull.Value
            End If

            If IsDBNull(.VlBcDebitoOperacoesProprias) = False Then
                Comando.Parameters("@Vl_BcDebitoOperacoesProprias").Value = .VlBcDebitoOperacoesProprias
            Else
                Comando.Parameters("@Vl_BcDebitoOperacoesProprias").Value = DBNull.Value
            End If

            If IsDBNull(.VlCreditoOperacoesPropriasComercializacao) = False Then
                Comando.Parameters("@Vl_CreditoOperacoesPropriasComercializacao").Value = .VlCreditoOperacoesPropriasComercializacao
            Else
                Comando.Parameters("@Vl_CreditoOperacoesPropriasComercializacao").Value = DBNull.Value
            End If

            If IsDBNull(.VlCreditoOperacoesPropriasDespesa) = False Then
                Comando.Parameters("@Vl_CreditoOperacoesPropriasDespesa").Value = .VlCreditoOperacoesPropriasDespesa
            Else
                Comando.Parameters("@Vl_CreditoOperacoesPropriasDespesa").Value = DBNull.Value
            End If

            If IsDBNull(.VlCreditoPeriodoAnterior) = False Then
                Comando.Parameters("@Vl_CreditoPeriodoAnterior").Value = .VlCreditoPeriodoAnterior
            Else
                Comando.Parameters("@Vl_CreditoPeriodoAnterior").Value = DBNull.Value
            End If

            If IsDBNull(.VlCreditoPeriodoFuturo) = False Then
                Comando.Parameters("@Vl_CreditoPeriodoFuturo").Value = .VlCreditoPeriodoFuturo
            Else
                Comando.Parameters("@Vl_CreditoPeriodoFuturo").Value = DBNull.Value
            End If

            If IsDBNull(.VlCreditoUtilizadoDePeriodoAnterior) = False Then
                Comando.Parameters("@Vl_CreditoUtilizadoDePeriodoAnterior").Value = .VlCreditoUtilizadoDePeriodoAnterior
            Else
                Comando.Parameters("@Vl_CreditoUtilizadoDePeriodoAnterior").Value = DBNull.Value
            End If

            If IsDBNull(.VlCreditoUtilizadoDessePeriodo) = False Then
                Comando.Parameters("@Vl_CreditoUtilizadoDessePeriodo").Value = .VlCreditoUtilizadoDessePeriodo
            Else
                Comando.Parameters("@Vl_CreditoUtilizadoDessePeriodo").Value = DBNull.Value
            End If

            If IsDBNull(.VlDebitoOperacoesProprias) = False Then
                Comando.Parameters("@Vl_DebitoOperacoesProprias").Value = .VlDebitoOperacoesProprias
            Else
                Comando.Parameters("@Vl_DebitoOperacoesProprias").Value = DBNull.Value
            End If

            If IsDBNull(.VlOperacoesMonofasicas) = False Then
                Comando.Parameters("@Vl_OperacoesMonofasicas").Value = .VlOperacoesMonofasicas
            Else
                Comando.Parameters("@Vl_OperacoesMonofasicas").Value = DBNull.Value
            End If

            If IsDBNull(.VlOperacoesSemIncidencia) = False Then
                Comando.Parameters("@Vl_OperacoesSemIncidencia").Value = .VlOperacoesSemIncidencia
            Else
                Comando.Parameters("@Vl_OperacoesSemIncidencia").Value = DBNull.Value
            End If

        End With

        'try catch para verificar erros, caso algum ocorra, lança uma exessão 
        Try
            'executa a instrução
            Comando.ExecuteNonQuery()
        Catch Ex As SqlException
            ' A rejected insert, for example one the server refuses because of a constraint,
            ' surfaces as ExecuteSqlException with the bound parameter values merged into its
            ' message.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Sub

    ''' <summary>
    ''' Executa a alteração de um IApuracaoPISDAL.
    ''' </summary>
    ''' <param name="BDados">Conexão ativa com o banco de dados.</param>
    ''' <param name="ApuracaoPISBO">IApuracaoPISDAL a ser alterada.</param>
    Private Sub _alterar(
            ByRef BDados As BancoDeDados,
            ByRef ApuracaoPISBO As ApuracaoPISBO
            ) Implements IApuracaoPISDAL._alterar

        'Armazena o comando da atualização.
        Dim Comando As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        ' Uses the same field-to-parameter mapping as _incluir, but the statement comes from
        ' _consultarComandoAtualizar. The key fields are bound from the business object alongside
        ' the values, so the row that changes is the one whose key the update text matches with
        ' those parameters.
        With ApuracaoPISBO

            ' As in insertion, a zero key becomes NULL. An update whose key is zero is therefore
            ' sent with a NULL key parameter.
            If .CdPessoaUsuaria <> Nothing Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            If IsDBNull(.IcSincronizado) = False Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            If .NoAno <> Nothing Then
                Comando.Parameters("@No_Ano").Value = .NoAno
            Else
                Comando.Parameters("@No_Ano").Value = DBNull.Value
            End If

            If .NoMes <> Nothing Then
                Comando.Parameters("@No_Mes").Value = .NoMes
            Else
                Comando.Parameters("@No_Mes").Value = DBNull.Value
            End If

            If IsDBNull(.VlARecolher) = False Then
                Comando.Parameters("@Vl_ARecolher").Value = .VlARecolher
            Else
                Comando.Parameters("@Vl_ARecolher").Value = DBNull.Value
            End If

            If IsDBNull(.VlBCCreditoOperacoesPropriasComercializacao) = False Then
                Comando.Parameters("@Vl_BCCreditoOperacoesPropriasComercializacao").Value = .VlBCCreditoOperacoesPropriasComercializacao
            Else
                Comando.Parameters("@Vl_BCCreditoOperacoesPropriasComercializacao").Value = DBNull.Value
            End If

            If IsDBNull(.VlBCCreditoOperacoesPropriasDespesa) = False Then
                Comando.Parameters("@Vl_BCCreditoOperacoesPropriasDespesa").Value = .VlBCCreditoOperacoesPropriasDespesa
            Else
                Comando.Parameters("@Vl_BCCreditoOperacoesPropriasDespesa").Value = DBNull.Value
            End If

            If IsDBNull(.VlBcDebitoOperacoesProprias) = False Then
                Comando.Parameters("@Vl_BcDebitoOperacoesProprias").Value = .VlBcDebitoOperacoesProprias
            Else
                Comando.Parameters("@Vl_BcDebitoOperacoesProprias").Value = DBNull.Value
            End If

            If IsDBNull(.VlCreditoOperacoesPropriasComercializacao) = False Then
                Comando.Parameters("@Vl_CreditoOperacoesPropriasComercializacao").Value = .VlCreditoOperacoesPropriasComercializacao
            Else
                Comando.Parameters("@Vl_CreditoOperacoesPropriasComercializacao").Value = DBNull.Value
            End If

            If IsDBNull(.VlCreditoOperacoesPropriasDespesa) = False Then
                Comando.Parameters("@Vl_CreditoOperacoesPropriasDespesa").Value = .VlCreditoOperacoesPropriasDespesa
            Else
                Comando.Parameters("@Vl_CreditoOperacoesPropriasDespesa").Value = DBNull.Value
            End If

            If IsDBNull(.VlCreditoPeriodoAnterior) = False Then
                Comando.Parameters("@Vl_CreditoPeriodoAnterior").Value = .VlCreditoPeriodoAnterior
            Else
                Comando.Parameters("@Vl_CreditoPeriodoAnterior").Value = DBNull.Value
            End If

            If IsDBNull(.VlCreditoPeriodoFuturo) = False Then
                Comando.Parameters("@Vl_CreditoPeriodoFuturo").Value = .VlCreditoPeriodoFuturo
            Else
                Comando.Parameters("@Vl_CreditoPeriodoFuturo").Value = DBNull.Value
            End If

            If IsDBNull(.VlCreditoUtilizadoDePeriodoAnterior) = False Then
                Comando.Parameters("@Vl_CreditoUtilizadoDePeriodoAnterior").Value = .VlCreditoUtilizadoDePeriodoAnterior
            Else
                Comando.Parameters("@Vl_CreditoUtilizadoDePeriodoAnterior").Value = DBNull.Value
            End If

            If IsDBNull(.VlCreditoUtilizadoDessePeriodo) = False Then
                Comando.Parameters("@Vl_CreditoUtilizadoDessePeriodo").Value = .VlCreditoUtilizadoDessePeriodo
            Else
                Comando.Parameters("@Vl_CreditoUtilizadoDessePeriodo").Value = DBNull.Value
            End If

            If IsDBNull(.VlDebitoOperacoesProprias) = False Then
                Comando.Parameters("@Vl_DebitoOperacoesProprias").Value = .VlDebitoOperacoesProprias
            Else
                Comando.Parameters("@Vl_DebitoOperacoesProprias").Value = DBNull.Value
            End If

            If IsDBNull(.VlOperacoesMonofasicas) = False Then
                Comando.Parameters("@Vl_OperacoesMonofasicas").Value = .VlOperacoesMonofasicas
            Else
                Comando.Parameters("@Vl_OperacoesMonofasicas").Value = DBNull.Value
            End If

            If IsDBNull(.VlOperacoesSemIncidencia) = False Then
                Comando.Parameters("@Vl_OperacoesSemIncidencia").Value = .VlOperacoesSemIncidencia
            Else
                Comando.Parameters("@Vl_OperacoesSemIncidencia").Value = DBNull.Value
            End If

        End With

        'try catch para verificar erros, caso algum ocorra, lança uma exessão 
        Try
            'executa a instrução
            Comando.ExecuteNonQuery()
        Catch Ex As SqlException
            ' A server-side failure of the update is rewrapped with the parameters for diagnosis.
            ' No rows-affected count is checked, so an update that matches nothing completes
            ' silently.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    ''' <summary>
    ''' Executa a exclusão de um IApuracaoPISDAL.
    ''' </summary>
    ''' <param name="BDados">Conexão ativa com o banco de dados.</param>
    ''' <param name="CdPessoaUsuaria">Chave de IApuracaoPISDAL a ser excluída.</param>
    Private Sub _excluir(
            ByRef BDados As BancoDeDados,
            ByRef CdPessoaUsuaria As Integer,
            ByRef NoAno As Integer,
            ByRef NoMes As Integer
            ) Implements IApuracaoPISDAL._excluir

        'cria o comando para a exclusão
        Dim Comando As Common.DbCommand =
            _consultarComandoExcluir(
            BDados.Conexao,
            CdPessoaUsuaria,
            NoAno,
            NoMes)

        'define o valor da PK
        With Comando
            ' Parameter names use the underscore form declared by _consultarComandoExcluir; a
            ' mismatch would throw when looked up by name. Unlike insert and update, there is no
            ' zero test here, so a key of 0 is sent as 0 rather than NULL.
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@No_Ano").Value = NoAno
            .Parameters("@No_Mes").Value = NoMes
        End With

        'try catch para verificar erros, caso algum ocorra, lança uma exessão 
        Try
            'executa a instrução
            Comando.ExecuteNonQuery()
        Catch Ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, Ex), Ex)
        Catch Ex As Exception
            ' The delete reports no affected-row count. Deleting a key that does not exist ends
            ' without an error.
            Throw Ex
        End Try

    End Sub

    ''' <summary>
    ''' Verifica a existência do IApuracaoPISDAL.
    ''' </summary>
    ''' <param name="BDados">Conexão ativa com o banco de dados.</param>
    ''' <param name="CdPessoaUsuaria">Chave de IApuracaoPISDAL a ser verificada sua existência.</param>
    ''' <returns>Valor Booleano indicando o resultado da verificação.</returns>
    Private Function _existe(
            ByRef BDados As BancoDeDados,
            ByRef CdPessoaUsuaria As Integer,
            ByRef NoAno As Integer,
            ByRef NoMes As Integer
            ) As Boolean Implements IApuracaoPISDAL._existe

        ' The three key values go to _existeSQLSelect, and the parameters below are added only for
        ' the non-zero ones, under the same zero-means-absent rule as the readers.
        Dim SQL As String = ApuracaoPISDALSQL._existeSQLSelect(CdPessoaUsuaria, NoAno, NoMes)

        'cria o comando
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        ' These names have no underscore, unlike the parameters used by insert, update and delete.
        ' The text from ApuracaoPISDALSQL for this method must use the same spelling.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoAno <> Nothing Then
            With Comando
                .Parameters.Add("@NoAno", SqlDbType.Int)
                .Parameters("@NoAno").Value = NoAno
            End With
        End If

        If NoMes <> Nothing Then
            With Comando
                .Parameters.Add("@NoMes", SqlDbType.Int)
                .Parameters("@NoMes").Value = NoMes
            End With
        End If

        'try catch para verificar erros, caso algum ocorra, lança uma exessão 
        Try
            'executa a instrução
            Dim RetornoConsulta As String = Comando.ExecuteScalar
            ' ExecuteScalar returns Nothing when no row comes back. Assigned to a String, Nothing
            ' compares equal to String.Empty in Visual Basic, so the result is False. Any first
            ' value whose text is not empty gives True. Example: a scalar 1 becomes "1", giving
            ' True.
            If RetornoConsulta <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch Ex As SqlException
            ' Failures while checking existence are reported the same way as the other statements,
            ' so a missing table reads as an exception rather than as False.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Function


    ''' <summary>
    ''' Runs a parameterless scalar query from _consultarSQLSelectIdentificador and returns its
    ''' first column as an Integer.
    ''' </summary>
    Private Function _consultarIdentificador(
            ByRef BDados As BancoDeDados
            ) As Integer Implements IApuracaoPISDAL._consultarIdentificador

        Dim SQL As String = ApuracaoPISDALSQL._consultarSQLSelectIdentificador

        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        Try
            ' The Object from ExecuteScalar is converted implicitly to Integer. A query that
            ' returns no row yields Nothing, which converts to 0.
            Return Comando.ExecuteScalar
        Catch Ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Function


    ''' <summary>
    ''' Returns the stored checksum number for one key, or 0 when the query yields DBNull. The keys
    ''' follow the same zero-means-no-parameter rule as the readers.
    ''' </summary>
    Private Function _obterNoCheckSum(
            ByRef BDados As BancoDeDados,
            ByRef CdPessoaUsuaria As Integer,
            ByRef NoAno As Integer,
            ByRef NoMes As Integer) As Integer Implements IApuracaoPISDAL._obterNoCheckSum

        ' The SQL text is built from the same three values that decide which parameters are added
        ' below, so both must treat zero the same way.
        Dim SQL As String = ApuracaoPISDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoAno, NoMes)

        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoAno <> Nothing Then
            With Comando
                .Parameters.Add("@NoAno", SqlDbType.Int)
                .Parameters("@NoAno").Value = NoAno
            End With
        End If

        If NoMes <> Nothing Then
            With Comando
                .Parameters.Add("@NoMes", SqlDbType.Int)
                .Parameters("@NoMes").Value = NoMes
            End With
        End If

        Try

            ' The scalar query runs here only to test for DBNull. A DBNull result, such as an
            ' aggregate over no rows, maps to 0.
            If IsDBNull(Comando.ExecuteScalar) Then
                Return 0
            Else
                ' The query runs a second time to get the value actually returned. Both runs hit
                ' the server, and the result comes from this second run.
                Return Comando.ExecuteScalar
            End If

        Catch Ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Function

    ''' <summary>
    ''' Sends the key of one business object to the statement from
    ''' _selectUpDateCheckSumDeRegistroPAFSQL, so the stored checksum for that row is refreshed on
    ''' the server side.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(
            ByRef BDados As BancoDeDados,
            ByRef ApuracaoPISBO As ApuracaoPISBO
            ) Implements IApuracaoPISDAL._atualizarCheckSumDeRegistroPAF

        'Armazena o comando para update
        Dim Comando As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        'define os values dos parameters
        With ApuracaoPISBO

            ' Same zero-to-NULL key rule as insertion. A business object whose key fields are
            ' still zero sends three NULLs.
            If .CdPessoaUsuaria <> Nothing Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            If .NoAno <> Nothing Then
                Comando.Parameters("@No_Ano").Value = .NoAno
            Else
                Comando.Parameters("@No_Ano").Value = DBNull.Value
            End If

            If .NoMes <> Nothing Then
                Comando.Parameters("@No_Mes").Value = .NoMes
            Else
                Comando.Parameters("@No_Mes").Value = DBNull.Value
            End If

        End With

        ' No affected-row count is read, so a key that matches no row finishes without an error.
        Try
            'executa instrução
            Comando.ExecuteNonQuery()
        Catch Ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    ''' <summary>
    ''' Works on the whole table: the statement from _selectUpDateCheckSumDeTabelaPAFSQL takes no
    ''' parameters and runs once.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(
            ByRef BDados As BancoDeDados
            ) Implements IApuracaoPISDAL._atualizarCheckSumDeTabelaPAF

        'Armazena o comando para update
        Dim Comando As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        ' Server errors are rewrapped. The command text alone goes into the message, since there
        ' are no parameters to merge.
        Try
            'executa instrução
            Comando.ExecuteNonQuery()
        Catch Ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Sub

    ''' <summary>
    ''' Validar CheckSum de Tabela de PAF
    ''' </summary>
    ''' <returns>Valor Booleano indicando o resultado da verificação.</returns>
    Private Function _validarCheckSumDeTabelaPAF(
            ByRef BDados As BancoDeDados) As Boolean Implements IApuracaoPISDAL._validarCheckSumDeTabelaPAF

        ' The validation query takes no parameters. Its single scalar is read as a count of
        ' checksum mismatches, where zero means valid.
        Dim SQL As String = ApuracaoPISDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        'cria o comando
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        ' Starts False, so any nonzero scalar leaves the result False.
        Dim Retorno As Boolean = False

        'try catch para verificar erros, caso algum ocorra, lança uma exessão 
        Try
            'executa a instrução
            If Comando.ExecuteScalar = 0 Then
                ' Only a scalar equal to 0 flips the result. Example: 0 gives True and 3 gives
                ' False.
                Retorno = True
            End If
            Return Retorno
        Catch Ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Function

    ''' <summary>
    ''' Validar o CheckSum de um registro de Apuração de PIS
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(
            ByRef BDados As BancoDeDados,
            ByRef ApuracaoPISBO As ApuracaoPISBO) As Boolean Implements IApuracaoPISDAL._validarCheckSumDeRegistroPAF

        ' Row-level counterpart of _validarCheckSumDeTabelaPAF. It binds the business object's
        ' key, and a scalar of 0 means the row checks out.
        Dim SQL As String = ApuracaoPISDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        'determina o tipo de cada parametro
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
        Comando.Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")

        ' Key values are bound with the zero-to-NULL rule. A business object with an unset key
        ' therefore validates against NULL keys.
        With ApuracaoPISBO

            If .CdPessoaUsuaria <> Nothing Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            If .NoAno <> Nothing Then
                Comando.Parameters("@No_Ano").Value = .NoAno
            Else
                Comando.Parameters("@No_Ano").Value = DBNull.Value
            End If

            If .NoMes <> Nothing Then
                Comando.Parameters("@No_Mes").Value = .NoMes
            Else
                Comando.Parameters("@No_Mes").Value = DBNull.Value
            End If

        End With

        ' No initializer is needed: a Boolean defaults to False, so the function returns True only
        ' when the scalar below is 0.
        Dim Retorno As Boolean

        ' Example: a scalar of 0 returns True and a scalar of 1 returns False. Errors raised while
        ' the query runs follow the usual ExecuteSqlException path.
        Try
            'executa instrução
            If Comando.ExecuteScalar = 0 Then
                Retorno = True
            End If

            Return Retorno
        Catch Ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Function

#End Region

#Region " Métodos privados "

    ''' <summary>
    ''' Retorna o comando da inserção.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

        ' Only declares the parameters, with their types and source columns, and assigns no
        ' values. The caller, _incluir, must fill every one by name before running the command.
        Dim SQL As String = ApuracaoPISDALSQL._consultarSQLInsert()

        Dim Comando As New SqlCommand(SQL, conexao)

        'determina o tipo de cada parametro
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' The flag is declared as Bit, so the value bound from IcSincronizado must convert to a
        ' SQL bit.
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Comando.Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
        Comando.Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")
        ' All value fields are declared as Decimal, so the business object's amounts are sent as
        ' decimals, one parameter per column.
        Comando.Parameters.Add("@Vl_ARecolher", SqlDbType.Decimal, 15, "Vl_ARecolher")
        Comando.Parameters.Add("@Vl_BCCreditoOperacoesPropriasComercializacao", SqlDbType.Decimal, 15, "Vl_BCCreditoOperacoesPropriasComercializacao")
        Comando.Parameters.Add("@Vl_BCCreditoOperacoesPropriasDespesa", SqlDbType.Decimal, 15, "Vl_BCCreditoOperacoesPropriasDespesa")
        Comando.Parameters.Add("@Vl_BcDebitoOperacoesProprias", SqlDbType.Decimal, 15, "Vl_BcDebitoOperacoesProprias")
        Comando.Parameters.Add("@Vl_CreditoOperacoesPropriasComercializacao", SqlDbType.Decimal, 15, "Vl_CreditoOperacoesPropriasComercializacao")
        Comando.Parameters.Add("@Vl_CreditoOperacoesPropriasDespesa", SqlDbType.Decimal, 15, "Vl_CreditoOperacoesPropriasDespesa")
        Comando.Parameters.Add("@Vl_CreditoPeriodoAnterior", SqlDbType.Decimal, 15, "Vl_CreditoPeriodoAnterior")
        Comando.Parameters.Add("@Vl_CreditoPeriodoFuturo", SqlDbType.Decimal, 15, "Vl_CreditoPeriodoFuturo")
        Comando.Parameters.Add("@Vl_CreditoUtilizadoDePeriodoAnterior", SqlDbType.Decimal, 15, "Vl_CreditoUtilizadoDePeriodoAnterior")
        Comando.Parameters.Add("@Vl_CreditoUtilizadoDessePeriodo", SqlDbType.Decimal, 15, "Vl_CreditoUtilizadoDessePeriodo")
        Comando.Parameters.Add("@Vl_DebitoOperacoesProprias", SqlDbType.Decimal, 15, "Vl_DebitoOperacoesProprias")
        Comando.Parameters.Add("@Vl_OperacoesMonofasicas", SqlDbType.Decimal, 15, "Vl_OperacoesMonofasicas")
        Comando.Parameters.Add("@Vl_OperacoesSemIncidencia", SqlDbType.Decimal, 15, "Vl_OperacoesSemIncidencia")


        'retorna o comando preparado
        Return Comando

    End Function

    ''' <summary>
    ''' Retorna o comando da atualização.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand

        ' Declares the same parameter set as the insert builder. _alterar relies on both lists
        ' having identical names, because it fills them with the same code.
        Dim SQL As String = ApuracaoPISDALSQL._consultarSQLUpdate

        Dim Comando As New SqlCommand(SQL, conexao)

        'determina o tipo de cada parametro
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Comando.Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
        Comando.Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")
        Comando.Parameters.Add("@Vl_ARecolher", SqlDbType.Decimal, 15, "Vl_ARecolher")
        Comando.Parameters.Add("@Vl_BCCreditoOperacoesPropriasComercializacao", SqlDbType.Decimal, 15, "Vl_BCCreditoOperacoesPropriasComercializacao")
        Comando.Parameters.Add("@Vl_BCCreditoOperacoesPropriasDespesa", SqlDbType.Decimal, 15, "Vl_BCCreditoOperacoesPropriasDespesa")
        Comando.Parameters.Add("@Vl_BcDebitoOperacoesProprias", SqlDbType.Decimal, 15, "Vl_BcDebitoOperacoesProprias")
        Comando.Parameters.Add("@Vl_CreditoOperacoesPropriasComercializacao", SqlDbType.Decimal, 15, "Vl_CreditoOperacoesPropriasComercializacao")
        Comando.Parameters.Add("@Vl_CreditoOperacoesPropriasDespesa", SqlDbType.Decimal, 15, "Vl_CreditoOperacoesPropriasDespesa")
        Comando.Parameters.Add("@Vl_CreditoPeriodoAnterior", SqlDbType.Decimal, 15, "Vl_CreditoPeriodoAnterior")
        Comando.Parameters.Add("@Vl_CreditoPeriodoFuturo", SqlDbType.Decimal, 15, "Vl_CreditoPeriodoFuturo")
        Comando.Parameters.Add("@Vl_CreditoUtilizadoDePeriodoAnterior", SqlDbType.Decimal, 15, "Vl_CreditoUtilizadoDePeriodoAnterior")
        Comando.Parameters.Add("@Vl_CreditoUtilizadoDessePeriodo", SqlDbType.Decimal, 15, "Vl_CreditoUtilizadoDessePeriodo")
        Comando.Parameters.Add("@Vl_DebitoOperacoesProprias", SqlDbType.Decimal, 15, "Vl_DebitoOperacoesProprias")
        Comando.Parameters.Add("@Vl_OperacoesMonofasicas", SqlDbType.Decimal, 15, "Vl_OperacoesMonofasicas")
        Comando.Parameters.Add("@Vl_OperacoesSemIncidencia", SqlDbType.Decimal, 15, "Vl_OperacoesSemIncidencia")


        'retorna o comando preparado
        Return Comando

    End Function

    ''' <summary>
    ''' Retorna o comando da exclusão.
    ''' </summary>
    Private Function _consultarComandoExcluir(
            ByRef conexao As Common.DbConnection,
            ByRef CdPessoaUsuaria As Integer,
            ByRef NoAno As Integer,
            ByRef NoMes As Integer
            ) As Common.DbCommand

        ' Only the three key parameters are declared, in underscore form. The values are assigned
        ' afterwards by _excluir, not here.
        Dim SQL As String = ApuracaoPISDALSQL._consultarSQLDelete()

        Dim Comando As New SqlCommand(SQL, conexao)

        'determina o tipo de cada parametro
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
        Comando.Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")

        'retorna o comando preparado
        Return Comando

    End Function

    ''' <summary>
    ''' Declares the three key parameters for the single-row checksum refresh.
    ''' _atualizarCheckSumDeRegistroPAF then fills them from the business object.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim SQL As String = ApuracaoPISDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim Comando As New SqlCommand(SQL, conexao)


        'determina o tipo de cada parametro
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
        Comando.Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")


        'retorna o comando preparado
        Return Comando

    End Function

    ''' <summary>
    ''' Returns a parameterless command for the table-wide checksum refresh. It is built on the
    ''' connection passed in and not executed here.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim SQL As String = ApuracaoPISDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim Comando As New SqlCommand(SQL, conexao)

        'retorna o comando preparado
        Return Comando

    End Function

#End Region

End Class
