' Reads and writes invoice-entry item rows on SQL Server. Each method builds a SqlCommand on the
' caller's connection, takes its SQL text from ItemNotaEntradaDALSQL, adds typed parameters, runs
' the command, and wraps any SqlException in ExecuteSqlException. Reads return either an open
' reader or one scalar converted at run time. Insert and update copy a business object field by
' field into parameters declared by the factory functions at the end of the class. Two conventions
' run through the methods: a zero key means "no filter" in reads, and a zero code or a DBNull
' value becomes NULL in writes. No method opens or closes the connection, so BDados must hold an
' open one before any call.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Comum.Excessoes
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.PeriodoApuracaoSPEDPisCofins

''' <summary>
''' The class keeps no fields, so no state passes from one call to the next except the connection
''' inside BDados. Every method is Private and is bound to the interface through Implements, so
''' callers reach it only through an IItemNotaEntradaDAL reference. BDados is passed ByRef
''' throughout, but no method in this class reassigns it. The Object-to-number and Object-to-String
''' conversions below are late-bound, so they rely on Option Strict Off and are checked only at run
''' time.
''' </summary>
Public Class ItemNotaEntradaDALSqlServer
    Implements IItemNotaEntradaDAL

#Region " SELECT "
    ''' <summary>
    ''' Reads invoice items filtered by any mix of user, product, entry and item number. Passing 0
    ''' for all four applies no key filter.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                                Optional CdPessoaUsuaria As Int32 = 0,
                                Optional CdProdutoItem As Int32 = 0,
                                Optional NoEntrada As Int32 = 0,
                                Optional NoItem As Int32 = 0) As Common.DbDataReader _
                                Implements IItemNotaEntradaDAL._consultar

        Dim selectCommand As String

        ' The builder receives the same four values that the parameter checks below test. For
        ' example, CdPessoaUsuaria = 5, NoEntrada = 12 and the other two set to 0 should give text
        ' that names only @CdPessoaUsuaria and @NoEntrada, and exactly those two parameters are
        ' declared below.
        selectCommand = ItemNotaEntradaDALSQL._consultarSQLSelect(CdPessoaUsuaria,
                                                                  CdProdutoItem,
                                                                  NoEntrada,
                                                                  NoItem)

        ' The command is bound to the caller's connection and never disposed here. Because the
        ' returned reader depends on this command, the command has to live at least as long as the
        ' reader does.
        Dim sqlDBSelect As New SqlCommand(selectCommand, BDados.Conexao)

        ' Each key is an optional filter. A value of 0 means no filter, and the parameter is then
        ' not declared. The SQL text is built from the same four values, so these nonzero checks
        ' must stay in step with _consultarSQLSelect. Otherwise the command names a parameter that
        ' is not declared, or declares one the text never uses.
        If CdPessoaUsuaria <> 0 Then
            ' Each filter parameter is added by name and type with no value, then looked up by the
            ' same name and assigned. Both lines must use the same spelling, or the lookup throws
            ' before the query runs.
            With sqlDBSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' The product filter exists only in this method; _obter, _existe and the other keyed reads
        ' take no product code.
        If CdProdutoItem <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@CdProdutoItem", SqlDbType.Int)
                .Parameters("@CdProdutoItem").Value = CdProdutoItem
            End With
        End If

        If NoEntrada <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If

        ' NoItem = 0 is also how a caller asks for every item of an entry. For example, keys (5,
        ' 0, 12, 0) read all items of entry 12 for user 5.
        If NoItem <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@NoItem", SqlDbType.Int)
                .Parameters("@NoItem").Value = NoItem
            End With
        End If

        ' Only the execution sits inside Try. If a parameter lookup fails while the command is
        ' being built above, that error reaches the caller without the ExecuteSqlException
        ' wrapper.
        Try
            Dim readerDB As SqlDataReader
            ' The reader is returned open, and the caller owns it: the caller must close it. Until
            ' then, the connection cannot run another command unless it allows multiple active
            ' result sets.
            readerDB = sqlDBSelect.ExecuteReader
            Return readerDB
        Catch sqlEx As SqlException
            ' A SqlException is wrapped with the command text and parameter values merged into the
            ' message; any other exception is rethrown.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlDBSelect, sqlEx), sqlEx)
        Catch ex As Exception
            ' For example, running the command on a closed connection raises
            ' InvalidOperationException, and this branch passes it to the caller unchanged instead
            ' of wrapping it.
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Reads one item by its three keys. As in _consultar, a 0 key is left out of both the SQL text
    ''' and the parameters.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados,
                            ByRef CdPessoaUsuaria As Int32,
                            ByRef NoEntrada As Int32,
                            ByRef NoItem As Int32) As Common.DbDataReader _
                            Implements IItemNotaEntradaDAL._obter

        ' The ByRef keys are only read in this method, never assigned, so the caller's variables
        ' keep their values after the call.
        Dim selectCommand As String

        ' Unlike _consultar, there is no product key. For example, keys (5, 12, 0) filter on user
        ' and entry only, so the reader can hold every item of entry 12 rather than a single item.
        selectCommand = ItemNotaEntradaDALSQL._obterSQLSelect(CdPessoaUsuaria,
                                                              NoEntrada,
                                                              NoItem)

        Dim sqlDBSelect As New SqlCommand(selectCommand, BDados.Conexao())

        ' Same zero-means-absent rule as _consultar; keep it in step with _obterSQLSelect.
        If CdPessoaUsuaria <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Same pattern as _consultar: each declared name must match what _obterSQLSelect wrote for
        ' the same nonzero value.
        If NoEntrada <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If

        If NoItem <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@NoItem", SqlDbType.Int)
                .Parameters("@NoItem").Value = NoItem
            End With
        End If

        ' The returned reader follows the same ownership rule as in _consultar. It is created with
        ' default behaviour, so closing the reader does not close the connection.
        Try
            Dim readerDB As SqlDataReader
            readerDB = sqlDBSelect.ExecuteReader
            Return readerDB
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlDBSelect, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region 'SELECT

#Region " INSERT UPDATE DELETE "
    ''' <summary>
    ''' Copies every field of the business object into the parameters that _consultarComandoIncluir
    ''' declares, then runs the insert once. Each name used in Parameters(...) must exist in that
    ''' factory. A name it does not declare makes the collection indexer throw, and nothing is sent
    ''' to the server.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ItemNotaEntradaBO As ItemNotaEntradaBO) Implements IItemNotaEntradaDAL._incluir

        ' A new command is built on every call, so no values from an earlier insert carry over
        ' into this one.
        Dim insertCommand As Common.DbCommand
        insertCommand = _consultarComandoIncluir(BDados.Conexao)

        ' Integer codes and keys equal to 0 are written as NULL, so a real 0 cannot be stored in
        ' those columns through this method.
        With ItemNotaEntradaBO
            ' For example, CdCfop = 12 is sent as 12, and CdCfop = 0 is sent as NULL. The same
            ' test is applied to CdKardex, CdPessoaUsuaria, CdProdutoItem, NoCstPisCofins,
            ' NoEntrada, NoItem and NoNaturezaReceita.
            If (.CdCfop <> 0) Then
                insertCommand.Parameters("@Cd_Cfop").Value = .CdCfop
            Else
                insertCommand.Parameters("@Cd_Cfop").Value = Convert.DBNull
            End If

            ' Only Nothing becomes NULL; an empty string is written as an empty string.
            If (Not (.CdCfopItem Is Nothing)) Then
                insertCommand.Parameters("@Cd_CfopItem").Value = .CdCfopItem
            Else
                insertCommand.Parameters("@Cd_CfopItem").Value = Convert.DBNull
            End If

            ' A zero kardex code is stored as NULL. _obterKardexItemNotaEntrada later reads this
            ' column back and converts it to Int32, and a NULL arrives there as DBNull.
            If (.CdKardex <> 0) Then
                insertCommand.Parameters("@Cd_Kardex").Value = .CdKardex
            Else
                insertCommand.Parameters("@Cd_Kardex").Value = Convert.DBNull
            End If

            ' CdOperacao is sent as NULL only when it holds DBNull. A zero operation code is
            ' therefore stored as 0, unlike the zero-to-NULL codes around it.
            If (Not (IsDBNull(.CdOperacao))) Then
                insertCommand.Parameters("@Cd_Operacao").Value = .CdOperacao
            Else
                insertCommand.Parameters("@Cd_Operacao").Value = Convert.DBNull
            End If

            ' The user code is part of the item key. Sending NULL for a zero user code means the
            ' row is not stored under 0.
            If (.CdPessoaUsuaria <> 0) Then
                insertCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                insertCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            ' The product code follows the same zero-to-NULL rule. Filtering on a zero product in
            ' _consultar adds no filter at all, so such a row cannot be selected by its product.
            If (.CdProdutoItem <> 0) Then
                insertCommand.Parameters("@Cd_ProdutoItem").Value = .CdProdutoItem
            Else
                insertCommand.Parameters("@Cd_ProdutoItem").Value = Convert.DBNull
            End If

            ' IcSincronizado becomes NULL only from DBNull; False is written as 0.
            If (Not (IsDBNull(.IcSincronizado))) Then
                insertCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                insertCommand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            ' These two tax numbers follow the integer-code rule: 0 becomes NULL, and any other
            ' value is sent unchanged.
            If (.NoCstPisCofins <> 0) Then
                insertCommand.Parameters("@No_CstPisCofins").Value = .NoCstPisCofins
            Else
                insertCommand.Parameters("@No_CstPisCofins").Value = Convert.DBNull
            End If

            ' A zero entry or item number reaches the table as NULL.
            If (.NoEntrada <> 0) Then
                insertCommand.Parameters("@No_Entrada").Value = .NoEntrada
            Else
                insertCommand.Parameters("@No_Entrada").Value = Convert.DBNull
            End If

            If (.NoItem <> 0) Then
                insertCommand.Parameters("@No_Item").Value = .NoItem
            Else
                insertCommand.Parameters("@No_Item").Value = Convert.DBNull
            End If

            ' A zero NoNaturezaReceita is written as NULL, so after a round trip through the table
            ' it comes back as NULL, not 0.
            If (.NoNaturezaReceita <> 0) Then
                insertCommand.Parameters("@No_NaturezaReceita").Value = .NoNaturezaReceita
            Else
                insertCommand.Parameters("@No_NaturezaReceita").Value = Convert.DBNull
            End If

            ' As with CdCfopItem, only Nothing becomes NULL here.
            If (Not (.NoSitTributaria Is Nothing)) Then
                insertCommand.Parameters("@No_SitTributaria").Value = .NoSitTributaria
            Else
                insertCommand.Parameters("@No_SitTributaria").Value = Convert.DBNull
            End If

            ' From here on, every quantity, rate and amount becomes NULL only when the property
            ' holds DBNull; a zero is written as zero.
            If (Not (IsDBNull(.QtUnidadeItem))) Then
                ' The quantity goes into a Float parameter. For example, 1.5 is exact in binary,
                ' but 0.1 is sent as the nearest double.
                insertCommand.Parameters("@Qt_UnidadeItem").Value = .QtUnidadeItem
            Else
                insertCommand.Parameters("@Qt_UnidadeItem").Value = Convert.DBNull
            End If

            ' The Tx_ rates and most base amounts use Decimal parameters, so the digits of the BO
            ' value reach the server without binary rounding.
            If (Not (IsDBNull(.TxDescontoItem))) Then
                insertCommand.Parameters("@Tx_DescontoItem").Value = .TxDescontoItem
            Else
                insertCommand.Parameters("@Tx_DescontoItem").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.TxIcms))) Then
                insertCommand.Parameters("@Tx_Icms").Value = .TxIcms
            Else
                insertCommand.Parameters("@Tx_Icms").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.TxIcmsRegistroEntrada))) Then
                insertCommand.Parameters("@Tx_IcmsRegistroEntrada").Value = .TxIcmsRegistroEntrada
            Else
                insertCommand.Parameters("@Tx_IcmsRegistroEntrada").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.TxIPI))) Then
                insertCommand.Parameters("@Tx_IPI").Value = .TxIPI
            Else
                insertCommand.Parameters("@Tx_IPI").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlBaseCalculoIcms))) Then
                insertCommand.Parameters("@Vl_BaseCalculoIcms").Value = .VlBaseCalculoIcms
            Else
                insertCommand.Parameters("@Vl_BaseCalculoIcms").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlBaseCalculoICMSRegistroEntrada))) Then
                insertCommand.Parameters("@Vl_BaseCalculoICMSRegistroEntrada").Value = .VlBaseCalculoICMSRegistroEntrada
            Else
                insertCommand.Parameters("@Vl_BaseCalculoICMSRegistroEntrada").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlBaseCalculoIcmsSt))) Then
                insertCommand.Parameters("@Vl_BaseCalculoIcmsSt").Value = .VlBaseCalculoIcmsSt
            Else
                insertCommand.Parameters("@Vl_BaseCalculoIcmsSt").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlBaseCalculoIcmsStAnterior))) Then
                insertCommand.Parameters("@Vl_BaseCalculoIcmsStAnterior").Value = .VlBaseCalculoIcmsStAnterior
            Else
                insertCommand.Parameters("@Vl_BaseCalculoIcmsStAnterior").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlBCCofins))) Then
                insertCommand.Parameters("@Vl_BCCofins").Value = .VlBCCofins
            Else
                insertCommand.Parameters("@Vl_BCCofins").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlBCPis))) Then
                insertCommand.Parameters("@Vl_BCPis").Value = .VlBCPis
            Else
                insertCommand.Parameters("@Vl_BCPis").Value = Convert.DBNull
            End If

            ' @Vl_CredIcms is declared Float, unlike the Decimal bases around it, so this credit
            ' amount travels as a double.
            If (Not (IsDBNull(.VlCredIcms))) Then
                insertCommand.Parameters("@Vl_CredIcms").Value = .VlCredIcms
            Else
                insertCommand.Parameters("@Vl_CredIcms").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlDescontoItem))) Then
                insertCommand.Parameters("@Vl_DescontoItem").Value = .VlDescontoItem
            Else
                insertCommand.Parameters("@Vl_DescontoItem").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlDespesas))) Then
                insertCommand.Parameters("@Vl_Despesas").Value = .VlDespesas
            Else
                insertCommand.Parameters("@Vl_Despesas").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlDespesaTotal))) Then
                insertCommand.Parameters("@Vl_DespesaTotal").Value = .VlDespesaTotal
            Else
                insertCommand.Parameters("@Vl_DespesaTotal").Value = Convert.DBNull
            End If

            ' @Vl_Frete, @Vl_Despesas, @Vl_IcmsSTItem and @Vl_IpiItem are Float parameters in both
            ' factories, even though the totals beside them are Decimal.
            If (Not (IsDBNull(.VlFrete))) Then
                insertCommand.Parameters("@Vl_Frete").Value = .VlFrete
            Else
                insertCommand.Parameters("@Vl_Frete").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlIcmsStAnterior))) Then
                insertCommand.Parameters("@Vl_IcmsStAnterior").Value = .VlIcmsStAnterior
            Else
                insertCommand.Parameters("@Vl_IcmsStAnterior").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlIcmsSTItem))) Then
                insertCommand.Parameters("@Vl_IcmsSTItem").Value = .VlIcmsSTItem
            Else
                insertCommand.Parameters("@Vl_IcmsSTItem").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlIpiItem))) Then
                insertCommand.Parameters("@Vl_IpiItem").Value = .VlIpiItem
            Else
                insertCommand.Parameters("@Vl_IpiItem").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlIsentasOuNaoTributadaRegistroEntrada))) Then
                insertCommand.Parameters("@Vl_IsentasOuNaoTributadaRegistroEntrada").Value = .VlIsentasOuNaoTributadaRegistroEntrada
            Else
                insertCommand.Parameters("@Vl_IsentasOuNaoTributadaRegistroEntrada").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlOutrasRegistroEntrada))) Then
                insertCommand.Parameters("@Vl_OutrasRegistroEntrada").Value = .VlOutrasRegistroEntrada
            Else
                insertCommand.Parameters("@Vl_OutrasRegistroEntrada").Value = Convert.DBNull
            End If

            ' Both rateio amounts are Float parameters. Their values are converted to double when
            ' sent, whatever numeric type the BO property holds.
            If (Not (IsDBNull(.VlRateioAcrescimoGeral))) Then
                insertCommand.Parameters("@Vl_RateioAcrescimoGeral").Value = .VlRateioAcrescimoGeral
            Else
                insertCommand.Parameters("@Vl_RateioAcrescimoGeral").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlRateioDescontoGeral))) Then
                insertCommand.Parameters("@Vl_RateioDescontoGeral").Value = .VlRateioDescontoGeral
            Else
                insertCommand.Parameters("@Vl_RateioDescontoGeral").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlTotalItem))) Then
                insertCommand.Parameters("@Vl_TotalItem").Value = .VlTotalItem
            Else
                insertCommand.Parameters("@Vl_TotalItem").Value = Convert.DBNull
            End If

            ' Both unit prices are Float parameters, while Vl_TotalItem just above is Decimal.
            ' Each parameter type is set in the factory, not here.
            If (Not (IsDBNull(.VlUnitFinal))) Then
                insertCommand.Parameters("@Vl_UnitFinal").Value = .VlUnitFinal
            Else
                insertCommand.Parameters("@Vl_UnitFinal").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlUnitNota))) Then
                insertCommand.Parameters("@Vl_UnitNota").Value = .VlUnitNota
            Else
                insertCommand.Parameters("@Vl_UnitNota").Value = Convert.DBNull
            End If

            ' The last six fields are all Decimal parameters. A new column needs a matching Add in
            ' both factories and a matching copy block in both _incluir and _alterar, or the
            ' indexer throws on the missing name.
            If (Not (IsDBNull(.VlBCFCPSTItem))) Then
                insertCommand.Parameters("@Vl_BCFCPSTItem").Value = .VlBCFCPSTItem
            Else
                insertCommand.Parameters("@Vl_BCFCPSTItem").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.TxFCPSTItem))) Then
                insertCommand.Parameters("@Tx_FCPSTItem").Value = .TxFCPSTItem
            Else
                insertCommand.Parameters("@Tx_FCPSTItem").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlFCPSTItem))) Then
                insertCommand.Parameters("@Vl_FCPSTItem").Value = .VlFCPSTItem
            Else
                insertCommand.Parameters("@Vl_FCPSTItem").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.TxDiferencaAliquotaIcms))) Then
                insertCommand.Parameters("@Tx_DiferencaAliquotaIcms").Value = .TxDiferencaAliquotaIcms
            Else
                insertCommand.Parameters("@Tx_DiferencaAliquotaIcms").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlOutrasDiferencaAliquota))) Then
                insertCommand.Parameters("@Vl_OutrasDiferencaAliquota").Value = .VlOutrasDiferencaAliquota
            Else
                insertCommand.Parameters("@Vl_OutrasDiferencaAliquota").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlBaseCalculoDiferencaAliquotaICMS))) Then
                insertCommand.Parameters("@Vl_BaseCalculoDiferencaAliquotaICMS").Value = .VlBaseCalculoDiferencaAliquotaICMS
            Else
                insertCommand.Parameters("@Vl_BaseCalculoDiferencaAliquotaICMS").Value = Convert.DBNull
            End If

        End With

            ' Once all parameters are filled, the insert runs as one statement on the caller's
            ' connection. No transaction is set on the command here.
            Try
                ' The affected-row count is not checked.
                insertCommand.ExecuteNonQuery()
            Catch sqlEx As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(insertCommand, sqlEx), sqlEx)
            Catch ex As Exception
                ' Errors other than SqlException, such as an InvalidCastException raised when a
                ' parameter value is converted for sending, pass up here without the
                ' ExecuteSqlException wrapper.
                Throw ex
            End Try

    End Sub

    ''' <summary>
    ''' Same field-by-field copy as _incluir, onto the command from _consultarComandoAtualizar. The
    ''' two copy blocks list the same parameters in the same order, and a field added to one must be
    ''' added to the other.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ItemNotaEntradaBO As ItemNotaEntradaBO) Implements IItemNotaEntradaDAL._alterar

        Dim updateCommand As Common.DbCommand
        ' The item keys are filled from the same BO as the data fields below, so the BO must hold
        ' the keys of the row to change.
        updateCommand = _consultarComandoAtualizar(BDados.Conexao())

        ' Same mapping as _incluir: zero codes and keys become NULL, and the other fields become
        ' NULL only from DBNull. Every parameter is filled from the BO on each call, whatever
        ' changed.
        With ItemNotaEntradaBO
            ' For example, a BO whose CdCfop was cleared to 0 sends NULL, which overwrites
            ' whatever code the row held before.
            If (.CdCfop <> 0) Then
                updateCommand.Parameters("@Cd_Cfop").Value = .CdCfop
            Else
                updateCommand.Parameters("@Cd_Cfop").Value = Convert.DBNull
            End If

            If (Not (.CdCfopItem Is Nothing)) Then
                updateCommand.Parameters("@Cd_CfopItem").Value = .CdCfopItem
            Else
                updateCommand.Parameters("@Cd_CfopItem").Value = Convert.DBNull
            End If

            If (.CdKardex <> 0) Then
                updateCommand.Parameters("@Cd_Kardex").Value = .CdKardex
            Else
                updateCommand.Parameters("@Cd_Kardex").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.CdOperacao))) Then
                updateCommand.Parameters("@Cd_Operacao").Value = .CdOperacao
            Else
                updateCommand.Parameters("@Cd_Operacao").Value = Convert.DBNull
            End If

            ' A zero user code is sent as NULL here too. The filter methods leave a zero key out
            ' altogether, so the two paths treat 0 differently.
            If (.CdPessoaUsuaria <> 0) Then
                updateCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                updateCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If (.CdProdutoItem <> 0) Then
                updateCommand.Parameters("@Cd_ProdutoItem").Value = .CdProdutoItem
            Else
                updateCommand.Parameters("@Cd_ProdutoItem").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.IcSincronizado))) Then
                updateCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                updateCommand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            ' Zero CST and nature-of-revenue numbers become NULL, as in the insert.
            If (.NoCstPisCofins <> 0) Then
                updateCommand.Parameters("@No_CstPisCofins").Value = .NoCstPisCofins
            Else
                updateCommand.Parameters("@No_CstPisCofins").Value = Convert.DBNull
            End If

            ' Zero keys go as NULL here too, as in _incluir.
            If (.NoEntrada <> 0) Then
                updateCommand.Parameters("@No_Entrada").Value = .NoEntrada
            Else
                updateCommand.Parameters("@No_Entrada").Value = Convert.DBNull
            End If

            If (.NoItem <> 0) Then
                updateCommand.Parameters("@No_Item").Value = .NoItem
            Else
                updateCommand.Parameters("@No_Item").Value = Convert.DBNull
            End If

            If (.NoNaturezaReceita <> 0) Then
                updateCommand.Parameters("@No_NaturezaReceita").Value = .NoNaturezaReceita
            Else
                updateCommand.Parameters("@No_NaturezaReceita").Value = Convert.DBNull
            End If

            If (Not (.NoSitTributaria Is Nothing)) Then
                updateCommand.Parameters("@No_SitTributaria").Value = .NoSitTributaria
            Else
                updateCommand.Parameters("@No_SitTributaria").Value = Convert.DBNull
            End If

            ' From this field on, a numeric zero is written as zero. Only a value that is DBNull
            ' clears the column.
            If (Not (IsDBNull(.QtUnidadeItem))) Then
                updateCommand.Parameters("@Qt_UnidadeItem").Value = .QtUnidadeItem
            Else
                updateCommand.Parameters("@Qt_UnidadeItem").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.TxDescontoItem))) Then
                updateCommand.Parameters("@Tx_DescontoItem").Value = .TxDescontoItem
            Else
                updateCommand.Parameters("@Tx_DescontoItem").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.TxIcms))) Then
                updateCommand.Parameters("@Tx_Icms").Value = .TxIcms
            Else
                updateCommand.Parameters("@Tx_Icms").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.TxIcmsRegistroEntrada))) Then
                updateCommand.Parameters("@Tx_IcmsRegistroEntrada").Value = .TxIcmsRegistroEntrada
            Else
                updateCommand.Parameters("@Tx_IcmsRegistroEntrada").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.TxIPI))) Then
                updateCommand.Parameters("@Tx_IPI").Value = .TxIPI
            Else
                updateCommand.Parameters("@Tx_IPI").Value = Convert.DBNull
            End If

            ' The ICMS base amounts keep the Decimal type used in the insert command, so an update
            ' sends the same digits an insert would.
            If (Not (IsDBNull(.VlBaseCalculoIcms))) Then
                updateCommand.Parameters("@Vl_BaseCalculoIcms").Value = .VlBaseCalculoIcms
            Else
                updateCommand.Parameters("@Vl_BaseCalculoIcms").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlBaseCalculoICMSRegistroEntrada))) Then
                updateCommand.Parameters("@Vl_BaseCalculoICMSRegistroEntrada").Value = .VlBaseCalculoICMSRegistroEntrada
            Else
                updateCommand.Parameters("@Vl_BaseCalculoICMSRegistroEntrada").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlBaseCalculoIcmsSt))) Then
                updateCommand.Parameters("@Vl_BaseCalculoIcmsSt").Value = .VlBaseCalculoIcmsSt
            Else
                updateCommand.Parameters("@Vl_BaseCalculoIcmsSt").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlBaseCalculoIcmsStAnterior))) Then
                updateCommand.Parameters("@Vl_BaseCalculoIcmsStAnterior").Value = .VlBaseCalculoIcmsStAnterior
            Else
                updateCommand.Parameters("@Vl_BaseCalculoIcmsStAnterior").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlBCCofins))) Then
                updateCommand.Parameters("@Vl_BCCofins").Value = .VlBCCofins
            Else
                updateCommand.Parameters("@Vl_BCCofins").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlBCPis))) Then
                updateCommand.Parameters("@Vl_BCPis").Value = .VlBCPis
            Else
                updateCommand.Parameters("@Vl_BCPis").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlCredIcms))) Then
                updateCommand.Parameters("@Vl_CredIcms").Value = .VlCredIcms
            Else
                updateCommand.Parameters("@Vl_CredIcms").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlDescontoItem))) Then
                updateCommand.Parameters("@Vl_DescontoItem").Value = .VlDescontoItem
            Else
                updateCommand.Parameters("@Vl_DescontoItem").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlDespesas))) Then
                updateCommand.Parameters("@Vl_Despesas").Value = .VlDespesas
            Else
                updateCommand.Parameters("@Vl_Despesas").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlDespesaTotal))) Then
                updateCommand.Parameters("@Vl_DespesaTotal").Value = .VlDespesaTotal
            Else
                updateCommand.Parameters("@Vl_DespesaTotal").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlFrete))) Then
                updateCommand.Parameters("@Vl_Frete").Value = .VlFrete
            Else
                updateCommand.Parameters("@Vl_Frete").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlIcmsStAnterior))) Then
                updateCommand.Parameters("@Vl_IcmsStAnterior").Value = .VlIcmsStAnterior
            Else
                updateCommand.Parameters("@Vl_IcmsStAnterior").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlIcmsSTItem))) Then
                updateCommand.Parameters("@Vl_IcmsSTItem").Value = .VlIcmsSTItem
            Else
                updateCommand.Parameters("@Vl_IcmsSTItem").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlIpiItem))) Then
                updateCommand.Parameters("@Vl_IpiItem").Value = .VlIpiItem
            Else
                updateCommand.Parameters("@Vl_IpiItem").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlIsentasOuNaoTributadaRegistroEntrada))) Then
                updateCommand.Parameters("@Vl_IsentasOuNaoTributadaRegistroEntrada").Value = .VlIsentasOuNaoTributadaRegistroEntrada
            Else
                updateCommand.Parameters("@Vl_IsentasOuNaoTributadaRegistroEntrada").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlOutrasRegistroEntrada))) Then
                updateCommand.Parameters("@Vl_OutrasRegistroEntrada").Value = .VlOutrasRegistroEntrada
            Else
                updateCommand.Parameters("@Vl_OutrasRegistroEntrada").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlRateioAcrescimoGeral))) Then
                updateCommand.Parameters("@Vl_RateioAcrescimoGeral").Value = .VlRateioAcrescimoGeral
            Else
                updateCommand.Parameters("@Vl_RateioAcrescimoGeral").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlRateioDescontoGeral))) Then
                updateCommand.Parameters("@Vl_RateioDescontoGeral").Value = .VlRateioDescontoGeral
            Else
                updateCommand.Parameters("@Vl_RateioDescontoGeral").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlTotalItem))) Then
                updateCommand.Parameters("@Vl_TotalItem").Value = .VlTotalItem
            Else
                updateCommand.Parameters("@Vl_TotalItem").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlUnitFinal))) Then
                updateCommand.Parameters("@Vl_UnitFinal").Value = .VlUnitFinal
            Else
                updateCommand.Parameters("@Vl_UnitFinal").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlUnitNota))) Then
                updateCommand.Parameters("@Vl_UnitNota").Value = .VlUnitNota
            Else
                updateCommand.Parameters("@Vl_UnitNota").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlBCFCPSTItem))) Then
                updateCommand.Parameters("@Vl_BCFCPSTItem").Value = .VlBCFCPSTItem
            Else
                updateCommand.Parameters("@Vl_BCFCPSTItem").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.TxFCPSTItem))) Then
                updateCommand.Parameters("@Tx_FCPSTItem").Value = .TxFCPSTItem
            Else
                updateCommand.Parameters("@Tx_FCPSTItem").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlFCPSTItem))) Then
                updateCommand.Parameters("@Vl_FCPSTItem").Value = .VlFCPSTItem
            Else
                updateCommand.Parameters("@Vl_FCPSTItem").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.TxDiferencaAliquotaIcms))) Then
                updateCommand.Parameters("@Tx_DiferencaAliquotaIcms").Value = .TxDiferencaAliquotaIcms
            Else
                updateCommand.Parameters("@Tx_DiferencaAliquotaIcms").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlOutrasDiferencaAliquota))) Then
                updateCommand.Parameters("@Vl_OutrasDiferencaAliquota").Value = .VlOutrasDiferencaAliquota
            Else
                updateCommand.Parameters("@Vl_OutrasDiferencaAliquota").Value = Convert.DBNull
            End If

            If (Not (IsDBNull(.VlBaseCalculoDiferencaAliquotaICMS))) Then
                updateCommand.Parameters("@Vl_BaseCalculoDiferencaAliquotaICMS").Value = .VlBaseCalculoDiferencaAliquotaICMS
            Else
                updateCommand.Parameters("@Vl_BaseCalculoDiferencaAliquotaICMS").Value = Convert.DBNull
            End If

        End With

            ' All parameter values are filled before this Try, so one ExecuteNonQuery sends the
            ' complete row image.
            Try
                ' The affected-row count is discarded, so an update whose keys match no row passes
                ' without error.
                updateCommand.ExecuteNonQuery()
            Catch sqlEx As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(updateCommand, sqlEx), sqlEx)
            Catch ex As Exception
                Throw ex
            End Try

    End Sub

    ''' <summary>
    ''' Deletes one item by the three keys passed as arguments, not from a BO. The keys are ByRef
    ''' but are only read.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados,
                               ByRef CdPessoaUsuaria As Int32,
                               ByRef NoEntrada As Int32,
                               ByRef NoItem As Int32) Implements IItemNotaEntradaDAL._excluir
        ' The command is built new on each call with the three key parameters declared and no
        ' values yet.
        Dim deleteCommand As Common.DbCommand
        ' _consultarComandoExcluir does not read the keys it receives; the values are assigned
        ' right after.
        deleteCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoEntrada, NoItem)

        ' Unlike _incluir and _alterar, zero keys are sent as 0 rather than NULL.
        deleteCommand.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        deleteCommand.Parameters("@No_Entrada").Value = NoEntrada
        deleteCommand.Parameters("@No_Item").Value = NoItem

        ' The delete runs on the caller's connection with no transaction set on the command, so it
        ' cannot be undone from this method.
        Try
            ' The affected-row count is discarded, so deleting an item that is not there raises
            ' nothing.
            deleteCommand.ExecuteNonQuery()
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(deleteCommand, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether an item exists for the given keys. A 0 key is left out of the filter, as in
    ''' _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
                             ByRef CdPessoaUsuaria As Int32,
                             ByRef NoEntrada As Int32,
                             ByRef NoItem As Int32) As Boolean _
                            Implements IItemNotaEntradaDAL._existe

        ' _existe builds its filter parameters the same way as _consultar.
        Dim selectCommand As String

        ' For example, keys (5, 0, 0) ask whether user 5 has any item at all, and keys (5, 12, 3)
        ' ask about one item.
        selectCommand = ItemNotaEntradaDALSQL._existeSQLSelect(CdPessoaUsuaria,
                                                        NoEntrada,
                                                        NoItem)

        Dim sqlDBSelect As New SqlCommand(selectCommand, BDados.Conexao)

        ' Keep these checks in step with _existeSQLSelect, which receives the same values.
        If CdPessoaUsuaria <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoEntrada <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If

        If NoItem <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@NoItem", SqlDbType.Int)
                .Parameters("@NoItem").Value = NoItem
            End With
        End If

        ' The scalar is converted to String when it is assigned. For example, a first value of 1
        ' becomes "1" and gives True, and a first value of 0 becomes "0", which is not empty, so
        ' it also gives True.
        Dim Existe As String

        Try
            ' ExecuteScalar returns Nothing when no row comes back, and VB compares Nothing equal
            ' to String.Empty, so an absent item gives False. Any first value whose string form is
            ' not empty gives True.
            Existe = sqlDBSelect.ExecuteScalar()
            If Not Existe = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlDBSelect, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs a statement with no parameters and returns its first value as Int32.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IItemNotaEntradaDAL._consultarIdentificador

        ' The SQL text takes no arguments and the command declares no parameters, so the result
        ' does not depend on any key.
        Dim selectCommand As String

        selectCommand = ItemNotaEntradaDALSQL._consultarSQLSelectIdentificador()

        Dim sqlDBSelect As New SqlCommand(selectCommand, BDados.Conexao)

        ' For example, a first value of 37 returns 37. A first value that is NULL arrives as
        ' DBNull and does not convert to Int32, so it raises InvalidCastException from the generic
        ' branch.
        Dim identificador As Int32

        Try
            ' The Object from ExecuteScalar is converted to Int32 at run time; no row returns
            ' Nothing, which converts to 0.
            identificador = sqlDBSelect.ExecuteScalar()
            Return identificador
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlDBSelect, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the stored checksum number for one item, or 0 when it is NULL or the item is absent.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                                      ByRef CdPessoaUsuaria As Int32,
                                      ByRef NoEntrada As Int32,
                                      ByRef NoItem As Int32) As Int32 Implements IItemNotaEntradaDAL._obterNoCheckSum

        Dim selectCommand As String

        selectCommand = ItemNotaEntradaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria,
                                                                        NoEntrada,
                                                                        NoItem)

        ' For example, keys (5, 12, 3) declare all three parameters. Keys (5, 12, 0) declare only
        ' two, and the first of possibly several rows supplies the value.
        Dim sqlDBSelect As New SqlCommand(selectCommand, BDados.Conexao)

        ' Keep these checks in step with _obterNoCheckSumSQLSelect, which receives the same
        ' values.
        If CdPessoaUsuaria <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoEntrada <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If

        If NoItem <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@NoItem", SqlDbType.Int)
                .Parameters("@NoItem").Value = NoItem
            End With
        End If

        Try
            ' The statement runs a second time to fetch the value, so this is two separate round
            ' trips. DBNull maps to 0. With no row, both calls return Nothing, and the conversion
            ' to Int32 also turns that into 0.
            If IsDBNull(sqlDBSelect.ExecuteScalar()) Then
                Return 0
            Else
                ' The Object from the second execution is converted to Int32 on return. For
                ' example, a stored 48211 returns 48211.
                Return sqlDBSelect.ExecuteScalar()
            End If
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlDBSelect, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the kardex code of one item.
    ''' </summary>
    Private Function _obterKardexItemNotaEntrada(ByRef BDados As BancoDeDados,
                                                 ByVal CdPessoaUsuaria As Int32,
                                                 ByVal NoEntrada As Int32,
                                                 ByVal NoItem As Int32) As Int32 Implements IItemNotaEntradaDAL._obterKardexItemNotaEntrada

        Dim selectCommand As String

        ' All three keys are passed to the SQL builder and are declared below whatever their
        ' value, so the text it returns must name all three parameters.
        selectCommand = ItemNotaEntradaDALSQL.ConsultarKardexItemNotaEntradaSql(CdPessoaUsuaria,
                                                                                NoEntrada,
                                                                                NoItem)

        Dim sqlDBSelect As New SqlCommand(selectCommand, BDados.Conexao)

        ' All three keys are always sent, zero included, unlike the optional filters elsewhere.
        With sqlDBSelect
            ' A key of 0 is sent as the value 0, not left out and not turned into NULL.
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With sqlDBSelect
            .Parameters.Add("@NoEntrada", SqlDbType.Int)
            .Parameters("@NoEntrada").Value = NoEntrada
        End With

        With sqlDBSelect
            .Parameters.Add("@NoItem", SqlDbType.Int)
            .Parameters("@NoItem").Value = NoItem
        End With

        Try
            ' The scalar is converted to Int32 at run time, so no matching item yields 0 rather
            ' than an error.
            Return sqlDBSelect.ExecuteScalar()
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlDBSelect, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Reads the unit prices of an entry's items. The reader comes back open, and the caller closes
    ''' it.
    ''' </summary>
    Private Function _consultarItemNotaEntradaVlUnitNota(ByRef BDados As BancoDeDados,
                                                         ByVal CdPessoaUsuaria As Integer,
                                                         ByVal NoEntrada As Integer) As Common.DbDataReader Implements IItemNotaEntradaDAL._consultarItemNotaEntradaVlUnitNota

        Dim selectCommand As String

        ' For example, keys (5, 12) declare both parameters. NoEntrada = 0 declares only
        ' @CdPessoaUsuaria, so the builder's text must then leave the entry filter out.
        selectCommand = ItemNotaEntradaDALSQL.SelectItemNotaEntradaVlUnitNotaSql(CdPessoaUsuaria, NoEntrada)

        Dim sqlDBSelect As New SqlCommand(selectCommand, BDados.Conexao)

        ' Keep these checks in step with SelectItemNotaEntradaVlUnitNotaSql, which receives the
        ' same values.
        If CdPessoaUsuaria <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoEntrada <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If

        ' The reader is created with default behaviour, so closing it leaves the connection open
        ' for the next command.
        Try
            Dim readerDB As SqlDataReader
            readerDB = sqlDBSelect.ExecuteReader
            Return readerDB
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlDBSelect, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Updates the final price of the items of one entry. Only the user and entry keys are sent, so
    ''' the statement is not limited to a single item.
    ''' </summary>
    Private Sub _atualizarPrecoFinalNoBanco(ByRef BDados As BancoDeDados,
                                            ByVal CdPessoaUsuaria As Integer,
                                            ByVal NoEntrada As Integer) Implements IItemNotaEntradaDAL._atualizarPrecoFinalNoBanco

        ' The SQL text is built from the same two keys that are always declared below.
        Dim updateCommand As String

        ' Both values go to the builder as well as to the parameters. Because both are declared
        ' even when 0, the text must always name @CdPessoaUsuaria and @NoEntrada.
        updateCommand = ItemNotaEntradaDALSQL.AtualizarPrecoFinalNoBancoSql(CdPessoaUsuaria, NoEntrada)

        Dim sqlDBSelect As New SqlCommand(updateCommand, BDados.Conexao())

        ' Both keys are always sent, zero included.
        With sqlDBSelect
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With sqlDBSelect
            .Parameters.Add("@NoEntrada", SqlDbType.Int)
            .Parameters("@NoEntrada").Value = NoEntrada
        End With

        ' No row count is read, so an entry with no items updates nothing and raises nothing.
        Try
            sqlDBSelect.ExecuteNonQuery()
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlDBSelect, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#Region "PAF"

    ''' <summary>
    ''' Sends the three keys of one item to the record-checksum update. Zero keys go as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemNotaEntradaBO As ItemNotaEntradaBO) Implements IItemNotaEntradaDAL._atualizarCheckSumDeRegistroPAF
        ' The command comes from _obterComandoCheckSumDeRegistroPAF, which declares exactly the
        ' three keys filled below.
        Dim updatecommand As Common.DbCommand

        updatecommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With ItemNotaEntradaBO

            ' For example, a BO with keys (5, 12, 3) sends 5, 12 and 3, and a BO with NoItem = 0
            ' sends NULL for @No_Item.
            If (.CdPessoaUsuaria <> 0) Then
                updatecommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                updatecommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If (.NoEntrada <> 0) Then
                updatecommand.Parameters("@No_Entrada").Value = .NoEntrada
            Else
                updatecommand.Parameters("@No_Entrada").Value = Convert.DBNull
            End If
            If (.NoItem <> 0) Then
                updatecommand.Parameters("@No_Item").Value = .NoItem
            Else
                updatecommand.Parameters("@No_Item").Value = Convert.DBNull
            End If

        End With


        Try
            updatecommand.ExecuteNonQuery()
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(updatecommand, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' The command has no parameters, so the statement is not limited to one user or entry.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IItemNotaEntradaDAL._atualizarCheckSumDeTabelaPAF
        ' The command has no values to fill, so it is executed as soon as it is built.
        Dim updatecommand As Common.DbCommand

        ' The text comes from _selectUpDateCheckSumDeTabelaPAFSQL through the factory, which adds
        ' no parameters.
        updatecommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            updatecommand.ExecuteNonQuery()
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(updatecommand, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' True when the table-level check query returns 0 or no row.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IItemNotaEntradaDAL._validarCheckSumDeTabelaPAF

        ' The check query text takes no arguments, and the command declares no parameters.
        Dim selectCommand As String

        selectCommand = ItemNotaEntradaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim sqlDBSelect As New SqlCommand(selectCommand, BDados.Conexao)

        ' The flag starts False and becomes True only on the one branch below. For example, a
        ' first value of 3 leaves it False.
        Dim isValido As Boolean = False

        Try

            ' VB compares Nothing equal to 0, so a query that returns no row also counts as valid.
            ' Any nonzero first value leaves the result False.
            If sqlDBSelect.ExecuteScalar() = 0 Then
                isValido = True
            End If

            Return isValido

        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlDBSelect, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' True when the record-level check for this item returns 0 or no row.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemNotaEntradaBO As ItemNotaEntradaBO) As Boolean Implements IItemNotaEntradaDAL._validarCheckSumDeRegistroPAF

        ' The record check takes its keys from the BO, not from separate arguments.
        Dim selectCommand As String

        ' The SQL text takes no arguments, so the three parameters below are declared on every
        ' call, zero keys included, unlike the optional camel-case filters.
        selectCommand = ItemNotaEntradaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim sqlDBSelect As New SqlCommand(selectCommand, BDados.Conexao)

        ' A VB Boolean with no initializer starts as False, so isValido needs no explicit value
        ' here.
        Dim isValido As Boolean

        ' Declared here rather than in a factory method, with underscored names matching the PAF
        ' SQL.
        sqlDBSelect.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlDBSelect.Parameters.Add("@No_Entrada", SqlDbType.Int, 10, "No_Entrada")
        sqlDBSelect.Parameters.Add("@No_Item", SqlDbType.Int, 10, "No_Item")

        With ItemNotaEntradaBO
            ' Zero keys are sent as NULL, as in _atualizarCheckSumDeRegistroPAF.
            If (.CdPessoaUsuaria <> 0) Then
                sqlDBSelect.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlDBSelect.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If (.NoEntrada <> 0) Then
                sqlDBSelect.Parameters("@No_Entrada").Value = .NoEntrada
            Else
                sqlDBSelect.Parameters("@No_Entrada").Value = Convert.DBNull
            End If
            If (.NoItem <> 0) Then
                sqlDBSelect.Parameters("@No_Item").Value = .NoItem
            Else
                sqlDBSelect.Parameters("@No_Item").Value = Convert.DBNull
            End If
        End With


        Try


            ' Same rule as the table check: 0 or no row means valid. Otherwise isValido keeps its
            ' default False.
            If sqlDBSelect.ExecuteScalar() = 0 Then
                isValido = True
            End If

            Return isValido

        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlDBSelect, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


#End Region


    ''' <summary>
    ''' Returns a single item number for an entry, converted to Int32.
    ''' </summary>
    Private Function _obterNoItemNotaEntrada(ByRef BDados As BancoDeDados,
                                             ByVal CdPessoaUsuaria As Int32,
                                             ByVal NoEntrada As Int32) As Int32 Implements IItemNotaEntradaDAL._obterNoItemNotaEntrada

        ' The empty initial value is replaced on the next statement before it is ever read.
        Dim selectCommand As String = ""

        ' This SQL text is fixed and does not depend on the arguments, so callers pass nonzero
        ' keys. A zero only leaves its parameter undeclared; the text stays the same.
        selectCommand = ItemNotaEntradaDALSQL._obterNoItemNotaEntradaSQl()

        Dim sqlDBSelect As New SqlCommand(selectCommand, BDados.Conexao())

        ' For example, NoEntrada = 0 declares only @CdPessoaUsuaria. If the fixed text names
        ' @NoEntrada, SQL Server rejects the undeclared variable, and the error comes back as
        ' ExecuteSqlException.
        If CdPessoaUsuaria <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoEntrada <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If

        Try
            ' No row converts to 0, so a caller cannot tell "no items" apart from a stored 0.
            Return sqlDBSelect.ExecuteScalar()
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlDBSelect, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Reads the items of one user that have no kardex, up to an optional closing date. The reader
    ''' is returned open.
    ''' </summary>
    Private Function _itemNotaEntradaSemKardex(ByRef BDados As BancoDeDados,
                                               ByVal CdPessoaUsuaria As Integer,
                                               ByVal DtFechamento As DateTime) As Common.DbDataReader Implements IItemNotaEntradaDAL._itemNotaEntradaSemKardex

        ' The reader lists one user's items, optionally limited by a closing date.
        Dim selectCommand As String

        ' Fixed SQL text: a 0 user code leaves @CdPessoaUsuaria undeclared, but the text stays the
        ' same.
        selectCommand = ItemNotaEntradaDALSQL._itemNotaEntradaSemKardexSQL()

        Dim sqlDBSelect As New SqlCommand(selectCommand, BDados.Conexao)

        ' A zero user code leaves @CdPessoaUsuaria undeclared, so the fixed text fails if it names
        ' that parameter.
        If CdPessoaUsuaria <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' DateTime.MinValue stands for no closing date and leaves @DtFechamento undeclared.
        ' SqlDbType.Date sends only the date part, so any time of day on DtFechamento is dropped.
        If DtFechamento <> DateTime.MinValue Then
            With sqlDBSelect
                .Parameters.Add("@DtFechamento", SqlDbType.Date)
                .Parameters("@DtFechamento").Value = DtFechamento
            End With
        End If

        ' The reader is returned with default behaviour, so the caller closes it and the
        ' connection stays open.
        Try
            Dim readerDB As SqlDataReader
            readerDB = sqlDBSelect.ExecuteReader
            Return readerDB
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlDBSelect, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' True when the entry's count query returns a value above 0.
    ''' </summary>
    Private Function _notaEntradaTemCombustivel(ByRef BDados As BancoDeDados,
                                                ByVal CdPessoaUsuaria As Integer,
                                                ByVal NoEntrada As Integer) As Boolean Implements IItemNotaEntradaDAL._notaEntradaTemCombustivel

        ' The query result is reduced to a Boolean below.
        Dim selectCommand As String

        ' Fixed SQL text; callers pass nonzero keys, as in _obterNoItemNotaEntrada.
        selectCommand = ItemNotaEntradaDALSQL._notaEntradaTemCombustivelSQL()

        Dim sqlDBSelect As New SqlCommand(selectCommand, BDados.Conexao)

        ' For example, keys (5, 12) with a first value of 2 give True, and a first value of 0
        ' gives False.
        If CdPessoaUsuaria <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoEntrada <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If

        Try
            ' A missing row gives Nothing, which VB treats as 0 in this comparison, so the answer
            ' is False. Only a first value above 0 gives True.
            If sqlDBSelect.ExecuteScalar() > 0 Then
                Return True
            Else
                Return False
            End If
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlDBSelect, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Reads the entry's items grouped by fuel. The reader is returned open for the caller to
    ''' close.
    ''' </summary>
    Private Function _itensAgrupadoPorCombustivel(ByRef BDados As BancoDeDados,
                                                  ByVal CdPessoaUsuaria As Integer,
                                                  ByVal NoEntrada As Integer) As Common.DbDataReader Implements IItemNotaEntradaDAL._itensAgrupadoPorCombustivel

        ' The reader lists the entry's items grouped by fuel.
        Dim selectCommand As String

        ' Fixed SQL text; a zero key leaves its parameter undeclared.
        selectCommand = ItemNotaEntradaDALSQL._itensAgrupadoPorCombustivelSQL()

        Dim sqlDBSelect As New SqlCommand(selectCommand, BDados.Conexao)

        ' Both filters are declared only when nonzero, the same way as in _itens and
        ' _quantidadeItemENumeroItem.
        If CdPessoaUsuaria <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoEntrada <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If

        ' The grouping is done by the SQL text; this method only runs it and returns the reader
        ' unread.
        Try
            Dim readerDB As SqlDataReader
            readerDB = sqlDBSelect.ExecuteReader
            Return readerDB
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlDBSelect, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Reads all items of one entry; the caller owns and closes the returned reader.
    ''' </summary>
    Private Function _itens(ByRef BDados As BancoDeDados,
                            ByVal CdPessoaUsuaria As Integer,
                            ByVal NoEntrada As Integer) As Common.DbDataReader Implements IItemNotaEntradaDAL._itens

        ' The reader lists all items of one entry.
        Dim selectCommand As String

        ' Fixed SQL text; a zero key leaves its parameter undeclared.
        selectCommand = ItemNotaEntradaDALSQL._itensSQL()

        ' The command is bound to the caller's connection, which must be open and must have no
        ' other reader still open on it unless it allows multiple active result sets.
        Dim sqlDBSelect As New SqlCommand(selectCommand, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoEntrada <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If

        ' Rows come back in whatever order the fixed text sets; this method adds no ordering.
        Try
            Dim readerDB As SqlDataReader
            readerDB = sqlDBSelect.ExecuteReader
            Return readerDB
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlDBSelect, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' True when the query for freight sharing on the entry's items returns a value above 0.
    ''' </summary>
    Private Function _existeRateioFreteCRTCNosItens(ByRef BDados As BancoDeDados,
                                                    ByVal CdPessoaUsuaria As Integer,
                                                    ByVal NoEntrada As Integer) As Boolean Implements IItemNotaEntradaDAL._existeRateioFreteCRTCNosItens

        ' The check is reduced to a Boolean below.
        Dim selectCommand As String

        ' Fixed SQL text; callers pass nonzero keys.
        selectCommand = ItemNotaEntradaDALSQL._existeRateioFreteCRTCNosItensSQL()

        Dim sqlDBSelect As New SqlCommand(selectCommand, BDados.Conexao)

        ' For example, keys (5, 12) with a first value of 1 give True.
        If CdPessoaUsuaria <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoEntrada <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If

        Try
            ' As in _notaEntradaTemCombustivel, no row or a value of 0 gives False; only a value
            ' above 0 gives True.
            If sqlDBSelect.ExecuteScalar() > 0 Then
                Return True
            Else
                Return False
            End If
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlDBSelect, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Reads quantity and item number for each item of one entry; the reader is returned open.
    ''' </summary>
    Private Function _quantidadeItemENumeroItem(ByRef BDados As BancoDeDados,
                                                ByVal CdPessoaUsuaria As Integer,
                                                ByVal NoEntrada As Integer) As Common.DbDataReader Implements IItemNotaEntradaDAL._quantidadeItemENumeroItem

        ' The reader returns quantity and item number for each item.
        Dim selectCommand As String

        ' Fixed SQL text; a zero key leaves its parameter undeclared.
        selectCommand = ItemNotaEntradaDALSQL._quantidadeItemENumeroItemSQL()

        Dim sqlDBSelect As New SqlCommand(selectCommand, BDados.Conexao)

        ' The two key filters are built the same way as in _itens, so both fixed texts expect the
        ' same parameter names.
        If CdPessoaUsuaria <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoEntrada <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If

        ' The caller reads the columns from the open reader and must close it before running
        ' another command on the connection.
        Try
            Dim readerDB As SqlDataReader
            readerDB = sqlDBSelect.ExecuteReader
            Return readerDB
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlDBSelect, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Reads the entry's items whose numbers fall out of sequence; the reader is returned open.
    ''' </summary>
    Private Function _consultarNotaComItemForaDaSequencia(ByRef BDados As BancoDeDados,
                                                          ByVal CdPessoaUsuaria As Integer,
                                                          ByVal NoEntrada As Integer) As Common.DbDataReader Implements IItemNotaEntradaDAL._consultarNotaComItemForaDaSequencia

        ' The reader lists the entry's items whose numbers are out of sequence.
        Dim selectCommand As String

        ' Fixed SQL text; callers pass nonzero keys.
        selectCommand = ItemNotaEntradaDALSQL._consultarNotaComItemForaDaSequenciaSQL()

        Dim sqlDBSelect As New SqlCommand(selectCommand, BDados.Conexao)

        ' With nonzero keys, both parameters are declared.
        If CdPessoaUsuaria <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoEntrada <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If

        Try
            Dim readerDB As SqlDataReader
            readerDB = sqlDBSelect.ExecuteReader
            Return readerDB
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlDBSelect, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Changes the number of one item from NoItem to NoItemNovo within an entry.
    ''' </summary>
    Private Sub _corrigirNumeroDoItem(ByRef BDados As BancoDeDados,
                                      ByVal CdPessoaUsuaria As Integer,
                                      ByVal NoEntrada As Integer,
                                      ByVal NoItem As Integer,
                                      ByVal NoItemNovo As Integer) Implements IItemNotaEntradaDAL._corrigirNumeroDoItem

        ' The SQL text renumbers one item within an entry.
        Dim updateCommand As String

        ' Fixed SQL text that takes all four values, so none of them may be 0: a zero leaves its
        ' parameter undeclared.
        updateCommand = ItemNotaEntradaDALSQL._corrigirNumeroDoItemSQL()

        ' For example, (5, 12, 7, 3) declares all four parameters and asks to renumber item 7 of
        ' entry 12 to 3.
        Dim sqlDBUpdate As New SqlCommand(updateCommand, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With sqlDBUpdate
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoEntrada <> 0 Then
            With sqlDBUpdate
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If

        If NoItem <> 0 Then
            With sqlDBUpdate
                .Parameters.Add("@NoItem", SqlDbType.Int)
                .Parameters("@NoItem").Value = NoItem
            End With
        End If

        ' This method does not check whether NoItemNovo is already taken; any conflict the
        ' database reports comes back as ExecuteSqlException.
        If NoItemNovo <> 0 Then
            With sqlDBUpdate
                .Parameters.Add("@NoItemNovo", SqlDbType.Int)
                .Parameters("@NoItemNovo").Value = NoItemNovo
            End With
        End If

        ' The affected-row count is not checked, so a NoItem that does not exist raises nothing.
        Try
            ' The update runs once on the caller's connection, with no transaction set on the
            ' command.
            sqlDBUpdate.ExecuteNonQuery()
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlDBUpdate, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Reads the highest fiscal operation code among the entry's items; the reader is returned
    ''' open.
    ''' </summary>
    Private Function _maximoCfop(ByRef BDados As BancoDeDados,
                                 ByVal CdPessoaUsuaria As Integer,
                                 ByVal NoEntrada As Integer) As Common.DbDataReader Implements IItemNotaEntradaDAL._maximoCfop

        ' The highest code comes back as a reader, not a scalar, so the caller reads the first row
        ' and closes the reader.
        Dim selectCommand As String

        ' Fixed SQL text; callers pass nonzero keys.
        selectCommand = ItemNotaEntradaDALSQL._maximoCfopSQL()

        Dim sqlDBSelect As New SqlCommand(selectCommand, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoEntrada <> 0 Then
            With sqlDBSelect
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If

        ' The reader is returned unread, with default behaviour, so the connection stays open
        ' after the caller closes it.
        Try
            Dim readerDB As SqlDataReader
            readerDB = sqlDBSelect.ExecuteReader
            Return readerDB
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlDBSelect, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


#End Region 'INSERT UPDATE DELETE

    ''' <summary>
    ''' Declares every insert parameter with no value; _incluir fills each one before executing. The
    ''' names and order must match the copy block in _incluir.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

        ' The insert text comes from _consultarSQLInsert, and every name declared below must
        ' appear in it.
        Dim insertCommand As String = ItemNotaEntradaDALSQL._consultarSQLInsert()

        ' conexao is narrowed to SqlConnection at run time here; any other DbConnection raises
        ' InvalidCastException.
        Dim sqlDBInsert As New SqlCommand(insertCommand, conexao)

        ' Sizes 10 and 15 have no effect on fixed-length types, and Decimal precision and scale
        ' come from each value. The fourth argument is a source column name, used only by a
        ' DataAdapter; the callers set Value directly.
        sqlDBInsert.Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
        ' A VarChar with size 4: longer strings are cut to four characters when sent.
        sqlDBInsert.Parameters.Add("@Cd_CfopItem", SqlDbType.VarChar, 4, "Cd_CfopItem")
        sqlDBInsert.Parameters.Add("@Cd_Kardex", SqlDbType.Int, 10, "Cd_Kardex")
        sqlDBInsert.Parameters.Add("@Cd_Operacao", SqlDbType.Int, 10, "Cd_Operacao")
        sqlDBInsert.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlDBInsert.Parameters.Add("@Cd_ProdutoItem", SqlDbType.Int, 10, "Cd_ProdutoItem")
        ' The Bit parameter takes the Boolean from the BO: True is sent as 1 and False as 0. Its
        ' size argument of 6 has no effect.
        sqlDBInsert.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        sqlDBInsert.Parameters.Add("@No_CstPisCofins", SqlDbType.Int, 10, "No_CstPisCofins")
        sqlDBInsert.Parameters.Add("@No_Entrada", SqlDbType.Int, 10, "No_Entrada")
        sqlDBInsert.Parameters.Add("@No_Item", SqlDbType.Int, 10, "No_Item")
        sqlDBInsert.Parameters.Add("@No_NaturezaReceita", SqlDbType.Int, 10, "No_NaturezaReceita")
        sqlDBInsert.Parameters.Add("@No_SitTributaria", SqlDbType.VarChar, 4, "No_SitTributaria")
        ' Float parameters carry doubles, so these amounts travel as binary floating point, while
        ' the Decimal ones keep exact decimal digits.
        sqlDBInsert.Parameters.Add("@Qt_UnidadeItem", SqlDbType.Float, 15, "Qt_UnidadeItem")
        ' For example, a rate of 12.5 is sent with scale 1, and the server fits it to the column's
        ' own scale when it is stored.
        sqlDBInsert.Parameters.Add("@Tx_DescontoItem", SqlDbType.Decimal, 15, "Tx_DescontoItem")
        sqlDBInsert.Parameters.Add("@Tx_Icms", SqlDbType.Decimal, 15, "Tx_Icms")
        sqlDBInsert.Parameters.Add("@Tx_IcmsRegistroEntrada", SqlDbType.Decimal, 15, "Tx_IcmsRegistroEntrada")
        sqlDBInsert.Parameters.Add("@Tx_IPI", SqlDbType.Decimal, 15, "Tx_IPI")
        sqlDBInsert.Parameters.Add("@Vl_BaseCalculoIcms", SqlDbType.Decimal, 15, "Vl_BaseCalculoIcms")
        sqlDBInsert.Parameters.Add("@Vl_BaseCalculoICMSRegistroEntrada", SqlDbType.Decimal, 15, "Vl_BaseCalculoICMSRegistroEntrada")
        sqlDBInsert.Parameters.Add("@Vl_BaseCalculoIcmsSt", SqlDbType.Decimal, 15, "Vl_BaseCalculoIcmsSt")
        sqlDBInsert.Parameters.Add("@Vl_BaseCalculoIcmsStAnterior", SqlDbType.Decimal, 15, "Vl_BaseCalculoIcmsStAnterior")
        sqlDBInsert.Parameters.Add("@Vl_BCCofins", SqlDbType.Decimal, 15, "Vl_BCCofins")
        sqlDBInsert.Parameters.Add("@Vl_BCPis", SqlDbType.Decimal, 15, "Vl_BCPis")
        ' For example, 0.1 sent through this Float parameter is the nearest double, not exactly
        ' 0.1.
        sqlDBInsert.Parameters.Add("@Vl_CredIcms", SqlDbType.Float, 15, "Vl_CredIcms")
        sqlDBInsert.Parameters.Add("@Vl_DescontoItem", SqlDbType.Decimal, 15, "Vl_DescontoItem")
        sqlDBInsert.Parameters.Add("@Vl_Despesas", SqlDbType.Float, 15, "Vl_Despesas")
        sqlDBInsert.Parameters.Add("@Vl_DespesaTotal", SqlDbType.Decimal, 15, "Vl_DespesaTotal")
        sqlDBInsert.Parameters.Add("@Vl_Frete", SqlDbType.Float, 15, "Vl_Frete")
        sqlDBInsert.Parameters.Add("@Vl_IcmsStAnterior", SqlDbType.Decimal, 15, "Vl_IcmsStAnterior")
        sqlDBInsert.Parameters.Add("@Vl_IcmsSTItem", SqlDbType.Float, 15, "Vl_IcmsSTItem")
        sqlDBInsert.Parameters.Add("@Vl_IpiItem", SqlDbType.Float, 15, "Vl_IpiItem")
        sqlDBInsert.Parameters.Add("@Vl_IsentasOuNaoTributadaRegistroEntrada", SqlDbType.Decimal, 15, "Vl_IsentasOuNaoTributadaRegistroEntrada")
        sqlDBInsert.Parameters.Add("@Vl_OutrasRegistroEntrada", SqlDbType.Decimal, 15, "Vl_OutrasRegistroEntrada")
        sqlDBInsert.Parameters.Add("@Vl_RateioAcrescimoGeral", SqlDbType.Float, 15, "Vl_RateioAcrescimoGeral")
        sqlDBInsert.Parameters.Add("@Vl_RateioDescontoGeral", SqlDbType.Float, 15, "Vl_RateioDescontoGeral")
        sqlDBInsert.Parameters.Add("@Vl_TotalItem", SqlDbType.Decimal, 15, "Vl_TotalItem")
        sqlDBInsert.Parameters.Add("@Vl_UnitFinal", SqlDbType.Float, 15, "Vl_UnitFinal")
        sqlDBInsert.Parameters.Add("@Vl_UnitNota", SqlDbType.Float, 15, "Vl_UnitNota")
        sqlDBInsert.Parameters.Add("@Vl_BCFCPSTItem", SqlDbType.Decimal, 15, "Vl_BCFCPSTItem")
        sqlDBInsert.Parameters.Add("@Tx_FCPSTItem", SqlDbType.Decimal, 15, "Tx_FCPSTItem")
        sqlDBInsert.Parameters.Add("@Vl_FCPSTItem", SqlDbType.Decimal, 15, "Vl_FCPSTItem")
        sqlDBInsert.Parameters.Add("@Tx_DiferencaAliquotaIcms", SqlDbType.Decimal, 15, "Tx_DiferencaAliquotaIcms")
        sqlDBInsert.Parameters.Add("@Vl_OutrasDiferencaAliquota", SqlDbType.Decimal, 15, "Vl_OutrasDiferencaAliquota")
        sqlDBInsert.Parameters.Add("@Vl_BaseCalculoDiferencaAliquotaICMS", SqlDbType.Decimal, 15, "Vl_BaseCalculoDiferencaAliquotaICMS")

        ' The command is returned bound to conexao, with every parameter declared and no values
        ' set.
        Return sqlDBInsert

    End Function

    ''' <summary>
    ''' Must declare the same names and types as _consultarComandoIncluir, because _alterar fills
    ''' the same list.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand

        ' The update text must name the same parameters that the insert text uses, including the
        ' three key parameters.
        Dim updateCommand As String = ItemNotaEntradaDALSQL._consultarSQLUpdate()

        ' Same run-time narrowing of conexao to SqlConnection as in the insert factory.
        Dim sqlDBUpdate As New SqlCommand(updateCommand, conexao)

        sqlDBUpdate.Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
        ' Same four-character limit as in the insert command.
        sqlDBUpdate.Parameters.Add("@Cd_CfopItem", SqlDbType.VarChar, 4, "Cd_CfopItem")
        sqlDBUpdate.Parameters.Add("@Cd_Kardex", SqlDbType.Int, 10, "Cd_Kardex")
        sqlDBUpdate.Parameters.Add("@Cd_Operacao", SqlDbType.Int, 10, "Cd_Operacao")
        sqlDBUpdate.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlDBUpdate.Parameters.Add("@Cd_ProdutoItem", SqlDbType.Int, 10, "Cd_ProdutoItem")
        sqlDBUpdate.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        sqlDBUpdate.Parameters.Add("@No_CstPisCofins", SqlDbType.Int, 10, "No_CstPisCofins")
        sqlDBUpdate.Parameters.Add("@No_Entrada", SqlDbType.Int, 10, "No_Entrada")
        sqlDBUpdate.Parameters.Add("@No_Item", SqlDbType.Int, 10, "No_Item")
        sqlDBUpdate.Parameters.Add("@No_NaturezaReceita", SqlDbType.Int, 10, "No_NaturezaReceita")
        sqlDBUpdate.Parameters.Add("@No_SitTributaria", SqlDbType.VarChar, 4, "No_SitTributaria")
        sqlDBUpdate.Parameters.Add("@Qt_UnidadeItem", SqlDbType.Float, 15, "Qt_UnidadeItem")
        sqlDBUpdate.Parameters.Add("@Tx_DescontoItem", SqlDbType.Decimal, 15, "Tx_DescontoItem")
        sqlDBUpdate.Parameters.Add("@Tx_Icms", SqlDbType.Decimal, 15, "Tx_Icms")
        sqlDBUpdate.Parameters.Add("@Tx_IcmsRegistroEntrada", SqlDbType.Decimal, 15, "Tx_IcmsRegistroEntrada")
        sqlDBUpdate.Parameters.Add("@Tx_IPI", SqlDbType.Decimal, 15, "Tx_IPI")
        sqlDBUpdate.Parameters.Add("@Vl_BaseCalculoIcms", SqlDbType.Decimal, 15, "Vl_BaseCalculoIcms")
        sqlDBUpdate.Parameters.Add("@Vl_BaseCalculoICMSRegistroEntrada", SqlDbType.Decimal, 15, "Vl_BaseCalculoICMSRegistroEntrada")
        sqlDBUpdate.Parameters.Add("@Vl_BaseCalculoIcmsSt", SqlDbType.Decimal, 15, "Vl_BaseCalculoIcmsSt")
        sqlDBUpdate.Parameters.Add("@Vl_BaseCalculoIcmsStAnterior", SqlDbType.Decimal, 15, "Vl_BaseCalculoIcmsStAnterior")
        sqlDBUpdate.Parameters.Add("@Vl_BCCofins", SqlDbType.Decimal, 15, "Vl_BCCofins")
        sqlDBUpdate.Parameters.Add("@Vl_BCPis", SqlDbType.Decimal, 15, "Vl_BCPis")
        sqlDBUpdate.Parameters.Add("@Vl_CredIcms", SqlDbType.Float, 15, "Vl_CredIcms")
        sqlDBUpdate.Parameters.Add("@Vl_DescontoItem", SqlDbType.Decimal, 15, "Vl_DescontoItem")
        sqlDBUpdate.Parameters.Add("@Vl_Despesas", SqlDbType.Float, 15, "Vl_Despesas")
        sqlDBUpdate.Parameters.Add("@Vl_DespesaTotal", SqlDbType.Decimal, 15, "Vl_DespesaTotal")
        sqlDBUpdate.Parameters.Add("@Vl_Frete", SqlDbType.Float, 15, "Vl_Frete")
        sqlDBUpdate.Parameters.Add("@Vl_IcmsStAnterior", SqlDbType.Decimal, 15, "Vl_IcmsStAnterior")
        sqlDBUpdate.Parameters.Add("@Vl_IcmsSTItem", SqlDbType.Float, 15, "Vl_IcmsSTItem")
        sqlDBUpdate.Parameters.Add("@Vl_IpiItem", SqlDbType.Float, 15, "Vl_IpiItem")
        sqlDBUpdate.Parameters.Add("@Vl_IsentasOuNaoTributadaRegistroEntrada", SqlDbType.Decimal, 15, "Vl_IsentasOuNaoTributadaRegistroEntrada")
        sqlDBUpdate.Parameters.Add("@Vl_OutrasRegistroEntrada", SqlDbType.Decimal, 15, "Vl_OutrasRegistroEntrada")
        sqlDBUpdate.Parameters.Add("@Vl_RateioAcrescimoGeral", SqlDbType.Float, 15, "Vl_RateioAcrescimoGeral")
        sqlDBUpdate.Parameters.Add("@Vl_RateioDescontoGeral", SqlDbType.Float, 15, "Vl_RateioDescontoGeral")
        sqlDBUpdate.Parameters.Add("@Vl_TotalItem", SqlDbType.Decimal, 15, "Vl_TotalItem")
        sqlDBUpdate.Parameters.Add("@Vl_UnitFinal", SqlDbType.Float, 15, "Vl_UnitFinal")
        sqlDBUpdate.Parameters.Add("@Vl_UnitNota", SqlDbType.Float, 15, "Vl_UnitNota")
        sqlDBUpdate.Parameters.Add("@Vl_BCFCPSTItem", SqlDbType.Decimal, 15, "Vl_BCFCPSTItem")
        sqlDBUpdate.Parameters.Add("@Tx_FCPSTItem", SqlDbType.Decimal, 15, "Tx_FCPSTItem")
        sqlDBUpdate.Parameters.Add("@Vl_FCPSTItem", SqlDbType.Decimal, 15, "Vl_FCPSTItem")
        sqlDBUpdate.Parameters.Add("@Tx_DiferencaAliquotaIcms", SqlDbType.Decimal, 15, "Tx_DiferencaAliquotaIcms")
        sqlDBUpdate.Parameters.Add("@Vl_OutrasDiferencaAliquota", SqlDbType.Decimal, 15, "Vl_OutrasDiferencaAliquota")
        sqlDBUpdate.Parameters.Add("@Vl_BaseCalculoDiferencaAliquotaICMS", SqlDbType.Decimal, 15, "Vl_BaseCalculoDiferencaAliquotaICMS")

        ' _alterar fills this parameter list and executes the command once.
        Return sqlDBUpdate

    End Function

    ''' <summary>
    ''' The key arguments are not read here; _excluir sets the values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection,
                                              ByRef CdPessoaUsuaria As Int32,
                                              ByRef NoEntrada As Int32,
                                              ByRef NoItem As Int32) As Common.DbCommand

        ' The delete text uses the underscored names @Cd_PessoaUsuaria, @No_Entrada and @No_Item,
        ' not the camel-case names of the select filters.
        Dim deleteCommand As String = ItemNotaEntradaDALSQL._consultarSQLDelete()

        Dim sqlDBDelete As New SqlCommand(deleteCommand, conexao)

        ' The three keys are declared with the same names and types as in the insert and update
        ' commands.
        sqlDBDelete.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlDBDelete.Parameters.Add("@No_Entrada", SqlDbType.Int, 10, "No_Entrada")
        sqlDBDelete.Parameters.Add("@No_Item", SqlDbType.Int, 10, "No_Item")

        Return sqlDBDelete

    End Function

    ''' <summary>
    ''' Only the three item keys are declared; _atualizarCheckSumDeRegistroPAF fills them.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        ' Despite the name of the builder method, this text is run with ExecuteNonQuery by
        ' _atualizarCheckSumDeRegistroPAF.
        Dim updateCommand As String = ItemNotaEntradaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim sqlDBUpdate As New SqlCommand(updateCommand, conexao)

        ' The three item keys are declared here with no values; the caller fills them.
        sqlDBUpdate.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlDBUpdate.Parameters.Add("@No_Entrada", SqlDbType.Int, 10, "No_Entrada")
        sqlDBUpdate.Parameters.Add("@No_Item", SqlDbType.Int, 10, "No_Item")

        Return sqlDBUpdate

    End Function

    ''' <summary>
    ''' Builds the table-level checksum update with no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        ' The text comes from _selectUpDateCheckSumDeTabelaPAFSQL and takes no arguments.
        Dim updateCommand As String = ItemNotaEntradaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim sqlDBUpdate As New SqlCommand(updateCommand, conexao)

        ' The command is returned with no parameters and bound to conexao.
        Return sqlDBUpdate

    End Function

End Class
