' Implements ICartaFreteDAL over SQL Server. Every member casts BDados.Conexao to SqlConnection,
' takes its SQL text from CartaFreteDALSQL, binds parameters and runs the command on that
' connection, so BDados must hold an open SqlConnection before any call. Query members add a
' parameter only when its argument differs from a "no filter" sentinel (0, -1, DateTime.MinValue
' or an empty string), and they pass the same arguments to the SQL builder. Insert and update use
' builders in the second region that declare the full typed parameter set, and the caller then
' fills every value, turning empty fields into DBNull. Every SqlException is rewrapped as an
' ExecuteSqlException that keeps the original as its inner exception.
Imports BriviLio.Valor.Comum

''' <summary>
''' The interface members are Private and declared with Implements, so they can be reached only
''' through an ICartaFreteDAL reference. The command builders in the second region belong to no
''' interface and are called only from inside the class. The class has no fields, so one instance
''' can serve any BancoDeDados, and each call creates its own command.
''' </summary>
Public Class CartaFreteDALSqlServer
    Implements ICartaFreteDAL

#Region "Comandos SQL básicos"

    ''' <summary>
    ''' Runs a filtered search and returns the reader while it is still open. The code filters use 0
    ''' to mean "no filter", but NoSituacaoCartaFrete and CdTipoCartaFrete use -1, so 0 is a value
    ''' that can be searched for. Each date range applies only when both of its bounds are set, and
    ''' the two text filters apply only when non-empty. The caller owns the reader and must close
    ''' it. Until then the connection is busy and, without multiple active result sets, cannot run
    ''' another command.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional ByVal CdCaixa As Int32 = 0, _
                        Optional ByVal CdPessoaUsuaria As Int32 = 0, _
                        Optional ByVal CdSequencialCartaFrete As Int32 = 0, _
                        Optional ByVal CdCliente As Int32 = 0, _
                        Optional ByVal DtFaturamentoInicial As DateTime = Nothing, _
                        Optional ByVal DtFaturamentoFinal As DateTime = Nothing, _
                        Optional ByVal DtInclusaoInicial As DateTime = Nothing, _
                        Optional ByVal DtInclusaoFinal As DateTime = Nothing, _
                        Optional ByVal DtVencimentoInicial As DateTime = Nothing, _
                        Optional ByVal DtVencimentoFinal As DateTime = Nothing, _
                        Optional ByVal NoSituacaoCartaFrete As Integer = -1, _
                        Optional ByVal CdTipoCartaFrete As Integer = -1, _
                        Optional ByVal NmCliente As String = "", _
                        Optional ByVal DsCartaFrete As String = "") As System.Data.Common.DbDataReader Implements ICartaFreteDAL._consultar

        ' Parameters are added below only for arguments that pass their sentinel checks. The text
        ' from the builder must therefore reference each placeholder under exactly the same
        ' conditions. A placeholder that has no matching parameter makes the execution fail with a
        ' SqlException, which is then wrapped as shown at the end of this method.
        Dim SQL As String = CartaFreteDALSQL._consultarSQLSelect(CdCaixa, CdPessoaUsuaria, CdSequencialCartaFrete, CdCliente, _
                        DtFaturamentoInicial, DtFaturamentoFinal, DtInclusaoInicial, DtInclusaoFinal, _
                        DtVencimentoInicial, DtVencimentoFinal, NoSituacaoCartaFrete, CdTipoCartaFrete, NmCliente, _
                        DsCartaFrete)

        ' DirectCast throws InvalidCastException here, before any SQL is sent, if BDados.Conexao
        ' holds anything other than a SqlConnection. The same cast appears in every member, so the
        ' class works only with SqlClient connections.
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        ' Example: a call that sets only CdCliente = 15 and leaves the other arguments at their
        ' defaults binds exactly one parameter, @CdCliente = 15. Every code, date, situation, type
        ' and text check below is skipped for that call.
        If (CdCaixa <> 0) Then
            With comando
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        If (CdPessoaUsuaria <> 0) Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdSequencialCartaFrete <> 0) Then
            With comando
                .Parameters.Add("@CdSequencialCartaFrete", System.Data.SqlDbType.Int)
                .Parameters("@CdSequencialCartaFrete").Value = CdSequencialCartaFrete
            End With
        End If
        If (CdCliente <> 0) Then
            With comando
                .Parameters.Add("@CdCliente", System.Data.SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If
        ' A DateTime compared with Nothing is compared with DateTime.MinValue. Both bounds must
        ' differ from it, so a range with only a start or only an end binds neither parameter and
        ' that half range is ignored. The non-short-circuit And evaluates both comparisons, which
        ' has no side effects here.
        If DtFaturamentoInicial <> Nothing And DtFaturamentoFinal <> Nothing Then
            With comando
                .Parameters.Add("@DtFaturamentoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtFaturamentoFinal", SqlDbType.DateTime)
                .Parameters("@DtFaturamentoInicial").Value = DtFaturamentoInicial
                .Parameters("@DtFaturamentoFinal").Value = DtFaturamentoFinal
            End With
        End If
        If DtInclusaoInicial <> Nothing And DtInclusaoFinal <> Nothing Then
            With comando
                .Parameters.Add("@DtInclusaoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtInclusaoFinal", SqlDbType.DateTime)
                .Parameters("@DtInclusaoInicial").Value = DtInclusaoInicial
                .Parameters("@DtInclusaoFinal").Value = DtInclusaoFinal
            End With
        End If
        If DtVencimentoInicial <> Nothing And DtVencimentoFinal <> Nothing Then
            With comando
                .Parameters.Add("@DtVencimentoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtVencimentoFinal", SqlDbType.DateTime)
                .Parameters("@DtVencimentoInicial").Value = DtVencimentoInicial
                .Parameters("@DtVencimentoFinal").Value = DtVencimentoFinal
            End With
        End If
        ' These two filters default to -1 rather than 0. A call passing NoSituacaoCartaFrete = 0
        ' therefore does bind @NoSituacaoCartaFrete = 0, unlike the code filters above, where 0
        ' means "absent".
        If NoSituacaoCartaFrete <> -1 Then
            With comando
                .Parameters.Add("@NoSituacaoCartaFrete", SqlDbType.Int)
                .Parameters("@NoSituacaoCartaFrete").Value = NoSituacaoCartaFrete
            End With
        End If
        If CdTipoCartaFrete <> -1 Then
            With comando
                .Parameters.Add("@CdTipoCartaFrete", SqlDbType.Int)
                .Parameters("@CdTipoCartaFrete").Value = CdTipoCartaFrete
            End With
        End If

        ' VB string comparison treats Nothing as equal to String.Empty, so passing Nothing skips
        ' the filter just as "" does. The VarChar parameter is declared without a size, so
        ' SqlClient takes the size from the value.
        If NmCliente <> String.Empty Then
            With comando
                .Parameters.Add("@NmCliente", SqlDbType.VarChar)
                .Parameters("@NmCliente").Value = NmCliente
            End With
        End If
        If DsCartaFrete <> String.Empty Then
            With comando
                .Parameters.Add("@DsCartaFrete", SqlDbType.VarChar)
                .Parameters("@DsCartaFrete").Value = DsCartaFrete
            End With
        End If
        ' On success the reader goes back to the caller with the command still attached, and
        ' nothing here closes it. A SqlException is rethrown as ExecuteSqlException, whose message
        ' comes from MergeSqlEParametro given the command and the error, with the original kept
        ' inner. Any other exception is rethrown by the second Catch.
        Try
            Return comando.ExecuteReader()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads one record by its two-part key, CdPessoaUsuaria plus CdSequencialCartaFrete, and
    ''' returns the open reader, which the caller must close. A key part of 0 binds no parameter,
    ''' under the same placeholder rule as _consultar. The ByRef arguments are only read, never
    ''' reassigned.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdSequencialCartaFrete As Int32) As System.Data.Common.DbDataReader Implements ICartaFreteDAL._obter
        Dim SQL As String = CartaFreteDALSQL._obterSQLSelect(CdPessoaUsuaria, CdSequencialCartaFrete)
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        ' The parameter names here use no underscore (@CdPessoaUsuaria), unlike the insert, update
        ' and delete builders (@Cd_PessoaUsuaria). The SQL text from each builder must use the
        ' style of the method that binds it.
        If (CdPessoaUsuaria <> 0) Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdSequencialCartaFrete <> 0) Then
            With comando
                .Parameters.Add("@CdSequencialCartaFrete", System.Data.SqlDbType.Int)
                .Parameters("@CdSequencialCartaFrete").Value = CdSequencialCartaFrete
            End With
        End If

        Try
            Return comando.ExecuteReader()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record from the BO. _consultarComandoIncluir has already declared every
    ''' parameter with its type and size, and this method only assigns values. Every name used here
    ''' must match the builder exactly, because an unknown name passed to the parameter collection's
    ''' indexer throws IndexOutOfRangeException. The BO is only read.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, _
                 ByRef CartaFreteBO As CartaFreteBO) Implements ICartaFreteDAL._incluir
        ' The DbCommand type is enough here because parameters are looked up only by name. The
        ' builder performs the cast to SqlConnection.
        Dim cm As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With cm
            Dim o As CartaFreteBO = CartaFreteBO

            ' For integer codes and keys, 0 is sent as NULL rather than as the number 0, so a
            ' literal 0 cannot be stored in these columns through this method. The same rule
            ' applies to the remaining Cd fields and to CdCaixaOrigem.
            If (o.CdCaixa <> 0) Then
                .Parameters("@Cd_Caixa").Value = o.CdCaixa
            Else
                .Parameters("@Cd_Caixa").Value = Convert.DBNull
            End If

            If (o.CdCliente <> 0) Then
                .Parameters("@Cd_Cliente").Value = o.CdCliente
            Else
                .Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If

            If (o.CdContaAReceber <> 0) Then
                .Parameters("@Cd_ContaAReceber").Value = o.CdContaAReceber
            Else
                .Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
            End If

            If (o.CdPessoaUsuaria <> 0) Then
                .Parameters("@Cd_PessoaUsuaria").Value = o.CdPessoaUsuaria
            Else
                .Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If (o.CdSequencialCartaFrete <> 0) Then
                .Parameters("@Cd_SequencialCartaFrete").Value = o.CdSequencialCartaFrete
            Else
                .Parameters("@Cd_SequencialCartaFrete").Value = Convert.DBNull
            End If

            If (o.CdTipoCartaFrete <> 0) Then
                .Parameters("@Cd_TipoCartaFrete").Value = o.CdTipoCartaFrete
            Else
                .Parameters("@Cd_TipoCartaFrete").Value = Convert.DBNull
            End If

            ' For strings only Nothing becomes NULL, and an empty string is stored as an empty
            ' string. Ds_CartaFrete was declared VarChar(20) and Ds_Observacao VarChar(300), and
            ' SqlClient cuts a longer value to that size when it sends it.
            If (o.DsCartaFrete IsNot Nothing) Then
                .Parameters("@Ds_CartaFrete").Value = o.DsCartaFrete
            Else
                .Parameters("@Ds_CartaFrete").Value = Convert.DBNull
            End If

            If (o.DsObservacao IsNot Nothing) Then
                .Parameters("@Ds_Observacao").Value = o.DsObservacao
            Else
                .Parameters("@Ds_Observacao").Value = Convert.DBNull
            End If

            ' DateTime.MinValue marks an unset date and is sent as NULL. This also keeps a value
            ' below the lower limit of the SQL Server datetime type from reaching the server. Any
            ' other date, including one with no time part, is written as given.
            If (o.DtFaturamento <> Nothing) Then
                .Parameters("@Dt_Faturamento").Value = o.DtFaturamento
            Else
                .Parameters("@Dt_Faturamento").Value = Convert.DBNull
            End If

            If (o.DtInclusao <> Nothing) Then
                .Parameters("@Dt_Inclusao").Value = o.DtInclusao
            Else
                .Parameters("@Dt_Inclusao").Value = Convert.DBNull
            End If

            If (o.DtVencimento <> Nothing) Then
                .Parameters("@Dt_Vencimento").Value = o.DtVencimento
            Else
                .Parameters("@Dt_Vencimento").Value = Convert.DBNull
            End If

            ' For the flag, the No codes, the weights, the rate and the amounts, the test is
            ' IsDBNull on the property value, not a zero check. A quantity or amount of 0 is
            ' therefore written as 0, and only a property that returns DBNull is sent as NULL.
            If (Not IsDBNull(o.IcSincronizado)) Then
                .Parameters("@Ic_Sincronizado").Value = o.IcSincronizado
            Else
                .Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.NoFormaDescontoQuebra)) Then
                .Parameters("@No_FormaDescontoQuebra").Value = o.NoFormaDescontoQuebra
            Else
                .Parameters("@No_FormaDescontoQuebra").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.NoSituacaoCartaFrete)) Then
                .Parameters("@No_SituacaoCartaFrete").Value = o.NoSituacaoCartaFrete
            Else
                .Parameters("@No_SituacaoCartaFrete").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.NoTipoPesoParaCalculo)) Then
                .Parameters("@No_TipoPesoParaCalculo").Value = o.NoTipoPesoParaCalculo
            Else
                .Parameters("@No_TipoPesoParaCalculo").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.QtPesoChegada)) Then
                .Parameters("@Qt_PesoChegada").Value = o.QtPesoChegada
            Else
                .Parameters("@Qt_PesoChegada").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.QtPesoParaCalculo)) Then
                .Parameters("@Qt_PesoParaCalculo").Value = o.QtPesoParaCalculo
            Else
                .Parameters("@Qt_PesoParaCalculo").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.QtPesoQuebra)) Then
                .Parameters("@Qt_PesoQuebra").Value = o.QtPesoQuebra
            Else
                .Parameters("@Qt_PesoQuebra").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.QtPesoSaida)) Then
                .Parameters("@Qt_PesoSaida").Value = o.QtPesoSaida
            Else
                .Parameters("@Qt_PesoSaida").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.QtPesoToleranciaQuebra)) Then
                .Parameters("@Qt_PesoToleranciaQuebra").Value = o.QtPesoToleranciaQuebra
            Else
                .Parameters("@Qt_PesoToleranciaQuebra").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.TxToleranciaQuebra)) Then
                .Parameters("@Tx_ToleranciaQuebra").Value = o.TxToleranciaQuebra
            Else
                .Parameters("@Tx_ToleranciaQuebra").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlAdiantamento)) Then
                .Parameters("@Vl_Adiantamento").Value = o.VlAdiantamento
            Else
                .Parameters("@Vl_Adiantamento").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlCartaFrete)) Then
                .Parameters("@Vl_CartaFrete").Value = o.VlCartaFrete
            Else
                .Parameters("@Vl_CartaFrete").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlClassificacao)) Then
                .Parameters("@Vl_Classificacao").Value = o.VlClassificacao
            Else
                .Parameters("@Vl_Classificacao").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlCustoMercadoria)) Then
                .Parameters("@Vl_CustoMercadoria").Value = o.VlCustoMercadoria
            Else
                .Parameters("@Vl_CustoMercadoria").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlDescontoQuebra)) Then
                .Parameters("@Vl_DescontoQuebra").Value = o.VlDescontoQuebra
            Else
                .Parameters("@Vl_DescontoQuebra").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlEstadia)) Then
                .Parameters("@Vl_Estadia").Value = o.VlEstadia
            Else
                .Parameters("@Vl_Estadia").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlFaltaMercadoria)) Then
                .Parameters("@Vl_FaltaMercadoria").Value = o.VlFaltaMercadoria
            Else
                .Parameters("@Vl_FaltaMercadoria").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlFretePeso)) Then
                .Parameters("@Vl_FretePeso").Value = o.VlFretePeso
            Else
                .Parameters("@Vl_FretePeso").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlICMS)) Then
                .Parameters("@Vl_ICMS").Value = o.VlICMS
            Else
                .Parameters("@Vl_ICMS").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlIRRF)) Then
                .Parameters("@Vl_IRRF").Value = o.VlIRRF
            Else
                .Parameters("@Vl_IRRF").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlMercadoria)) Then
                .Parameters("@Vl_Mercadoria").Value = o.VlMercadoria
            Else
                .Parameters("@Vl_Mercadoria").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlOutros)) Then
                .Parameters("@Vl_Outros").Value = o.VlOutros
            Else
                .Parameters("@Vl_Outros").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlRetencaoINSS)) Then
                .Parameters("@Vl_RetencaoINSS").Value = o.VlRetencaoINSS
            Else
                .Parameters("@Vl_RetencaoINSS").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlSeguro)) Then
                .Parameters("@Vl_Seguro").Value = o.VlSeguro
            Else
                .Parameters("@Vl_Seguro").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlSestSenat)) Then
                .Parameters("@Vl_SestSenat").Value = o.VlSestSenat
            Else
                .Parameters("@Vl_SestSenat").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlValePedagio)) Then
                .Parameters("@Vl_ValePedagio").Value = o.VlValePedagio
            Else
                .Parameters("@Vl_ValePedagio").Value = Convert.DBNull
            End If

            ' CdCaixaOrigem is the last parameter in both the builder and this method, and it
            ' follows the same zero-means-NULL rule as the other codes.
            If (o.CdCaixaOrigem <> 0) Then
                .Parameters("@Cd_CaixaOrigem").Value = o.CdCaixaOrigem
            Else
                .Parameters("@Cd_CaixaOrigem").Value = Convert.DBNull
            End If

        End With

        ' The affected-row count from ExecuteNonQuery is discarded, so the method returns normally
        ' whenever no exception is raised. A SqlException becomes an ExecuteSqlException whose
        ' message is built from the command and the error.
        Try
            cm.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates a record from the BO field by field, mirroring _incluir with the same NULL mapping.
    ''' The key fields are bound like any other column, so a key part of 0 is sent as NULL. Which
    ''' row changes is decided by the text of _consultarSQLUpdate, which must reference the same
    ''' parameter names.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, _
                 ByRef CartaFreteBO As CartaFreteBO) Implements ICartaFreteDAL._alterar
        ' The update builder declares the same parameter names, types and sizes as the insert
        ' builder. The assignments below can therefore be kept identical to those in _incluir.
        Dim cm As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With cm
            Dim o As CartaFreteBO = CartaFreteBO
            ' The same sentinels as the insert apply: 0 becomes NULL for codes, Nothing becomes
            ' NULL for strings, MinValue becomes NULL for dates, and a DBNull check applies to the
            ' rest. When a column is added, it must be added to both builders and both fill
            ' methods.
            If (o.CdCaixa <> 0) Then
                .Parameters("@Cd_Caixa").Value = o.CdCaixa
            Else
                .Parameters("@Cd_Caixa").Value = Convert.DBNull
            End If

            If (o.CdCliente <> 0) Then
                .Parameters("@Cd_Cliente").Value = o.CdCliente
            Else
                .Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If

            If (o.CdContaAReceber <> 0) Then
                .Parameters("@Cd_ContaAReceber").Value = o.CdContaAReceber
            Else
                .Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
            End If

            If (o.CdPessoaUsuaria <> 0) Then
                .Parameters("@Cd_PessoaUsuaria").Value = o.CdPessoaUsuaria
            Else
                .Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If (o.CdSequencialCartaFrete <> 0) Then
                .Parameters("@Cd_SequencialCartaFrete").Value = o.CdSequencialCartaFrete
            Else
                .Parameters("@Cd_SequencialCartaFrete").Value = Convert.DBNull
            End If

            If (o.CdTipoCartaFrete <> 0) Then
                .Parameters("@Cd_TipoCartaFrete").Value = o.CdTipoCartaFrete
            Else
                .Parameters("@Cd_TipoCartaFrete").Value = Convert.DBNull
            End If

            If (o.DsCartaFrete IsNot Nothing) Then
                .Parameters("@Ds_CartaFrete").Value = o.DsCartaFrete
            Else
                .Parameters("@Ds_CartaFrete").Value = Convert.DBNull
            End If

            If (o.DsObservacao IsNot Nothing) Then
                .Parameters("@Ds_Observacao").Value = o.DsObservacao
            Else
                .Parameters("@Ds_Observacao").Value = Convert.DBNull
            End If

            If (o.DtFaturamento <> Nothing) Then
                .Parameters("@Dt_Faturamento").Value = o.DtFaturamento
            Else
                .Parameters("@Dt_Faturamento").Value = Convert.DBNull
            End If

            If (o.DtInclusao <> Nothing) Then
                .Parameters("@Dt_Inclusao").Value = o.DtInclusao
            Else
                .Parameters("@Dt_Inclusao").Value = Convert.DBNull
            End If

            If (o.DtVencimento <> Nothing) Then
                .Parameters("@Dt_Vencimento").Value = o.DtVencimento
            Else
                .Parameters("@Dt_Vencimento").Value = Convert.DBNull
            End If

            ' As in the insert, flags, quantities and amounts are sent as given, zero included,
            ' and only a DBNull value becomes NULL.
            If (Not IsDBNull(o.IcSincronizado)) Then
                .Parameters("@Ic_Sincronizado").Value = o.IcSincronizado
            Else
                .Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.NoFormaDescontoQuebra)) Then
                .Parameters("@No_FormaDescontoQuebra").Value = o.NoFormaDescontoQuebra
            Else
                .Parameters("@No_FormaDescontoQuebra").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.NoSituacaoCartaFrete)) Then
                .Parameters("@No_SituacaoCartaFrete").Value = o.NoSituacaoCartaFrete
            Else
                .Parameters("@No_SituacaoCartaFrete").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.NoTipoPesoParaCalculo)) Then
                .Parameters("@No_TipoPesoParaCalculo").Value = o.NoTipoPesoParaCalculo
            Else
                .Parameters("@No_TipoPesoParaCalculo").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.QtPesoChegada)) Then
                .Parameters("@Qt_PesoChegada").Value = o.QtPesoChegada
            Else
                .Parameters("@Qt_PesoChegada").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.QtPesoParaCalculo)) Then
                .Parameters("@Qt_PesoParaCalculo").Value = o.QtPesoParaCalculo
            Else
                .Parameters("@Qt_PesoParaCalculo").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.QtPesoQuebra)) Then
                .Parameters("@Qt_PesoQuebra").Value = o.QtPesoQuebra
            Else
                .Parameters("@Qt_PesoQuebra").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.QtPesoSaida)) Then
                .Parameters("@Qt_PesoSaida").Value = o.QtPesoSaida
            Else
                .Parameters("@Qt_PesoSaida").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.QtPesoToleranciaQuebra)) Then
                .Parameters("@Qt_PesoToleranciaQuebra").Value = o.QtPesoToleranciaQuebra
            Else
                .Parameters("@Qt_PesoToleranciaQuebra").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.TxToleranciaQuebra)) Then
                .Parameters("@Tx_ToleranciaQuebra").Value = o.TxToleranciaQuebra
            Else
                .Parameters("@Tx_ToleranciaQuebra").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlAdiantamento)) Then
                .Parameters("@Vl_Adiantamento").Value = o.VlAdiantamento
            Else
                .Parameters("@Vl_Adiantamento").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlCartaFrete)) Then
                .Parameters("@Vl_CartaFrete").Value = o.VlCartaFrete
            Else
                .Parameters("@Vl_CartaFrete").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlClassificacao)) Then
                .Parameters("@Vl_Classificacao").Value = o.VlClassificacao
            Else
                .Parameters("@Vl_Classificacao").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlCustoMercadoria)) Then
                .Parameters("@Vl_CustoMercadoria").Value = o.VlCustoMercadoria
            Else
                .Parameters("@Vl_CustoMercadoria").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlDescontoQuebra)) Then
                .Parameters("@Vl_DescontoQuebra").Value = o.VlDescontoQuebra
            Else
                .Parameters("@Vl_DescontoQuebra").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlEstadia)) Then
                .Parameters("@Vl_Estadia").Value = o.VlEstadia
            Else
                .Parameters("@Vl_Estadia").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlFaltaMercadoria)) Then
                .Parameters("@Vl_FaltaMercadoria").Value = o.VlFaltaMercadoria
            Else
                .Parameters("@Vl_FaltaMercadoria").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlFretePeso)) Then
                .Parameters("@Vl_FretePeso").Value = o.VlFretePeso
            Else
                .Parameters("@Vl_FretePeso").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlICMS)) Then
                .Parameters("@Vl_ICMS").Value = o.VlICMS
            Else
                .Parameters("@Vl_ICMS").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlIRRF)) Then
                .Parameters("@Vl_IRRF").Value = o.VlIRRF
            Else
                .Parameters("@Vl_IRRF").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlMercadoria)) Then
                .Parameters("@Vl_Mercadoria").Value = o.VlMercadoria
            Else
                .Parameters("@Vl_Mercadoria").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlOutros)) Then
                .Parameters("@Vl_Outros").Value = o.VlOutros
            Else
                .Parameters("@Vl_Outros").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlRetencaoINSS)) Then
                .Parameters("@Vl_RetencaoINSS").Value = o.VlRetencaoINSS
            Else
                .Parameters("@Vl_RetencaoINSS").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlSeguro)) Then
                .Parameters("@Vl_Seguro").Value = o.VlSeguro
            Else
                .Parameters("@Vl_Seguro").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlSestSenat)) Then
                .Parameters("@Vl_SestSenat").Value = o.VlSestSenat
            Else
                .Parameters("@Vl_SestSenat").Value = Convert.DBNull
            End If

            If (Not IsDBNull(o.VlValePedagio)) Then
                .Parameters("@Vl_ValePedagio").Value = o.VlValePedagio
            Else
                .Parameters("@Vl_ValePedagio").Value = Convert.DBNull
            End If

            If (o.CdCaixaOrigem <> 0) Then
                .Parameters("@Cd_CaixaOrigem").Value = o.CdCaixaOrigem
            Else
                .Parameters("@Cd_CaixaOrigem").Value = Convert.DBNull
            End If
        End With

        ' The row count is ignored here too, so an update that matches no row still returns
        ' normally. Only an exception signals a problem to the caller.
        Try
            cm.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, _
                 ByRef CdPessoaUsuaria As Int32, _
                 ByRef CdSequencialCartaFrete As Int32) Implements ICartaFreteDAL._excluir
        ' The builder receives the key values but only declares the two parameters without setting
        ' them. The values are assigned right after it returns.
        Dim cm As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdSequencialCartaFrete)
        With cm
            ' Unlike insert and update, a key part of 0 is sent here as the number 0, not as NULL.
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Cd_SequencialCartaFrete").Value = CdSequencialCartaFrete
        End With

        Try
            cm.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Checks whether a record exists for the two-part key by reading the first column of the first
    ''' row as text. A key part of 0 binds no parameter for it, under the same placeholder rule as
    ''' the queries.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdSequencialCartaFrete As Int32) As Boolean Implements ICartaFreteDAL._existe
        Dim SQL As String = CartaFreteDALSQL._existeSQLSelect(CdPessoaUsuaria, CdSequencialCartaFrete)
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))
        If (CdPessoaUsuaria <> 0) Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdSequencialCartaFrete <> 0) Then
            With comando
                .Parameters.Add("@CdSequencialCartaFrete", System.Data.SqlDbType.Int)
                .Parameters("@CdSequencialCartaFrete").Value = CdSequencialCartaFrete
            End With
        End If

        Try
            ' Worked cases: when no row is returned, ExecuteScalar gives Nothing, CType leaves
            ' Nothing, and Nothing <> String.Empty is False in VB, so the result is False. When
            ' the first column holds "1" or any other non-empty text, the result is True.
            Dim existe As String = CType(comando.ExecuteScalar(), String)
            If existe <> String.Empty Then
                Return True
            End If
            Return False
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads a single integer produced by _consultarSQLSelectIdentificador, with no parameters.
    ''' When no row is returned, CType of Nothing to Integer yields 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ICartaFreteDAL._consultarIdentificador
        Dim sql As String = CartaFreteDALSQL._consultarSQLSelectIdentificador()
        Dim comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, Data.SqlClient.SqlConnection))
        Try
            ' A value that cannot convert to Integer raises InvalidCastException. That exception
            ' is not a SqlException, so it passes through the second Catch unchanged.
            Return CType(comando.ExecuteScalar(), Integer)
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum for the two-part key, or 0 when the column is NULL. A key part
    ''' of 0 binds no parameter for it.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdSequencialCartaFrete As Int32) As Integer Implements ICartaFreteDAL._obterNoCheckSum
        Dim SQL As String = CartaFreteDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdSequencialCartaFrete)
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        If (CdPessoaUsuaria <> 0) Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdSequencialCartaFrete <> 0) Then
            With comando
                .Parameters.Add("@CdSequencialCartaFrete", System.Data.SqlDbType.Int)
                .Parameters("@CdSequencialCartaFrete").Value = CdSequencialCartaFrete
            End With
        End If

        Try
            ' ExecuteScalar runs twice: once to test for DBNull and once more to get the value to
            ' convert. Both round trips must therefore return the same row. Example: a NULL
            ' checksum gives 0 and a stored 12345 gives 12345. With no row at all, Nothing is not
            ' DBNull and CInt(Nothing) also gives 0.
            If (IsDBNull(comando.ExecuteScalar()) = True) Then
                Return 0
            Else
                Return CInt(comando.ExecuteScalar())
            End If

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-record checksum command from _obterComandoCheckSumDeRegistroPAF for the key
    ''' held in the BO. Only the two key fields of the BO are read, and the rest of its state plays
    ''' no part.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CartaFreteBO As CartaFreteBO) Implements ICartaFreteDAL._atualizarCheckSumDeRegistroPAF
        Dim cm As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With cm
            Dim o As CartaFreteBO = CartaFreteBO
            ' A key part of 0 is sent as NULL, following the insert and update mapping rather than
            ' the delete one.
            If (o.CdPessoaUsuaria <> 0) Then
                .Parameters("@Cd_PessoaUsuaria").Value = o.CdPessoaUsuaria
            Else
                .Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If (o.CdSequencialCartaFrete <> 0) Then
                .Parameters("@Cd_SequencialCartaFrete").Value = o.CdSequencialCartaFrete
            Else
                .Parameters("@Cd_SequencialCartaFrete").Value = Convert.DBNull
            End If
        End With
        Try
            cm.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs the table-level checksum command, which has no parameters. A failure surfaces only as
    ''' an exception, because no result is read.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ICartaFreteDAL._atualizarCheckSumDeTabelaPAF
        Dim cm As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            cm.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports the table as valid when the scalar equals 0. Example: 0 gives True, and 2 or any
    ''' other value leaves retorno at False. The comparison of the Object result with 0 is resolved
    ''' at run time.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ICartaFreteDAL._validarCheckSumDeTabelaPAF
        Dim sql As String = CartaFreteDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, Data.SqlClient.SqlConnection))
        Dim retorno As Boolean = False
        Try
            ' retorno starts as False and is set only on a zero result, so it reaches True through
            ' this single path.
            If comando.ExecuteScalar() = 0 Then retorno = True
            Return retorno
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Applies the same zero-means-valid rule to one record. The two key parameters are declared
    ''' here rather than in a builder, with the same names as in _obterComandoCheckSumDeRegistroPAF.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CartaFreteBO As CartaFreteBO) As Boolean Implements ICartaFreteDAL._validarCheckSumDeRegistroPAF
        Dim sql As String = CartaFreteDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, Data.SqlClient.SqlConnection))
        Dim retorno As Boolean
        ' The fourth argument is a source column name, which matters only when a DataAdapter uses
        ' the command. The values are assigned directly just below.
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_SequencialCartaFrete", SqlDbType.Int, 10, "Cd_SequencialCartaFrete")
        With CartaFreteBO
            If (.CdPessoaUsuaria <> 0) Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If (.CdSequencialCartaFrete <> 0) Then
                comando.Parameters("@Cd_SequencialCartaFrete").Value = .CdSequencialCartaFrete
            Else
                comando.Parameters("@Cd_SequencialCartaFrete").Value = Convert.DBNull
            End If
        End With

        Try
            ' Example: a scalar of 0 gives True. Any other value leaves retorno at False, the
            ' default value of a Boolean local.
            If comando.ExecuteScalar() = 0 Then retorno = True
            Return retorno
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Sub _atualizarSituacaoCartaFrete(ByRef BDados As BancoDeDados, _
                                    ByVal CdPessoaUsuaria As Int32, _
                                    ByVal CdSequencialCartaFrete As Int32, _
                                    ByVal NoSituacaoCartaFrete As Int32) Implements ICartaFreteDAL._atualizarSituacaoCartaFrete
        Dim SQL As String = CartaFreteDALSQL._atualizarSituacaoCartaFreteSQL()
        Dim comando As SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, Data.SqlClient.SqlConnection))
        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@Cd_SequencialCartaFrete", SqlDbType.Int)
            .Parameters("@Cd_SequencialCartaFrete").Value = CdSequencialCartaFrete
            .Parameters.Add("@NoSituacaoCartaFrete", SqlDbType.Int)
            .Parameters("@NoSituacaoCartaFrete").Value = NoSituacaoCartaFrete
        End With

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' This overload of _existe also filters by description and passes its arguments ByVal. It is
    ''' told apart from the three-argument overload by its parameter list. It returns True when the
    ''' scalar is greater than 0: a count of 1 gives True and 0 gives False. A code of 0 and an
    ''' empty or Nothing description each bind no parameter.
    ''' </summary>
    Private Function _existe(ByVal BDados As BancoDeDados, _
                     ByVal CdPessoaUsuaria As Integer, _
                     ByVal CdSequencialCartaFrete As Integer, _
                     ByVal DsCartaFrete As String) As Boolean Implements ICartaFreteDAL._existe
        Dim existeSQL As String = CartaFreteDALSQL._existeSQL(CdPessoaUsuaria, CdSequencialCartaFrete, DsCartaFrete)
        Dim comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(existeSQL, DirectCast(BDados.Conexao, Data.SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdSequencialCartaFrete <> 0 Then
            With comando
                .Parameters.Add("@CdSequencialCartaFrete", SqlDbType.Int)
                .Parameters("@CdSequencialCartaFrete").Value = CdSequencialCartaFrete
            End With
        End If

        If DsCartaFrete <> String.Empty Then
            With comando
                .Parameters.Add("@DsCartaFrete", SqlDbType.VarChar)
                .Parameters("@DsCartaFrete").Value = DsCartaFrete
            End With
        End If

        Try
            ' The Object returned by ExecuteScalar is compared with 0 at run time. That is why a
            ' numeric result such as a row count works here, while the other overload reads its
            ' result as text.
            If comando.ExecuteScalar() > 0 Then
                Return True
            End If
            Return False
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Searches by key, type, description number and client, where every argument defaults to 0 and
    ''' 0 means "no filter". DsCartaFrete is an Integer here and is bound as Int, unlike the VarChar
    ''' description in _consultar. The reader is returned open for the caller to close.
    ''' </summary>
    Private Function _consultarCartaFrete(ByVal BDados As BancoDeDados, _
                                  Optional ByVal CdPessoaUsuaria As Integer = 0, _
                                  Optional ByVal CdSequencialCartaFrete As Integer = 0, _
                                  Optional ByVal CdTipoCartaFrete As Integer = 0, _
                                  Optional ByVal DsCartaFrete As Integer = 0, _
                                  Optional ByVal CdCliente As Integer = 0) As System.Data.Common.DbDataReader Implements ICartaFreteDAL._consultarCartaFrete
        Dim consultarCartaFreteSQL As String = CartaFreteDALSQL._consultarCartaFreteSQL(CdPessoaUsuaria, CdSequencialCartaFrete, CdTipoCartaFrete, DsCartaFrete, CdCliente)
        Dim comando As SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(consultarCartaFreteSQL, DirectCast(BDados.Conexao, Data.SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdSequencialCartaFrete <> 0 Then
            With comando
                .Parameters.Add("@CdSequencialCartaFrete", SqlDbType.Int)
                .Parameters("@CdSequencialCartaFrete").Value = CdSequencialCartaFrete
            End With
        End If

        If CdTipoCartaFrete <> 0 Then
            With comando
                .Parameters.Add("@CdTipoCartaFrete", SqlDbType.Int)
                .Parameters("@CdTipoCartaFrete").Value = CdTipoCartaFrete
            End With
        End If

        ' Because the description argument is numeric and 0 means "absent", a description number
        ' of 0 cannot be searched for through this method.
        If DsCartaFrete <> 0 Then
            With comando
                .Parameters.Add("@DsCartaFrete", SqlDbType.Int)
                .Parameters("@DsCartaFrete").Value = DsCartaFrete
            End With
        End If

        If CdCliente <> 0 Then
            With comando
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        Try
            Return comando.ExecuteReader()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Every argument goes only into the SQL builder, and no parameter is added. The text it
    ''' returns must therefore already contain the values. The result is an open reader that the
    ''' caller must close.
    ''' </summary>
    Private Function _consultarCartaFreteAFaturar(ByVal BDados As BancoDeDados, _
                                          ByVal CdPessoaUsuaria As Integer, _
                                          ByVal CdCliente As Integer, _
                                          ByVal DtInicial As Date, _
                                          ByVal DtFinal As Date, _
                                          ByVal NoCartaFrete As Integer) As System.Data.Common.DbDataReader Implements ICartaFreteDAL._consultarCartaFreteAFaturar
        Dim sql As String = CartaFreteDALSQL._consultarCartaFreteAFaturarSQL(CdPessoaUsuaria, CdCliente, DtInicial, DtFinal, NoCartaFrete)
        Dim comando As SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, Data.SqlClient.SqlConnection))

        Try
            Return comando.ExecuteReader()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Marks as invoiced the records named in DsListCartaFrete for the given CdContaAReceber. The
    ''' list travels as one string into the SQL builder, and no parameters are bound.
    ''' </summary>
    Private Function _alterarCartaFreteParaFaturado(ByRef BDados As BancoDeDados, _
                                            ByVal CdPessoaUsuaria As Integer, _
                                            ByVal CdContaAReceber As Integer, _
                                            ByVal DsListCartaFrete As String) As Boolean Implements ICartaFreteDAL._alterarCartaFreteParaFaturado
        Dim sql As String = CartaFreteDALSQL._alterarCartaFreteParaFaturadoSQL(CdPessoaUsuaria, CdContaAReceber, _
                                                                               DsListCartaFrete)
        Dim comando As SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, Data.SqlClient.SqlConnection))
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        ' True is returned whenever the statement ran without an exception, whatever the number of
        ' rows changed. Failures reach the caller only as exceptions, never as False.
        Return True

    End Function

    ''' <summary>
    ''' Reverses the invoiced marking for the records tied to CdContaAReceber, with both values
    ''' going into the SQL text. It follows the same rule: True after any run without an exception,
    ''' otherwise an exception.
    ''' </summary>
    Private Function _alterarCartaFreteParaNAOFaturado(ByRef BDados As BancoDeDados, _
                                               ByVal CdPessoaUsuaria As Integer, _
                                               ByVal CdContaAReceber As Integer) As Boolean Implements ICartaFreteDAL._alterarCartaFreteParaNAOFaturado
        Dim sql As String = CartaFreteDALSQL._alterarCartaFreteParaNAOFaturadoSQL(CdPessoaUsuaria, CdContaAReceber)
        Dim comando As SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(sql, DirectCast(BDados.Conexao, Data.SqlClient.SqlConnection))
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        Return True

    End Function

#End Region

#Region "Comandos SQL avançados"

    ''' <summary>
    ''' Builds the insert command with 38 typed parameters and no values. _incluir must assign every
    ''' one of them before execution. Each fourth argument names a source column, which matters only
    ''' when a DataAdapter uses the command.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = CartaFreteDALSQL._consultarSQLInsert()
        Dim comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(sql, DirectCast(conexao, Data.SqlClient.SqlConnection))
        ' For fixed-size types such as Int, Bit and DateTime, the size argument does not change
        ' what is sent.
        comando.Parameters.Add("@Cd_Caixa", System.Data.SqlDbType.Int, 10, "Cd_Caixa")
        comando.Parameters.Add("@Cd_Cliente", System.Data.SqlDbType.Int, 10, "Cd_Cliente")
        comando.Parameters.Add("@Cd_ContaAReceber", System.Data.SqlDbType.Int, 10, "Cd_ContaAReceber")
        comando.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_SequencialCartaFrete", System.Data.SqlDbType.Int, 10, "Cd_SequencialCartaFrete")
        comando.Parameters.Add("@Cd_TipoCartaFrete", System.Data.SqlDbType.Int, 10, "Cd_TipoCartaFrete")
        ' Strings longer than these sizes (20 and 300) are cut by SqlClient when sent, so they act
        ' as length caps on the stored text.
        comando.Parameters.Add("@Ds_CartaFrete", System.Data.SqlDbType.VarChar, 20, "Ds_CartaFrete")
        comando.Parameters.Add("@Ds_Observacao", System.Data.SqlDbType.VarChar, 300, "Ds_Observacao")
        comando.Parameters.Add("@Dt_Faturamento", System.Data.SqlDbType.DateTime, 10, "Dt_Faturamento")
        comando.Parameters.Add("@Dt_Inclusao", System.Data.SqlDbType.DateTime, 10, "Dt_Inclusao")
        comando.Parameters.Add("@Dt_Vencimento", System.Data.SqlDbType.DateTime, 10, "Dt_Vencimento")
        ' Ic_Sincronizado is a Bit, so the value _incluir assigns is sent to SQL Server as 0 or 1.
        comando.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@No_FormaDescontoQuebra", System.Data.SqlDbType.Int, 10, "No_FormaDescontoQuebra")
        comando.Parameters.Add("@No_SituacaoCartaFrete", System.Data.SqlDbType.Int, 10, "No_SituacaoCartaFrete")
        comando.Parameters.Add("@No_TipoPesoParaCalculo", System.Data.SqlDbType.Int, 10, "No_TipoPesoParaCalculo")
        ' No precision or scale is set for the Decimal parameters, so SqlClient derives them from
        ' each assigned value.
        comando.Parameters.Add("@Qt_PesoChegada", System.Data.SqlDbType.Decimal, 15, "Qt_PesoChegada")
        comando.Parameters.Add("@Qt_PesoParaCalculo", System.Data.SqlDbType.Decimal, 15, "Qt_PesoParaCalculo")
        comando.Parameters.Add("@Qt_PesoQuebra", System.Data.SqlDbType.Decimal, 15, "Qt_PesoQuebra")
        comando.Parameters.Add("@Qt_PesoSaida", System.Data.SqlDbType.Decimal, 15, "Qt_PesoSaida")
        comando.Parameters.Add("@Qt_PesoToleranciaQuebra", System.Data.SqlDbType.Decimal, 15, "Qt_PesoToleranciaQuebra")
        comando.Parameters.Add("@Tx_ToleranciaQuebra", System.Data.SqlDbType.Decimal, 15, "Tx_ToleranciaQuebra")
        comando.Parameters.Add("@Vl_Adiantamento", System.Data.SqlDbType.Decimal, 15, "Vl_Adiantamento")
        comando.Parameters.Add("@Vl_CartaFrete", System.Data.SqlDbType.Decimal, 15, "Vl_CartaFrete")
        comando.Parameters.Add("@Vl_Classificacao", System.Data.SqlDbType.Decimal, 15, "Vl_Classificacao")
        comando.Parameters.Add("@Vl_CustoMercadoria", System.Data.SqlDbType.Decimal, 15, "Vl_CustoMercadoria")
        comando.Parameters.Add("@Vl_DescontoQuebra", System.Data.SqlDbType.Decimal, 15, "Vl_DescontoQuebra")
        comando.Parameters.Add("@Vl_Estadia", System.Data.SqlDbType.Decimal, 15, "Vl_Estadia")
        comando.Parameters.Add("@Vl_FaltaMercadoria", System.Data.SqlDbType.Decimal, 15, "Vl_FaltaMercadoria")
        comando.Parameters.Add("@Vl_FretePeso", System.Data.SqlDbType.Decimal, 15, "Vl_FretePeso")
        comando.Parameters.Add("@Vl_ICMS", System.Data.SqlDbType.Decimal, 15, "Vl_ICMS")
        comando.Parameters.Add("@Vl_IRRF", System.Data.SqlDbType.Decimal, 15, "Vl_IRRF")
        comando.Parameters.Add("@Vl_Mercadoria", System.Data.SqlDbType.Decimal, 15, "Vl_Mercadoria")
        comando.Parameters.Add("@Vl_Outros", System.Data.SqlDbType.Decimal, 15, "Vl_Outros")
        comando.Parameters.Add("@Vl_RetencaoINSS", System.Data.SqlDbType.Decimal, 15, "Vl_RetencaoINSS")
        comando.Parameters.Add("@Vl_Seguro", System.Data.SqlDbType.Decimal, 15, "Vl_Seguro")
        comando.Parameters.Add("@Vl_SestSenat", System.Data.SqlDbType.Decimal, 15, "Vl_SestSenat")
        comando.Parameters.Add("@Vl_ValePedagio", System.Data.SqlDbType.Decimal, 15, "Vl_ValePedagio")
        ' The command goes back unexecuted. Its parameter names are identical to those of the
        ' update builder, which lets _incluir and _alterar share one assignment pattern.
        comando.Parameters.Add("@Cd_CaixaOrigem", System.Data.SqlDbType.Int, 10, "Cd_CaixaOrigem")
        Return comando
    End Function

    ''' <summary>
    ''' Builds the update command with the same 38 parameters in the same order as the insert
    ''' builder. Only the SQL text from _consultarSQLUpdate differs, so a column change must be made
    ''' in both builders.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = CartaFreteDALSQL._consultarSQLUpdate()
        Dim comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(sql, DirectCast(conexao, Data.SqlClient.SqlConnection))
        comando.Parameters.Add("@Cd_Caixa", System.Data.SqlDbType.Int, 10, "Cd_Caixa")
        comando.Parameters.Add("@Cd_Cliente", System.Data.SqlDbType.Int, 10, "Cd_Cliente")
        comando.Parameters.Add("@Cd_ContaAReceber", System.Data.SqlDbType.Int, 10, "Cd_ContaAReceber")
        comando.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_SequencialCartaFrete", System.Data.SqlDbType.Int, 10, "Cd_SequencialCartaFrete")
        comando.Parameters.Add("@Cd_TipoCartaFrete", System.Data.SqlDbType.Int, 10, "Cd_TipoCartaFrete")
        comando.Parameters.Add("@Ds_CartaFrete", System.Data.SqlDbType.VarChar, 20, "Ds_CartaFrete")
        comando.Parameters.Add("@Ds_Observacao", System.Data.SqlDbType.VarChar, 300, "Ds_Observacao")
        comando.Parameters.Add("@Dt_Faturamento", System.Data.SqlDbType.DateTime, 10, "Dt_Faturamento")
        comando.Parameters.Add("@Dt_Inclusao", System.Data.SqlDbType.DateTime, 10, "Dt_Inclusao")
        comando.Parameters.Add("@Dt_Vencimento", System.Data.SqlDbType.DateTime, 10, "Dt_Vencimento")
        comando.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@No_FormaDescontoQuebra", System.Data.SqlDbType.Int, 10, "No_FormaDescontoQuebra")
        comando.Parameters.Add("@No_SituacaoCartaFrete", System.Data.SqlDbType.Int, 10, "No_SituacaoCartaFrete")
        comando.Parameters.Add("@No_TipoPesoParaCalculo", System.Data.SqlDbType.Int, 10, "No_TipoPesoParaCalculo")
        comando.Parameters.Add("@Qt_PesoChegada", System.Data.SqlDbType.Decimal, 15, "Qt_PesoChegada")
        comando.Parameters.Add("@Qt_PesoParaCalculo", System.Data.SqlDbType.Decimal, 15, "Qt_PesoParaCalculo")
        comando.Parameters.Add("@Qt_PesoQuebra", System.Data.SqlDbType.Decimal, 15, "Qt_PesoQuebra")
        comando.Parameters.Add("@Qt_PesoSaida", System.Data.SqlDbType.Decimal, 15, "Qt_PesoSaida")
        comando.Parameters.Add("@Qt_PesoToleranciaQuebra", System.Data.SqlDbType.Decimal, 15, "Qt_PesoToleranciaQuebra")
        comando.Parameters.Add("@Tx_ToleranciaQuebra", System.Data.SqlDbType.Decimal, 15, "Tx_ToleranciaQuebra")
        comando.Parameters.Add("@Vl_Adiantamento", System.Data.SqlDbType.Decimal, 15, "Vl_Adiantamento")
        comando.Parameters.Add("@Vl_CartaFrete", System.Data.SqlDbType.Decimal, 15, "Vl_CartaFrete")
        comando.Parameters.Add("@Vl_Classificacao", System.Data.SqlDbType.Decimal, 15, "Vl_Classificacao")
        comando.Parameters.Add("@Vl_CustoMercadoria", System.Data.SqlDbType.Decimal, 15, "Vl_CustoMercadoria")
        comando.Parameters.Add("@Vl_DescontoQuebra", System.Data.SqlDbType.Decimal, 15, "Vl_DescontoQuebra")
        comando.Parameters.Add("@Vl_Estadia", System.Data.SqlDbType.Decimal, 15, "Vl_Estadia")
        comando.Parameters.Add("@Vl_FaltaMercadoria", System.Data.SqlDbType.Decimal, 15, "Vl_FaltaMercadoria")
        comando.Parameters.Add("@Vl_FretePeso", System.Data.SqlDbType.Decimal, 15, "Vl_FretePeso")
        comando.Parameters.Add("@Vl_ICMS", System.Data.SqlDbType.Decimal, 15, "Vl_ICMS")
        comando.Parameters.Add("@Vl_IRRF", System.Data.SqlDbType.Decimal, 15, "Vl_IRRF")
        comando.Parameters.Add("@Vl_Mercadoria", System.Data.SqlDbType.Decimal, 15, "Vl_Mercadoria")
        comando.Parameters.Add("@Vl_Outros", System.Data.SqlDbType.Decimal, 15, "Vl_Outros")
        comando.Parameters.Add("@Vl_RetencaoINSS", System.Data.SqlDbType.Decimal, 15, "Vl_RetencaoINSS")
        comando.Parameters.Add("@Vl_Seguro", System.Data.SqlDbType.Decimal, 15, "Vl_Seguro")
        comando.Parameters.Add("@Vl_SestSenat", System.Data.SqlDbType.Decimal, 15, "Vl_SestSenat")
        comando.Parameters.Add("@Vl_ValePedagio", System.Data.SqlDbType.Decimal, 15, "Vl_ValePedagio")
        comando.Parameters.Add("@Cd_CaixaOrigem", System.Data.SqlDbType.Int, 10, "Cd_CaixaOrigem")
        Return comando
    End Function

    ''' <summary>
    ''' Builds the delete command with the two key parameters and no values. The key arguments it
    ''' receives are not used, and _excluir sets the values after the call.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, _
                                              ByRef CdPessoaUsuaria As Int32, _
                                              ByRef CdSequencialCartaFrete As Int32) As System.Data.Common.DbCommand
        Dim sql As String = CartaFreteDALSQL._consultarSQLDelete()
        Dim comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(sql, DirectCast(conexao, Data.SqlClient.SqlConnection))
        comando.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_SequencialCartaFrete", System.Data.SqlDbType.Int, 10, "Cd_SequencialCartaFrete")
        Return comando
    End Function

    ''' <summary>
    ''' Builds the per-record checksum command with the two key parameters left empty.
    ''' _atualizarCheckSumDeRegistroPAF fills them from the BO.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = CartaFreteDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(sql, DirectCast(conexao, Data.SqlClient.SqlConnection))
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_SequencialCartaFrete", SqlDbType.Int, 10, "Cd_SequencialCartaFrete")
        Return comando
    End Function

    ''' <summary>
    ''' Builds the table checksum command, which has no parameters. _atualizarCheckSumDeTabelaPAF
    ''' runs it.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = CartaFreteDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Return New System.Data.SqlClient.SqlCommand(sql, DirectCast(conexao, Data.SqlClient.SqlConnection))
    End Function

#End Region

End Class
