' Reads and writes the rows behind ItemNotaSaidaBO on SQL Server, implementing IItemNotaSaidaDAL
' with one member per interface method. Every method takes the open connection from
' BancoDeDados.Conexao, gets its SQL text from ItemNotaSaidaDALSQL (often passing it the same
' filter values it will bind), builds a SqlCommand, binds parameters and runs it as a reader, a
' scalar or a non-query. Filters treat 0, an empty string or the default date as "not given" and
' leave that parameter unbound, while the insert and update paths send 0 or Nothing as DBNull. No
' state is kept between calls, and Option Strict Off is what lets the Object results of
' ExecuteScalar convert silently into the declared return types.
Option Strict Off

Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common

''' <summary>
''' The class has no fields, so every call is independent and only the connection inside
''' BancoDeDados is shared between calls. Almost every member is Private and reachable only through
''' IItemNotaSaidaDAL; the lone Public member, _obterVlUnitTabelaNoItemDaNota, can also be called on
''' the class itself.
''' </summary>
Public Class ItemNotaSaidaDALSqlServer
    Implements IItemNotaSaidaDAL

    ''' <summary>
    ''' Returns a reader over the rows that match whichever of the six filters are nonzero. Zero in
    ''' any argument means that filter was not supplied. With all six left at their default of 0 no
    ''' parameter is bound at all, so the outcome then depends entirely on the text the builder
    ''' returns for that case.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal NoItem As Int32 = 0, Optional ByVal NoNota As Int32 = 0, Optional ByVal CdProduto As Int32 = 0, Optional ByVal CdAbastecimento As Int32 = 0) As DbDataReader Implements IItemNotaSaidaDAL._consultar

        ' The same six values go to the SQL builder and to the binding steps below, so the two
        ' must stay in step: if the text names a parameter that was skipped here because its value
        ' was 0, SQL Server rejects the batch and the caller receives an ExecuteSqlException
        ' instead of a reader.
        Dim sql = ItemNotaSaidaDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdTipoNF, NoItem, NoNota, CdProduto, CdAbastecimento)
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        ' Each filter is bound only when it differs from 0. For example, a call with
        ' CdPessoaUsuaria = 7 and NoNota = 120 binds just @CdPessoaUsuaria and @NoNota; the other
        ' four stay off the command.
        If Not (CdPessoaUsuaria = 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' CdTipoNF arrives as a Byte, with a range of 0 to 255, and is bound as SQL int. The
        ' widening cannot fail, and 0 can never be sent as a real filter value because it is
        ' reserved to mean "not given".
        If Not (CdTipoNF = 0) Then
            With cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If Not (NoItem = 0) Then
            With cmd
                .Parameters.Add("@NoItem", SqlDbType.Int)
                .Parameters("@NoItem").Value = NoItem
            End With
        End If

        If Not (NoNota = 0) Then
            With cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        If Not (CdProduto = 0) Then
            With cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If Not (CdAbastecimento = 0) Then
            With cmd
                .Parameters.Add("@CdAbastecimento", SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If

        ' Nothing is read here; the open reader is handed to the caller, who must close it. A
        ' SqlConnection allows only one open reader at a time unless multiple active result sets
        ' are enabled, so other commands on BDados.Conexao cannot run until that reader is closed.
        Try

            Return cmd.ExecuteReader()

        Catch ex As SqlClient.SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            ' Exceptions other than SqlException, such as one raised because the connection is
            ' closed, reach the caller unwrapped.
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Reads pending-sale rows for a user and invoice type, scoped further by the computer serial
    ''' and name. CdCaixa, NoItem and NoNota are optional, and CdPessoaUsuaria and CdTipoNF, though
    ''' required by the signature, still follow the rule that 0 leaves them unbound.
    ''' </summary>
    Private Function _consultaVendaPendente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdTipoNF As Byte, ByVal DsSerieComputador As String, ByVal NmComputador As String, Optional ByVal CdCaixa As Int32 = 0, Optional ByVal NoItem As Int32 = 0, Optional ByVal NoNota As Int32 = 0) As DbDataReader Implements IItemNotaSaidaDAL._consultaVendaPendente

        ' Only CdCaixa, NoItem and NoNota are passed to the builder; the user, invoice type and
        ' both computer strings reach the query solely as parameters. A builder that varies its
        ' text on the optional values must therefore never reference those three when they are 0.
        Dim sql = ItemNotaSaidaDALSQL._consultaVendaPendenteSQL(CdCaixa, NoItem, NoNota)
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If Not (CdPessoaUsuaria = 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not (CdTipoNF = 0) Then
            With cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        ' @CdCaixa is bound only for a nonzero caixa. A call with CdCaixa = 0 therefore sends no
        ' such parameter, which is exactly when the text must leave it out.
        If Not (CdCaixa = 0) Then
            With cmd
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        If Not (NoItem = 0) Then
            With cmd
                .Parameters.Add("@NoItem", SqlDbType.Int)
                .Parameters("@NoItem").Value = NoItem
            End With
        End If

        If Not (NoNota = 0) Then
            With cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        ' In VB string comparison Nothing equals String.Empty, so both an empty serial and a
        ' Nothing serial leave @DsSerieComputador unbound; no separate null check is needed.
        If Not (DsSerieComputador = String.Empty) Then
            With cmd
                ' No Size is given for this VarChar, so SqlClient sizes the parameter from the
                ' value itself: a 12-character serial goes out as varchar(12), and no truncation
                ' happens on this path.
                .Parameters.Add("@DsSerieComputador", SqlDbType.VarChar)
                .Parameters("@DsSerieComputador").Value = DsSerieComputador
            End With
        End If


        ' Same Nothing or empty rule as the serial: an unnamed computer leaves @NmComputador off
        ' the command.
        If Not (NmComputador = String.Empty) Then
            With cmd
                .Parameters.Add("@NmComputador", SqlDbType.VarChar)
                .Parameters("@NmComputador").Value = NmComputador
            End With
        End If

        Try

            Return cmd.ExecuteReader()

        Catch ex As SqlClient.SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Variant of the pending-sale read that takes no item, note or caixa filter. CdTipoNF is an
    ''' Int32 here rather than a Byte, so values above 255 can reach the query on this path only.
    ''' </summary>
    Private Function _consultaVendaPendenteSemItem(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdTipoNF As Int32, ByVal DsSerieComputador As String, ByVal NmComputador As String) As DbDataReader Implements IItemNotaSaidaDAL._consultaVendaPendenteSemItem

        ' The builder receives no arguments, so its text is fixed; every parameter it names must
        ' be bound below, and a 0 or empty argument, which leaves its parameter unbound, makes the
        ' command fail when it executes.
        Dim sql = ItemNotaSaidaDALSQL._consultaVendaPendenteSemItemSQL()
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If Not (CdPessoaUsuaria = 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not (CdTipoNF = 0) Then
            With cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If Not (DsSerieComputador = String.Empty) Then
            With cmd
                .Parameters.Add("@DsSerieComputador", SqlDbType.VarChar)
                .Parameters("@DsSerieComputador").Value = DsSerieComputador
            End With
        End If


        If Not (NmComputador = String.Empty) Then
            With cmd
                .Parameters.Add("@NmComputador", SqlDbType.VarChar)
                .Parameters("@NmComputador").Value = NmComputador
            End With
        End If


        Try

            Return cmd.ExecuteReader()

        Catch ex As SqlClient.SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function


    Private Function _consultaVendaPendenteDeImportacaoXML(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Byte, ByVal DsSerieComputador As String, ByVal NmComputador As String, ByVal NoNota As Integer) As DbDataReader Implements IItemNotaSaidaDAL._consultaVendaPendenteDeImportacaoXML
        ' The builder is called with one positional argument, so NoNota becomes its first
        ' parameter, the one _consultaVendaPendente fills with CdCaixa, while the bound parameter
        ' is still named @NoNota.
        Dim sql = ItemNotaSaidaDALSQL._consultaVendaPendenteSQL(NoNota)
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If Not (CdPessoaUsuaria = 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not (CdTipoNF = 0) Then
            With cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        ' @NoNota is bound only when NoNota is nonzero; an import call with NoNota = 0 reaches the
        ' server without it.
        If Not (NoNota = 0) Then
            With cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        If Not (DsSerieComputador = String.Empty) Then
            With cmd
                .Parameters.Add("@DsSerieComputador", SqlDbType.VarChar)
                .Parameters("@DsSerieComputador").Value = DsSerieComputador
            End With
        End If


        If Not (NmComputador = String.Empty) Then
            With cmd
                .Parameters.Add("@NmComputador", SqlDbType.VarChar)
                .Parameters("@NmComputador").Value = NmComputador
            End With
        End If


        Try

            Return cmd.ExecuteReader()

        Catch ex As SqlClient.SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Fetches the row that matches the four key values and returns it as an open reader. Although
    ''' declared ByRef, none of the arguments is changed here, so callers see their variables
    ''' unchanged after the call.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Byte, ByRef NoItem As Int32, ByRef NoNota As Int32) As DbDataReader Implements IItemNotaSaidaDAL._obter

        ' The four keys feed both the builder and the bindings below; a key passed as 0 is left
        ' unbound, so the text the builder produces for that case must not mention it.
        Dim sql = ItemNotaSaidaDALSQL._obterSQLSelect(CdPessoaUsuaria, CdTipoNF, NoItem, NoNota)
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If Not (CdPessoaUsuaria = 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not (CdTipoNF = 0) Then
            With cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If Not (NoItem = 0) Then
            With cmd
                .Parameters.Add("@NoItem", SqlDbType.Int)
                .Parameters("@NoItem").Value = NoItem
            End With
        End If

        If Not (NoNota = 0) Then
            With cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        Try

            Return cmd.ExecuteReader()

        Catch ex As SqlClient.SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Inserts one item row from the business object. The command arrives with every parameter
    ''' already declared, and this method only assigns values, choosing NULL per field by a rule
    ''' that depends on the field's kind.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ItemNotaSaidaBO As ItemNotaSaidaBO) Implements IItemNotaSaidaDAL._incluir

        Dim cmd As DbCommand

        With BDados
            ' The command from _consultarComandoIncluir already holds all 43 named parameters, so
            ' each lookup by name below must match a name declared there; a misspelled name raises
            ' an error here, before anything is sent.
            cmd = _consultarComandoIncluir(.Conexao)
        End With

        With ItemNotaSaidaBO
            ' Code and number fields use 0 as "none" and are stored as NULL, never as 0. For
            ' example, an item with no fuel supply (CdAbastecimento = 0) gets NULL in
            ' Cd_Abastecimento.
            If Not (.CdAbastecimento = 0) Then
                cmd.Parameters("@Cd_Abastecimento").Value = .CdAbastecimento
            Else
                cmd.Parameters("@Cd_Abastecimento").Value = DBNull.Value
            End If
            ' String fields use Nothing as "none". An empty string is not Nothing, so it goes out
            ' as '' rather than NULL.
            If Not (.CdCfopItem Is Nothing) Then
                cmd.Parameters("@Cd_CfopItem").Value = .CdCfopItem
            Else
                cmd.Parameters("@Cd_CfopItem").Value = DBNull.Value
            End If
            If Not (.CdCompCFOP Is Nothing) Then
                cmd.Parameters("@Cd_CompCFOP").Value = .CdCompCFOP
            Else
                cmd.Parameters("@Cd_CompCFOP").Value = DBNull.Value
            End If
            If Not (.CdKardex = 0) Then
                cmd.Parameters("@Cd_Kardex").Value = .CdKardex
            Else
                cmd.Parameters("@Cd_Kardex").Value = DBNull.Value
            End If
            If Not (.CdPessoaUsuaria = 0) Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            If Not (.CdProduto = 0) Then
                cmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                cmd.Parameters("@Cd_Produto").Value = DBNull.Value
            End If
            If Not (.CdTipoNF = 0) Then
                cmd.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                cmd.Parameters("@Cd_TipoNF").Value = DBNull.Value
            End If
            ' Flag, rate and amount fields are tested with IsDBNull, which is true only when the
            ' property actually holds DBNull. A numeric 0 therefore goes out as 0, unlike the code
            ' fields above: VlDescontoItem = 0 stores 0, while CdKardex = 0 stores NULL.
            If Not (IsDBNull(.IcSincronizado)) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If
            If Not (IsDBNull(.NoChecksumPAF)) Then
                cmd.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                cmd.Parameters("@No_ChecksumPAF").Value = DBNull.Value
            End If
            If Not (IsDBNull(.NoCstPisCofins)) Then
                cmd.Parameters("@No_CstPisCofins").Value = .NoCstPisCofins
            Else
                cmd.Parameters("@No_CstPisCofins").Value = DBNull.Value
            End If
            If Not (.NoItem = 0) Then
                cmd.Parameters("@No_Item").Value = .NoItem
            Else
                cmd.Parameters("@No_Item").Value = DBNull.Value
            End If
            If Not (IsDBNull(.NoNaturezaReceita)) Then
                cmd.Parameters("@No_NaturezaReceita").Value = .NoNaturezaReceita
            Else
                cmd.Parameters("@No_NaturezaReceita").Value = DBNull.Value
            End If
            If Not (.NoNota = 0) Then
                cmd.Parameters("@No_Nota").Value = .NoNota
            Else
                cmd.Parameters("@No_Nota").Value = DBNull.Value
            End If
            If Not (.NoSitTributaria Is Nothing) Then
                cmd.Parameters("@No_SitTributaria").Value = .NoSitTributaria
            Else
                cmd.Parameters("@No_SitTributaria").Value = DBNull.Value
            End If
            If Not (.NoTribIcms Is Nothing) Then
                cmd.Parameters("@No_TribIcms").Value = .NoTribIcms
            Else
                cmd.Parameters("@No_TribIcms").Value = DBNull.Value
            End If
            ' Quantity follows the IsDBNull rule, so a quantity of 0 is written as 0 and not as
            ' NULL.
            If Not (IsDBNull(.QtUnidade)) Then
                cmd.Parameters("@Qt_Unidade").Value = .QtUnidade
            Else
                cmd.Parameters("@Qt_Unidade").Value = DBNull.Value
            End If
            ' Each of the municipal, state and federal rates is handled on its own; any one can be
            ' NULL while the others carry values.
            If Not (IsDBNull(.TxAliquotaEstadual)) Then
                cmd.Parameters("@Tx_AliquotaEstadual").Value = .TxAliquotaEstadual
            Else
                cmd.Parameters("@Tx_AliquotaEstadual").Value = DBNull.Value
            End If
            If Not (IsDBNull(.TxAliquotaFederal)) Then
                cmd.Parameters("@Tx_AliquotaFederal").Value = .TxAliquotaFederal
            Else
                cmd.Parameters("@Tx_AliquotaFederal").Value = DBNull.Value
            End If
            If Not (IsDBNull(.TxAliquotaMunicipal)) Then
                cmd.Parameters("@Tx_AliquotaMunicipal").Value = .TxAliquotaMunicipal
            Else
                cmd.Parameters("@Tx_AliquotaMunicipal").Value = DBNull.Value
            End If
            If Not (IsDBNull(.TxBaseCalculo)) Then
                cmd.Parameters("@Tx_BaseCalculo").Value = .TxBaseCalculo
            Else
                cmd.Parameters("@Tx_BaseCalculo").Value = DBNull.Value
            End If
            If Not (IsDBNull(.TxIcms)) Then
                cmd.Parameters("@Tx_Icms").Value = .TxIcms
            Else
                cmd.Parameters("@Tx_Icms").Value = DBNull.Value
            End If
            If Not (IsDBNull(.TxIPIItem)) Then
                cmd.Parameters("@Tx_IPIItem").Value = .TxIPIItem
            Else
                cmd.Parameters("@Tx_IPIItem").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlAcrescimoItem)) Then
                cmd.Parameters("@Vl_AcrescimoItem").Value = .VlAcrescimoItem
            Else
                cmd.Parameters("@Vl_AcrescimoItem").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlBaseCalculoIcmsStAnterior)) Then
                cmd.Parameters("@Vl_BaseCalculoIcmsStAnterior").Value = .VlBaseCalculoIcmsStAnterior
            Else
                cmd.Parameters("@Vl_BaseCalculoIcmsStAnterior").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlBCCofins)) Then
                cmd.Parameters("@Vl_BCCofins").Value = .VlBCCofins
            Else
                cmd.Parameters("@Vl_BCCofins").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlBCIcmsItem)) Then
                cmd.Parameters("@Vl_BCIcmsItem").Value = .VlBCIcmsItem
            Else
                cmd.Parameters("@Vl_BCIcmsItem").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlBCIcmsSTItem)) Then
                cmd.Parameters("@Vl_BCIcmsSTItem").Value = .VlBCIcmsSTItem
            Else
                cmd.Parameters("@Vl_BCIcmsSTItem").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlBCPis)) Then
                cmd.Parameters("@Vl_BCPis").Value = .VlBCPis
            Else
                cmd.Parameters("@Vl_BCPis").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlDescontoItem)) Then
                cmd.Parameters("@Vl_DescontoItem").Value = .VlDescontoItem
            Else
                cmd.Parameters("@Vl_DescontoItem").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlIcmsItem)) Then
                cmd.Parameters("@Vl_IcmsItem").Value = .VlIcmsItem
            Else
                cmd.Parameters("@Vl_IcmsItem").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlIcmsStAnterior)) Then
                cmd.Parameters("@Vl_IcmsStAnterior").Value = .VlIcmsStAnterior
            Else
                cmd.Parameters("@Vl_IcmsStAnterior").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlIcmsSTItem)) Then
                cmd.Parameters("@Vl_IcmsSTItem").Value = .VlIcmsSTItem
            Else
                cmd.Parameters("@Vl_IcmsSTItem").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlIPIItem)) Then
                cmd.Parameters("@Vl_IPIItem").Value = .VlIPIItem
            Else
                cmd.Parameters("@Vl_IPIItem").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlOutrasDespesasItem)) Then
                cmd.Parameters("@Vl_OutrasDespesasItem").Value = .VlOutrasDespesasItem
            Else
                cmd.Parameters("@Vl_OutrasDespesasItem").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlUnitTabela)) Then
                cmd.Parameters("@Vl_UnitTabela").Value = .VlUnitTabela
            Else
                cmd.Parameters("@Vl_UnitTabela").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlUnitVenda)) Then
                cmd.Parameters("@Vl_UnitVenda").Value = .VlUnitVenda
            Else
                cmd.Parameters("@Vl_UnitVenda").Value = DBNull.Value
            End If
            ' Ds_Observacao was declared with Size 500, so SqlClient sends at most 500 characters
            ' and a longer note is cut to its first 500 characters without an error.
            If Not (.DsObservacao Is Nothing) Then
                cmd.Parameters("@Ds_Observacao").Value = .DsObservacao
            Else
                cmd.Parameters("@Ds_Observacao").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlComissao)) Then
                cmd.Parameters("@Vl_Comissao").Value = .VlComissao
            Else
                cmd.Parameters("@Vl_Comissao").Value = DBNull.Value
            End If
            ' The faturamento pair (Cd_TipoNFFaturamento and No_NotaFaturamento) uses the
            ' zero-means-NULL rule, so an item not tied to a faturamento note stores NULL in both
            ' columns.
            If Not (.CdTipoNFFaturamento = 0) Then
                cmd.Parameters("@Cd_TipoNFFaturamento").Value = .CdTipoNFFaturamento
            Else
                cmd.Parameters("@Cd_TipoNFFaturamento").Value = DBNull.Value
            End If
            If Not (.NoNotaFaturamento = 0) Then
                cmd.Parameters("@No_NotaFaturamento").Value = .NoNotaFaturamento
            Else
                cmd.Parameters("@No_NotaFaturamento").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlFederalSeProdutoNacional)) Then
                cmd.Parameters("@Vl_FederalSeProdutoNacional").Value = .VlFederalSeProdutoNacional
            Else
                cmd.Parameters("@Vl_FederalSeProdutoNacional").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlEstadualSeProdutoNacional)) Then
                cmd.Parameters("@Vl_EstadualSeProdutoNacional").Value = .VlEstadualSeProdutoNacional
            Else
                cmd.Parameters("@Vl_EstadualSeProdutoNacional").Value = DBNull.Value
            End If
            ' Last field set; the source of tax incidence follows the same zero-means-NULL rule as
            ' the other codes.
            If Not (.CdFonteIncidenciaImposto = 0) Then
                cmd.Parameters("@Cd_FonteIncidenciaImposto").Value = .CdFonteIncidenciaImposto
            Else
                cmd.Parameters("@Cd_FonteIncidenciaImposto").Value = DBNull.Value
            End If
        End With

        Try
            ' The affected-row count is discarded; success means only that the server raised no
            ' error, and a failed insert, such as a key clash, surfaces as ExecuteSqlException.
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Updates an item row using the same field-by-field NULL rules as _incluir, with the command
    ''' from _consultarComandoAtualizar. Any field added to or changed in one of the two methods
    ''' must be mirrored in the other, or inserts and updates will store the same object
    ''' differently.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ItemNotaSaidaBO As ItemNotaSaidaBO) Implements IItemNotaSaidaDAL._alterar

        Dim cmd As DbCommand

        With BDados
            ' The update command declares exactly the same 43 parameters as the insert command, so
            ' every name assigned below resolves.
            cmd = _consultarComandoAtualizar(.Conexao)
        End With

        With ItemNotaSaidaBO
            If Not (.CdAbastecimento = 0) Then
                cmd.Parameters("@Cd_Abastecimento").Value = .CdAbastecimento
            Else
                cmd.Parameters("@Cd_Abastecimento").Value = DBNull.Value
            End If
            If Not (.CdCfopItem Is Nothing) Then
                cmd.Parameters("@Cd_CfopItem").Value = .CdCfopItem
            Else
                cmd.Parameters("@Cd_CfopItem").Value = DBNull.Value
            End If
            If Not (.CdCompCFOP Is Nothing) Then
                cmd.Parameters("@Cd_CompCFOP").Value = .CdCompCFOP
            Else
                cmd.Parameters("@Cd_CompCFOP").Value = DBNull.Value
            End If
            If Not (.CdKardex = 0) Then
                cmd.Parameters("@Cd_Kardex").Value = .CdKardex
            Else
                cmd.Parameters("@Cd_Kardex").Value = DBNull.Value
            End If
            ' The key fields (user, invoice type, item, note) are also bound as values here;
            ' passing 0 in any of them sends NULL, so the text built for the update decides what
            ' that NULL matches.
            If Not (.CdPessoaUsuaria = 0) Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            If Not (.CdProduto = 0) Then
                cmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                cmd.Parameters("@Cd_Produto").Value = DBNull.Value
            End If
            If Not (.CdTipoNF = 0) Then
                cmd.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                cmd.Parameters("@Cd_TipoNF").Value = DBNull.Value
            End If
            If Not (IsDBNull(.IcSincronizado)) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If
            If Not (IsDBNull(.NoChecksumPAF)) Then
                cmd.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                cmd.Parameters("@No_ChecksumPAF").Value = DBNull.Value
            End If
            If Not (IsDBNull(.NoCstPisCofins)) Then
                cmd.Parameters("@No_CstPisCofins").Value = .NoCstPisCofins
            Else
                cmd.Parameters("@No_CstPisCofins").Value = DBNull.Value
            End If
            ' NoItem = 0 is sent as NULL, the same as for the other numeric keys.
            If Not (.NoItem = 0) Then
                cmd.Parameters("@No_Item").Value = .NoItem
            Else
                cmd.Parameters("@No_Item").Value = DBNull.Value
            End If
            If Not (IsDBNull(.NoNaturezaReceita)) Then
                cmd.Parameters("@No_NaturezaReceita").Value = .NoNaturezaReceita
            Else
                cmd.Parameters("@No_NaturezaReceita").Value = DBNull.Value
            End If
            If Not (.NoNota = 0) Then
                cmd.Parameters("@No_Nota").Value = .NoNota
            Else
                cmd.Parameters("@No_Nota").Value = DBNull.Value
            End If
            If Not (.NoSitTributaria Is Nothing) Then
                cmd.Parameters("@No_SitTributaria").Value = .NoSitTributaria
            Else
                cmd.Parameters("@No_SitTributaria").Value = DBNull.Value
            End If
            If Not (.NoTribIcms Is Nothing) Then
                cmd.Parameters("@No_TribIcms").Value = .NoTribIcms
            Else
                cmd.Parameters("@No_TribIcms").Value = DBNull.Value
            End If
            If Not (IsDBNull(.QtUnidade)) Then
                cmd.Parameters("@Qt_Unidade").Value = .QtUnidade
            Else
                cmd.Parameters("@Qt_Unidade").Value = DBNull.Value
            End If
            If Not (IsDBNull(.TxAliquotaEstadual)) Then
                cmd.Parameters("@Tx_AliquotaEstadual").Value = .TxAliquotaEstadual
            Else
                cmd.Parameters("@Tx_AliquotaEstadual").Value = DBNull.Value
            End If
            If Not (IsDBNull(.TxAliquotaFederal)) Then
                cmd.Parameters("@Tx_AliquotaFederal").Value = .TxAliquotaFederal
            Else
                cmd.Parameters("@Tx_AliquotaFederal").Value = DBNull.Value
            End If
            If Not (IsDBNull(.TxAliquotaMunicipal)) Then
                cmd.Parameters("@Tx_AliquotaMunicipal").Value = .TxAliquotaMunicipal
            Else
                cmd.Parameters("@Tx_AliquotaMunicipal").Value = DBNull.Value
            End If
            If Not (IsDBNull(.TxBaseCalculo)) Then
                cmd.Parameters("@Tx_BaseCalculo").Value = .TxBaseCalculo
            Else
                cmd.Parameters("@Tx_BaseCalculo").Value = DBNull.Value
            End If
            If Not (IsDBNull(.TxIcms)) Then
                cmd.Parameters("@Tx_Icms").Value = .TxIcms
            Else
                cmd.Parameters("@Tx_Icms").Value = DBNull.Value
            End If
            If Not (IsDBNull(.TxIPIItem)) Then
                cmd.Parameters("@Tx_IPIItem").Value = .TxIPIItem
            Else
                cmd.Parameters("@Tx_IPIItem").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlAcrescimoItem)) Then
                cmd.Parameters("@Vl_AcrescimoItem").Value = .VlAcrescimoItem
            Else
                cmd.Parameters("@Vl_AcrescimoItem").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlBaseCalculoIcmsStAnterior)) Then
                cmd.Parameters("@Vl_BaseCalculoIcmsStAnterior").Value = .VlBaseCalculoIcmsStAnterior
            Else
                cmd.Parameters("@Vl_BaseCalculoIcmsStAnterior").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlBCCofins)) Then
                cmd.Parameters("@Vl_BCCofins").Value = .VlBCCofins
            Else
                cmd.Parameters("@Vl_BCCofins").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlBCIcmsItem)) Then
                cmd.Parameters("@Vl_BCIcmsItem").Value = .VlBCIcmsItem
            Else
                cmd.Parameters("@Vl_BCIcmsItem").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlBCIcmsSTItem)) Then
                cmd.Parameters("@Vl_BCIcmsSTItem").Value = .VlBCIcmsSTItem
            Else
                cmd.Parameters("@Vl_BCIcmsSTItem").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlBCPis)) Then
                cmd.Parameters("@Vl_BCPis").Value = .VlBCPis
            Else
                cmd.Parameters("@Vl_BCPis").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlDescontoItem)) Then
                cmd.Parameters("@Vl_DescontoItem").Value = .VlDescontoItem
            Else
                cmd.Parameters("@Vl_DescontoItem").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlIcmsItem)) Then
                cmd.Parameters("@Vl_IcmsItem").Value = .VlIcmsItem
            Else
                cmd.Parameters("@Vl_IcmsItem").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlIcmsStAnterior)) Then
                cmd.Parameters("@Vl_IcmsStAnterior").Value = .VlIcmsStAnterior
            Else
                cmd.Parameters("@Vl_IcmsStAnterior").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlIcmsSTItem)) Then
                cmd.Parameters("@Vl_IcmsSTItem").Value = .VlIcmsSTItem
            Else
                cmd.Parameters("@Vl_IcmsSTItem").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlIPIItem)) Then
                cmd.Parameters("@Vl_IPIItem").Value = .VlIPIItem
            Else
                cmd.Parameters("@Vl_IPIItem").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlOutrasDespesasItem)) Then
                cmd.Parameters("@Vl_OutrasDespesasItem").Value = .VlOutrasDespesasItem
            Else
                cmd.Parameters("@Vl_OutrasDespesasItem").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlUnitTabela)) Then
                cmd.Parameters("@Vl_UnitTabela").Value = .VlUnitTabela
            Else
                cmd.Parameters("@Vl_UnitTabela").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlUnitVenda)) Then
                cmd.Parameters("@Vl_UnitVenda").Value = .VlUnitVenda
            Else
                cmd.Parameters("@Vl_UnitVenda").Value = DBNull.Value
            End If
            If Not (.DsObservacao Is Nothing) Then
                cmd.Parameters("@Ds_Observacao").Value = .DsObservacao
            Else
                cmd.Parameters("@Ds_Observacao").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlComissao)) Then
                cmd.Parameters("@Vl_Comissao").Value = .VlComissao
            Else
                cmd.Parameters("@Vl_Comissao").Value = DBNull.Value
            End If
            If Not (.CdTipoNFFaturamento = 0) Then
                cmd.Parameters("@Cd_TipoNFFaturamento").Value = .CdTipoNFFaturamento
            Else
                cmd.Parameters("@Cd_TipoNFFaturamento").Value = DBNull.Value
            End If
            If Not (.NoNotaFaturamento = 0) Then
                cmd.Parameters("@No_NotaFaturamento").Value = .NoNotaFaturamento
            Else
                cmd.Parameters("@No_NotaFaturamento").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlFederalSeProdutoNacional)) Then
                cmd.Parameters("@Vl_FederalSeProdutoNacional").Value = .VlFederalSeProdutoNacional
            Else
                cmd.Parameters("@Vl_FederalSeProdutoNacional").Value = DBNull.Value
            End If
            If Not (IsDBNull(.VlEstadualSeProdutoNacional)) Then
                cmd.Parameters("@Vl_EstadualSeProdutoNacional").Value = .VlEstadualSeProdutoNacional
            Else
                cmd.Parameters("@Vl_EstadualSeProdutoNacional").Value = DBNull.Value
            End If
            If Not (.CdFonteIncidenciaImposto = 0) Then
                cmd.Parameters("@Cd_FonteIncidenciaImposto").Value = .CdFonteIncidenciaImposto
            Else
                cmd.Parameters("@Cd_FonteIncidenciaImposto").Value = DBNull.Value
            End If
        End With

        Try
            ' The count of updated rows is ignored, so an update that matches no row finishes
            ' silently without an error.
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the row with the four key values. Unlike the insert and update paths, these keys are
    ''' bound as given, so a 0 is sent as the number 0 rather than as NULL or left out.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Byte, ByRef NoItem As Int32, ByRef NoNota As Int32) Implements IItemNotaSaidaDAL._excluir

        Dim cmd As DbCommand

        With BDados
            ' The four keys are passed to _consultarComandoExcluir, which uses only the
            ' connection; the values are assigned just below.
            cmd = _consultarComandoExcluir(.Conexao, CdPessoaUsuaria, CdTipoNF, NoItem, NoNota)
        End With

        With cmd
            ' All four parameters were declared by the helper, so these assignments always find
            ' them; a Byte CdTipoNF goes into an int parameter without conversion problems.
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Cd_TipoNF").Value = CdTipoNF
            .Parameters("@No_Item").Value = NoItem
            .Parameters("@No_Nota").Value = NoNota
        End With

        Try
            ' ExecuteNonQuery's row count is discarded, so deleting a key that does not exist
            ' completes without error.
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Tells whether a row with the given keys exists by reading the first column of the first
    ''' result row as text.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Byte, ByRef NoItem As Int32, ByRef NoNota As Int32) As Boolean Implements IItemNotaSaidaDAL._existe

        Dim sql = ItemNotaSaidaDALSQL._existeSQLSelect(CdPessoaUsuaria, CdTipoNF, NoItem, NoNota)
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)
        ' Declared as String so that the Object from ExecuteScalar is converted to text under
        ' Option Strict Off.
        Dim Valor As String

        If Not (CdPessoaUsuaria = 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not (CdTipoNF = 0) Then
            With cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If Not (NoItem = 0) Then
            With cmd
                .Parameters.Add("@NoItem", SqlDbType.Int)
                .Parameters("@NoItem").Value = NoItem
            End With
        End If

        If Not (NoNota = 0) Then
            With cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        Try
            ' ExecuteScalar returns Nothing when the query yields no rows; assigned to a String
            ' this stays Nothing.
            Valor = cmd.ExecuteScalar()
            ' Nothing compares equal to String.Empty in VB, so "no row" gives False. Any non-empty
            ' value, for example 1 converted to "1", gives True.
            If Not (Valor = String.Empty) Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the single value produced by the identifier query; no parameters are bound, so the
    ''' builder's text must be complete on its own.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IItemNotaSaidaDAL._consultarIdentificador

        Dim sql = ItemNotaSaidaDALSQL._consultarSQLSelectIdentificador
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)
        Try

            ' The Object result is converted to Integer by late binding; this method has no DBNull
            ' check, unlike _obterNoCheckSum.
            Return cmd.ExecuteScalar()

        Catch ex As SqlClient.SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Reads the stored PAF checksum for the row with the four keys, answering 0 when the value is
    ''' NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Byte, ByRef NoItem As Int32, ByRef NoNota As Int32) As Int32 Implements IItemNotaSaidaDAL._obterNoCheckSum

        ' Keys go both to the builder and to the bindings, with the same zero-means-unbound rule
        ' as _obter.
        Dim sql = ItemNotaSaidaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdTipoNF, NoItem, NoNota)

        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If Not (CdPessoaUsuaria = 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not (CdTipoNF = 0) Then
            With cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If Not (NoItem = 0) Then
            With cmd
                .Parameters.Add("@NoItem", SqlDbType.Int)
                .Parameters("@NoItem").Value = NoItem
            End With
        End If

        If Not (NoNota = 0) Then
            With cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        Try
            ' A NULL checksum column makes ExecuteScalar return DBNull, which maps to 0. With no
            ' matching row the result is Nothing instead, which is not DBNull and is converted to
            ' 0 on the next line.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return 0
            Else
                ' The query runs again and its Object result is converted to Int32; a stored
                ' checksum of 48213 returns 48213.
                Return cmd.ExecuteScalar()
            End If

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Recomputes and stores the PAF checksum of one item row, identified by the four key fields of
    ''' the business object.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemNotaSaidaBO As ItemNotaSaidaBO) Implements IItemNotaSaidaDAL._atualizarCheckSumDeRegistroPAF

        Dim cmd As DbCommand

        With BDados
            ' The command comes from _obterComandoCheckSumDeRegistroPAF with its four key
            ' parameters declared; only their values are set here.
            cmd = _obterComandoCheckSumDeRegistroPAF(.Conexao)
        End With

        With ItemNotaSaidaBO

            ' Keys equal to 0 are sent as NULL rather than left out, because the parameters were
            ' declared in advance and the text always refers to them.
            If Not (.CdPessoaUsuaria = 0) Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            If Not (.CdTipoNF = 0) Then
                cmd.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                cmd.Parameters("@Cd_TipoNF").Value = DBNull.Value
            End If

            If Not (.NoItem = 0) Then
                cmd.Parameters("@No_Item").Value = .NoItem
            Else
                cmd.Parameters("@No_Item").Value = DBNull.Value
            End If

            If Not (.NoNota = 0) Then
                cmd.Parameters("@No_Nota").Value = .NoNota
            Else
                cmd.Parameters("@No_Nota").Value = DBNull.Value
            End If

        End With

        Try
            ' The count of rows updated is discarded, so keys that match no row produce no error.
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update, which needs no parameters; the SQL from the builder
    ''' does all the work.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IItemNotaSaidaDAL._atualizarCheckSumDeTabelaPAF

        Dim cmd As DbCommand

        With BDados
            cmd = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Validates the table-level PAF checksum, treating a scalar result of 0 as valid.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IItemNotaSaidaDAL._validarCheckSumDeTabelaPAF

        Dim sql = ItemNotaSaidaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)
        Dim Valor As Boolean = False

        Try
            ' Valor starts as False, so the method returns True only when the scalar equals 0
            ' under late-bound comparison. For example, a result of 0 gives True and a result of 3
            ' gives False.
            If cmd.ExecuteScalar() = 0 Then
                Valor = True
            End If
            Return Valor
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Validates the checksum of one item row identified by the four key fields of the business
    ''' object, with the same "scalar equals 0 means valid" rule as the table check.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemNotaSaidaBO As ItemNotaSaidaBO) As Boolean Implements IItemNotaSaidaDAL._validarCheckSumDeRegistroPAF

        Dim sql = ItemNotaSaidaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)
        ' Not initialised explicitly, but a Boolean defaults to False, so any nonzero scalar
        ' yields False.
        Dim Valor As Boolean

        With ItemNotaSaidaBO

            ' Parameter names here use the underscore form (@Cd_PessoaUsuaria) found in the
            ' command helpers, not the plain form used by the filter reads, so they must match the
            ' names in the text from _selectValidarCheckSumDeRegistroPAFSQL.
            If Not (.CdPessoaUsuaria = 0) Then
                cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If

            If Not (.CdTipoNF = 0) Then
                cmd.Parameters.Add("@Cd_TipoNF", SqlDbType.Int)
                cmd.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            End If

            If Not (.NoItem = 0) Then
                ' No_Item and No_Nota are bound as bigint here, while the same keys are int
                ' everywhere else in the class. The Int32 values fit either way.
                cmd.Parameters.Add("@No_Item", SqlDbType.BigInt)
                cmd.Parameters("@No_Item").Value = .NoItem
            End If

            If Not (.NoNota = 0) Then
                cmd.Parameters.Add("@No_Nota", SqlDbType.BigInt)
                cmd.Parameters("@No_Nota").Value = .NoNota
            End If

        End With

        Try
            ' Keys equal to 0 were not bound, so a business object missing a key sends a command
            ' without that parameter.
            If cmd.ExecuteScalar() = 0 Then
                Valor = True
            End If
            Return Valor
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#Region "Comando"

    ''' <summary>
    ''' Builds the insert command with every parameter declared but no value set; _incluir fills the
    ''' values. Keeping declaration and filling apart means the names and types live only here.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql = ItemNotaSaidaDALSQL._consultarSQLInsert
        ' The connection arrives typed as DbConnection while SqlCommand wants a SqlConnection;
        ' Option Strict Off inserts a runtime cast, which fails with InvalidCastException for any
        ' other provider's connection.
        Dim cmd As New SqlClient.SqlCommand(sql, conexao)

        ' For int, bit and decimal parameters SqlClient ignores the size argument, and the fourth
        ' argument only sets SourceColumn, which matters just when the command is used with a data
        ' adapter.
        cmd.Parameters.Add("@Cd_Abastecimento", SqlDbType.Int, 10, "Cd_Abastecimento")
        ' VarChar sizes are enforced on input: SqlClient truncates longer values, so a
        ' five-character CFOP would be sent as its first four characters, and a CompCFOP longer
        ' than 2 as its first two.
        cmd.Parameters.Add("@Cd_CfopItem", SqlDbType.VarChar, 4, "Cd_CfopItem")
        cmd.Parameters.Add("@Cd_CompCFOP", SqlDbType.VarChar, 2, "Cd_CompCFOP")
        cmd.Parameters.Add("@Cd_Kardex", SqlDbType.Int, 10, "Cd_Kardex")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmd.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        ' Bit is a fixed-size type, so the 6 given as size has no effect.
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        cmd.Parameters.Add("@No_CstPisCofins", SqlDbType.Int, 10, "No_CstPisCofins")
        cmd.Parameters.Add("@No_Item", SqlDbType.Int, 10, "No_Item")
        cmd.Parameters.Add("@No_NaturezaReceita", SqlDbType.Int, 10, "No_NaturezaReceita")
        cmd.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
        cmd.Parameters.Add("@No_SitTributaria", SqlDbType.VarChar, 4, "No_SitTributaria")
        ' No_TribIcms is limited to one character; any longer value is cut to its first character
        ' when sent.
        cmd.Parameters.Add("@No_TribIcms", SqlDbType.VarChar, 1, "No_TribIcms")
        ' No precision or scale is declared for these decimals, so SqlClient derives them from
        ' each value as it is sent.
        cmd.Parameters.Add("@Qt_Unidade", SqlDbType.Decimal, 15, "Qt_Unidade")
        cmd.Parameters.Add("@Tx_AliquotaEstadual", SqlDbType.Decimal, 15, "Tx_AliquotaEstadual")
        cmd.Parameters.Add("@Tx_AliquotaFederal", SqlDbType.Decimal, 15, "Tx_AliquotaFederal")
        cmd.Parameters.Add("@Tx_AliquotaMunicipal", SqlDbType.Decimal, 15, "Tx_AliquotaMunicipal")
        ' Tx_BaseCalculo and Tx_Icms are sent as real, the single-precision floating type, keeping
        ' about seven significant digits; 12.3456789 would be stored as roughly 12.34568.
        cmd.Parameters.Add("@Tx_BaseCalculo", SqlDbType.Real, 10, "Tx_BaseCalculo")
        cmd.Parameters.Add("@Tx_Icms", SqlDbType.Real, 10, "Tx_Icms")
        cmd.Parameters.Add("@Tx_IPIItem", SqlDbType.Decimal, 15, "Tx_IPIItem")
        cmd.Parameters.Add("@Vl_AcrescimoItem", SqlDbType.Decimal, 15, "Vl_AcrescimoItem")
        cmd.Parameters.Add("@Vl_BaseCalculoIcmsStAnterior", SqlDbType.Decimal, 15, "Vl_BaseCalculoIcmsStAnterior")
        cmd.Parameters.Add("@Vl_BCCofins", SqlDbType.Decimal, 15, "Vl_BCCofins")
        cmd.Parameters.Add("@Vl_BCIcmsItem", SqlDbType.Decimal, 15, "Vl_BCIcmsItem")
        cmd.Parameters.Add("@Vl_BCIcmsSTItem", SqlDbType.Decimal, 15, "Vl_BCIcmsSTItem")
        cmd.Parameters.Add("@Vl_BCPis", SqlDbType.Decimal, 15, "Vl_BCPis")
        cmd.Parameters.Add("@Vl_DescontoItem", SqlDbType.Decimal, 15, "Vl_DescontoItem")
        cmd.Parameters.Add("@Vl_IcmsItem", SqlDbType.Decimal, 15, "Vl_IcmsItem")
        cmd.Parameters.Add("@Vl_IcmsStAnterior", SqlDbType.Decimal, 15, "Vl_IcmsStAnterior")
        cmd.Parameters.Add("@Vl_IcmsSTItem", SqlDbType.Decimal, 15, "Vl_IcmsSTItem")
        cmd.Parameters.Add("@Vl_IPIItem", SqlDbType.Decimal, 15, "Vl_IPIItem")
        cmd.Parameters.Add("@Vl_OutrasDespesasItem", SqlDbType.Decimal, 15, "Vl_OutrasDespesasItem")
        cmd.Parameters.Add("@Vl_UnitTabela", SqlDbType.Decimal, 15, "Vl_UnitTabela")
        cmd.Parameters.Add("@Vl_UnitVenda", SqlDbType.Decimal, 15, "Vl_UnitVenda")
        cmd.Parameters.Add("@Ds_Observacao", SqlDbType.VarChar, 500, "Ds_Observacao")
        cmd.Parameters.Add("@Vl_Comissao", SqlDbType.Decimal, 15, "Vl_Comissao")
        cmd.Parameters.Add("@Cd_TipoNFFaturamento", SqlDbType.Int, 10, "Cd_TipoNFFaturamento")
        cmd.Parameters.Add("@No_NotaFaturamento", SqlDbType.Int, 10, "No_NotaFaturamento")
        cmd.Parameters.Add("@Vl_FederalSeProdutoNacional", SqlDbType.Decimal, 15, "Vl_FederalSeProdutoNacional")
        cmd.Parameters.Add("@Vl_EstadualSeProdutoNacional", SqlDbType.Decimal, 15, "Vl_EstadualSeProdutoNacional")
        cmd.Parameters.Add("@Cd_FonteIncidenciaImposto", SqlDbType.Int, 10, "Cd_FonteIncidenciaImposto")

        Return cmd

    End Function

    ''' <summary>
    ''' Builds the update command with the same 43 declarations as the insert; only the SQL text
    ''' differs, so a change in one parameter list should be copied to the other.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql = ItemNotaSaidaDALSQL._consultarSQLUpdate
        Dim cmd As New SqlClient.SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_Abastecimento", SqlDbType.Int, 10, "Cd_Abastecimento")
        cmd.Parameters.Add("@Cd_CfopItem", SqlDbType.VarChar, 4, "Cd_CfopItem")
        cmd.Parameters.Add("@Cd_CompCFOP", SqlDbType.VarChar, 2, "Cd_CompCFOP")
        cmd.Parameters.Add("@Cd_Kardex", SqlDbType.Int, 10, "Cd_Kardex")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmd.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        cmd.Parameters.Add("@No_CstPisCofins", SqlDbType.Int, 10, "No_CstPisCofins")
        cmd.Parameters.Add("@No_Item", SqlDbType.Int, 10, "No_Item")
        cmd.Parameters.Add("@No_NaturezaReceita", SqlDbType.Int, 10, "No_NaturezaReceita")
        cmd.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
        cmd.Parameters.Add("@No_SitTributaria", SqlDbType.VarChar, 4, "No_SitTributaria")
        cmd.Parameters.Add("@No_TribIcms", SqlDbType.VarChar, 1, "No_TribIcms")
        cmd.Parameters.Add("@Qt_Unidade", SqlDbType.Decimal, 15, "Qt_Unidade")
        cmd.Parameters.Add("@Tx_AliquotaEstadual", SqlDbType.Decimal, 15, "Tx_AliquotaEstadual")
        cmd.Parameters.Add("@Tx_AliquotaFederal", SqlDbType.Decimal, 15, "Tx_AliquotaFederal")
        cmd.Parameters.Add("@Tx_AliquotaMunicipal", SqlDbType.Decimal, 15, "Tx_AliquotaMunicipal")
        cmd.Parameters.Add("@Tx_BaseCalculo", SqlDbType.Real, 10, "Tx_BaseCalculo")
        cmd.Parameters.Add("@Tx_Icms", SqlDbType.Real, 10, "Tx_Icms")
        cmd.Parameters.Add("@Tx_IPIItem", SqlDbType.Decimal, 15, "Tx_IPIItem")
        cmd.Parameters.Add("@Vl_AcrescimoItem", SqlDbType.Decimal, 15, "Vl_AcrescimoItem")
        cmd.Parameters.Add("@Vl_BaseCalculoIcmsStAnterior", SqlDbType.Decimal, 15, "Vl_BaseCalculoIcmsStAnterior")
        cmd.Parameters.Add("@Vl_BCCofins", SqlDbType.Decimal, 15, "Vl_BCCofins")
        cmd.Parameters.Add("@Vl_BCIcmsItem", SqlDbType.Decimal, 15, "Vl_BCIcmsItem")
        cmd.Parameters.Add("@Vl_BCIcmsSTItem", SqlDbType.Decimal, 15, "Vl_BCIcmsSTItem")
        cmd.Parameters.Add("@Vl_BCPis", SqlDbType.Decimal, 15, "Vl_BCPis")
        cmd.Parameters.Add("@Vl_DescontoItem", SqlDbType.Decimal, 15, "Vl_DescontoItem")
        cmd.Parameters.Add("@Vl_IcmsItem", SqlDbType.Decimal, 15, "Vl_IcmsItem")
        cmd.Parameters.Add("@Vl_IcmsStAnterior", SqlDbType.Decimal, 15, "Vl_IcmsStAnterior")
        cmd.Parameters.Add("@Vl_IcmsSTItem", SqlDbType.Decimal, 15, "Vl_IcmsSTItem")
        cmd.Parameters.Add("@Vl_IPIItem", SqlDbType.Decimal, 15, "Vl_IPIItem")
        cmd.Parameters.Add("@Vl_OutrasDespesasItem", SqlDbType.Decimal, 15, "Vl_OutrasDespesasItem")
        cmd.Parameters.Add("@Vl_UnitTabela", SqlDbType.Decimal, 15, "Vl_UnitTabela")
        cmd.Parameters.Add("@Vl_UnitVenda", SqlDbType.Decimal, 15, "Vl_UnitVenda")
        cmd.Parameters.Add("@Ds_Observacao", SqlDbType.VarChar, 500, "Ds_Observacao")
        cmd.Parameters.Add("@Vl_Comissao", SqlDbType.Decimal, 15, "Vl_Comissao")
        cmd.Parameters.Add("@Cd_TipoNFFaturamento", SqlDbType.Int, 10, "Cd_TipoNFFaturamento")
        cmd.Parameters.Add("@No_NotaFaturamento", SqlDbType.Int, 10, "No_NotaFaturamento")
        cmd.Parameters.Add("@Vl_FederalSeProdutoNacional", SqlDbType.Decimal, 15, "Vl_FederalSeProdutoNacional")
        cmd.Parameters.Add("@Vl_EstadualSeProdutoNacional", SqlDbType.Decimal, 15, "Vl_EstadualSeProdutoNacional")
        cmd.Parameters.Add("@Cd_FonteIncidenciaImposto", SqlDbType.Int, 10, "Cd_FonteIncidenciaImposto")

        Return cmd

    End Function

    ''' <summary>
    ''' Builds the delete command with the four key parameters declared; the key arguments are
    ''' accepted but not read here, since _excluir assigns their values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Byte, ByRef NoItem As Int32, ByRef NoNota As Int32) As DbCommand

        Dim sql = ItemNotaSaidaDALSQL._consultarSQLDelete
        Dim cmd As New SqlClient.SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        cmd.Parameters.Add("@No_Item", SqlDbType.Int, 10, "No_Item")
        cmd.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
        Return cmd

    End Function

    ''' <summary>
    ''' Builds the per-row checksum update command with its four key parameters declared and unset.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim sql = ItemNotaSaidaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlClient.SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        cmd.Parameters.Add("@No_Item", SqlDbType.Int, 10, "No_Item")
        cmd.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")

        Return cmd

    End Function

    ''' <summary>
    ''' The table-level checksum command needs no parameters, so only the SQL text is wrapped.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        Dim sql = ItemNotaSaidaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Return New SqlClient.SqlCommand(sql, conexao)

    End Function

#End Region

#Region "NFe"

    ''' <summary>
    ''' Clears the supply and kardex links on the items of one note. The three filters are always
    ''' bound, even when 0, so the SQL runs with 0 as a literal filter value rather than omitting
    ''' it.
    ''' </summary>
    Private Sub _desvincularAbastecimentoEKardexDoItemNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoNota As Integer, ByVal CdTipoNF As Integer) Implements IItemNotaSaidaDAL._desvincularAbastecimentoEKardexDoItemNotaSaida

        ' The same three values are also given to the builder; because all three parameters are
        ' always bound, any text it returns can reference them safely.
        Dim sql = ItemNotaSaidaDALSQL._desvincularAbastecimentoEKardexDoItemNotaSaidaSQL(CdPessoaUsuaria, NoNota, CdTipoNF)
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
        End With

        With cmd
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Returns an item number for a note of a user and invoice type, depending on what the
    ''' builder's query selects. All three parameters are always bound.
    ''' </summary>
    Private Function _obterNoItemNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoNota As Integer, ByVal CdTipoNF As Integer) As Integer Implements IItemNotaSaidaDAL._obterNoItemNotaSaida

        Dim sql = ItemNotaSaidaDALSQL._obterNoItemNotaSaidaSQl(CdPessoaUsuaria, NoNota, CdTipoNF)
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
        End With

        With cmd
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF
        End With

        Try
            ' With no matching row ExecuteScalar returns Nothing, which converts to 0 for the
            ' Integer result.
            Return cmd.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            ' From here on, SQL errors are wrapped in a plain Exception rather than
            ' ExecuteSqlException, so callers that catch only ExecuteSqlException will not see
            ' failures from these methods.
            Throw New Exception(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Deletes one item by its four keys using the same SQL as _excluir, but declares the
    ''' parameters inline without size or SourceColumn and wraps SQL errors in a plain Exception.
    ''' Zero keys are sent as 0.
    ''' </summary>
    Private Sub _excluirItemNotaSaida(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoItem As Integer, ByRef NoNota As Integer) Implements IItemNotaSaidaDAL._excluirItemNotaSaida
        Dim sql As String = ItemNotaSaidaDALSQL._consultarSQLDelete
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        With cmd
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With cmd
            .Parameters.Add("@Cd_TipoNF", SqlDbType.Int)
            .Parameters("@Cd_TipoNF").Value = CdTipoNF
        End With
        With cmd
            .Parameters.Add("@No_Item", SqlDbType.Int)
            .Parameters("@No_Item").Value = NoItem
        End With
        With cmd
            .Parameters.Add("@No_Nota", SqlDbType.Int)
            .Parameters("@No_Nota").Value = NoNota
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New Exception(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the items of one note that carry a given product; all four values are always bound,
    ''' so 0 is a real filter value here and never omits a condition.
    ''' </summary>
    Private Sub _excluirItemNotaSaida05(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Byte, ByRef NoNota As Int32, ByRef CdProduto As Int32) Implements IItemNotaSaidaDAL._excluirItemNotaSaida05

        Dim sql = ItemNotaSaidaDALSQL._consultarDelete05SQL(CdPessoaUsuaria, CdTipoNF, NoNota, CdProduto)
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With cmd
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF
        End With
        With cmd
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
        End With
        With cmd
            .Parameters.Add("@CdProduto", SqlDbType.Int)
            .Parameters("@CdProduto").Value = CdProduto
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New Exception(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Moves the sale items of one note to the caixa given in CdCaixaAtual. All four parameters are
    ''' always bound, so a 0 caixa is written as 0.
    ''' </summary>
    Private Sub _mudaVendaNotaSaidaDeCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdTipoNF As Int32, ByVal CdCaixaAtual As Int32, ByVal NoNota As Int32) Implements IItemNotaSaidaDAL._mudaVendaNotaSaidaDeCaixa
        Dim sql = ItemNotaSaidaDALSQL._mudaVendaNotaSaidaDeCaixaSQL(CdPessoaUsuaria, CdTipoNF, CdCaixaAtual, NoNota)
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF
        End With

        With cmd
            .Parameters.Add("@CdCaixaAtual", SqlDbType.Int)
            .Parameters("@CdCaixaAtual").Value = CdCaixaAtual
        End With

        With cmd
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New Exception(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns a customer name for a user and customer code. Both parameters are always bound.
    ''' </summary>
    Private Function _obterNmClienteDaNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdCliente As Int32) As String Implements IItemNotaSaidaDAL._obterNmClienteDaNotaSaida

        Dim sql = ItemNotaSaidaDALSQL._obterNmClienteDaNotaSaidaSQL(CdPessoaUsuaria, CdCliente)
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdCliente", SqlDbType.Int)
            .Parameters("@CdCliente").Value = CdCliente
        End With

        Try
            ' With no row ExecuteScalar returns Nothing, which becomes a Nothing string, so
            ' callers must allow a Nothing name.
            Return cmd.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New Exception(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns a reader over the NFC-e items of the notes named in ListNota. Only the user is bound
    ''' as a parameter, and only when nonzero.
    ''' </summary>
    Private Function _obterItensDeNfce(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal ListNota As String) As DbDataReader Implements IItemNotaSaidaDAL._obterItensDeNfce

        ' ListNota goes only into the SQL text builder and is never bound, so its format is
        ' whatever ItemNotaSaidaDALSQL expects when it builds the statement.
        Dim sql = ItemNotaSaidaDALSQL._obterItensDeNfceSQL(ListNota)
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If Not (CdPessoaUsuaria = 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try

            Return cmd.ExecuteReader()

        Catch ex As SqlClient.SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Sets the sale price of one item of a note. All five values are always bound, so a price of 0
    ''' is written as 0.
    ''' </summary>
    Private Sub _alterarPrecoDeVendaDoItemNota(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdTipoNF As Int32, ByVal NoNota As Int32, ByVal NoItem As Int32, ByVal VlPrecoVenda As Decimal) Implements IItemNotaSaidaDAL._alterarPrecoDeVendaDoItemNota
        Dim sql = ItemNotaSaidaDALSQL._alterarPrecoDeVendaDoItemNotaSQL()
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF
        End With

        With cmd
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
        End With

        With cmd
            .Parameters.Add("@NoItem", SqlDbType.Int)
            .Parameters("@NoItem").Value = NoItem
        End With

        With cmd
            ' Decimal with no precision or scale declared; SqlClient takes both from the value, so
            ' 19.90 goes out with scale 2.
            .Parameters.Add("@VlPrecoVenda", SqlDbType.Decimal)
            .Parameters("@VlPrecoVenda").Value = VlPrecoVenda
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New Exception(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns a pending-sale quantity for a product of a customer, optionally limited by
    ''' IdEmpenho. Zero codes and empty or Nothing IdEmpenho leave their parameters unbound, and the
    ''' fixed SQL text must cope with that.
    ''' </summary>
    Private Function _consultarQtVendaPendenteProduto(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdCliente As Int32, ByVal CdProduto As Int32, ByVal IdEmpenho As String) As Decimal Implements IItemNotaSaidaDAL._consultarQtVendaPendenteProduto
        Dim sql = ItemNotaSaidaDALSQL._consultarQtVendaPendenteProdutoSQL()
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If Not (CdPessoaUsuaria = 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not (CdCliente = 0) Then
            With cmd
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        If Not (CdProduto = 0) Then
            With cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If Not (IdEmpenho = String.Empty) Then
            With cmd
                .Parameters.Add("@IdEmpenho", SqlDbType.VarChar)
                .Parameters("@IdEmpenho").Value = IdEmpenho
            End With
        End If

        Try
            ' The scalar converts to Decimal by late binding; no row gives Nothing, which becomes
            ' 0.
            Return cmd.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New Exception(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the faturamento note number tied to a note, if one exists. With no matching row
    ''' ExecuteScalar gives Nothing, which becomes 0, so 0 serves as "no faturamento note".
    ''' </summary>
    Private Function _consultarNotaDeFaturamentoSeExistir(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32 _
                                                  , ByVal CdTipoNF As Int32, ByVal NoNota As Int32) As Integer Implements IItemNotaSaidaDAL._consultarNotaDeFaturamentoSeExistir

        Dim sql = ItemNotaSaidaDALSQL._consultarNotaDeFaturamentoSeExistirSQL()
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If Not (CdPessoaUsuaria = 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not (CdTipoNF = 0) Then
            With cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If


        ' NoNota = 0 leaves @NoNota unbound while the builder's text stays the same, so callers
        ' must pass a real note number.
        If Not (NoNota = 0) Then
            With cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New Exception(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Renumbers or reorders the items of one note through a fixed SQL text. Zero filters leave
    ''' their parameters unbound, so a call with any of them at 0 sends a command missing a
    ''' parameter that text may require.
    ''' </summary>
    Private Sub _ordernarItensDaItemNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdTipoNF As Int32, ByVal NoNota As Int32) Implements IItemNotaSaidaDAL._ordernarItensDaItemNotaSaida

        Dim sql = ItemNotaSaidaDALSQL._ordernarItensDaItemNotaSaidaSQL()
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If Not (CdPessoaUsuaria = 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not (CdTipoNF = 0) Then
            With cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If


        If Not (NoNota = 0) Then
            With cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        Try
            ' The row count is discarded; a note with no items completes without error.
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New Exception(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns the table unit price of one item of a note. This is the only member declared Public,
    ''' so it can be called on the class directly as well as through the interface.
    ''' </summary>
    Public Function _obterVlUnitTabelaNoItemDaNota(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdTipoNF As Int32, ByVal NoNota As Int32, ByVal NoItem As Int32) As Decimal Implements IItemNotaSaidaDAL._obterVlUnitTabelaNoItemDaNota

        Dim sql = ItemNotaSaidaDALSQL._obterVlUnitTabelaNoItemDaNotaSQL()
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If Not (CdPessoaUsuaria = 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not (CdTipoNF = 0) Then
            With cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If


        If Not (NoNota = 0) Then
            With cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        If Not (NoItem = 0) Then
            With cmd
                .Parameters.Add("@NoItem", SqlDbType.Int)
                .Parameters("@NoItem").Value = NoItem
            End With
        End If

        Try

            ' No row gives Nothing, which converts to a Decimal 0, the same answer as a stored
            ' price of zero.
            Return cmd.ExecuteScalar()


        Catch ex As SqlClient.SqlException

            Throw New Exception(ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    'FINANCEIRO
    Private Sub _atualizarComissao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal DtInicial As DateTime, ByVal DtFinal As DateTime) Implements IItemNotaSaidaDAL._atualizarComissao

        ' Recalculates commission for a user over a date range through a fixed SQL text. A date
        ' equal to Nothing (the default DateTime, year 1 January 1 at midnight) counts as not
        ' given and is left unbound.
        Dim sql = ItemNotaSaidaDALSQL._atualizarComissaoSQL()
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If Not (CdPessoaUsuaria = 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Comparing a DateTime with Nothing tests for DateTime's default value, so only an unset
        ' date is skipped; any real date, even an early one, is bound.
        If Not (DtInicial = Nothing) Then
            With cmd
                ' SqlDbType.Date keeps only the day, so any time of day in DtInicial or DtFinal is
                ' dropped before the query sees it.
                .Parameters.Add("@DtInicial", SqlDbType.Date)
                .Parameters("@DtInicial").Value = DtInicial
            End With
        End If

        If Not (DtFinal = Nothing) Then
            With cmd
                .Parameters.Add("@DtFinal", SqlDbType.Date)
                .Parameters("@DtFinal").Value = DtFinal
            End With
        End If

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New Exception(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Function _itemNotaSaidaSemKardex(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal DtFechamento As DateTime) As DbDataReader Implements IItemNotaSaidaDAL._itemNotaSaidaSemKardex

        Dim sql = ItemNotaSaidaDALSQL._itemNotaSaidaSemKardexSQL()
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If Not (CdPessoaUsuaria = 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not (DtFechamento = Nothing) Then
            With cmd
                .Parameters.Add("@DtFechamento", SqlDbType.Date)
                .Parameters("@DtFechamento").Value = DtFechamento

            End With
        End If

        Try

            ' As with the other readers, the caller owns the reader and must close it before
            ' reusing the connection for another command.
            Return cmd.ExecuteReader()

        Catch ex As SqlClient.SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns a reader over fuel items that lack a matching supply record, with the same user and
    ''' closing-date binding rules as _itemNotaSaidaSemKardex.
    ''' </summary>
    Private Function _itemNotaSaidaCombustivelSemAbastecimentoCorrespondente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal DtFechamento As DateTime) As DbDataReader Implements IItemNotaSaidaDAL._itemNotaSaidaCombustivelSemAbastecimentoCorrespondente

        Dim sql = ItemNotaSaidaDALSQL._itemNotaSaidaCombustivelSemAbastecimentoCorrespondenteSQL()
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If Not (CdPessoaUsuaria = 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not (DtFechamento = Nothing) Then
            With cmd
                .Parameters.Add("@DtFechamento", SqlDbType.Date)
                .Parameters("@DtFechamento").Value = DtFechamento

            End With
        End If

        Try

            Return cmd.ExecuteReader()

        Catch ex As SqlClient.SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns a reader that pairs stock write-off quantities with fuel-supply quantities for a
    ''' user up to a closing date; a 0 user or the default date leaves that parameter unbound.
    ''' </summary>
    Private Function _quantidadeBaixaEAbastecimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal DtFechamento As DateTime) As DbDataReader Implements IItemNotaSaidaDAL._quantidadeBaixaEAbastecimento

        Dim sql = ItemNotaSaidaDALSQL._quantidadeBaixaEAbastecimentoSQL()
        Dim cmd As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If Not (CdPessoaUsuaria = 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not (DtFechamento = Nothing) Then
            With cmd
                .Parameters.Add("@DtFechamento", SqlDbType.Date)
                .Parameters("@DtFechamento").Value = DtFechamento

            End With
        End If

        Try

            Return cmd.ExecuteReader()

        Catch ex As SqlClient.SqlException

            ' SQL errors on this path are wrapped in ExecuteSqlException, like the other reader
            ' methods, unlike the scalar and update methods above that use plain Exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function


End Class
