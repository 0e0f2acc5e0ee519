' Reads and writes ParcelaFechamentoCartaoBandeiraBO rows in SQL Server through the
' IParcelaFechamentoCartaoBandeiraDAL contract, using the connection exposed by the BancoDeDados
' passed to each interface method. Each operation gets its SQL text from
' ParcelaFechamentoCartaoBandeiraDALSQL, wraps it in a SqlCommand, binds values as typed
' parameters and runs it as a reader, a scalar or a non-query. Filtering queries add a parameter
' only when its argument differs from Nothing, so 0 and the default Date mean "no filter". Inserts
' and updates instead use commands from the private helpers, which declare all twelve parameters
' up front, and fill unset values with DBNull. Each SqlException raised while executing is
' rethrown as ExecuteSqlException, with text built from the failing command by
' Conversor.ParaString.MergeSqlEParametro.
#Region "  Imports  "
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports System.Data.Common
#End Region

''' <summary>
''' The implementing members are declared Private, so callers reach them only through an
''' IParcelaFechamentoCartaoBandeiraDAL reference, not through this class type. No state is kept
''' between calls: each method creates its own command on the connection it is handed.
''' </summary>
Public Class ParcelaFechamentoCartaoBandeiraDALSqlServer
    Implements IParcelaFechamentoCartaoBandeiraDAL

#Region " Métodos públicos "
    ''' <summary>
    ''' Returns an open reader over the rows that match whichever filters are set. An Int32 argument
    ''' counts as set only when it is not 0, because comparing a value type with Nothing compares it
    ''' with its default, so a real key of 0 cannot be filtered on. The caller owns the returned
    ''' reader and must close it before running another command on the same connection, unless that
    ''' connection allows multiple active result sets.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados _
            , Optional ByVal CdBandeiraCartao As Int32 = Nothing _
            , Optional ByVal CdFechamentoCartao As Int32 = Nothing _
            , Optional ByVal CdPessoaUsuaria As Int32 = Nothing _
            , Optional ByVal CdSeqDespesa As Int32 = Nothing _
            , Optional ByVal DtCreditoBancoInicial As Date = Nothing _
            , Optional ByVal DtCreditoBancoFinal As Date = Nothing _
            , Optional ByVal NoItemDespesa As Int32 = Nothing _
            , Optional ByVal NoLanCcBancaria As Int32 = Nothing _
            , Optional ByVal NoParcela As Int32 = Nothing _
           ) As DbDataReader Implements IParcelaFechamentoCartaoBandeiraDAL._consultar

        Dim _strsql As String

        ' The builder receives the same arguments that decide which parameters are bound below.
        ' Every placeholder it writes into the text needs a parameter of the same name here, or
        ' SQL Server rejects the command when it runs.
        _strsql = ParcelaFechamentoCartaoBandeiraDALSQL._consultarSQLSelect(CdBandeiraCartao, CdFechamentoCartao, CdPessoaUsuaria, CdSeqDespesa, DtCreditoBancoInicial, DtCreditoBancoFinal, NoItemDespesa, NoLanCcBancaria, NoParcela)
        Dim _cmdconsultar As New SqlCommand(_strsql, BDados.Conexao)

        ' Example: CdBandeiraCartao = 3 binds @CdBandeiraCartao = 3, while CdBandeiraCartao = 0 or
        ' omitted binds nothing. Names here carry no underscore, unlike the names used by the
        ' insert, update and delete commands.
        If CdBandeiraCartao <> Nothing Then
            With _cmdconsultar
                .Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
                .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
            End With
        End If

        If CdFechamentoCartao <> Nothing Then
            With _cmdconsultar
                .Parameters.Add("@CdFechamentoCartao", SqlDbType.Int)
                .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With _cmdconsultar
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdSeqDespesa <> Nothing Then
            With _cmdconsultar
                .Parameters.Add("@CdSeqDespesa", SqlDbType.Int)
                .Parameters("@CdSeqDespesa").Value = CdSeqDespesa
            End With
        End If

        ' The range is bound only when both ends differ from the default Date value
        ' (Date.MinValue). With only one end given, neither parameter is added. SqlDbType.Date
        ' sends just the date part, so any time of day is dropped.
        If DtCreditoBancoInicial <> Nothing And DtCreditoBancoFinal <> Nothing Then
            With _cmdconsultar
                .Parameters.Add("@DtCreditoBancoInicial", SqlDbType.Date)
                .Parameters.Add("@DtCreditoBancoFinal", SqlDbType.Date)

                .Parameters("@DtCreditoBancoInicial").Value = DtCreditoBancoInicial
                .Parameters("@DtCreditoBancoFinal").Value = DtCreditoBancoFinal
            End With
        End If

        If NoItemDespesa <> Nothing Then
            With _cmdconsultar
                .Parameters.Add("@NoItemDespesa", SqlDbType.Int)
                .Parameters("@NoItemDespesa").Value = NoItemDespesa
            End With
        End If

        If NoLanCcBancaria <> Nothing Then
            With _cmdconsultar
                .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
                .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
            End With
        End If

        If NoParcela <> Nothing Then
            With _cmdconsultar
                .Parameters.Add("@NoParcela", SqlDbType.Int)
                .Parameters("@NoParcela").Value = NoParcela
            End With
        End If

        ' Only the execute call is guarded here; errors that come up later, while the caller reads
        ' rows from the reader, are not wrapped by this method.
        Try
            Return _cmdconsultar.ExecuteReader
        Catch ex As SqlException
            ' The original SqlException is kept as the inner exception, and the message is built
            ' from the command and the error by Conversor.ParaString.MergeSqlEParametro.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_cmdconsultar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Fetches a single row by its four key values, returned as an open reader that the caller must
    ''' close. Keys equal to 0 are not bound, the same rule as in _consultar. The ByRef arguments
    ''' are only read here and are never changed.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados _
            , ByRef CdBandeiraCartao As Int32 _
            , ByRef CdFechamentoCartao As Int32 _
            , ByRef CdPessoaUsuaria As Int32 _
            , ByRef NoParcela As Int32 _
            ) As DbDataReader Implements IParcelaFechamentoCartaoBandeiraDAL._obter

        Dim _strsql As String

        ' Only the four key values go to the builder; unlike _consultar, this lookup has no date
        ' or sequence filters.
        _strsql = ParcelaFechamentoCartaoBandeiraDALSQL._obterSQLSelect(CdBandeiraCartao, CdFechamentoCartao, CdPessoaUsuaria, NoParcela)
        Dim _cmdobter As New SqlCommand(_strsql, BDados.Conexao)

        If CdBandeiraCartao <> Nothing Then
            With _cmdobter
                .Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
                .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
            End With
        End If

        If CdFechamentoCartao <> Nothing Then
            With _cmdobter
                .Parameters.Add("@CdFechamentoCartao", SqlDbType.Int)
                .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With _cmdobter
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoParcela <> Nothing Then
            With _cmdobter
                .Parameters.Add("@NoParcela", SqlDbType.Int)
                .Parameters("@NoParcela").Value = NoParcela
            End With
        End If

        Try
            Return _cmdobter.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_cmdobter, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts one row from the business object. The command comes from _consultarComandoIncluir
    ''' with all twelve parameters already declared, so this method only assigns values. Each name
    ''' assigned must exist in that helper, or the collection's indexer throws before anything is
    ''' sent.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados _
            , ByRef [ParcelaFechamentoCartaoBandeiraBO] As ParcelaFechamentoCartaoBandeiraBO _
            ) Implements IParcelaFechamentoCartaoBandeiraDAL._incluir

        Dim _cmdincluir As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With [ParcelaFechamentoCartaoBandeiraBO]
            ' Integer and date fields map their default to NULL. For example, NoParcela = 0 is
            ' written as NULL and NoParcela = 2 is written as 2, so a genuine 0 can never be
            ' stored through this method.
            If .CdBandeiraCartao <> Nothing Then
                _cmdincluir.Parameters("@Cd_BandeiraCartao").Value = .CdBandeiraCartao
            Else
                _cmdincluir.Parameters("@Cd_BandeiraCartao").Value = System.Convert.DBNull
            End If
            If .CdFechamentoCartao <> Nothing Then
                _cmdincluir.Parameters("@Cd_FechamentoCartao").Value = .CdFechamentoCartao
            Else
                _cmdincluir.Parameters("@Cd_FechamentoCartao").Value = System.Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                _cmdincluir.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                _cmdincluir.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .CdSeqDespesa <> Nothing Then
                _cmdincluir.Parameters("@Cd_SeqDespesa").Value = .CdSeqDespesa
            Else
                _cmdincluir.Parameters("@Cd_SeqDespesa").Value = System.Convert.DBNull
            End If
            If .DtCreditoBanco <> Nothing Then
                _cmdincluir.Parameters("@Dt_CreditoBanco").Value = .DtCreditoBanco
            Else
                _cmdincluir.Parameters("@Dt_CreditoBanco").Value = System.Convert.DBNull
            End If
            ' IcSincronizado is tested with IsDBNull rather than against Nothing, so only an
            ' actual DBNull becomes NULL; a False value is sent as False, not as NULL.
            If Not IsDBNull(.IcSincronizado) Then
                _cmdincluir.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                _cmdincluir.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If .NoItemDespesa <> Nothing Then
                _cmdincluir.Parameters("@No_ItemDespesa").Value = .NoItemDespesa
            Else
                _cmdincluir.Parameters("@No_ItemDespesa").Value = System.Convert.DBNull
            End If
            If .NoLanCcBancaria <> Nothing Then
                _cmdincluir.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
            Else
                _cmdincluir.Parameters("@No_LanCcBancaria").Value = System.Convert.DBNull
            End If
            If .NoParcela <> Nothing Then
                _cmdincluir.Parameters("@No_Parcela").Value = .NoParcela
            Else
                _cmdincluir.Parameters("@No_Parcela").Value = System.Convert.DBNull
            End If
            ' VlVenda follows the same rule: a value of 0 is sent as 0, and only DBNull gives
            ' NULL. This differs from the integer fields above, where 0 becomes NULL.
            If Not IsDBNull(.VlVenda) Then
                _cmdincluir.Parameters("@Vl_Venda").Value = .VlVenda
            Else
                _cmdincluir.Parameters("@Vl_Venda").Value = System.Convert.DBNull
            End If
            If .CdRecebivelCartao <> Nothing Then
                _cmdincluir.Parameters("@Cd_RecebivelCartao").Value = .CdRecebivelCartao
            Else
                _cmdincluir.Parameters("@Cd_RecebivelCartao").Value = System.Convert.DBNull
            End If
            If .CdBaixaRecebivelCartao <> Nothing Then
                _cmdincluir.Parameters("@Cd_BaixaRecebivelCartao").Value = .CdBaixaRecebivelCartao
            Else
                _cmdincluir.Parameters("@Cd_BaixaRecebivelCartao").Value = System.Convert.DBNull
            End If
        End With

        ' The affected-row count from ExecuteNonQuery is discarded; the insert is taken as done
        ' unless the server raises an error.
        Try
            _cmdincluir.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_cmdincluir, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Updates from the business object using the command from _consultarComandoAtualizar. Values
    ''' are mapped exactly as in _incluir: integer fields and the date at their default become NULL,
    ''' and IcSincronizado and VlVenda become NULL only when they are DBNull. The key columns are
    ''' bound the same way. So if the statement selects rows by these keys, a key left at 0 is sent
    ''' as NULL and, under standard SQL comparison, matches no row.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados _
            , ByRef [ParcelaFechamentoCartaoBandeiraBO] As ParcelaFechamentoCartaoBandeiraBO _
            ) Implements IParcelaFechamentoCartaoBandeiraDAL._alterar

        Dim _cmdalterar As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With [ParcelaFechamentoCartaoBandeiraBO]
            If .CdBandeiraCartao <> Nothing Then
                _cmdalterar.Parameters("@Cd_BandeiraCartao").Value = .CdBandeiraCartao
            Else
                _cmdalterar.Parameters("@Cd_BandeiraCartao").Value = System.Convert.DBNull
            End If
            If .CdFechamentoCartao <> Nothing Then
                _cmdalterar.Parameters("@Cd_FechamentoCartao").Value = .CdFechamentoCartao
            Else
                _cmdalterar.Parameters("@Cd_FechamentoCartao").Value = System.Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                _cmdalterar.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                _cmdalterar.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .CdSeqDespesa <> Nothing Then
                _cmdalterar.Parameters("@Cd_SeqDespesa").Value = .CdSeqDespesa
            Else
                _cmdalterar.Parameters("@Cd_SeqDespesa").Value = System.Convert.DBNull
            End If
            If .DtCreditoBanco <> Nothing Then
                _cmdalterar.Parameters("@Dt_CreditoBanco").Value = .DtCreditoBanco
            Else
                _cmdalterar.Parameters("@Dt_CreditoBanco").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                _cmdalterar.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                _cmdalterar.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If .NoItemDespesa <> Nothing Then
                _cmdalterar.Parameters("@No_ItemDespesa").Value = .NoItemDespesa
            Else
                _cmdalterar.Parameters("@No_ItemDespesa").Value = System.Convert.DBNull
            End If
            If .NoLanCcBancaria <> Nothing Then
                _cmdalterar.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
            Else
                _cmdalterar.Parameters("@No_LanCcBancaria").Value = System.Convert.DBNull
            End If
            If .NoParcela <> Nothing Then
                _cmdalterar.Parameters("@No_Parcela").Value = .NoParcela
            Else
                _cmdalterar.Parameters("@No_Parcela").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.VlVenda) Then
                _cmdalterar.Parameters("@Vl_Venda").Value = .VlVenda
            Else
                _cmdalterar.Parameters("@Vl_Venda").Value = System.Convert.DBNull
            End If
            If .CdRecebivelCartao <> Nothing Then
                _cmdalterar.Parameters("@Cd_RecebivelCartao").Value = .CdRecebivelCartao
            Else
                _cmdalterar.Parameters("@Cd_RecebivelCartao").Value = System.Convert.DBNull
            End If
            If .CdBaixaRecebivelCartao <> Nothing Then
                _cmdalterar.Parameters("@Cd_BaixaRecebivelCartao").Value = .CdBaixaRecebivelCartao
            Else
                _cmdalterar.Parameters("@Cd_BaixaRecebivelCartao").Value = System.Convert.DBNull
            End If
        End With

        ' As with the insert, the number of updated rows is not checked, so an update that matches
        ' nothing finishes without any error.
        Try
            _cmdalterar.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_cmdalterar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes one row by its four key values through the command from _consultarComandoExcluir.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados _
            , ByRef CdBandeiraCartao As Int32 _
            , ByRef CdFechamentoCartao As Int32 _
            , ByRef CdPessoaUsuaria As Int32 _
            , ByRef NoParcela As Int32 _
            ) Implements IParcelaFechamentoCartaoBandeiraDAL._excluir

        Dim _cmdexcluir As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdBandeiraCartao, CdFechamentoCartao, CdPessoaUsuaria, NoParcela)

        ' Unlike every other method here, the keys are bound without any test, so a 0 is sent as 0
        ' rather than being skipped or turned into NULL. The names must match the four declared in
        ' _consultarComandoExcluir.
        With _cmdexcluir
            .Parameters("@Cd_BandeiraCartao").Value = CdBandeiraCartao
            .Parameters("@Cd_FechamentoCartao").Value = CdFechamentoCartao
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@No_Parcela").Value = NoParcela
        End With

        Try
            _cmdexcluir.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_cmdexcluir, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether a row with the given keys exists, based on the first column of the first row
    ''' that the existence query returns.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados _
            , ByRef CdBandeiraCartao As Int32 _
            , ByRef CdFechamentoCartao As Int32 _
            , ByRef CdPessoaUsuaria As Int32 _
            , ByRef NoParcela As Int32 _
            ) As Boolean Implements IParcelaFechamentoCartaoBandeiraDAL._existe

        Dim _strsql As String
        ' Held as a String, so the scalar is converted implicitly; a numeric result such as 1
        ' becomes "1".
        Dim _retorno As String

        _strsql = ParcelaFechamentoCartaoBandeiraDALSQL._existeSQLSelect(CdBandeiraCartao, CdFechamentoCartao, CdPessoaUsuaria, NoParcela)
        Dim _cmdexiste As New SqlCommand(_strsql, BDados.Conexao)

        If CdBandeiraCartao <> Nothing Then
            With _cmdexiste
                .Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
                .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
            End With
        End If

        If CdFechamentoCartao <> Nothing Then
            With _cmdexiste
                .Parameters.Add("@CdFechamentoCartao", SqlDbType.Int)
                .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With _cmdexiste
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoParcela <> Nothing Then
            With _cmdexiste
                .Parameters.Add("@NoParcela", SqlDbType.Int)
                .Parameters("@NoParcela").Value = NoParcela
            End With
        End If

        ' The conversion of the scalar to String happens inside this Try, so if it fails, it falls
        ' to the general Catch and is rethrown unwrapped rather than as ExecuteSqlException.
        Try
            _retorno = _cmdexiste.ExecuteScalar
            ' With no rows, ExecuteScalar returns Nothing, and Visual Basic's string comparison
            ' treats Nothing as equal to String.Empty, so the method returns False. Any non-empty
            ' text, such as "1", returns True.
            If _retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_cmdexiste, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs a scalar query that takes no parameters and returns its result as an Int32; the
    ''' connection is the only input.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados _
                ) As Int32 Implements IParcelaFechamentoCartaoBandeiraDAL._consultarIdentificador

        Dim _strsql As String

        _strsql = ParcelaFechamentoCartaoBandeiraDALSQL._consultarSQLSelectIdentificador()
        Dim _cmdconsultarIdentificador As New SqlCommand(_strsql, BDados.Conexao)

        Dim _noSeqDespesa As Int32

        Try
            ' The scalar is converted implicitly to Int32. When the query returns no rows,
            ' ExecuteScalar gives Nothing, which converts to 0.
            _noSeqDespesa = _cmdconsultarIdentificador.ExecuteScalar
            Return _noSeqDespesa
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_cmdconsultarIdentificador, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the scalar produced by the _obterNoCheckSumSQLSelect query for the given keys as an
    ''' Int32, or 0 when that result is NULL or absent. Keys equal to 0 are left unbound, as in the
    ''' other lookups.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados _
            , ByRef CdBandeiraCartao As Int32 _
            , ByRef CdFechamentoCartao As Int32 _
            , ByRef CdPessoaUsuaria As Int32 _
            , ByRef NoParcela As Int32 _
            ) As Int32 Implements IParcelaFechamentoCartaoBandeiraDAL._obterNoCheckSum

        Dim _strsql As String
        _strsql = ParcelaFechamentoCartaoBandeiraDALSQL._obterNoCheckSumSQLSelect(CdBandeiraCartao, CdFechamentoCartao, CdPessoaUsuaria, NoParcela)
        Dim _cmdObterNoCheckSum As New SqlCommand(_strsql, BDados.Conexao)

        If CdBandeiraCartao <> Nothing Then
            With _cmdObterNoCheckSum
                .Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
                .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
            End With
        End If

        If CdFechamentoCartao <> Nothing Then
            With _cmdObterNoCheckSum
                .Parameters.Add("@CdFechamentoCartao", SqlDbType.Int)
                .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With _cmdObterNoCheckSum
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoParcela <> Nothing Then
            With _cmdObterNoCheckSum
                .Parameters.Add("@NoParcela", SqlDbType.Int)
                .Parameters("@NoParcela").Value = NoParcela
            End With
        End If

        Try
            ' ExecuteScalar runs twice, once to test for DBNull and again to fetch the value, so
            ' the query reaches the server two times and the returned number comes from the second
            ' run. A DBNull result yields 0, and no rows gives Nothing, which also converts to 0
            ' on return.
            If IsDBNull(_cmdObterNoCheckSum.ExecuteScalar) Then
                Return 0
            Else
                Return _cmdObterNoCheckSum.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_cmdObterNoCheckSum, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns an open reader from fixed query text, since the builder takes no arguments, filtered
    ''' by the two codes passed in. Parameters are matched by name, so the order in which they are
    ''' added does not have to follow the argument order.
    ''' </summary>
    Private Function _consultarParcelaFechamentoCartaoBandeira(ByRef BDados As BancoDeDados _
        , CdPessoaUsuaria As Int32 _
        , CdFechamentoCartao As Int32 _
       ) As DbDataReader Implements IParcelaFechamentoCartaoBandeiraDAL._consultarParcelaFechamentoCartaoBandeira

        Dim _strsql As String

        _strsql = ParcelaFechamentoCartaoBandeiraDALSQL._consultarParcelaFechamentoCartaoBandeiraSQL()
        Dim _cmdconsultarParcelaFechamentoCartaoBandeira As New SqlCommand(_strsql, BDados.Conexao)

        ' A 0 argument binds nothing. If the fixed text still uses @CdFechamentoCartao, SQL Server
        ' reports an undeclared variable and the call ends in ExecuteSqlException.
        If CdFechamentoCartao <> Nothing Then
            With _cmdconsultarParcelaFechamentoCartaoBandeira
                .Parameters.Add("@CdFechamentoCartao", SqlDbType.Int)
                .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With _cmdconsultarParcelaFechamentoCartaoBandeira
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return _cmdconsultarParcelaFechamentoCartaoBandeira.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_cmdconsultarParcelaFechamentoCartaoBandeira, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as the previous query, with CdBandeiraCartao as a third filter. The SQL text
    ''' again comes from a builder with no arguments, and the reader is left open for the caller to
    ''' close.
    ''' </summary>
    Private Function _consultarParcelaFechamentoCartaoBandeiraParaExclusao(ByRef BDados As BancoDeDados _
        , CdPessoaUsuaria As Int32 _
        , CdFechamentoCartao As Int32 _
        , CdBandeiraCartao As Int32 _
       ) As DbDataReader Implements IParcelaFechamentoCartaoBandeiraDAL._consultarParcelaFechamentoCartaoBandeiraParaExclusao

        Dim _strsql As String

        _strsql = ParcelaFechamentoCartaoBandeiraDALSQL._consultarParcelaFechamentoCartaoBandeiraParaExclusaoSQL()
        Dim _cmdconsultarParcelaFechamentoCartaoBandeiraParaExclusao As New SqlCommand(_strsql, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With _cmdconsultarParcelaFechamentoCartaoBandeiraParaExclusao
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdFechamentoCartao <> Nothing Then
            With _cmdconsultarParcelaFechamentoCartaoBandeiraParaExclusao
                .Parameters.Add("@CdFechamentoCartao", SqlDbType.Int)
                .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
            End With
        End If

        If CdBandeiraCartao <> Nothing Then
            With _cmdconsultarParcelaFechamentoCartaoBandeiraParaExclusao
                .Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
                .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
            End With
        End If

        Try
            Return _cmdconsultarParcelaFechamentoCartaoBandeiraParaExclusao.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_cmdconsultarParcelaFechamentoCartaoBandeiraParaExclusao, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Deletes through fixed statement text, filtered by the two codes passed in. The number of
    ''' removed rows is not returned, so the caller cannot tell whether anything was deleted.
    ''' </summary>
    Private Sub _excluirParcelaFechamentoCartaoBandeira(ByRef BDados As BancoDeDados _
        , CdPessoaUsuaria As Int32 _
        , CdFechamentoCartao As Int32 _
       ) Implements IParcelaFechamentoCartaoBandeiraDAL._excluirParcelaFechamentoCartaoBandeira

        Dim _strsql As String

        _strsql = ParcelaFechamentoCartaoBandeiraDALSQL._excluirParcelaFechamentoCartaoBandeiraSQL()
        Dim _cmdexcluirParcelaFechamentoCartaoBandeira As New SqlCommand(_strsql, BDados.Conexao)

        ' As in the queries, a 0 argument leaves the parameter unbound rather than sending 0 or
        ' NULL.
        If CdPessoaUsuaria <> Nothing Then
            With _cmdexcluirParcelaFechamentoCartaoBandeira
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdFechamentoCartao <> Nothing Then
            With _cmdexcluirParcelaFechamentoCartaoBandeira
                .Parameters.Add("@CdFechamentoCartao", SqlDbType.Int)
                .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
            End With
        End If

        Try
            _cmdexcluirParcelaFechamentoCartaoBandeira.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_cmdexcluirParcelaFechamentoCartaoBandeira, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub


#End Region

#Region " Métodos privados de apoio "
    ''' <summary>
    ''' Builds the insert command with all twelve parameters declared but no values set; _incluir
    ''' fills every one of them before executing. The names use underscores and must match the
    ''' placeholders in the text from _consultarSQLInsert.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As DbCommand

        Dim _cmdincluir As SqlCommand
        Dim _strsql As String

        _strsql = ParcelaFechamentoCartaoBandeiraDALSQL._consultarSQLInsert()
        _cmdincluir = New SqlCommand(_strsql, conexao)

        With _cmdincluir
            ' The size argument has no effect for fixed-length types such as Int, Date and Bit.
            ' The last argument sets SourceColumn, which matters only when a data adapter takes
            ' values from a DataRow.
            .Parameters.Add("@Cd_BandeiraCartao", SqlDbType.Int, 10, "Cd_BandeiraCartao")
            .Parameters.Add("@Cd_FechamentoCartao", SqlDbType.Int, 10, "Cd_FechamentoCartao")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_SeqDespesa", SqlDbType.Int, 10, "Cd_SeqDespesa")
            .Parameters.Add("@Dt_CreditoBanco", SqlDbType.Date, 10, "Dt_CreditoBanco")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_ItemDespesa", SqlDbType.Int, 10, "No_ItemDespesa")
            .Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
            .Parameters.Add("@No_Parcela", SqlDbType.Int, 10, "No_Parcela")
            .Parameters.Add("@Vl_Venda", SqlDbType.Decimal, 15, "Vl_Venda")
            .Parameters.Add("@Cd_RecebivelCartao", SqlDbType.Int, 10, "Cd_RecebivelCartao")
            .Parameters.Add("@Cd_BaixaRecebivelCartao", SqlDbType.Int, 10, "Cd_BaixaRecebivelCartao")
        End With

        Return _cmdincluir

    End Function

    ''' <summary>
    ''' Builds the update command with the same twelve parameter declarations as the insert helper,
    ''' and _alterar assigns every value. This list must stay in step with the SQL text, because a
    ''' name missing here makes the indexer in _alterar throw.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As DbCommand

        Dim _cmdalterar As SqlCommand
        Dim _strsql As String

        _strsql = ParcelaFechamentoCartaoBandeiraDALSQL._consultarSQLUpdate()
        _cmdalterar = New SqlCommand(_strsql, conexao)

        With _cmdalterar
            .Parameters.Add("@Cd_BandeiraCartao", SqlDbType.Int, 10, "Cd_BandeiraCartao")
            .Parameters.Add("@Cd_FechamentoCartao", SqlDbType.Int, 10, "Cd_FechamentoCartao")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_SeqDespesa", SqlDbType.Int, 10, "Cd_SeqDespesa")
            .Parameters.Add("@Dt_CreditoBanco", SqlDbType.Date, 10, "Dt_CreditoBanco")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_ItemDespesa", SqlDbType.Int, 10, "No_ItemDespesa")
            .Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
            .Parameters.Add("@No_Parcela", SqlDbType.Int, 10, "No_Parcela")
            .Parameters.Add("@Vl_Venda", SqlDbType.Decimal, 15, "Vl_Venda")
            .Parameters.Add("@Cd_RecebivelCartao", SqlDbType.Int, 10, "Cd_RecebivelCartao")
            .Parameters.Add("@Cd_BaixaRecebivelCartao", SqlDbType.Int, 10, "Cd_BaixaRecebivelCartao")
        End With

        Return _cmdalterar

    End Function

    ''' <summary>
    ''' Builds the delete command with only the four key parameters declared, and no values;
    ''' _excluir assigns their values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdBandeiraCartao As Int32 _
                , ByRef CdFechamentoCartao As Int32 _
                , ByRef CdPessoaUsuaria As Int32 _
                , ByRef NoParcela As Int32 _
            ) As DbCommand

        Dim _cmdexcluir As SqlCommand
        Dim _strsql As String

        _strsql = ParcelaFechamentoCartaoBandeiraDALSQL._consultarSQLDelete()
        _cmdexcluir = New SqlCommand(_strsql, conexao)

        With _cmdexcluir
            .Parameters.Add("@Cd_BandeiraCartao", SqlDbType.Int, 10, "Cd_BandeiraCartao")
            .Parameters.Add("@Cd_FechamentoCartao", SqlDbType.Int, 10, "Cd_FechamentoCartao")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_Parcela", SqlDbType.Int, 10, "No_Parcela")
        End With

        Return _cmdexcluir
    End Function

#End Region

End Class
