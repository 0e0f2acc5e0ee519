' Business-layer access to the items of an incoming invoice: it checks the caller's permission,
' gets a data-access object from FabricaDeDados to run each query, and copies every returned row
' into an ItemNotaEntradaBO bound to the same BancoDeDados. Public methods open the connection
' held in BDados, do their work and close it in Finally. Most Friend methods, and those with a
' leading underscore, assume the connection is already open, so another business object can call
' them inside its own connection or transaction. Writes go through the BO itself (_salvar,
' _incluir, _alterar, _excluir) after DefinirBDados hands it this connection. Batch saves and
' deletes run inside a new TransactionScope, so a failure on any item undoes the whole call. The
' remaining helpers check a whole entry, such as whether item numbering has gaps or whether item
' CFOP codes fall in the range that fits the origin state.
Imports System.Data.Common
Imports System.Xml.Serialization


''' <summary>
''' An instance holds only one BancoDeDados and one user and caches no items, so every query reads
''' the database again and two instances never share results.
''' </summary>
Public Class ItemNotaEntradaBP

    ''' <summary>
    ''' The single connection wrapper used for every query here. It is also handed to each BO
    ''' created or saved, so this class and those BOs open and close the same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' The caller's user, read only by _acessoPermitido, which passes it with BDados to Contexto to
    ''' load the matching UsuarioBO.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Construction without a module is refused outright. Without one the class could not choose a
    ''' database, and the exception makes that misuse fail at creation instead of at the first
    ''' query.
    ''' </summary>
    Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ItemNotaEntradaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Chooses the database by module: each listed ModuloSistema value creates a BancoDeDados for
    ''' that same value with an empty second argument. A value missing from the Select leaves
    ''' _BDados as Nothing, and the first method that uses BDados then fails with a null reference.
    ''' Neither ByRef parameter is reassigned, so the caller's variables are not changed.
    ''' </summary>
    Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.PAF : Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PAF, "")
            Case Comum.Enumerador.ModuloSistema.NFCE : Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFCE, "")
            Case Comum.Enumerador.ModuloSistema.NFE : Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFE, "")
            Case Comum.Enumerador.ModuloSistema.Tributaria : Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Tributaria, "")
            Case Comum.Enumerador.ModuloSistema.WebAdmin : Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.WebAdmin, "")
            Case Comum.Enumerador.ModuloSistema.WebService : Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.WebService, "")
            Case Comum.Enumerador.ModuloSistema.WebValor : Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.WebValor, "")
            Case Comum.Enumerador.ModuloSistema.NFSE : Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFSE, "")
            Case Comum.Enumerador.ModuloSistema.CTE : Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTE, "")
            Case Comum.Enumerador.ModuloSistema.MDFE : Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFE, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro : Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
        End Select
        ' The user is kept as given. Permission checks read it later, on every call.
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend constructor for other classes of the assembly. It reuses the caller's BancoDeDados
    ''' instead of creating one, so the Friend methods below run on a connection, and inside any
    ''' transaction, that the caller already opened and still owns.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Read-only, so every method and every BO created here reaches the same instance. The database
    ''' can only be chosen at construction.
    ''' </summary>
    Readonly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    ''' <summary>
    ''' Exposed so the permission check and callers read the same user object that the constructor
    ''' stored.
    ''' </summary>
    ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Lists items filtered by up to four keys. Each argument, including a zero default, goes to
    ''' the DAL unchanged, and the DAL decides how a zero filter is treated. The steps are: open the
    ''' connection, check the 'Consultar' permission, run the query, and turn each row into a BO.
    ''' When no row matches, the list comes back empty, never Nothing. Finally closes the connection
    ''' and the reader whether the call succeeds or throws.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdProdutoItem As Int32 = 0, Optional ByVal NoEntrada As Int32 = 0, Optional ByVal NoItem As Int32 = 0) As List(Of ItemNotaEntradaBO)

        Dim odIItemNotaEntradaDAL As IItemNotaEntradaDAL

        ' A fresh DAL is built through the factory on each call, so the class never keeps a
        ' data-access object between calls.
        odIItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL

        ' Starts as Nothing so Finally can tell whether the query ever returned a reader. If the
        ' permission check or the DAL throws first, Close is skipped.
        Dim odDbDataReader As DbDataReader = Nothing
        ' Created before the Try, so an empty result still returns a valid empty list.
        Dim LiItemNotaEntradaBO As New List(Of ItemNotaEntradaBO)

        Try
            ' Opened before the permission check because _acessoPermitido passes BDados to
            ' Contexto._obterUsuario to load the user.
            Me.BDados.AbrirConexao()

            ' _acessoPermitido returns True for 'Consultar', so what can stop the query at this
            ' point is an exception from its user lookup.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Rows are consumed one at a time with Read. The reader has to stay open until the
            ' loop ends, which is why closing is left to Finally.
            odDbDataReader = odIItemNotaEntradaDAL._consultar(Me.BDados, CdPessoaUsuaria, CdProdutoItem, NoEntrada, NoItem)
            While odDbDataReader.Read

                ' Each BO receives this object's BDados, so a later save on it goes through the
                ' same connection wrapper.
                Dim ItemNotaEntradaBO As New ItemNotaEntradaBO(Me.BDados)
                With ItemNotaEntradaBO

                    ' Every column uses one pattern: DBNull becomes a neutral default, and any
                    ' other value is assigned with an implicit conversion from Object. For
                    ' example, a row with Cd_Cfop NULL gives CdCfop = 0, the same as a stored 0,
                    ' so callers never see DBNull but cannot tell a missing value from a zero. A
                    ' column name the query does not return makes the reader's indexer throw.
                    If (odDbDataReader("Cd_Cfop") Is DBNull.Value = False) Then
                        .CdCfop = odDbDataReader("Cd_Cfop")
                    Else
                        .CdCfop = 0
                    End If

                    ' The default follows the property's type. Cd_CfopItem falls back to
                    ' String.Empty while Cd_Cfop falls back to 0, so changing a column's type
                    ' means changing its default in every copy of this block.
                    If (odDbDataReader("Cd_CfopItem") Is DBNull.Value = False) Then
                        .CdCfopItem = odDbDataReader("Cd_CfopItem")
                    Else
                        .CdCfopItem = String.Empty
                    End If

                    If (odDbDataReader("Cd_Kardex") Is DBNull.Value = False) Then
                        .CdKardex = odDbDataReader("Cd_Kardex")
                    Else
                        .CdKardex = 0
                    End If

                    If (odDbDataReader("Cd_Operacao") Is DBNull.Value = False) Then
                        .CdOperacao = odDbDataReader("Cd_Operacao")
                    Else
                        .CdOperacao = 0
                    End If

                    If (odDbDataReader("Cd_PessoaUsuaria") Is DBNull.Value = False) Then
                        .CdPessoaUsuaria = odDbDataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If (odDbDataReader("Cd_ProdutoItem") Is DBNull.Value = False) Then
                        .CdProdutoItem = odDbDataReader("Cd_ProdutoItem")
                    Else
                        .CdProdutoItem = 0
                    End If

                    ' Ic_Sincronizado is converted to Boolean, and NULL counts as False.
                    If (odDbDataReader("Ic_Sincronizado") Is DBNull.Value = False) Then
                        .IcSincronizado = odDbDataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    ' No_CstPisCofins defaults to 0, whereas No_SitTributaria below defaults to
                    ' String.Empty. Because of these mixed types, each block's default has to be
                    ' checked separately rather than copied.
                    If (odDbDataReader("No_CstPisCofins") Is DBNull.Value = False) Then
                        .NoCstPisCofins = odDbDataReader("No_CstPisCofins")
                    Else
                        .NoCstPisCofins = 0
                    End If

                    If (odDbDataReader("No_Entrada") Is DBNull.Value = False) Then
                        .NoEntrada = odDbDataReader("No_Entrada")
                    Else
                        .NoEntrada = 0
                    End If

                    If (odDbDataReader("No_Item") Is DBNull.Value = False) Then
                        .NoItem = odDbDataReader("No_Item")
                    Else
                        .NoItem = 0
                    End If

                    If (odDbDataReader("No_NaturezaReceita") Is DBNull.Value = False) Then
                        .NoNaturezaReceita = odDbDataReader("No_NaturezaReceita")
                    Else
                        .NoNaturezaReceita = 0
                    End If

                    If (odDbDataReader("No_SitTributaria") Is DBNull.Value = False) Then
                        .NoSitTributaria = odDbDataReader("No_SitTributaria")
                    Else
                        .NoSitTributaria = String.Empty
                    End If

                    ' The Double literal 0.0 is used here where the other numeric columns use 0.
                    ' Both are converted to the property's type on assignment, so the stored zero
                    ' is the same.
                    If (odDbDataReader("Qt_UnidadeItem") Is DBNull.Value = False) Then
                        .QtUnidadeItem = odDbDataReader("Qt_UnidadeItem")
                    Else
                        .QtUnidadeItem = 0.0
                    End If

                    ' From here to Vl_UnitNota every column is numeric with a 0 fallback. A NULL
                    ' rate or value therefore enters any later arithmetic on the BO as zero
                    ' instead of raising an error.
                    If (odDbDataReader("Tx_DescontoItem") Is DBNull.Value = False) Then
                        .TxDescontoItem = odDbDataReader("Tx_DescontoItem")
                    Else
                        .TxDescontoItem = 0
                    End If

                    If (odDbDataReader("Tx_Icms") Is DBNull.Value = False) Then
                        .TxIcms = odDbDataReader("Tx_Icms")
                    Else
                        .TxIcms = 0
                    End If

                    If (odDbDataReader("Tx_IcmsRegistroEntrada") Is DBNull.Value = False) Then
                        .TxIcmsRegistroEntrada = odDbDataReader("Tx_IcmsRegistroEntrada")
                    Else
                        .TxIcmsRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Tx_IPI") Is DBNull.Value = False) Then
                        .TxIPI = odDbDataReader("Tx_IPI")
                    Else
                        .TxIPI = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoIcms") Is DBNull.Value = False) Then
                        .VlBaseCalculoIcms = odDbDataReader("Vl_BaseCalculoIcms")
                    Else
                        .VlBaseCalculoIcms = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoICMSRegistroEntrada") Is DBNull.Value = False) Then
                        .VlBaseCalculoICMSRegistroEntrada = odDbDataReader("Vl_BaseCalculoICMSRegistroEntrada")
                    Else
                        .VlBaseCalculoICMSRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoIcmsSt") Is DBNull.Value = False) Then
                        .VlBaseCalculoIcmsSt = odDbDataReader("Vl_BaseCalculoIcmsSt")
                    Else
                        .VlBaseCalculoIcmsSt = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoIcmsStAnterior") Is DBNull.Value = False) Then
                        .VlBaseCalculoIcmsStAnterior = odDbDataReader("Vl_BaseCalculoIcmsStAnterior")
                    Else
                        .VlBaseCalculoIcmsStAnterior = 0
                    End If

                    If (odDbDataReader("Vl_BCCofins") Is DBNull.Value = False) Then
                        .VlBCCofins = odDbDataReader("Vl_BCCofins")
                    Else
                        .VlBCCofins = 0
                    End If

                    If (odDbDataReader("Vl_BCPis") Is DBNull.Value = False) Then
                        .VlBCPis = odDbDataReader("Vl_BCPis")
                    Else
                        .VlBCPis = 0
                    End If

                    If (odDbDataReader("Vl_CredIcms") Is DBNull.Value = False) Then
                        .VlCredIcms = odDbDataReader("Vl_CredIcms")
                    Else
                        .VlCredIcms = 0
                    End If

                    If (odDbDataReader("Vl_DescontoItem") Is DBNull.Value = False) Then
                        .VlDescontoItem = odDbDataReader("Vl_DescontoItem")
                    Else
                        .VlDescontoItem = 0
                    End If

                    If (odDbDataReader("Vl_Despesas") Is DBNull.Value = False) Then
                        .VlDespesas = odDbDataReader("Vl_Despesas")
                    Else
                        .VlDespesas = 0
                    End If

                    If (odDbDataReader("Vl_DespesaTotal") Is DBNull.Value = False) Then
                        .VlDespesaTotal = odDbDataReader("Vl_DespesaTotal")
                    Else
                        .VlDespesaTotal = 0
                    End If

                    If (odDbDataReader("Vl_Frete") Is DBNull.Value = False) Then
                        .VlFrete = odDbDataReader("Vl_Frete")
                    Else
                        .VlFrete = 0
                    End If

                    If (odDbDataReader("Vl_IcmsStAnterior") Is DBNull.Value = False) Then
                        .VlIcmsStAnterior = odDbDataReader("Vl_IcmsStAnterior")
                    Else
                        .VlIcmsStAnterior = 0
                    End If

                    If (odDbDataReader("Vl_IcmsSTItem") Is DBNull.Value = False) Then
                        .VlIcmsSTItem = odDbDataReader("Vl_IcmsSTItem")
                    Else
                        .VlIcmsSTItem = 0
                    End If

                    If (odDbDataReader("Vl_IpiItem") Is DBNull.Value = False) Then
                        .VlIpiItem = odDbDataReader("Vl_IpiItem")
                    Else
                        .VlIpiItem = 0
                    End If

                    If (odDbDataReader("Vl_IsentasOuNaoTributadaRegistroEntrada") Is DBNull.Value = False) Then
                        .VlIsentasOuNaoTributadaRegistroEntrada = odDbDataReader("Vl_IsentasOuNaoTributadaRegistroEntrada")
                    Else
                        .VlIsentasOuNaoTributadaRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Vl_OutrasRegistroEntrada") Is DBNull.Value = False) Then
                        .VlOutrasRegistroEntrada = odDbDataReader("Vl_OutrasRegistroEntrada")
                    Else
                        .VlOutrasRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Vl_RateioAcrescimoGeral") Is DBNull.Value = False) Then
                        .VlRateioAcrescimoGeral = odDbDataReader("Vl_RateioAcrescimoGeral")
                    Else
                        .VlRateioAcrescimoGeral = 0
                    End If

                    If (odDbDataReader("Vl_RateioDescontoGeral") Is DBNull.Value = False) Then
                        .VlRateioDescontoGeral = odDbDataReader("Vl_RateioDescontoGeral")
                    Else
                        .VlRateioDescontoGeral = 0
                    End If

                    If (odDbDataReader("Vl_TotalItem") Is DBNull.Value = False) Then
                        .VlTotalItem = odDbDataReader("Vl_TotalItem")
                    Else
                        .VlTotalItem = 0
                    End If

                    If (odDbDataReader("Vl_UnitFinal") Is DBNull.Value = False) Then
                        .VlUnitFinal = odDbDataReader("Vl_UnitFinal")
                    Else
                        .VlUnitFinal = 0
                    End If

                    If (odDbDataReader("Vl_UnitNota") Is DBNull.Value = False) Then
                        .VlUnitNota = odDbDataReader("Vl_UnitNota")
                    Else
                        .VlUnitNota = 0
                    End If

                    ' The text columns Ds_Operacao through No_CstSaida come from the same result
                    ' row as the item's own fields. The DAL query must return all of them, or the
                    ' indexer throws and the whole call fails.
                    If (odDbDataReader("Ds_Operacao") Is DBNull.Value = False) Then
                        .DsOperacao = odDbDataReader("Ds_Operacao")
                    Else
                        .DsOperacao = String.Empty
                    End If

                    If (odDbDataReader("Nm_ProdutoItem") Is DBNull.Value = False) Then
                        .NmProdutoItem = odDbDataReader("Nm_ProdutoItem")
                    Else
                        .NmProdutoItem = String.Empty
                    End If

                    If (odDbDataReader("Fl_VendBomba") Is DBNull.Value = False) Then
                        .FlVendBomba = odDbDataReader("Fl_VendBomba")
                    Else
                        .FlVendBomba = String.Empty
                    End If

                    If (odDbDataReader("Ds_ClassificacaoFiscal") Is DBNull.Value = False) Then
                        .DsClassificacaoFiscal = odDbDataReader("Ds_ClassificacaoFiscal")
                    Else
                        .DsClassificacaoFiscal = String.Empty
                    End If

                    If (odDbDataReader("Cd_Unidade") Is DBNull.Value = False) Then
                        .CdUnidade = odDbDataReader("Cd_Unidade")
                    Else
                        .CdUnidade = String.Empty
                    End If

                    If (odDbDataReader("No_CstSaida") Is DBNull.Value = False) Then
                        .NoCstSaida = odDbDataReader("No_CstSaida")
                    Else
                        .NoCstSaida = String.Empty
                    End If

                    ' The PIS and COFINS bases, rates and values are read as separate columns.
                    ' Each falls back to 0 independently, so a row can have a rate but a zero
                    ' base.
                    If (odDbDataReader("Vl_BaseCalculoCofins") Is DBNull.Value = False) Then
                        .VlBaseCalculoCofins = odDbDataReader("Vl_BaseCalculoCofins")
                    Else
                        .VlBaseCalculoCofins = 0
                    End If

                    If (odDbDataReader("Tx_AliquotaCofins") Is DBNull.Value = False) Then
                        .TxAliquotaCofins = odDbDataReader("Tx_AliquotaCofins")
                    Else
                        .TxAliquotaCofins = 0
                    End If

                    If (odDbDataReader("Vl_Cofins") Is DBNull.Value = False) Then
                        .VlCofins = odDbDataReader("Vl_Cofins")
                    Else
                        .VlCofins = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoPIS") Is DBNull.Value = False) Then
                        .VlBaseCalculoPIS = odDbDataReader("Vl_BaseCalculoPIS")
                    Else
                        .VlBaseCalculoPIS = 0
                    End If

                    If (odDbDataReader("Tx_AliquotaPIS") Is DBNull.Value = False) Then
                        .TxAliquotaPIS = odDbDataReader("Tx_AliquotaPIS")
                    Else
                        .TxAliquotaPIS = 0
                    End If

                    If (odDbDataReader("Vl_PIS") Is DBNull.Value = False) Then
                        .VlPIS = odDbDataReader("Vl_PIS")
                    Else
                        .VlPIS = 0
                    End If

                    ' The three FCP-ST columns follow the same 0 fallback.
                    If (odDbDataReader("Vl_BCFCPSTItem") Is DBNull.Value = False) Then
                        .VlBCFCPSTItem = odDbDataReader("Vl_BCFCPSTItem")
                    Else
                        .VlBCFCPSTItem = 0
                    End If
                    If (odDbDataReader("Tx_FCPSTItem") Is DBNull.Value = False) Then
                        .TxFCPSTItem = odDbDataReader("Tx_FCPSTItem")
                    Else
                        .TxFCPSTItem = 0
                    End If
                    If (odDbDataReader("Vl_FCPSTItem") Is DBNull.Value = False) Then
                        .VlFCPSTItem = odDbDataReader("Vl_FCPSTItem")
                    Else
                        .VlFCPSTItem = 0
                    End If
                    ' These three columns are wrapped in parentheses, but the assignment behaves
                    ' exactly like the unwrapped ones.
                    If (odDbDataReader("Tx_DiferencaAliquotaIcms") Is DBNull.Value = False) Then
                        .TxDiferencaAliquotaIcms = (odDbDataReader("Tx_DiferencaAliquotaIcms"))
                    Else
                        .TxDiferencaAliquotaIcms = 0
                    End If
                    If (odDbDataReader("Vl_OutrasDiferencaAliquota") Is DBNull.Value = False) Then
                        .VlOutrasDiferencaAliquota = (odDbDataReader("Vl_OutrasDiferencaAliquota"))
                    Else
                        .VlOutrasDiferencaAliquota = 0
                    End If
                    If (odDbDataReader("Vl_BaseCalculoDiferencaAliquotaICMS") Is DBNull.Value = False) Then
                        .VlBaseCalculoDiferencaAliquotaICMS = (odDbDataReader("Vl_BaseCalculoDiferencaAliquotaICMS"))
                    Else
                        .VlBaseCalculoDiferencaAliquotaICMS = 0
                    End If

                    ' No_CheckSum is copied last and falls back to 0 like the other numbers.
                    If (odDbDataReader("No_CheckSum") Is DBNull.Value = False) Then
                        .NoCheckSum = odDbDataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ' The BO is added only after every column has been copied. An exception on any
                ' column stops the whole call, and the caller gets no partial list.
                LiItemNotaEntradaBO.Add(ItemNotaEntradaBO)

            End While
        Catch ex As Exception
            ' Any failure, including a permission error, reaches the caller after Finally has run.
            Throw ex
        Finally
            ' The connection is closed even when the query or the mapping failed, and the reader
            ' is closed right after.
            Me.BDados.FecharConexao()
            If Not odDbDataReader Is Nothing Then
                odDbDataReader.Close()
            End If
        End Try

        ' Reached only when nothing was thrown, and the list may be empty.
        Return LiItemNotaEntradaBO
    End Function

    ''' <summary>
    ''' Fetches one item by its three-part key and returns Nothing when no row matches. The guard
    ''' compares each Int32 with Nothing, which means 0 for a value type, so it throws only when all
    ''' three are zero. For example, (0, 0, 0) is rejected while (7, 0, 0) reaches the DAL. None of
    ''' the ByRef parameters is reassigned.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Int32, ByRef NoEntrada As Int32, ByRef NoItem As Int32) As ItemNotaEntradaBO
        If CdPessoaUsuaria = Nothing And NoEntrada = Nothing And NoItem = Nothing Then
            Throw New Exception("Erro na consulta da ItemNotaEntrada, não foi informado o código para pesquisa")
        End If

        Dim odIItemNotaEntradaDAL As IItemNotaEntradaDAL

        ' Built per call like in Consultar. The factory is the only place that decides which DAL
        ' implementation runs.
        odIItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL

        ' Not given an initial value, so it holds Nothing until the DAL returns. If the DAL or the
        ' permission check throws first, the Nothing test in Finally skips Close.
        Dim odDbDataReader As DbDataReader
        ' Stays Nothing unless a row is read, which gives the method its Nothing result for a
        ' missing item.
        Dim ItemNotaEntradaBO As ItemNotaEntradaBO = Nothing

        Try
            ' Opened here because the permission check right after queries the user through
            ' BDados.
            Me.BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            ' The three keys are passed to the DAL's _obter as given, including any zeros.
            odDbDataReader = odIItemNotaEntradaDAL._obter(Me.BDados, CdPessoaUsuaria, NoEntrada, NoItem)
            ' If instead of While: at most one row becomes a BO, and any further rows the DAL
            ' returns are ignored.
            If (odDbDataReader.Read) Then

                ' The BO is created only when a row exists, and it shares BDados so it can be
                ' saved later through this connection.
                ItemNotaEntradaBO = New ItemNotaEntradaBO(Me.BDados)
                With ItemNotaEntradaBO

                    ' This column copy is the same as in Consultar. A column added to the item
                    ' must be added to every such block in this class, or different methods will
                    ' return BOs that differ for the same row.
                    If (odDbDataReader("Cd_Cfop") Is DBNull.Value = False) Then
                        .CdCfop = odDbDataReader("Cd_Cfop")
                    Else
                        .CdCfop = 0
                    End If

                    If (odDbDataReader("Cd_CfopItem") Is DBNull.Value = False) Then
                        .CdCfopItem = odDbDataReader("Cd_CfopItem")
                    Else
                        .CdCfopItem = String.Empty
                    End If

                    If (odDbDataReader("Cd_Kardex") Is DBNull.Value = False) Then
                        .CdKardex = odDbDataReader("Cd_Kardex")
                    Else
                        .CdKardex = 0
                    End If

                    If (odDbDataReader("Cd_Operacao") Is DBNull.Value = False) Then
                        .CdOperacao = odDbDataReader("Cd_Operacao")
                    Else
                        .CdOperacao = 0
                    End If

                    If (odDbDataReader("Cd_PessoaUsuaria") Is DBNull.Value = False) Then
                        .CdPessoaUsuaria = odDbDataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If (odDbDataReader("Cd_ProdutoItem") Is DBNull.Value = False) Then
                        .CdProdutoItem = odDbDataReader("Cd_ProdutoItem")
                    Else
                        .CdProdutoItem = 0
                    End If

                    ' A NULL flag gives False here too, so Obter and Consultar report the same
                    ' synchronisation state for a row.
                    If (odDbDataReader("Ic_Sincronizado") Is DBNull.Value = False) Then
                        .IcSincronizado = odDbDataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If (odDbDataReader("No_CstPisCofins") Is DBNull.Value = False) Then
                        .NoCstPisCofins = odDbDataReader("No_CstPisCofins")
                    Else
                        .NoCstPisCofins = 0
                    End If

                    If (odDbDataReader("No_Entrada") Is DBNull.Value = False) Then
                        .NoEntrada = odDbDataReader("No_Entrada")
                    Else
                        .NoEntrada = 0
                    End If

                    If (odDbDataReader("No_Item") Is DBNull.Value = False) Then
                        .NoItem = odDbDataReader("No_Item")
                    Else
                        .NoItem = 0
                    End If

                    If (odDbDataReader("No_NaturezaReceita") Is DBNull.Value = False) Then
                        .NoNaturezaReceita = odDbDataReader("No_NaturezaReceita")
                    Else
                        .NoNaturezaReceita = 0
                    End If

                    If (odDbDataReader("No_SitTributaria") Is DBNull.Value = False) Then
                        .NoSitTributaria = odDbDataReader("No_SitTributaria")
                    Else
                        .NoSitTributaria = String.Empty
                    End If

                    ' The quantity keeps its 0.0 fallback here as well, so an item with a NULL
                    ' quantity is returned with zero rather than rejected.
                    If (odDbDataReader("Qt_UnidadeItem") Is DBNull.Value = False) Then
                        .QtUnidadeItem = odDbDataReader("Qt_UnidadeItem")
                    Else
                        .QtUnidadeItem = 0.0
                    End If

                    If (odDbDataReader("Tx_DescontoItem") Is DBNull.Value = False) Then
                        .TxDescontoItem = odDbDataReader("Tx_DescontoItem")
                    Else
                        .TxDescontoItem = 0
                    End If

                    If (odDbDataReader("Tx_Icms") Is DBNull.Value = False) Then
                        .TxIcms = odDbDataReader("Tx_Icms")
                    Else
                        .TxIcms = 0
                    End If

                    If (odDbDataReader("Tx_IcmsRegistroEntrada") Is DBNull.Value = False) Then
                        .TxIcmsRegistroEntrada = odDbDataReader("Tx_IcmsRegistroEntrada")
                    Else
                        .TxIcmsRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Tx_IPI") Is DBNull.Value = False) Then
                        .TxIPI = odDbDataReader("Tx_IPI")
                    Else
                        .TxIPI = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoIcms") Is DBNull.Value = False) Then
                        .VlBaseCalculoIcms = odDbDataReader("Vl_BaseCalculoIcms")
                    Else
                        .VlBaseCalculoIcms = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoICMSRegistroEntrada") Is DBNull.Value = False) Then
                        .VlBaseCalculoICMSRegistroEntrada = odDbDataReader("Vl_BaseCalculoICMSRegistroEntrada")
                    Else
                        .VlBaseCalculoICMSRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoIcmsSt") Is DBNull.Value = False) Then
                        .VlBaseCalculoIcmsSt = odDbDataReader("Vl_BaseCalculoIcmsSt")
                    Else
                        .VlBaseCalculoIcmsSt = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoIcmsStAnterior") Is DBNull.Value = False) Then
                        .VlBaseCalculoIcmsStAnterior = odDbDataReader("Vl_BaseCalculoIcmsStAnterior")
                    Else
                        .VlBaseCalculoIcmsStAnterior = 0
                    End If

                    If (odDbDataReader("Vl_BCCofins") Is DBNull.Value = False) Then
                        .VlBCCofins = odDbDataReader("Vl_BCCofins")
                    Else
                        .VlBCCofins = 0
                    End If

                    If (odDbDataReader("Vl_BCPis") Is DBNull.Value = False) Then
                        .VlBCPis = odDbDataReader("Vl_BCPis")
                    Else
                        .VlBCPis = 0
                    End If

                    If (odDbDataReader("Vl_CredIcms") Is DBNull.Value = False) Then
                        .VlCredIcms = odDbDataReader("Vl_CredIcms")
                    Else
                        .VlCredIcms = 0
                    End If

                    If (odDbDataReader("Vl_DescontoItem") Is DBNull.Value = False) Then
                        .VlDescontoItem = odDbDataReader("Vl_DescontoItem")
                    Else
                        .VlDescontoItem = 0
                    End If

                    If (odDbDataReader("Vl_Despesas") Is DBNull.Value = False) Then
                        .VlDespesas = odDbDataReader("Vl_Despesas")
                    Else
                        .VlDespesas = 0
                    End If

                    If (odDbDataReader("Vl_DespesaTotal") Is DBNull.Value = False) Then
                        .VlDespesaTotal = odDbDataReader("Vl_DespesaTotal")
                    Else
                        .VlDespesaTotal = 0
                    End If

                    If (odDbDataReader("Vl_Frete") Is DBNull.Value = False) Then
                        .VlFrete = odDbDataReader("Vl_Frete")
                    Else
                        .VlFrete = 0
                    End If

                    If (odDbDataReader("Vl_IcmsStAnterior") Is DBNull.Value = False) Then
                        .VlIcmsStAnterior = odDbDataReader("Vl_IcmsStAnterior")
                    Else
                        .VlIcmsStAnterior = 0
                    End If

                    If (odDbDataReader("Vl_IcmsSTItem") Is DBNull.Value = False) Then
                        .VlIcmsSTItem = odDbDataReader("Vl_IcmsSTItem")
                    Else
                        .VlIcmsSTItem = 0
                    End If

                    If (odDbDataReader("Vl_IpiItem") Is DBNull.Value = False) Then
                        .VlIpiItem = odDbDataReader("Vl_IpiItem")
                    Else
                        .VlIpiItem = 0
                    End If

                    If (odDbDataReader("Vl_IsentasOuNaoTributadaRegistroEntrada") Is DBNull.Value = False) Then
                        .VlIsentasOuNaoTributadaRegistroEntrada = odDbDataReader("Vl_IsentasOuNaoTributadaRegistroEntrada")
                    Else
                        .VlIsentasOuNaoTributadaRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Vl_OutrasRegistroEntrada") Is DBNull.Value = False) Then
                        .VlOutrasRegistroEntrada = odDbDataReader("Vl_OutrasRegistroEntrada")
                    Else
                        .VlOutrasRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Vl_RateioAcrescimoGeral") Is DBNull.Value = False) Then
                        .VlRateioAcrescimoGeral = odDbDataReader("Vl_RateioAcrescimoGeral")
                    Else
                        .VlRateioAcrescimoGeral = 0
                    End If

                    If (odDbDataReader("Vl_RateioDescontoGeral") Is DBNull.Value = False) Then
                        .VlRateioDescontoGeral = odDbDataReader("Vl_RateioDescontoGeral")
                    Else
                        .VlRateioDescontoGeral = 0
                    End If

                    If (odDbDataReader("Vl_TotalItem") Is DBNull.Value = False) Then
                        .VlTotalItem = odDbDataReader("Vl_TotalItem")
                    Else
                        .VlTotalItem = 0
                    End If

                    If (odDbDataReader("Vl_UnitFinal") Is DBNull.Value = False) Then
                        .VlUnitFinal = odDbDataReader("Vl_UnitFinal")
                    Else
                        .VlUnitFinal = 0
                    End If

                    If (odDbDataReader("Vl_UnitNota") Is DBNull.Value = False) Then
                        .VlUnitNota = odDbDataReader("Vl_UnitNota")
                    Else
                        .VlUnitNota = 0
                    End If

                    If (odDbDataReader("Ds_Operacao") Is DBNull.Value = False) Then
                        .DsOperacao = odDbDataReader("Ds_Operacao")
                    Else
                        .DsOperacao = String.Empty
                    End If

                    If (odDbDataReader("Nm_ProdutoItem") Is DBNull.Value = False) Then
                        .NmProdutoItem = odDbDataReader("Nm_ProdutoItem")
                    Else
                        .NmProdutoItem = String.Empty
                    End If

                    If (odDbDataReader("Fl_VendBomba") Is DBNull.Value = False) Then
                        .FlVendBomba = odDbDataReader("Fl_VendBomba")
                    Else
                        .FlVendBomba = String.Empty
                    End If

                    If (odDbDataReader("Ds_ClassificacaoFiscal") Is DBNull.Value = False) Then
                        .DsClassificacaoFiscal = odDbDataReader("Ds_ClassificacaoFiscal")
                    Else
                        .DsClassificacaoFiscal = String.Empty
                    End If

                    If (odDbDataReader("Cd_Unidade") Is DBNull.Value = False) Then
                        .CdUnidade = odDbDataReader("Cd_Unidade")
                    Else
                        .CdUnidade = String.Empty
                    End If

                    If (odDbDataReader("No_CstSaida") Is DBNull.Value = False) Then
                        .NoCstSaida = odDbDataReader("No_CstSaida")
                    Else
                        .NoCstSaida = String.Empty
                    End If

                    If (odDbDataReader("Vl_BaseCalculoCofins") Is DBNull.Value = False) Then
                        .VlBaseCalculoCofins = odDbDataReader("Vl_BaseCalculoCofins")
                    Else
                        .VlBaseCalculoCofins = 0
                    End If

                    If (odDbDataReader("Tx_AliquotaCofins") Is DBNull.Value = False) Then
                        .TxAliquotaCofins = odDbDataReader("Tx_AliquotaCofins")
                    Else
                        .TxAliquotaCofins = 0
                    End If

                    If (odDbDataReader("Vl_Cofins") Is DBNull.Value = False) Then
                        .VlCofins = odDbDataReader("Vl_Cofins")
                    Else
                        .VlCofins = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoPIS") Is DBNull.Value = False) Then
                        .VlBaseCalculoPIS = odDbDataReader("Vl_BaseCalculoPIS")
                    Else
                        .VlBaseCalculoPIS = 0
                    End If

                    If (odDbDataReader("Tx_AliquotaPIS") Is DBNull.Value = False) Then
                        .TxAliquotaPIS = odDbDataReader("Tx_AliquotaPIS")
                    Else
                        .TxAliquotaPIS = 0
                    End If

                    If (odDbDataReader("Vl_PIS") Is DBNull.Value = False) Then
                        .VlPIS = odDbDataReader("Vl_PIS")
                    Else
                        .VlPIS = 0
                    End If

                    If (odDbDataReader("Vl_BCFCPSTItem") Is DBNull.Value = False) Then
                        .VlBCFCPSTItem = odDbDataReader("Vl_BCFCPSTItem")
                    Else
                        .VlBCFCPSTItem = 0
                    End If
                    If (odDbDataReader("Tx_FCPSTItem") Is DBNull.Value = False) Then
                        .TxFCPSTItem = odDbDataReader("Tx_FCPSTItem")
                    Else
                        .TxFCPSTItem = 0
                    End If
                    If (odDbDataReader("Vl_FCPSTItem") Is DBNull.Value = False) Then
                        .VlFCPSTItem = odDbDataReader("Vl_FCPSTItem")
                    Else
                        .VlFCPSTItem = 0
                    End If
                    If (odDbDataReader("Tx_DiferencaAliquotaIcms") Is DBNull.Value = False) Then
                        .TxDiferencaAliquotaIcms = (odDbDataReader("Tx_DiferencaAliquotaIcms"))
                    Else
                        .TxDiferencaAliquotaIcms = 0
                    End If
                    If (odDbDataReader("Vl_OutrasDiferencaAliquota") Is DBNull.Value = False) Then
                        .VlOutrasDiferencaAliquota = (odDbDataReader("Vl_OutrasDiferencaAliquota"))
                    Else
                        .VlOutrasDiferencaAliquota = 0
                    End If
                    If (odDbDataReader("Vl_BaseCalculoDiferencaAliquotaICMS") Is DBNull.Value = False) Then
                        .VlBaseCalculoDiferencaAliquotaICMS = (odDbDataReader("Vl_BaseCalculoDiferencaAliquotaICMS"))
                    Else
                        .VlBaseCalculoDiferencaAliquotaICMS = 0
                    End If

                    ' As in every full copy, the checksum is the last property set before the BO
                    ' is returned.
                    If (odDbDataReader("No_CheckSum") Is DBNull.Value = False) Then
                        .NoCheckSum = odDbDataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If
        Catch ex As Exception
            ' Failures reach the caller only after the connection and reader are closed.
            Throw ex
        Finally
            ' Closing the connection before the reader keeps the order used in Consultar. Both run
            ' on success and on failure.
            Me.BDados.FecharConexao()
            If Not odDbDataReader Is Nothing Then
                odDbDataReader.Close()
            End If
        End Try

        ' Nothing when Read found no row, so callers must test for it before using the result.
        Return ItemNotaEntradaBO
    End Function

    ''' <summary>
    ''' Friend twin of Consultar without the CdProdutoItem filter. It calls the DAL's three-key
    ''' overload and leaves the connection alone, so the caller must already have BDados open (for
    ''' example through the Friend constructor) and stays responsible for closing it. The permission
    ''' check still runs and loads the user on that same connection.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NoEntrada As Int32 = 0, Optional ByVal NoItem As Int32 = 0) As List(Of ItemNotaEntradaBO)

        Dim odIItemNotaEntradaDAL As IItemNotaEntradaDAL

        odIItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL

        Dim odDbDataReader As DbDataReader = Nothing
        Dim LiItemNotaEntradaBO As New List(Of ItemNotaEntradaBO)

        Try

            ' No AbrirConexao precedes this check, so if the caller's connection is not open, the
            ' user lookup inside it is the first thing to fail.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' This DAL overload takes three keys, so items are not filtered by product here.
            odDbDataReader = odIItemNotaEntradaDAL._consultar(Me.BDados, CdPessoaUsuaria, NoEntrada, NoItem)
            While odDbDataReader.Read

                Dim ItemNotaEntradaBO As New ItemNotaEntradaBO(Me.BDados)
                With ItemNotaEntradaBO

                    ' Same copy as in Consultar, kept column for column. The BOs from _consultar
                    ' and Consultar must have identical properties for callers to treat them
                    ' alike.
                    If (odDbDataReader("Cd_Cfop") Is DBNull.Value = False) Then
                        .CdCfop = odDbDataReader("Cd_Cfop")
                    Else
                        .CdCfop = 0
                    End If

                    If (odDbDataReader("Cd_CfopItem") Is DBNull.Value = False) Then
                        .CdCfopItem = odDbDataReader("Cd_CfopItem")
                    Else
                        .CdCfopItem = String.Empty
                    End If

                    If (odDbDataReader("Cd_Kardex") Is DBNull.Value = False) Then
                        .CdKardex = odDbDataReader("Cd_Kardex")
                    Else
                        .CdKardex = 0
                    End If

                    If (odDbDataReader("Cd_Operacao") Is DBNull.Value = False) Then
                        .CdOperacao = odDbDataReader("Cd_Operacao")
                    Else
                        .CdOperacao = 0
                    End If

                    If (odDbDataReader("Cd_PessoaUsuaria") Is DBNull.Value = False) Then
                        .CdPessoaUsuaria = odDbDataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If (odDbDataReader("Cd_ProdutoItem") Is DBNull.Value = False) Then
                        .CdProdutoItem = odDbDataReader("Cd_ProdutoItem")
                    Else
                        .CdProdutoItem = 0
                    End If

                    ' Ic_Sincronizado again becomes False on NULL, matching the other full copies.
                    If (odDbDataReader("Ic_Sincronizado") Is DBNull.Value = False) Then
                        .IcSincronizado = odDbDataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If (odDbDataReader("No_CstPisCofins") Is DBNull.Value = False) Then
                        .NoCstPisCofins = odDbDataReader("No_CstPisCofins")
                    Else
                        .NoCstPisCofins = 0
                    End If

                    If (odDbDataReader("No_Entrada") Is DBNull.Value = False) Then
                        .NoEntrada = odDbDataReader("No_Entrada")
                    Else
                        .NoEntrada = 0
                    End If

                    If (odDbDataReader("No_Item") Is DBNull.Value = False) Then
                        .NoItem = odDbDataReader("No_Item")
                    Else
                        .NoItem = 0
                    End If

                    If (odDbDataReader("No_NaturezaReceita") Is DBNull.Value = False) Then
                        .NoNaturezaReceita = odDbDataReader("No_NaturezaReceita")
                    Else
                        .NoNaturezaReceita = 0
                    End If

                    If (odDbDataReader("No_SitTributaria") Is DBNull.Value = False) Then
                        .NoSitTributaria = odDbDataReader("No_SitTributaria")
                    Else
                        .NoSitTributaria = String.Empty
                    End If

                    If (odDbDataReader("Qt_UnidadeItem") Is DBNull.Value = False) Then
                        .QtUnidadeItem = odDbDataReader("Qt_UnidadeItem")
                    Else
                        .QtUnidadeItem = 0.0
                    End If

                    If (odDbDataReader("Tx_DescontoItem") Is DBNull.Value = False) Then
                        .TxDescontoItem = odDbDataReader("Tx_DescontoItem")
                    Else
                        .TxDescontoItem = 0
                    End If

                    If (odDbDataReader("Tx_Icms") Is DBNull.Value = False) Then
                        .TxIcms = odDbDataReader("Tx_Icms")
                    Else
                        .TxIcms = 0
                    End If

                    If (odDbDataReader("Tx_IcmsRegistroEntrada") Is DBNull.Value = False) Then
                        .TxIcmsRegistroEntrada = odDbDataReader("Tx_IcmsRegistroEntrada")
                    Else
                        .TxIcmsRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Tx_IPI") Is DBNull.Value = False) Then
                        .TxIPI = odDbDataReader("Tx_IPI")
                    Else
                        .TxIPI = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoIcms") Is DBNull.Value = False) Then
                        .VlBaseCalculoIcms = odDbDataReader("Vl_BaseCalculoIcms")
                    Else
                        .VlBaseCalculoIcms = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoICMSRegistroEntrada") Is DBNull.Value = False) Then
                        .VlBaseCalculoICMSRegistroEntrada = odDbDataReader("Vl_BaseCalculoICMSRegistroEntrada")
                    Else
                        .VlBaseCalculoICMSRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoIcmsSt") Is DBNull.Value = False) Then
                        .VlBaseCalculoIcmsSt = odDbDataReader("Vl_BaseCalculoIcmsSt")
                    Else
                        .VlBaseCalculoIcmsSt = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoIcmsStAnterior") Is DBNull.Value = False) Then
                        .VlBaseCalculoIcmsStAnterior = odDbDataReader("Vl_BaseCalculoIcmsStAnterior")
                    Else
                        .VlBaseCalculoIcmsStAnterior = 0
                    End If

                    If (odDbDataReader("Vl_BCCofins") Is DBNull.Value = False) Then
                        .VlBCCofins = odDbDataReader("Vl_BCCofins")
                    Else
                        .VlBCCofins = 0
                    End If

                    If (odDbDataReader("Vl_BCPis") Is DBNull.Value = False) Then
                        .VlBCPis = odDbDataReader("Vl_BCPis")
                    Else
                        .VlBCPis = 0
                    End If

                    If (odDbDataReader("Vl_CredIcms") Is DBNull.Value = False) Then
                        .VlCredIcms = odDbDataReader("Vl_CredIcms")
                    Else
                        .VlCredIcms = 0
                    End If

                    If (odDbDataReader("Vl_DescontoItem") Is DBNull.Value = False) Then
                        .VlDescontoItem = odDbDataReader("Vl_DescontoItem")
                    Else
                        .VlDescontoItem = 0
                    End If

                    If (odDbDataReader("Vl_Despesas") Is DBNull.Value = False) Then
                        .VlDespesas = odDbDataReader("Vl_Despesas")
                    Else
                        .VlDespesas = 0
                    End If

                    If (odDbDataReader("Vl_DespesaTotal") Is DBNull.Value = False) Then
                        .VlDespesaTotal = odDbDataReader("Vl_DespesaTotal")
                    Else
                        .VlDespesaTotal = 0
                    End If

                    If (odDbDataReader("Vl_Frete") Is DBNull.Value = False) Then
                        .VlFrete = odDbDataReader("Vl_Frete")
                    Else
                        .VlFrete = 0
                    End If

                    If (odDbDataReader("Vl_IcmsStAnterior") Is DBNull.Value = False) Then
                        .VlIcmsStAnterior = odDbDataReader("Vl_IcmsStAnterior")
                    Else
                        .VlIcmsStAnterior = 0
                    End If

                    If (odDbDataReader("Vl_IcmsSTItem") Is DBNull.Value = False) Then
                        .VlIcmsSTItem = odDbDataReader("Vl_IcmsSTItem")
                    Else
                        .VlIcmsSTItem = 0
                    End If

                    If (odDbDataReader("Vl_IpiItem") Is DBNull.Value = False) Then
                        .VlIpiItem = odDbDataReader("Vl_IpiItem")
                    Else
                        .VlIpiItem = 0
                    End If

                    If (odDbDataReader("Vl_IsentasOuNaoTributadaRegistroEntrada") Is DBNull.Value = False) Then
                        .VlIsentasOuNaoTributadaRegistroEntrada = odDbDataReader("Vl_IsentasOuNaoTributadaRegistroEntrada")
                    Else
                        .VlIsentasOuNaoTributadaRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Vl_OutrasRegistroEntrada") Is DBNull.Value = False) Then
                        .VlOutrasRegistroEntrada = odDbDataReader("Vl_OutrasRegistroEntrada")
                    Else
                        .VlOutrasRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Vl_RateioAcrescimoGeral") Is DBNull.Value = False) Then
                        .VlRateioAcrescimoGeral = odDbDataReader("Vl_RateioAcrescimoGeral")
                    Else
                        .VlRateioAcrescimoGeral = 0
                    End If

                    If (odDbDataReader("Vl_RateioDescontoGeral") Is DBNull.Value = False) Then
                        .VlRateioDescontoGeral = odDbDataReader("Vl_RateioDescontoGeral")
                    Else
                        .VlRateioDescontoGeral = 0
                    End If

                    If (odDbDataReader("Vl_TotalItem") Is DBNull.Value = False) Then
                        .VlTotalItem = odDbDataReader("Vl_TotalItem")
                    Else
                        .VlTotalItem = 0
                    End If

                    If (odDbDataReader("Vl_UnitFinal") Is DBNull.Value = False) Then
                        .VlUnitFinal = odDbDataReader("Vl_UnitFinal")
                    Else
                        .VlUnitFinal = 0
                    End If

                    If (odDbDataReader("Vl_UnitNota") Is DBNull.Value = False) Then
                        .VlUnitNota = odDbDataReader("Vl_UnitNota")
                    Else
                        .VlUnitNota = 0
                    End If

                    If (odDbDataReader("Ds_Operacao") Is DBNull.Value = False) Then
                        .DsOperacao = odDbDataReader("Ds_Operacao")
                    Else
                        .DsOperacao = String.Empty
                    End If

                    If (odDbDataReader("Nm_ProdutoItem") Is DBNull.Value = False) Then
                        .NmProdutoItem = odDbDataReader("Nm_ProdutoItem")
                    Else
                        .NmProdutoItem = String.Empty
                    End If

                    ' The descriptive text columns are copied here too, so the DAL's three-key
                    ' query must return them just like the four-key one.
                    If (odDbDataReader("Fl_VendBomba") Is DBNull.Value = False) Then
                        .FlVendBomba = odDbDataReader("Fl_VendBomba")
                    Else
                        .FlVendBomba = String.Empty
                    End If

                    If (odDbDataReader("Ds_ClassificacaoFiscal") Is DBNull.Value = False) Then
                        .DsClassificacaoFiscal = odDbDataReader("Ds_ClassificacaoFiscal")
                    Else
                        .DsClassificacaoFiscal = String.Empty
                    End If

                    If (odDbDataReader("Cd_Unidade") Is DBNull.Value = False) Then
                        .CdUnidade = odDbDataReader("Cd_Unidade")
                    Else
                        .CdUnidade = String.Empty
                    End If

                    If (odDbDataReader("No_CstSaida") Is DBNull.Value = False) Then
                        .NoCstSaida = odDbDataReader("No_CstSaida")
                    Else
                        .NoCstSaida = String.Empty
                    End If

                    If (odDbDataReader("Vl_BaseCalculoCofins") Is DBNull.Value = False) Then
                        .VlBaseCalculoCofins = odDbDataReader("Vl_BaseCalculoCofins")
                    Else
                        .VlBaseCalculoCofins = 0
                    End If

                    If (odDbDataReader("Tx_AliquotaCofins") Is DBNull.Value = False) Then
                        .TxAliquotaCofins = odDbDataReader("Tx_AliquotaCofins")
                    Else
                        .TxAliquotaCofins = 0
                    End If

                    If (odDbDataReader("Vl_Cofins") Is DBNull.Value = False) Then
                        .VlCofins = odDbDataReader("Vl_Cofins")
                    Else
                        .VlCofins = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoPIS") Is DBNull.Value = False) Then
                        .VlBaseCalculoPIS = odDbDataReader("Vl_BaseCalculoPIS")
                    Else
                        .VlBaseCalculoPIS = 0
                    End If

                    If (odDbDataReader("Tx_AliquotaPIS") Is DBNull.Value = False) Then
                        .TxAliquotaPIS = odDbDataReader("Tx_AliquotaPIS")
                    Else
                        .TxAliquotaPIS = 0
                    End If

                    If (odDbDataReader("Vl_PIS") Is DBNull.Value = False) Then
                        .VlPIS = odDbDataReader("Vl_PIS")
                    Else
                        .VlPIS = 0
                    End If

                    If (odDbDataReader("Vl_BCFCPSTItem") Is DBNull.Value = False) Then
                        .VlBCFCPSTItem = odDbDataReader("Vl_BCFCPSTItem")
                    Else
                        .VlBCFCPSTItem = 0
                    End If
                    If (odDbDataReader("Tx_FCPSTItem") Is DBNull.Value = False) Then
                        .TxFCPSTItem = odDbDataReader("Tx_FCPSTItem")
                    Else
                        .TxFCPSTItem = 0
                    End If
                    If (odDbDataReader("Vl_FCPSTItem") Is DBNull.Value = False) Then
                        .VlFCPSTItem = odDbDataReader("Vl_FCPSTItem")
                    Else
                        .VlFCPSTItem = 0
                    End If
                    If (odDbDataReader("Tx_DiferencaAliquotaIcms") Is DBNull.Value = False) Then
                        .TxDiferencaAliquotaIcms = (odDbDataReader("Tx_DiferencaAliquotaIcms"))
                    Else
                        .TxDiferencaAliquotaIcms = 0
                    End If
                    If (odDbDataReader("Vl_OutrasDiferencaAliquota") Is DBNull.Value = False) Then
                        .VlOutrasDiferencaAliquota = (odDbDataReader("Vl_OutrasDiferencaAliquota"))
                    Else
                        .VlOutrasDiferencaAliquota = 0
                    End If
                    If (odDbDataReader("Vl_BaseCalculoDiferencaAliquotaICMS") Is DBNull.Value = False) Then
                        .VlBaseCalculoDiferencaAliquotaICMS = (odDbDataReader("Vl_BaseCalculoDiferencaAliquotaICMS"))
                    Else
                        .VlBaseCalculoDiferencaAliquotaICMS = 0
                    End If

                    If (odDbDataReader("No_CheckSum") Is DBNull.Value = False) Then
                        .NoCheckSum = odDbDataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ' Added only after a complete copy, as in the public method.
                LiItemNotaEntradaBO.Add(ItemNotaEntradaBO)

            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed. The caller's connection stays open for whatever work it
            ' does next.
            If Not odDbDataReader Is Nothing Then
                odDbDataReader.Close()
            End If
        End Try

        ' Returned to a caller that still holds an open connection; the list may be empty.
        Return LiItemNotaEntradaBO
    End Function

    ''' <summary>
    ''' Same zero-key guard and single-row lookup as Obter, but it runs on the caller's open
    ''' connection and neither opens nor closes it. The guard still rejects only the all-zero key;
    ''' for example, (0, 12, 0) passes.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Int32, ByRef NoEntrada As Int32, ByRef NoItem As Int32) As ItemNotaEntradaBO
        If CdPessoaUsuaria = Nothing And NoEntrada = Nothing And NoItem = Nothing Then
            Throw New Exception("Erro na consulta da ItemNotaEntrada, não foi informado o código para pesquisa")
        End If

        Dim odIItemNotaEntradaDAL As IItemNotaEntradaDAL

        odIItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL

        ' Holds Nothing until the DAL returns, so a failure in the permission check leaves no
        ' reader for Finally to close.
        Dim odDbDataReader As DbDataReader
        Dim ItemNotaEntradaBO As ItemNotaEntradaBO = Nothing

        Try

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Runs on the connection the caller opened, so inside a caller's TransactionScope the
            ' read happens in that transaction.
            odDbDataReader = odIItemNotaEntradaDAL._obter(Me.BDados, CdPessoaUsuaria, NoEntrada, NoItem)
            ' One row at most, as in Obter.
            If (odDbDataReader.Read) Then

                ItemNotaEntradaBO = New ItemNotaEntradaBO(Me.BDados)
                With ItemNotaEntradaBO

                    ' Same copy as in Obter, so a change to one must be made to the other.
                    If (odDbDataReader("Cd_Cfop") Is DBNull.Value = False) Then
                        .CdCfop = odDbDataReader("Cd_Cfop")
                    Else
                        .CdCfop = 0
                    End If

                    If (odDbDataReader("Cd_CfopItem") Is DBNull.Value = False) Then
                        .CdCfopItem = odDbDataReader("Cd_CfopItem")
                    Else
                        .CdCfopItem = String.Empty
                    End If

                    If (odDbDataReader("Cd_Kardex") Is DBNull.Value = False) Then
                        .CdKardex = odDbDataReader("Cd_Kardex")
                    Else
                        .CdKardex = 0
                    End If

                    If (odDbDataReader("Cd_Operacao") Is DBNull.Value = False) Then
                        .CdOperacao = odDbDataReader("Cd_Operacao")
                    Else
                        .CdOperacao = 0
                    End If

                    If (odDbDataReader("Cd_PessoaUsuaria") Is DBNull.Value = False) Then
                        .CdPessoaUsuaria = odDbDataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If (odDbDataReader("Cd_ProdutoItem") Is DBNull.Value = False) Then
                        .CdProdutoItem = odDbDataReader("Cd_ProdutoItem")
                    Else
                        .CdProdutoItem = 0
                    End If

                    ' Same Boolean fallback as in the other copies.
                    If (odDbDataReader("Ic_Sincronizado") Is DBNull.Value = False) Then
                        .IcSincronizado = odDbDataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If (odDbDataReader("No_CstPisCofins") Is DBNull.Value = False) Then
                        .NoCstPisCofins = odDbDataReader("No_CstPisCofins")
                    Else
                        .NoCstPisCofins = 0
                    End If

                    If (odDbDataReader("No_Entrada") Is DBNull.Value = False) Then
                        .NoEntrada = odDbDataReader("No_Entrada")
                    Else
                        .NoEntrada = 0
                    End If

                    If (odDbDataReader("No_Item") Is DBNull.Value = False) Then
                        .NoItem = odDbDataReader("No_Item")
                    Else
                        .NoItem = 0
                    End If

                    If (odDbDataReader("No_NaturezaReceita") Is DBNull.Value = False) Then
                        .NoNaturezaReceita = odDbDataReader("No_NaturezaReceita")
                    Else
                        .NoNaturezaReceita = 0
                    End If

                    If (odDbDataReader("No_SitTributaria") Is DBNull.Value = False) Then
                        .NoSitTributaria = odDbDataReader("No_SitTributaria")
                    Else
                        .NoSitTributaria = String.Empty
                    End If

                    If (odDbDataReader("Qt_UnidadeItem") Is DBNull.Value = False) Then
                        .QtUnidadeItem = odDbDataReader("Qt_UnidadeItem")
                    Else
                        .QtUnidadeItem = 0.0
                    End If

                    If (odDbDataReader("Tx_DescontoItem") Is DBNull.Value = False) Then
                        .TxDescontoItem = odDbDataReader("Tx_DescontoItem")
                    Else
                        .TxDescontoItem = 0
                    End If

                    If (odDbDataReader("Tx_Icms") Is DBNull.Value = False) Then
                        .TxIcms = odDbDataReader("Tx_Icms")
                    Else
                        .TxIcms = 0
                    End If

                    If (odDbDataReader("Tx_IcmsRegistroEntrada") Is DBNull.Value = False) Then
                        .TxIcmsRegistroEntrada = odDbDataReader("Tx_IcmsRegistroEntrada")
                    Else
                        .TxIcmsRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Tx_IPI") Is DBNull.Value = False) Then
                        .TxIPI = odDbDataReader("Tx_IPI")
                    Else
                        .TxIPI = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoIcms") Is DBNull.Value = False) Then
                        .VlBaseCalculoIcms = odDbDataReader("Vl_BaseCalculoIcms")
                    Else
                        .VlBaseCalculoIcms = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoICMSRegistroEntrada") Is DBNull.Value = False) Then
                        .VlBaseCalculoICMSRegistroEntrada = odDbDataReader("Vl_BaseCalculoICMSRegistroEntrada")
                    Else
                        .VlBaseCalculoICMSRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoIcmsSt") Is DBNull.Value = False) Then
                        .VlBaseCalculoIcmsSt = odDbDataReader("Vl_BaseCalculoIcmsSt")
                    Else
                        .VlBaseCalculoIcmsSt = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoIcmsStAnterior") Is DBNull.Value = False) Then
                        .VlBaseCalculoIcmsStAnterior = odDbDataReader("Vl_BaseCalculoIcmsStAnterior")
                    Else
                        .VlBaseCalculoIcmsStAnterior = 0
                    End If

                    If (odDbDataReader("Vl_BCCofins") Is DBNull.Value = False) Then
                        .VlBCCofins = odDbDataReader("Vl_BCCofins")
                    Else
                        .VlBCCofins = 0
                    End If

                    If (odDbDataReader("Vl_BCPis") Is DBNull.Value = False) Then
                        .VlBCPis = odDbDataReader("Vl_BCPis")
                    Else
                        .VlBCPis = 0
                    End If

                    If (odDbDataReader("Vl_CredIcms") Is DBNull.Value = False) Then
                        .VlCredIcms = odDbDataReader("Vl_CredIcms")
                    Else
                        .VlCredIcms = 0
                    End If

                    If (odDbDataReader("Vl_DescontoItem") Is DBNull.Value = False) Then
                        .VlDescontoItem = odDbDataReader("Vl_DescontoItem")
                    Else
                        .VlDescontoItem = 0
                    End If

                    If (odDbDataReader("Vl_Despesas") Is DBNull.Value = False) Then
                        .VlDespesas = odDbDataReader("Vl_Despesas")
                    Else
                        .VlDespesas = 0
                    End If

                    If (odDbDataReader("Vl_DespesaTotal") Is DBNull.Value = False) Then
                        .VlDespesaTotal = odDbDataReader("Vl_DespesaTotal")
                    Else
                        .VlDespesaTotal = 0
                    End If

                    If (odDbDataReader("Vl_Frete") Is DBNull.Value = False) Then
                        .VlFrete = odDbDataReader("Vl_Frete")
                    Else
                        .VlFrete = 0
                    End If

                    If (odDbDataReader("Vl_IcmsStAnterior") Is DBNull.Value = False) Then
                        .VlIcmsStAnterior = odDbDataReader("Vl_IcmsStAnterior")
                    Else
                        .VlIcmsStAnterior = 0
                    End If

                    If (odDbDataReader("Vl_IcmsSTItem") Is DBNull.Value = False) Then
                        .VlIcmsSTItem = odDbDataReader("Vl_IcmsSTItem")
                    Else
                        .VlIcmsSTItem = 0
                    End If

                    If (odDbDataReader("Vl_IpiItem") Is DBNull.Value = False) Then
                        .VlIpiItem = odDbDataReader("Vl_IpiItem")
                    Else
                        .VlIpiItem = 0
                    End If

                    If (odDbDataReader("Vl_IsentasOuNaoTributadaRegistroEntrada") Is DBNull.Value = False) Then
                        .VlIsentasOuNaoTributadaRegistroEntrada = odDbDataReader("Vl_IsentasOuNaoTributadaRegistroEntrada")
                    Else
                        .VlIsentasOuNaoTributadaRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Vl_OutrasRegistroEntrada") Is DBNull.Value = False) Then
                        .VlOutrasRegistroEntrada = odDbDataReader("Vl_OutrasRegistroEntrada")
                    Else
                        .VlOutrasRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Vl_RateioAcrescimoGeral") Is DBNull.Value = False) Then
                        .VlRateioAcrescimoGeral = odDbDataReader("Vl_RateioAcrescimoGeral")
                    Else
                        .VlRateioAcrescimoGeral = 0
                    End If

                    If (odDbDataReader("Vl_RateioDescontoGeral") Is DBNull.Value = False) Then
                        .VlRateioDescontoGeral = odDbDataReader("Vl_RateioDescontoGeral")
                    Else
                        .VlRateioDescontoGeral = 0
                    End If

                    If (odDbDataReader("Vl_TotalItem") Is DBNull.Value = False) Then
                        .VlTotalItem = odDbDataReader("Vl_TotalItem")
                    Else
                        .VlTotalItem = 0
                    End If

                    If (odDbDataReader("Vl_UnitFinal") Is DBNull.Value = False) Then
                        .VlUnitFinal = odDbDataReader("Vl_UnitFinal")
                    Else
                        .VlUnitFinal = 0
                    End If

                    If (odDbDataReader("Vl_UnitNota") Is DBNull.Value = False) Then
                        .VlUnitNota = odDbDataReader("Vl_UnitNota")
                    Else
                        .VlUnitNota = 0
                    End If

                    If (odDbDataReader("Ds_Operacao") Is DBNull.Value = False) Then
                        .DsOperacao = odDbDataReader("Ds_Operacao")
                    Else
                        .DsOperacao = String.Empty
                    End If

                    If (odDbDataReader("Nm_ProdutoItem") Is DBNull.Value = False) Then
                        .NmProdutoItem = odDbDataReader("Nm_ProdutoItem")
                    Else
                        .NmProdutoItem = String.Empty
                    End If

                    If (odDbDataReader("Fl_VendBomba") Is DBNull.Value = False) Then
                        .FlVendBomba = odDbDataReader("Fl_VendBomba")
                    Else
                        .FlVendBomba = String.Empty
                    End If

                    If (odDbDataReader("Ds_ClassificacaoFiscal") Is DBNull.Value = False) Then
                        .DsClassificacaoFiscal = odDbDataReader("Ds_ClassificacaoFiscal")
                    Else
                        .DsClassificacaoFiscal = String.Empty
                    End If

                    If (odDbDataReader("Cd_Unidade") Is DBNull.Value = False) Then
                        .CdUnidade = odDbDataReader("Cd_Unidade")
                    Else
                        .CdUnidade = String.Empty
                    End If

                    If (odDbDataReader("No_CstSaida") Is DBNull.Value = False) Then
                        .NoCstSaida = odDbDataReader("No_CstSaida")
                    Else
                        .NoCstSaida = String.Empty
                    End If

                    If (odDbDataReader("Vl_BaseCalculoCofins") Is DBNull.Value = False) Then
                        .VlBaseCalculoCofins = odDbDataReader("Vl_BaseCalculoCofins")
                    Else
                        .VlBaseCalculoCofins = 0
                    End If

                    If (odDbDataReader("Tx_AliquotaCofins") Is DBNull.Value = False) Then
                        .TxAliquotaCofins = odDbDataReader("Tx_AliquotaCofins")
                    Else
                        .TxAliquotaCofins = 0
                    End If

                    If (odDbDataReader("Vl_Cofins") Is DBNull.Value = False) Then
                        .VlCofins = odDbDataReader("Vl_Cofins")
                    Else
                        .VlCofins = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoPIS") Is DBNull.Value = False) Then
                        .VlBaseCalculoPIS = odDbDataReader("Vl_BaseCalculoPIS")
                    Else
                        .VlBaseCalculoPIS = 0
                    End If

                    If (odDbDataReader("Tx_AliquotaPIS") Is DBNull.Value = False) Then
                        .TxAliquotaPIS = odDbDataReader("Tx_AliquotaPIS")
                    Else
                        .TxAliquotaPIS = 0
                    End If

                    If (odDbDataReader("Vl_PIS") Is DBNull.Value = False) Then
                        .VlPIS = odDbDataReader("Vl_PIS")
                    Else
                        .VlPIS = 0
                    End If

                    If (odDbDataReader("Vl_BCFCPSTItem") Is DBNull.Value = False) Then
                        .VlBCFCPSTItem = odDbDataReader("Vl_BCFCPSTItem")
                    Else
                        .VlBCFCPSTItem = 0
                    End If
                    If (odDbDataReader("Tx_FCPSTItem") Is DBNull.Value = False) Then
                        .TxFCPSTItem = odDbDataReader("Tx_FCPSTItem")
                    Else
                        .TxFCPSTItem = 0
                    End If
                    If (odDbDataReader("Vl_FCPSTItem") Is DBNull.Value = False) Then
                        .VlFCPSTItem = odDbDataReader("Vl_FCPSTItem")
                    Else
                        .VlFCPSTItem = 0
                    End If
                    If (odDbDataReader("Tx_DiferencaAliquotaIcms") Is DBNull.Value = False) Then
                        .TxDiferencaAliquotaIcms = (odDbDataReader("Tx_DiferencaAliquotaIcms"))
                    Else
                        .TxDiferencaAliquotaIcms = 0
                    End If
                    If (odDbDataReader("Vl_OutrasDiferencaAliquota") Is DBNull.Value = False) Then
                        .VlOutrasDiferencaAliquota = (odDbDataReader("Vl_OutrasDiferencaAliquota"))
                    Else
                        .VlOutrasDiferencaAliquota = 0
                    End If
                    If (odDbDataReader("Vl_BaseCalculoDiferencaAliquotaICMS") Is DBNull.Value = False) Then
                        .VlBaseCalculoDiferencaAliquotaICMS = (odDbDataReader("Vl_BaseCalculoDiferencaAliquotaICMS"))
                    Else
                        .VlBaseCalculoDiferencaAliquotaICMS = 0
                    End If

                    If (odDbDataReader("No_CheckSum") Is DBNull.Value = False) Then
                        .NoCheckSum = odDbDataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally

            ' Only the reader is released, and the connection stays with the caller.
            If Not odDbDataReader Is Nothing Then
                odDbDataReader.Close()
            End If
        End Try

        ' Nothing when no row matched.
        Return ItemNotaEntradaBO
    End Function

    ''' <summary>
    ''' Saves every item in the list whose FoiAtualizado is True, all inside one new transaction.
    ''' The permission check uses a short-lived connection that is closed again before the
    ''' TransactionScope starts, and the connection is reopened inside the scope so it enlists in
    ''' the new ambient transaction. An exception from any _salvar means Complete is never reached,
    ''' and disposing the scope rolls back every item. An empty list, or one with no changed items,
    ''' completes a transaction that wrote nothing.
    ''' </summary>
    Public Sub Salvar(ByRef ItemNotaEntradaBO As List(Of ItemNotaEntradaBO))
        Try
            Me.BDados.AbrirConexao()

            ' The 'Alterar' name is used for saving; it is one of the names _acessoPermitido
            ' accepts.
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed here so the reopen at the next step happens inside the scope. A connection
            ' opened before a TransactionScope does not enlist in it.
            Me.BDados.FecharConexao()
            ' RequiresNew starts a separate transaction even when the caller is already inside
            ' one. This save therefore commits or rolls back independently of any surrounding
            ' scope.
            Using Scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each _ItemNotaEntradaBO As ItemNotaEntradaBO In ItemNotaEntradaBO
                    ' Items whose FoiAtualizado is False are skipped and not written at all.
                    If _ItemNotaEntradaBO.FoiAtualizado Then
                        ' DefinirBDados must come before _salvar so the BO writes through the
                        ' connection opened inside this scope.
                        _ItemNotaEntradaBO.DefinirBDados(Me.BDados)
                        _ItemNotaEntradaBO._salvar()
                    End If
                Next
                ' Marks the transaction for commit. It is reached only when every item saved
                ' without an exception.
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope is disposed and closes the connection whether the transaction
            ' committed, rolled back or never started.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of Salvar. It uses the same permission check and the same reopen inside a
    ''' RequiresNew scope with commit on Complete, but it saves the item whether or not
    ''' FoiAtualizado is set.
    ''' </summary>
    Public Sub Salvar(ByRef ItemNotaEntradaBO As ItemNotaEntradaBO)
        Try
            Me.BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed so that the next open enlists in the scope created on the following line.
            Me.BDados.FecharConexao()
            Using Scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Binds the item to the scoped connection before _salvar runs.
                ItemNotaEntradaBO.DefinirBDados(Me.BDados)
                ItemNotaEntradaBO._salvar()
                ' Without this call, disposing the scope rolls back the save.
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty BO bound to this object's BDados after checking the 'Alterar' permission.
    ''' The connection is opened only for that check, and Finally closes it after the return value
    ''' is built, so the BO comes back with the connection closed.
    ''' </summary>
    Public Function Novo() As ItemNotaEntradaBO
        Try
            Me.BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The new BO gets BDados at construction, so a later Incluir or Salvar only rebinds
            ' the same instance.
            Return New ItemNotaEntradaBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one item through the BO's own _incluir and returns the Int32 it produces. Unlike
    ''' Salvar and Excluir, it opens no TransactionScope, so the insert joins a transaction only if
    ''' the caller has an ambient one when the connection opens.
    ''' </summary>
    Public Function Incluir(ByRef ItemNotaEntrada As ItemNotaEntradaBO) As Int32
        Dim cdItemNotaEntrada As Int32
        Try
            Me.BDados.AbrirConexao()

            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' The item must be bound to this connection before _incluir, since the BO writes
            ' through whatever BancoDeDados it was given.
            ItemNotaEntrada.DefinirBDados(Me.BDados)
            ' The value comes from the BO; this method only passes it on.
            cdItemNotaEntrada = ItemNotaEntrada._incluir()
            Return cdItemNotaEntrada
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one item through _alterar on the same connection used for the permission check,
    ''' without a scope of its own. It joins a transaction only if the caller already has one.
    ''' </summary>
    Public Sub Alterar(ByRef ItemNotaEntrada As ItemNotaEntradaBO)
        Try
            Me.BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Binding before _alterar makes the update use this object's connection even if the BO
            ' came from another BP.
            ItemNotaEntrada.DefinirBDados(Me.BDados)
            ItemNotaEntrada._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list inside one new transaction. A failure on any item rolls back
    ''' every deletion made so far in this call, and permission for 'Excluir' is checked before any
    ''' row is touched.
    ''' </summary>
    Public Sub Excluir(ByRef ItemNotaEntradaBO As List(Of ItemNotaEntradaBO), _
                           Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed so the connection reopens inside the new scope and enlists in it.
            Me.BDados.FecharConexao()
            Using Scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Every item in the list is deleted; unlike Salvar, there is no change-flag
                ' filter.
                For Each _ItemNotaEntradaBO As ItemNotaEntradaBO In ItemNotaEntradaBO
                    ' Each BO is rebound to the scoped connection before _excluir, whatever
                    ' connection it was read with.
                    _ItemNotaEntradaBO.DefinirBDados _
                    (Me.BDados)
                    _ItemNotaEntradaBO._excluir()
                Next
                ' Commit happens only after the last deletion succeeded. An empty list commits a
                ' transaction that deleted nothing.
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the scope has committed or rolled back.
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item delete with the same permission check, reopen inside a RequiresNew scope and
    ''' commit on Complete as the list form.
    ''' </summary>
    Public Sub Excluir(ByRef ItemNotaEntradaBO As ItemNotaEntradaBO, _
                           Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using Scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' Opened inside the scope so _excluir runs in the new transaction.
                Me.BDados.AbrirConexao()
                ItemNotaEntradaBO.DefinirBDados _
                (Me.BDados)
                ItemNotaEntradaBO._excluir()
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Decides access by method name. It first loads the current user as a UsuarioBO through
    ''' Contexto using this object's user and connection, so BDados must be open, and any error from
    ''' that lookup reaches the caller. The Select then returns True for the five names it knows.
    ''' Any other name throws rather than returning False, so callers of this method see either True
    ''' or an exception.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim lgAcessoPermitido As Boolean = False

        Dim odUsuarioBO As UsuarioBO

        odUsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' The match is exact and case-sensitive under the default Option Compare Binary. The fifth
        ' accepted name is spelled 'Impremir', so a caller passing 'Imprimir' reaches Case Else.
        Select Case dsMetodo
            Case "Consultar"
                lgAcessoPermitido = True
            Case "Incluir"
                lgAcessoPermitido = True
            Case "Alterar"
                lgAcessoPermitido = True
            Case "Excluir"
                lgAcessoPermitido = True
            Case "Impremir"
                lgAcessoPermitido = True
            Case Else
                ' The message embeds the unknown name followed by a support hint. For dsMetodo
                ' 'Imprimir', the text ends with 'Imprimir procure o suporte técnico'.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return lgAcessoPermitido

    End Function

    ''' <summary>
    ''' Lists the items the DAL selects by company and closing date, mapped with the full column
    ''' set. Unlike Consultar, it neither opens nor closes the connection, so BDados must already be
    ''' open when it is called, and Finally closes only the reader.
    ''' </summary>
    Public Function ItemNotaEntradaSemKardex(ByVal CdPessoaUsuaria As Integer, ByVal DtFechamento As Date) As List(Of ItemNotaEntradaBO)
        Dim odIItemNotaEntradaDAL As IItemNotaEntradaDAL

        odIItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL

        Dim odDbDataReader As DbDataReader = Nothing
        Dim LiItemNotaEntradaBO As New List(Of ItemNotaEntradaBO)

        Try

            ' The user lookup inside this check runs on the caller's connection, as does the query
            ' that follows.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The closing date is passed to the DAL unchanged, and the query there decides how it
            ' filters.
            odDbDataReader = odIItemNotaEntradaDAL._itemNotaEntradaSemKardex(Me.BDados, CdPessoaUsuaria, DtFechamento)
            While odDbDataReader.Read

                Dim ItemNotaEntradaBO As New ItemNotaEntradaBO(Me.BDados)
                With ItemNotaEntradaBO

                    ' The same full copy used in Consultar, so these BOs carry every property,
                    ' including Cd_Kardex, which is 0 when the column is NULL.
                    If (odDbDataReader("Cd_Cfop") Is DBNull.Value = False) Then
                        .CdCfop = odDbDataReader("Cd_Cfop")
                    Else
                        .CdCfop = 0
                    End If

                    If (odDbDataReader("Cd_CfopItem") Is DBNull.Value = False) Then
                        .CdCfopItem = odDbDataReader("Cd_CfopItem")
                    Else
                        .CdCfopItem = String.Empty
                    End If

                    If (odDbDataReader("Cd_Kardex") Is DBNull.Value = False) Then
                        .CdKardex = odDbDataReader("Cd_Kardex")
                    Else
                        .CdKardex = 0
                    End If

                    If (odDbDataReader("Cd_Operacao") Is DBNull.Value = False) Then
                        .CdOperacao = odDbDataReader("Cd_Operacao")
                    Else
                        .CdOperacao = 0
                    End If

                    If (odDbDataReader("Cd_PessoaUsuaria") Is DBNull.Value = False) Then
                        .CdPessoaUsuaria = odDbDataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If (odDbDataReader("Cd_ProdutoItem") Is DBNull.Value = False) Then
                        .CdProdutoItem = odDbDataReader("Cd_ProdutoItem")
                    Else
                        .CdProdutoItem = 0
                    End If

                    If (odDbDataReader("Ic_Sincronizado") Is DBNull.Value = False) Then
                        .IcSincronizado = odDbDataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If (odDbDataReader("No_CstPisCofins") Is DBNull.Value = False) Then
                        .NoCstPisCofins = odDbDataReader("No_CstPisCofins")
                    Else
                        .NoCstPisCofins = 0
                    End If

                    If (odDbDataReader("No_Entrada") Is DBNull.Value = False) Then
                        .NoEntrada = odDbDataReader("No_Entrada")
                    Else
                        .NoEntrada = 0
                    End If

                    If (odDbDataReader("No_Item") Is DBNull.Value = False) Then
                        .NoItem = odDbDataReader("No_Item")
                    Else
                        .NoItem = 0
                    End If

                    If (odDbDataReader("No_NaturezaReceita") Is DBNull.Value = False) Then
                        .NoNaturezaReceita = odDbDataReader("No_NaturezaReceita")
                    Else
                        .NoNaturezaReceita = 0
                    End If

                    If (odDbDataReader("No_SitTributaria") Is DBNull.Value = False) Then
                        .NoSitTributaria = odDbDataReader("No_SitTributaria")
                    Else
                        .NoSitTributaria = String.Empty
                    End If

                    If (odDbDataReader("Qt_UnidadeItem") Is DBNull.Value = False) Then
                        .QtUnidadeItem = odDbDataReader("Qt_UnidadeItem")
                    Else
                        .QtUnidadeItem = 0.0
                    End If

                    If (odDbDataReader("Tx_DescontoItem") Is DBNull.Value = False) Then
                        .TxDescontoItem = odDbDataReader("Tx_DescontoItem")
                    Else
                        .TxDescontoItem = 0
                    End If

                    If (odDbDataReader("Tx_Icms") Is DBNull.Value = False) Then
                        .TxIcms = odDbDataReader("Tx_Icms")
                    Else
                        .TxIcms = 0
                    End If

                    If (odDbDataReader("Tx_IcmsRegistroEntrada") Is DBNull.Value = False) Then
                        .TxIcmsRegistroEntrada = odDbDataReader("Tx_IcmsRegistroEntrada")
                    Else
                        .TxIcmsRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Tx_IPI") Is DBNull.Value = False) Then
                        .TxIPI = odDbDataReader("Tx_IPI")
                    Else
                        .TxIPI = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoIcms") Is DBNull.Value = False) Then
                        .VlBaseCalculoIcms = odDbDataReader("Vl_BaseCalculoIcms")
                    Else
                        .VlBaseCalculoIcms = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoICMSRegistroEntrada") Is DBNull.Value = False) Then
                        .VlBaseCalculoICMSRegistroEntrada = odDbDataReader("Vl_BaseCalculoICMSRegistroEntrada")
                    Else
                        .VlBaseCalculoICMSRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoIcmsSt") Is DBNull.Value = False) Then
                        .VlBaseCalculoIcmsSt = odDbDataReader("Vl_BaseCalculoIcmsSt")
                    Else
                        .VlBaseCalculoIcmsSt = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoIcmsStAnterior") Is DBNull.Value = False) Then
                        .VlBaseCalculoIcmsStAnterior = odDbDataReader("Vl_BaseCalculoIcmsStAnterior")
                    Else
                        .VlBaseCalculoIcmsStAnterior = 0
                    End If

                    If (odDbDataReader("Vl_BCCofins") Is DBNull.Value = False) Then
                        .VlBCCofins = odDbDataReader("Vl_BCCofins")
                    Else
                        .VlBCCofins = 0
                    End If

                    If (odDbDataReader("Vl_BCPis") Is DBNull.Value = False) Then
                        .VlBCPis = odDbDataReader("Vl_BCPis")
                    Else
                        .VlBCPis = 0
                    End If

                    If (odDbDataReader("Vl_CredIcms") Is DBNull.Value = False) Then
                        .VlCredIcms = odDbDataReader("Vl_CredIcms")
                    Else
                        .VlCredIcms = 0
                    End If

                    If (odDbDataReader("Vl_DescontoItem") Is DBNull.Value = False) Then
                        .VlDescontoItem = odDbDataReader("Vl_DescontoItem")
                    Else
                        .VlDescontoItem = 0
                    End If

                    If (odDbDataReader("Vl_Despesas") Is DBNull.Value = False) Then
                        .VlDespesas = odDbDataReader("Vl_Despesas")
                    Else
                        .VlDespesas = 0
                    End If

                    If (odDbDataReader("Vl_DespesaTotal") Is DBNull.Value = False) Then
                        .VlDespesaTotal = odDbDataReader("Vl_DespesaTotal")
                    Else
                        .VlDespesaTotal = 0
                    End If

                    If (odDbDataReader("Vl_Frete") Is DBNull.Value = False) Then
                        .VlFrete = odDbDataReader("Vl_Frete")
                    Else
                        .VlFrete = 0
                    End If

                    If (odDbDataReader("Vl_IcmsStAnterior") Is DBNull.Value = False) Then
                        .VlIcmsStAnterior = odDbDataReader("Vl_IcmsStAnterior")
                    Else
                        .VlIcmsStAnterior = 0
                    End If

                    If (odDbDataReader("Vl_IcmsSTItem") Is DBNull.Value = False) Then
                        .VlIcmsSTItem = odDbDataReader("Vl_IcmsSTItem")
                    Else
                        .VlIcmsSTItem = 0
                    End If

                    If (odDbDataReader("Vl_IpiItem") Is DBNull.Value = False) Then
                        .VlIpiItem = odDbDataReader("Vl_IpiItem")
                    Else
                        .VlIpiItem = 0
                    End If

                    If (odDbDataReader("Vl_IsentasOuNaoTributadaRegistroEntrada") Is DBNull.Value = False) Then
                        .VlIsentasOuNaoTributadaRegistroEntrada = odDbDataReader("Vl_IsentasOuNaoTributadaRegistroEntrada")
                    Else
                        .VlIsentasOuNaoTributadaRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Vl_OutrasRegistroEntrada") Is DBNull.Value = False) Then
                        .VlOutrasRegistroEntrada = odDbDataReader("Vl_OutrasRegistroEntrada")
                    Else
                        .VlOutrasRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Vl_RateioAcrescimoGeral") Is DBNull.Value = False) Then
                        .VlRateioAcrescimoGeral = odDbDataReader("Vl_RateioAcrescimoGeral")
                    Else
                        .VlRateioAcrescimoGeral = 0
                    End If

                    If (odDbDataReader("Vl_RateioDescontoGeral") Is DBNull.Value = False) Then
                        .VlRateioDescontoGeral = odDbDataReader("Vl_RateioDescontoGeral")
                    Else
                        .VlRateioDescontoGeral = 0
                    End If

                    If (odDbDataReader("Vl_TotalItem") Is DBNull.Value = False) Then
                        .VlTotalItem = odDbDataReader("Vl_TotalItem")
                    Else
                        .VlTotalItem = 0
                    End If

                    If (odDbDataReader("Vl_UnitFinal") Is DBNull.Value = False) Then
                        .VlUnitFinal = odDbDataReader("Vl_UnitFinal")
                    Else
                        .VlUnitFinal = 0
                    End If

                    If (odDbDataReader("Vl_UnitNota") Is DBNull.Value = False) Then
                        .VlUnitNota = odDbDataReader("Vl_UnitNota")
                    Else
                        .VlUnitNota = 0
                    End If

                    If (odDbDataReader("Ds_Operacao") Is DBNull.Value = False) Then
                        .DsOperacao = odDbDataReader("Ds_Operacao")
                    Else
                        .DsOperacao = String.Empty
                    End If

                    If (odDbDataReader("Nm_ProdutoItem") Is DBNull.Value = False) Then
                        .NmProdutoItem = odDbDataReader("Nm_ProdutoItem")
                    Else
                        .NmProdutoItem = String.Empty
                    End If

                    If (odDbDataReader("Fl_VendBomba") Is DBNull.Value = False) Then
                        .FlVendBomba = odDbDataReader("Fl_VendBomba")
                    Else
                        .FlVendBomba = String.Empty
                    End If

                    If (odDbDataReader("Ds_ClassificacaoFiscal") Is DBNull.Value = False) Then
                        .DsClassificacaoFiscal = odDbDataReader("Ds_ClassificacaoFiscal")
                    Else
                        .DsClassificacaoFiscal = String.Empty
                    End If

                    If (odDbDataReader("Cd_Unidade") Is DBNull.Value = False) Then
                        .CdUnidade = odDbDataReader("Cd_Unidade")
                    Else
                        .CdUnidade = String.Empty
                    End If

                    If (odDbDataReader("No_CstSaida") Is DBNull.Value = False) Then
                        .NoCstSaida = odDbDataReader("No_CstSaida")
                    Else
                        .NoCstSaida = String.Empty
                    End If

                    If (odDbDataReader("Vl_BaseCalculoCofins") Is DBNull.Value = False) Then
                        .VlBaseCalculoCofins = odDbDataReader("Vl_BaseCalculoCofins")
                    Else
                        .VlBaseCalculoCofins = 0
                    End If

                    If (odDbDataReader("Tx_AliquotaCofins") Is DBNull.Value = False) Then
                        .TxAliquotaCofins = odDbDataReader("Tx_AliquotaCofins")
                    Else
                        .TxAliquotaCofins = 0
                    End If

                    If (odDbDataReader("Vl_Cofins") Is DBNull.Value = False) Then
                        .VlCofins = odDbDataReader("Vl_Cofins")
                    Else
                        .VlCofins = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoPIS") Is DBNull.Value = False) Then
                        .VlBaseCalculoPIS = odDbDataReader("Vl_BaseCalculoPIS")
                    Else
                        .VlBaseCalculoPIS = 0
                    End If

                    If (odDbDataReader("Tx_AliquotaPIS") Is DBNull.Value = False) Then
                        .TxAliquotaPIS = odDbDataReader("Tx_AliquotaPIS")
                    Else
                        .TxAliquotaPIS = 0
                    End If

                    If (odDbDataReader("Vl_PIS") Is DBNull.Value = False) Then
                        .VlPIS = odDbDataReader("Vl_PIS")
                    Else
                        .VlPIS = 0
                    End If

                    ' The FCP-ST and rate-difference columns must be present in this query's
                    ' result too, or the indexer throws.
                    If (odDbDataReader("Vl_BCFCPSTItem") Is DBNull.Value = False) Then
                        .VlBCFCPSTItem = odDbDataReader("Vl_BCFCPSTItem")
                    Else
                        .VlBCFCPSTItem = 0
                    End If
                    If (odDbDataReader("Tx_FCPSTItem") Is DBNull.Value = False) Then
                        .TxFCPSTItem = odDbDataReader("Tx_FCPSTItem")
                    Else
                        .TxFCPSTItem = 0
                    End If
                    If (odDbDataReader("Vl_FCPSTItem") Is DBNull.Value = False) Then
                        .VlFCPSTItem = odDbDataReader("Vl_FCPSTItem")
                    Else
                        .VlFCPSTItem = 0
                    End If
                    If (odDbDataReader("Tx_DiferencaAliquotaIcms") Is DBNull.Value = False) Then
                        .TxDiferencaAliquotaIcms = (odDbDataReader("Tx_DiferencaAliquotaIcms"))
                    Else
                        .TxDiferencaAliquotaIcms = 0
                    End If
                    If (odDbDataReader("Vl_OutrasDiferencaAliquota") Is DBNull.Value = False) Then
                        .VlOutrasDiferencaAliquota = (odDbDataReader("Vl_OutrasDiferencaAliquota"))
                    Else
                        .VlOutrasDiferencaAliquota = 0
                    End If
                    If (odDbDataReader("Vl_BaseCalculoDiferencaAliquotaICMS") Is DBNull.Value = False) Then
                        .VlBaseCalculoDiferencaAliquotaICMS = (odDbDataReader("Vl_BaseCalculoDiferencaAliquotaICMS"))
                    Else
                        .VlBaseCalculoDiferencaAliquotaICMS = 0
                    End If

                    If (odDbDataReader("No_CheckSum") Is DBNull.Value = False) Then
                        .NoCheckSum = odDbDataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ' Each item is added only after every column has been copied.
                LiItemNotaEntradaBO.Add(ItemNotaEntradaBO)

            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection stays open for the caller, and only the reader is released.
            If Not odDbDataReader Is Nothing Then
                odDbDataReader.Close()
            End If
        End Try

        Return LiItemNotaEntradaBO
    End Function

    ''' <summary>
    ''' Reads the items of one entry but fills only four text columns. Every other property keeps
    ''' whatever ItemNotaEntradaBO's constructor sets. The method opens and closes the connection
    ''' itself and, unlike the other queries, runs no permission check. Finally closes the reader
    ''' before the connection.
    ''' </summary>
    Public Function ConsultarItemNotaEntradaVlUnitNota(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As List(Of ItemNotaEntradaBO)
        Dim odIItemNotaEntradaDAL As IItemNotaEntradaDAL

        odIItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL

        ' Holds Nothing until the DAL returns, so if the query throws, Finally skips Close and
        ' still closes the connection.
        Dim odDbDataReader As DbDataReader
        Dim LiItemNotaEntradaBO As New List(Of ItemNotaEntradaBO)

        Try
            Me.BDados.AbrirConexao()
            ' The DAL query only needs to return the four text columns read below. Other columns
            ' it returns are ignored.
            odDbDataReader = odIItemNotaEntradaDAL._consultarItemNotaEntradaVlUnitNota(Me.BDados, CdPessoaUsuaria, NoEntrada)
            While odDbDataReader.Read

                Dim ItemNotaEntradaBO As New ItemNotaEntradaBO(Me.BDados)

                With ItemNotaEntradaBO
                    ' Same DBNull-to-String.Empty fallback as in the full copies, so these four
                    ' properties are never Nothing.
                    If (odDbDataReader("Ds_Operacao") Is DBNull.Value = False) Then
                        .DsOperacao = odDbDataReader("Ds_Operacao")
                    Else
                        .DsOperacao = String.Empty
                    End If
                    If (odDbDataReader("Nm_ProdutoItem") Is DBNull.Value = False) Then
                        .NmProdutoItem = odDbDataReader("Nm_ProdutoItem")
                    Else
                        .NmProdutoItem = String.Empty
                    End If
                    If (odDbDataReader("Fl_VendBomba") Is DBNull.Value = False) Then
                        .FlVendBomba = odDbDataReader("Fl_VendBomba")
                    Else
                        .FlVendBomba = String.Empty
                    End If
                    If (odDbDataReader("Ds_ClassificacaoFiscal") Is DBNull.Value = False) Then
                        .DsClassificacaoFiscal = odDbDataReader("Ds_ClassificacaoFiscal")
                    Else
                        .DsClassificacaoFiscal = String.Empty
                    End If
                End With

                LiItemNotaEntradaBO.Add(ItemNotaEntradaBO)

            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not odDbDataReader Is Nothing Then
                odDbDataReader.Close()
            End If
            ' The connection is closed last, after the reader has released it.
            Me.BDados.FecharConexao()
        End Try

        Return LiItemNotaEntradaBO
    End Function

    ''' <summary>
    ''' Public wrapper that opens the connection, delegates to _obterNoItemNotaEntrada and closes
    ''' the connection in Finally. Finally runs after the return value is computed, so the number is
    ''' returned with the connection already closed. No permission check is made.
    ''' </summary>
    Public Function ObterNoItemNotaEntrada(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As Integer
        Try
            Me.BDados.AbrirConexao()

            Return _obterNoItemNotaEntrada(CdPessoaUsuaria, NoEntrada)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Opens the connection around _notaEntradaTemCombustivel and closes it in Finally; the Boolean
    ''' is passed through unchanged.
    ''' </summary>
    Public Function NotaEntradaTemCombustivel(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As Boolean
        Try
            Me.BDados.AbrirConexao()

            Return _notaEntradaTemCombustivel(CdPessoaUsuaria, NoEntrada)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Opens the connection around _itensAgrupadoPorCombustivel and returns its list with the
    ''' connection closed.
    ''' </summary>
    Public Function ItensAgrupadoPorCombustivel(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As List(Of ItemNotaEntradaBO)
        Try
            Me.BDados.AbrirConexao()

            Return _itensAgrupadoPorCombustivel(CdPessoaUsuaria, NoEntrada)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Opens the connection around _itens. The reader that _itens uses is closed inside it, before
    ''' this Finally closes the connection.
    ''' </summary>
    Public Function Itens(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As List(Of ItemNotaEntradaBO)
        Try
            Me.BDados.AbrirConexao()

            Return _itens(CdPessoaUsuaria, NoEntrada)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Opens the connection around _existeRateioFreteCRTCNosItens and returns its Boolean.
    ''' </summary>
    Public Function ExisteRateioFreteCRTCNosItens(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As Boolean
        Try
            Me.BDados.AbrirConexao()

            Return _existeRateioFreteCRTCNosItens(CdPessoaUsuaria, NoEntrada)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Public but underscore-named: it asks the DAL directly on the current connection without
    ''' opening anything. Called on its own, it therefore needs BDados open, while
    ''' NotaEntradaTemCombustivel is the wrapper that opens it.
    ''' </summary>
    Public Function _notaEntradaTemCombustivel(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As Boolean
        Dim odIItemNotaEntradaDAL As IItemNotaEntradaDAL

        odIItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL

        Return odIItemNotaEntradaDAL._notaEntradaTemCombustivel(Me.BDados, CdPessoaUsuaria, NoEntrada)
    End Function

    ''' <summary>
    ''' Hands the update for one entry straight to the DAL's _atualizarPrecoFinalNoBanco on the
    ''' caller's connection. Nothing is read back, and any transaction is the caller's.
    ''' </summary>
    Friend Sub _atualizarPrecoFinalNoBanco(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer)
        Dim odIItemNotaEntradaDAL As IItemNotaEntradaDAL

        odIItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL

        odIItemNotaEntradaDAL._atualizarPrecoFinalNoBanco(Me.BDados, CdPessoaUsuaria, NoEntrada)
    End Sub

    ''' <summary>
    ''' Returns the DAL's Integer for the entry unchanged. What the number denotes is decided by the
    ''' query in the DAL.
    ''' </summary>
    Friend Function _obterNoItemNotaEntrada(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As Integer
        Dim odIItemNotaEntradaDAL As IItemNotaEntradaDAL

        odIItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL


        Return odIItemNotaEntradaDAL._obterNoItemNotaEntrada(Me.BDados, CdPessoaUsuaria, NoEntrada)
    End Function

    ''' <summary>
    ''' Builds one small BO per row of the DAL's grouped result, with only CdProdutoItem and
    ''' SomaQtUnidadeItem set. It runs on the caller's open connection. The reader is requested
    ''' before the Try, so if the DAL throws, there is no reader to close and the exception goes
    ''' straight to the caller.
    ''' </summary>
    Friend Function _itensAgrupadoPorCombustivel(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As List(Of ItemNotaEntradaBO)
        Dim odIItemNotaEntradaDAL As IItemNotaEntradaDAL
        odIItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL

        Dim odDbDataReader As DbDataReader = Nothing
        Dim LiItemNotaEntradaBO As New List(Of ItemNotaEntradaBO)

        odDbDataReader = odIItemNotaEntradaDAL._itensAgrupadoPorCombustivel(Me.BDados, CdPessoaUsuaria, NoEntrada)

        Try
            While odDbDataReader.Read
                Dim ItemNotaEntradaBO As New ItemNotaEntradaBO(Me.BDados)
                With ItemNotaEntradaBO

                    ' A NULL product code gives 0, so such a group appears under product 0 instead
                    ' of being dropped.
                    If (odDbDataReader("Cd_ProdutoItem") Is DBNull.Value = False) Then
                        .CdProdutoItem = odDbDataReader("Cd_ProdutoItem")
                    Else
                        .CdProdutoItem = 0
                    End If

                    ' A NULL sum becomes 0.0. Because SQL SUM over only NULL quantities yields
                    ' NULL, such a product shows a zero total.
                    If (odDbDataReader("Soma_QtUnidadeItem") Is DBNull.Value = False) Then
                        .SomaQtUnidadeItem = odDbDataReader("Soma_QtUnidadeItem")
                    Else
                        .SomaQtUnidadeItem = 0.0
                    End If

                End With

                LiItemNotaEntradaBO.Add(ItemNotaEntradaBO)

            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not odDbDataReader Is Nothing Then
                odDbDataReader.Close()
            End If
        End Try

        Return LiItemNotaEntradaBO
    End Function

    ''' <summary>
    ''' Full-item listing for one entry on the caller's connection, but the copy stops at
    ''' Ds_ClassificacaoFiscal. Cd_Unidade, No_CstSaida, the PIS and COFINS, FCP-ST and
    ''' rate-difference columns and No_CheckSum are not read, so those properties keep their
    ''' constructor values, and the DAL query need not return them.
    ''' </summary>
    Friend Function _itens(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As List(Of ItemNotaEntradaBO)
        Dim odIItemNotaEntradaDAL As IItemNotaEntradaDAL

        odIItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL

        Dim odDbDataReader As DbDataReader = Nothing
        Dim LiItemNotaEntradaBO As New List(Of ItemNotaEntradaBO)

        Try
            ' Called inside the Try, unlike the grouped query above, so a DAL exception still
            ' passes through Finally, which finds the reader Nothing.
            odDbDataReader = odIItemNotaEntradaDAL._itens(Me.BDados, CdPessoaUsuaria, NoEntrada)
            While odDbDataReader.Read
                Dim ItemNotaEntradaBO As New ItemNotaEntradaBO(Me.BDados)
                With ItemNotaEntradaBO

                    ' Matches the first part of the full copy. If a column is added there and
                    ' callers of _itens need it, it must be added here as well.
                    If (odDbDataReader("Cd_Cfop") Is DBNull.Value = False) Then
                        .CdCfop = odDbDataReader("Cd_Cfop")
                    Else
                        .CdCfop = 0
                    End If

                    If (odDbDataReader("Cd_CfopItem") Is DBNull.Value = False) Then
                        .CdCfopItem = odDbDataReader("Cd_CfopItem")
                    Else
                        .CdCfopItem = String.Empty
                    End If

                    If (odDbDataReader("Cd_Kardex") Is DBNull.Value = False) Then
                        .CdKardex = odDbDataReader("Cd_Kardex")
                    Else
                        .CdKardex = 0
                    End If

                    If (odDbDataReader("Cd_Operacao") Is DBNull.Value = False) Then
                        .CdOperacao = odDbDataReader("Cd_Operacao")
                    Else
                        .CdOperacao = 0
                    End If

                    If (odDbDataReader("Cd_PessoaUsuaria") Is DBNull.Value = False) Then
                        .CdPessoaUsuaria = odDbDataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If (odDbDataReader("Cd_ProdutoItem") Is DBNull.Value = False) Then
                        .CdProdutoItem = odDbDataReader("Cd_ProdutoItem")
                    Else
                        .CdProdutoItem = 0
                    End If

                    If (odDbDataReader("Ic_Sincronizado") Is DBNull.Value = False) Then
                        .IcSincronizado = odDbDataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If (odDbDataReader("No_CstPisCofins") Is DBNull.Value = False) Then
                        .NoCstPisCofins = odDbDataReader("No_CstPisCofins")
                    Else
                        .NoCstPisCofins = 0
                    End If

                    If (odDbDataReader("No_Entrada") Is DBNull.Value = False) Then
                        .NoEntrada = odDbDataReader("No_Entrada")
                    Else
                        .NoEntrada = 0
                    End If

                    If (odDbDataReader("No_Item") Is DBNull.Value = False) Then
                        .NoItem = odDbDataReader("No_Item")
                    Else
                        .NoItem = 0
                    End If

                    If (odDbDataReader("No_NaturezaReceita") Is DBNull.Value = False) Then
                        .NoNaturezaReceita = odDbDataReader("No_NaturezaReceita")
                    Else
                        .NoNaturezaReceita = 0
                    End If

                    If (odDbDataReader("No_SitTributaria") Is DBNull.Value = False) Then
                        .NoSitTributaria = odDbDataReader("No_SitTributaria")
                    Else
                        .NoSitTributaria = String.Empty
                    End If

                    If (odDbDataReader("Qt_UnidadeItem") Is DBNull.Value = False) Then
                        .QtUnidadeItem = odDbDataReader("Qt_UnidadeItem")
                    Else
                        .QtUnidadeItem = 0.0
                    End If

                    If (odDbDataReader("Tx_DescontoItem") Is DBNull.Value = False) Then
                        .TxDescontoItem = odDbDataReader("Tx_DescontoItem")
                    Else
                        .TxDescontoItem = 0
                    End If

                    If (odDbDataReader("Tx_Icms") Is DBNull.Value = False) Then
                        .TxIcms = odDbDataReader("Tx_Icms")
                    Else
                        .TxIcms = 0
                    End If

                    If (odDbDataReader("Tx_IcmsRegistroEntrada") Is DBNull.Value = False) Then
                        .TxIcmsRegistroEntrada = odDbDataReader("Tx_IcmsRegistroEntrada")
                    Else
                        .TxIcmsRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Tx_IPI") Is DBNull.Value = False) Then
                        .TxIPI = odDbDataReader("Tx_IPI")
                    Else
                        .TxIPI = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoIcms") Is DBNull.Value = False) Then
                        .VlBaseCalculoIcms = odDbDataReader("Vl_BaseCalculoIcms")
                    Else
                        .VlBaseCalculoIcms = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoICMSRegistroEntrada") Is DBNull.Value = False) Then
                        .VlBaseCalculoICMSRegistroEntrada = odDbDataReader("Vl_BaseCalculoICMSRegistroEntrada")
                    Else
                        .VlBaseCalculoICMSRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoIcmsSt") Is DBNull.Value = False) Then
                        .VlBaseCalculoIcmsSt = odDbDataReader("Vl_BaseCalculoIcmsSt")
                    Else
                        .VlBaseCalculoIcmsSt = 0
                    End If

                    If (odDbDataReader("Vl_BaseCalculoIcmsStAnterior") Is DBNull.Value = False) Then
                        .VlBaseCalculoIcmsStAnterior = odDbDataReader("Vl_BaseCalculoIcmsStAnterior")
                    Else
                        .VlBaseCalculoIcmsStAnterior = 0
                    End If

                    If (odDbDataReader("Vl_BCCofins") Is DBNull.Value = False) Then
                        .VlBCCofins = odDbDataReader("Vl_BCCofins")
                    Else
                        .VlBCCofins = 0
                    End If

                    If (odDbDataReader("Vl_BCPis") Is DBNull.Value = False) Then
                        .VlBCPis = odDbDataReader("Vl_BCPis")
                    Else
                        .VlBCPis = 0
                    End If

                    If (odDbDataReader("Vl_CredIcms") Is DBNull.Value = False) Then
                        .VlCredIcms = odDbDataReader("Vl_CredIcms")
                    Else
                        .VlCredIcms = 0
                    End If

                    If (odDbDataReader("Vl_DescontoItem") Is DBNull.Value = False) Then
                        .VlDescontoItem = odDbDataReader("Vl_DescontoItem")
                    Else
                        .VlDescontoItem = 0
                    End If

                    If (odDbDataReader("Vl_Despesas") Is DBNull.Value = False) Then
                        .VlDespesas = odDbDataReader("Vl_Despesas")
                    Else
                        .VlDespesas = 0
                    End If

                    If (odDbDataReader("Vl_DespesaTotal") Is DBNull.Value = False) Then
                        .VlDespesaTotal = odDbDataReader("Vl_DespesaTotal")
                    Else
                        .VlDespesaTotal = 0
                    End If

                    If (odDbDataReader("Vl_Frete") Is DBNull.Value = False) Then
                        .VlFrete = odDbDataReader("Vl_Frete")
                    Else
                        .VlFrete = 0
                    End If

                    If (odDbDataReader("Vl_IcmsStAnterior") Is DBNull.Value = False) Then
                        .VlIcmsStAnterior = odDbDataReader("Vl_IcmsStAnterior")
                    Else
                        .VlIcmsStAnterior = 0
                    End If

                    If (odDbDataReader("Vl_IcmsSTItem") Is DBNull.Value = False) Then
                        .VlIcmsSTItem = odDbDataReader("Vl_IcmsSTItem")
                    Else
                        .VlIcmsSTItem = 0
                    End If

                    If (odDbDataReader("Vl_IpiItem") Is DBNull.Value = False) Then
                        .VlIpiItem = odDbDataReader("Vl_IpiItem")
                    Else
                        .VlIpiItem = 0
                    End If

                    If (odDbDataReader("Vl_IsentasOuNaoTributadaRegistroEntrada") Is DBNull.Value = False) Then
                        .VlIsentasOuNaoTributadaRegistroEntrada = odDbDataReader("Vl_IsentasOuNaoTributadaRegistroEntrada")
                    Else
                        .VlIsentasOuNaoTributadaRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Vl_OutrasRegistroEntrada") Is DBNull.Value = False) Then
                        .VlOutrasRegistroEntrada = odDbDataReader("Vl_OutrasRegistroEntrada")
                    Else
                        .VlOutrasRegistroEntrada = 0
                    End If

                    If (odDbDataReader("Vl_RateioAcrescimoGeral") Is DBNull.Value = False) Then
                        .VlRateioAcrescimoGeral = odDbDataReader("Vl_RateioAcrescimoGeral")
                    Else
                        .VlRateioAcrescimoGeral = 0
                    End If

                    If (odDbDataReader("Vl_RateioDescontoGeral") Is DBNull.Value = False) Then
                        .VlRateioDescontoGeral = odDbDataReader("Vl_RateioDescontoGeral")
                    Else
                        .VlRateioDescontoGeral = 0
                    End If

                    If (odDbDataReader("Vl_TotalItem") Is DBNull.Value = False) Then
                        .VlTotalItem = odDbDataReader("Vl_TotalItem")
                    Else
                        .VlTotalItem = 0
                    End If

                    If (odDbDataReader("Vl_UnitFinal") Is DBNull.Value = False) Then
                        .VlUnitFinal = odDbDataReader("Vl_UnitFinal")
                    Else
                        .VlUnitFinal = 0
                    End If

                    If (odDbDataReader("Vl_UnitNota") Is DBNull.Value = False) Then
                        .VlUnitNota = odDbDataReader("Vl_UnitNota")
                    Else
                        .VlUnitNota = 0
                    End If

                    If (odDbDataReader("Ds_Operacao") Is DBNull.Value = False) Then
                        .DsOperacao = odDbDataReader("Ds_Operacao")
                    Else
                        .DsOperacao = String.Empty
                    End If

                    If (odDbDataReader("Nm_ProdutoItem") Is DBNull.Value = False) Then
                        .NmProdutoItem = odDbDataReader("Nm_ProdutoItem")
                    Else
                        .NmProdutoItem = String.Empty
                    End If

                    If (odDbDataReader("Fl_VendBomba") Is DBNull.Value = False) Then
                        .FlVendBomba = odDbDataReader("Fl_VendBomba")
                    Else
                        .FlVendBomba = String.Empty
                    End If

                    If (odDbDataReader("Ds_ClassificacaoFiscal") Is DBNull.Value = False) Then
                        .DsClassificacaoFiscal = odDbDataReader("Ds_ClassificacaoFiscal")
                    Else
                        .DsClassificacaoFiscal = String.Empty
                    End If

                End With

                ' Added after the partial copy, so the list has one BO per returned row.
                LiItemNotaEntradaBO.Add(ItemNotaEntradaBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not odDbDataReader Is Nothing Then
                odDbDataReader.Close()
            End If
        End Try

        Return LiItemNotaEntradaBO
    End Function

    ''' <summary>
    ''' Passes the DAL's Boolean through unchanged on the caller's connection.
    ''' </summary>
    Friend Function _existeRateioFreteCRTCNosItens(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As Boolean
        Dim odIItemNotaEntradaDAL As IItemNotaEntradaDAL

        odIItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL

        Return odIItemNotaEntradaDAL._existeRateioFreteCRTCNosItens(Me.BDados, CdPessoaUsuaria, NoEntrada)
    End Function

    ''' <summary>
    ''' Reports whether the count of an entry's items differs from its highest item number, which is
    ''' True when the numbering has a gap or a repeat. For example, items numbered 1, 2, 5 give
    ''' Qt_Item 3 and No_ItemMaximo 5, so the result is True, while 1, 2, 3 gives False. With no row
    ''' or only NULLs, both stay 0 and the result is False.
    ''' </summary>
    Friend Function _quantidadeItemENumeroItemEstaoDiferente(ByRef CdPessoaUsuaria As Int32, ByRef NoEntrada As Int32) As Boolean

        Dim odIItemNotaEntradaDAL As IItemNotaEntradaDAL
        odIItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL
        Dim odDbDataReader As DbDataReader
        Dim NumeroMaximoItem As Integer
        Dim QuantidadeItem As Integer
        Dim retorno As Boolean

        ' Requested before the Try, so a DAL exception skips Finally and reaches the caller
        ' directly.
        odDbDataReader = odIItemNotaEntradaDAL._quantidadeItemENumeroItem(Me.BDados, CdPessoaUsuaria, NoEntrada)

        Try
            If (odDbDataReader.Read) Then

                ' A NULL leaves the local at its default 0, so a missing maximum only counts as a
                ' difference if the count is non-zero.
                If (odDbDataReader("No_ItemMaximo") Is DBNull.Value = False) Then
                    NumeroMaximoItem = odDbDataReader("No_ItemMaximo")
                End If
                If (odDbDataReader("Qt_Item") Is DBNull.Value = False) Then
                    QuantidadeItem = odDbDataReader("Qt_Item")
                End If
            End If

            ' Only equality matters. A count of 4 against a maximum of 3 (a repeated number) is
            ' reported the same as 3 against 5.
            If QuantidadeItem = NumeroMaximoItem Then
                retorno = False
            Else
                retorno = True
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not odDbDataReader Is Nothing Then
                odDbDataReader.Close()
            End If
        End Try
        Return retorno

    End Function

    ''' <summary>
    ''' Lists the items of one entry whose number needs changing, each as NoItem, NoItemNovo and
    ''' CdProdutoItem, on the caller's connection. Each pair carries exactly the two numbers that
    ''' _corrigirNumeroDoItem takes. Other BO properties keep their constructor values.
    ''' </summary>
    Friend Function _consultarNotaComItemForaDaSequencia(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As List(Of ItemNotaEntradaBO)
        Dim odIItemNotaEntradaDAL As IItemNotaEntradaDAL

        odIItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL

        Dim odDbDataReader As DbDataReader = Nothing
        Dim LiItemNotaEntradaBO As New List(Of ItemNotaEntradaBO)

        Try

            odDbDataReader = odIItemNotaEntradaDAL._consultarNotaComItemForaDaSequencia(Me.BDados, CdPessoaUsuaria, NoEntrada)
            While odDbDataReader.Read

                Dim ItemNotaEntradaBO As New ItemNotaEntradaBO(Me.BDados)
                With ItemNotaEntradaBO

                    If (odDbDataReader("No_Item") Is DBNull.Value = False) Then
                        .NoItem = odDbDataReader("No_Item")
                    Else
                        .NoItem = 0
                    End If

                    ' A NULL new number becomes 0. A caller feeding these pairs to
                    ' _corrigirNumeroDoItem passes that 0 on as the target number.
                    If (odDbDataReader("No_ItemNovo") Is DBNull.Value = False) Then
                        .NoItemNovo = odDbDataReader("No_ItemNovo")
                    Else
                        .NoItemNovo = 0
                    End If

                    If (odDbDataReader("Cd_ProdutoItem") Is DBNull.Value = False) Then
                        .CdProdutoItem = odDbDataReader("Cd_ProdutoItem")
                    Else
                        .CdProdutoItem = 0
                    End If

                End With

                LiItemNotaEntradaBO.Add(ItemNotaEntradaBO)

            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not odDbDataReader Is Nothing Then
                odDbDataReader.Close()
            End If
        End Try

        Return LiItemNotaEntradaBO

    End Function

    ''' <summary>
    ''' Renumbers one item from NoItem to NoItemNovo through the DAL on the caller's connection. Any
    ''' ordering needed when several items are renumbered in one entry is left to the caller and the
    ''' DAL.
    ''' </summary>
    Friend Sub _corrigirNumeroDoItem(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer, ByVal NoItem As Integer, ByVal NoItemNovo As Integer)
        Dim odIItemNotaEntradaDAL As IItemNotaEntradaDAL

        odIItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL

        odIItemNotaEntradaDAL._corrigirNumeroDoItem(Me.BDados, CdPessoaUsuaria, NoEntrada, NoItem, NoItemNovo)
    End Sub

    ''' <summary>
    ''' Checks that every item CFOP of the entry falls in the block that fits the operation: 1000 to
    ''' 1999 when the entry's person and the company are in the same UF, 2000 to 2999 otherwise.
    ''' Only the lowest and highest item codes are read, which is enough to bound all of them.
    ''' Returns True when they fit and False otherwise; an entry with no items or only NULL codes
    ''' leaves both at 0 and returns False.
    ''' </summary>
    Friend Function _verificarCFOP(ByVal NotaEntradaBO As NotaEntradaBO) As Boolean

        Dim oIItemNotaEntradaDAL As IItemNotaEntradaDAL
        Dim odDbDataReader As DbDataReader
        Dim cfopMaximoItem As Integer
        Dim cfopMinimoItem As Integer
        Dim lgRetorno As Boolean = True

        oIItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL
        ' Requested before the Try, so a DAL failure reaches the caller without passing through
        ' Finally.
        odDbDataReader = oIItemNotaEntradaDAL._maximoCfop(Me.BDados, NotaEntradaBO.CdPessoaUsuaria, NotaEntradaBO.NoEntrada)

        Try
            If (odDbDataReader.Read) Then
                ' NULL leaves the local at 0, which fails either range test below.
                If (odDbDataReader("Cd_MaximoCfop") Is DBNull.Value = False) Then
                    cfopMaximoItem = odDbDataReader("Cd_MaximoCfop")
                End If
                If (odDbDataReader("Cd_MinimoCfop") Is DBNull.Value = False) Then
                    cfopMinimoItem = odDbDataReader("Cd_MinimoCfop")
                End If
            End If
            ' Closed before the person lookups so the reader no longer holds the connection while
            ' _obterPessoa runs. The Close in Finally then runs again on an already closed reader,
            ' which DbDataReader accepts.
            If Not odDbDataReader Is Nothing Then
                odDbDataReader.Close()
            End If

            ' The UF of the entry's person is compared with the UF of the current company from
            ' Contexto, and that comparison alone picks which range applies.
            If NotaEntradaBO._obterPessoa(False).CdUF = Contexto.EmpresaUsuariaBO._obterPessoa(False).CdUF Then '  Se a operacao for na mesma uf

                ' Same-UF example: a minimum of 1102 and a maximum of 1403 pass, while 1102 with
                ' 2102 fails because the maximum reaches 2000.
                If cfopMinimoItem < 1000 OrElse cfopMaximoItem >= 2000 Then
                    lgRetorno = False
                End If

            Else ' Se a operacao for interestadual

                ' Interstate example: 2102 to 2403 passes, while 1102 to 2102 fails because the
                ' minimum is below 2000.
                If cfopMinimoItem < 2000 OrElse cfopMaximoItem >= 3000 Then
                    lgRetorno = False
                End If
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not odDbDataReader Is Nothing Then
                odDbDataReader.Close()
            End If
        End Try

        ' True unless one of the two range tests set it to False.
        Return lgRetorno
    End Function

    ''' <summary>
    ''' Declares an event whose handlers receive a single String argument.
    ''' </summary>
    Public Event AndamentoItemNotaEntrada(ByVal DsAndamento As String)
End Class
