' Loads, checks and writes the items of outgoing notes for the user given at construction. Reads
' go through an IItemNotaSaidaDAL obtained from FabricaDeDados, and each returned row becomes an
' ItemNotaSaidaBO bound to the shared BancoDeDados. Writes call the BO's own _salvar, _incluir,
' _alterar or _excluir after rebinding it with DefinirBDados. Every Public method opens BDados
' first and closes it in Finally, while the Friend methods whose names start with an underscore
' never open or close it and need a caller that already did. Salvar, Excluir and
' ExcluirItemNotaSaida run inside a new TransactionScope, and several queries feed closing checks
' that turn mismatches between items and abastecimento records into text for the user.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class ItemNotaSaidaBP

#Region " Atributos "
  ''' <summary>
  ''' Connection wrapper shared by every call in this class: it is handed to each DAL method, to
  ''' every ItemNotaSaidaBO created here and to the AbastecimentoBP built by _abastecimentoBP. When
  ''' the Friend constructor is used, it is the caller's own instance, so work here runs on the
  ''' caller's connection.
  ''' </summary>
  Private _BDados As BancoDeDados
  ''' <summary>
  ''' User descriptor kept for the permission lookup in _acessoPermitido and passed on to
  ''' AbastecimentoBP, so both classes act for the same user.
  ''' </summary>
  Private _usuarioVO As UsuarioVO
#End Region

#Region " Construtores "
  ''' <summary>
  ''' Construtor da classe.
  ''' </summary>
  Public Sub New()
    ' Construction without a module is refused outright, so any instance that exists has gone
    ' through one of the two constructors that set _BDados and _usuarioVO.
    Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ItemNotaSaidaBP sem informar o módulo do Sistema")
  End Sub
  ''' <summary>
  ''' Construtor da classe
  ''' </summary>
  Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
    ' Each listed module gets its own BancoDeDados built for that same module. A module value not
    ' listed here leaves _BDados as Nothing, and the first BDados.AbrirConexao call in any public
    ' method then fails with a NullReferenceException.
    Select Case NoModuloSistema
      Case Enumerador.ModuloSistema.moFechamento
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.moFechamento, "")
      Case Enumerador.ModuloSistema.moCliente
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.moCliente, "")
      Case Enumerador.ModuloSistema.moConfiguracao
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.moConfiguracao, "")
      Case Enumerador.ModuloSistema.moContasPagar
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.moContasPagar, "")
      Case Enumerador.ModuloSistema.moContasReceber
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.moContasReceber, "")
      Case Enumerador.ModuloSistema.moEstoque
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.moEstoque, "")
      Case Enumerador.ModuloSistema.moProduto
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.moProduto, "")
      Case Enumerador.ModuloSistema.moTransportador
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.moTransportador, "")
      Case Enumerador.ModuloSistema.moProposta
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.moProposta, "")
      Case Enumerador.ModuloSistema.moPessoaFisica
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.moPessoaFisica, "")
      Case Enumerador.ModuloSistema.moPessoaJuridica
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.moPessoaJuridica, "")
      ' CONTAS is handled like the other modules; adding a new module value requires a new Case
      ' here, or instances built for it have no connection wrapper.
      Case Enumerador.ModuloSistema.CONTAS
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.CONTAS, "")
    End Select
    ' Stored after the Select so that it is set whichever module was chosen, including one with no
    ' matching Case.
    _usuarioVO = UsuarioVO
  End Sub
  ''' <summary>
  ''' Construtor da classe.
  ''' </summary>
  Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
    ' Reuses a BancoDeDados that another business class already owns, so the Friend methods here
    ' can run on that caller's open connection and inside its transaction scope without opening a
    ' second connection.
    _BDados = BDados
    _usuarioVO = UsuarioVO
  End Sub
#End Region

#Region "Propriedades"

  ''' <summary>
  ''' Read-only access to the shared connection wrapper; the methods below use this property rather
  ''' than the field, so both always refer to the same instance.
  ''' </summary>
  Public ReadOnly Property BDados() As BancoDeDados
    Get
      Return _BDados
    End Get
  End Property

  ''' <summary>
  ''' Read-only access to the user descriptor passed at construction; _acessoPermitido and
  ''' _abastecimentoBP read it through this property.
  ''' </summary>
  Public ReadOnly Property usuarioVO() As UsuarioVO
    Get
      Return _usuarioVO
    End Get
  End Property

#End Region

  Public Event AndamentoItemNotaSaida(ByVal DsAndamento As String)

#Region "Consultar"
  ''' <summary>
  ''' Returns every row the DAL's _consultar yields for the six filter values, each mapped into a
  ''' new ItemNotaSaidaBO. The result is a fresh list, empty when the reader has no rows; filter
  ''' semantics, including what a zero argument means, are decided by the DAL query, not here.
  ''' </summary>
  Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal NoItem As Integer = 0, Optional ByVal NoNota As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdAbastecimento As Integer = 0) As List(Of ItemNotaSaidaBO)
    ' A new DAL instance is requested from the factory on every call, so nothing is carried
    ' between queries on the data side of this class.
    Dim oItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL
    Dim oDataReader As Common.DbDataReader = Nothing
    Dim oItemNotaSaidaBOCollection As New List(Of ItemNotaSaidaBO)

    Try
      ' The connection is opened before the permission check because _acessoPermitido loads the
      ' user through Contexto._obterUsuario using BDados.
      BDados.AbrirConexao()

      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      ' The reader stays tied to the open connection, so it must be read fully before the Finally
      ' block closes BDados.
      oDataReader = oItemNotaSaidaDAL._consultar(BDados, CdPessoaUsuaria, CdTipoNF, NoItem, NoNota, CdProduto, CdAbastecimento)

      ' One business object per row; rows are added in the order the reader returns them, so any
      ' ordering comes from the DAL query.
      Do While oDataReader.Read()
        ' Each object is built with BDados, so later calls on it use the same connection wrapper
        ' as this class.
        Dim oItemNotaSaidaBO As New ItemNotaSaidaBO(BDados)
        With oItemNotaSaidaBO
          ' Every column is tested for DBNull before assignment: NULL numbers become 0, NULL text
          ' becomes String.Empty, NULL flags become False and NULL dates become Date.MinValue. For
          ' example, a row whose Cd_Abastecimento is NULL yields CdAbastecimento = 0.
          If Not oDataReader.Item("Cd_Abastecimento") Is DBNull.Value Then
            ' The Object returned by Item is assigned straight to a typed property, which the
            ' language only allows with Option Strict Off; the conversion then happens at run
            ' time, and a stored value that cannot convert raises InvalidCastException inside the
            ' loop.
            .CdAbastecimento = oDataReader.Item("Cd_Abastecimento")
          Else
            .CdAbastecimento = 0
          End If
          ' CFOP codes are treated as text: a NULL Cd_CfopItem or Cd_CompCFOP becomes String.Empty
          ' rather than zero.
          If Not oDataReader.Item("Cd_CfopItem") Is DBNull.Value Then
            .CdCfopItem = oDataReader.Item("Cd_CfopItem")
          Else
            .CdCfopItem = String.Empty
          End If
          If Not oDataReader.Item("Cd_CompCFOP") Is DBNull.Value Then
            .CdCompCFOP = oDataReader.Item("Cd_CompCFOP")
          Else
            .CdCompCFOP = String.Empty
          End If
          If Not oDataReader.Item("Cd_Kardex") Is DBNull.Value Then
            .CdKardex = oDataReader.Item("Cd_Kardex")
          Else
            .CdKardex = 0
          End If
          If Not oDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = oDataReader.Item("Cd_PessoaUsuaria")
          Else
            .CdPessoaUsuaria = 0
          End If
          If Not oDataReader.Item("Cd_Produto") Is DBNull.Value Then
            .CdProduto = oDataReader.Item("Cd_Produto")
          Else
            .CdProduto = 0
          End If
          If Not oDataReader.Item("Cd_GrupoProdutoTef") Is DBNull.Value Then
            .CdGrupoProdutoTef = oDataReader.Item("Cd_GrupoProdutoTef")
          Else
            .CdGrupoProdutoTef = 0
          End If
          If Not oDataReader.Item("Cd_TipoNF") Is DBNull.Value Then
            .CdTipoNF = oDataReader.Item("Cd_TipoNF")
          Else
            .CdTipoNF = 0
          End If
          ' Flag columns map to Boolean properties; a NULL Ic_Sincronizado reads as False, so
          ' callers cannot tell an unset flag from one stored as false.
          If Not oDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = oDataReader.Item("Ic_Sincronizado")
          Else
            .IcSincronizado = False
          End If
          If Not oDataReader.Item("No_ChecksumPAF") Is DBNull.Value Then
            .NoChecksumPAF = oDataReader.Item("No_ChecksumPAF")
          Else
            .NoChecksumPAF = 0
          End If
          If Not oDataReader.Item("No_CstPisCofins") Is DBNull.Value Then
            .NoCstPisCofins = oDataReader.Item("No_CstPisCofins")
          Else
            .NoCstPisCofins = 0
          End If
          If Not oDataReader.Item("No_Item") Is DBNull.Value Then
            .NoItem = oDataReader.Item("No_Item")
          Else
            .NoItem = 0
          End If
          If Not oDataReader.Item("No_NaturezaReceita") Is DBNull.Value Then
            .NoNaturezaReceita = oDataReader.Item("No_NaturezaReceita")
          Else
            .NoNaturezaReceita = 0
          End If
          If Not oDataReader.Item("No_Nota") Is DBNull.Value Then
            .NoNota = oDataReader.Item("No_Nota")
          Else
            .NoNota = 0
          End If
          If Not oDataReader.Item("No_SitTributaria") Is DBNull.Value Then
            .NoSitTributaria = oDataReader.Item("No_SitTributaria")
          Else
            .NoSitTributaria = String.Empty
          End If
          If Not oDataReader.Item("No_TribIcms") Is DBNull.Value Then
            .NoTribIcms = oDataReader.Item("No_TribIcms")
          Else
            .NoTribIcms = String.Empty
          End If
          If Not oDataReader.Item("Qt_Unidade") Is DBNull.Value Then
            .QtUnidade = oDataReader.Item("Qt_Unidade")
          Else
            .QtUnidade = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaEstadual") Is DBNull.Value Then
            .TxAliquotaEstadual = oDataReader.Item("Tx_AliquotaEstadual")
          Else
            .TxAliquotaEstadual = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaFederal") Is DBNull.Value Then
            .TxAliquotaFederal = oDataReader.Item("Tx_AliquotaFederal")
          Else
            .TxAliquotaFederal = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaMunicipal") Is DBNull.Value Then
            .TxAliquotaMunicipal = oDataReader.Item("Tx_AliquotaMunicipal")
          Else
            .TxAliquotaMunicipal = 0
          End If
          If Not oDataReader.Item("Tx_BaseCalculo") Is DBNull.Value Then
            .TxBaseCalculo = oDataReader.Item("Tx_BaseCalculo")
          Else
            .TxBaseCalculo = 0
          End If
          If Not oDataReader.Item("Tx_Icms") Is DBNull.Value Then
            .TxIcms = oDataReader.Item("Tx_Icms")
          Else
            .TxIcms = 0
          End If
          If Not oDataReader.Item("Tx_IPIItem") Is DBNull.Value Then
            .TxIPIItem = oDataReader.Item("Tx_IPIItem")
          Else
            .TxIPIItem = 0
          End If
          If Not oDataReader.Item("Vl_AcrescimoItem") Is DBNull.Value Then
            .VlAcrescimoItem = oDataReader.Item("Vl_AcrescimoItem")
          Else
            .VlAcrescimoItem = 0
          End If
          If Not oDataReader.Item("Vl_BaseCalculoIcmsStAnterior") Is DBNull.Value Then
            .VlBaseCalculoIcmsStAnterior = oDataReader.Item("Vl_BaseCalculoIcmsStAnterior")
          Else
            .VlBaseCalculoIcmsStAnterior = 0
          End If
          If Not oDataReader.Item("Vl_BCCofins") Is DBNull.Value Then
            .VlBCCofins = oDataReader.Item("Vl_BCCofins")
          Else
            .VlBCCofins = 0
          End If
          If Not oDataReader.Item("Vl_BCIcmsItem") Is DBNull.Value Then
            .VlBCIcmsItem = oDataReader.Item("Vl_BCIcmsItem")
          Else
            .VlBCIcmsItem = 0
          End If
          If Not oDataReader.Item("Vl_BCIcmsSTItem") Is DBNull.Value Then
            .VlBCIcmsSTItem = oDataReader.Item("Vl_BCIcmsSTItem")
          Else
            .VlBCIcmsSTItem = 0
          End If
          If Not oDataReader.Item("Vl_BCPis") Is DBNull.Value Then
            .VlBCPis = oDataReader.Item("Vl_BCPis")
          Else
            .VlBCPis = 0
          End If
          If Not oDataReader.Item("Vl_DescontoItem") Is DBNull.Value Then
            .VlDescontoItem = oDataReader.Item("Vl_DescontoItem")
          Else
            .VlDescontoItem = 0
          End If
          If Not oDataReader.Item("Vl_IcmsItem") Is DBNull.Value Then
            .VlIcmsItem = oDataReader.Item("Vl_IcmsItem")
          Else
            .VlIcmsItem = 0
          End If
          If Not oDataReader.Item("Vl_IcmsStAnterior") Is DBNull.Value Then
            .VlIcmsStAnterior = oDataReader.Item("Vl_IcmsStAnterior")
          Else
            .VlIcmsStAnterior = 0
          End If
          If Not oDataReader.Item("Vl_IcmsSTItem") Is DBNull.Value Then
            .VlIcmsSTItem = oDataReader.Item("Vl_IcmsSTItem")
          Else
            .VlIcmsSTItem = 0
          End If
          If Not oDataReader.Item("Vl_IPIItem") Is DBNull.Value Then
            .VlIPIItem = oDataReader.Item("Vl_IPIItem")
          Else
            .VlIPIItem = 0
          End If
          If Not oDataReader.Item("Vl_OutrasDespesasItem") Is DBNull.Value Then
            .VlOutrasDespesasItem = oDataReader.Item("Vl_OutrasDespesasItem")
          Else
            .VlOutrasDespesasItem = 0
          End If
          If Not oDataReader.Item("Vl_UnitTabela") Is DBNull.Value Then
            .VlUnitTabela = oDataReader.Item("Vl_UnitTabela")
          Else
            .VlUnitTabela = 0
          End If
          If Not oDataReader.Item("Vl_UnitVenda") Is DBNull.Value Then
            .VlUnitVenda = oDataReader.Item("Vl_UnitVenda")
          Else
            .VlUnitVenda = 0
          End If
          ' Nm_Produto, Cd_Unidade and Ds_ClassificacaoFiscal are not columns of a plain item
          ' table, so the DAL query must supply them, by join or otherwise, or Item raises
          ' IndexOutOfRangeException for the missing name.
          If Not oDataReader.Item("Nm_Produto") Is DBNull.Value Then
            .NmProduto = oDataReader.Item("Nm_Produto")
          Else
            .NmProduto = String.Empty
          End If
          If Not oDataReader.Item("Cd_Unidade") Is DBNull.Value Then
            .CdUnidade = oDataReader.Item("Cd_Unidade")
          Else
            .CdUnidade = String.Empty
          End If
          If Not oDataReader.Item("Ds_ClassificacaoFiscal") Is DBNull.Value Then
            .DsClassificacaoFiscal = oDataReader.Item("Ds_ClassificacaoFiscal")
          Else
            .DsClassificacaoFiscal = String.Empty
          End If
          If Not oDataReader.Item("No_CstSaida") Is DBNull.Value Then
            .NoCstSaida = oDataReader.Item("No_CstSaida")
          Else
            .NoCstSaida = String.Empty
          End If
          If Not oDataReader.Item("Vl_BaseCalculoPIS") Is DBNull.Value Then
            .VlBaseCalculoPIS = oDataReader.Item("Vl_BaseCalculoPIS")
          Else
            .VlBaseCalculoPIS = String.Empty
          End If
          If Not oDataReader.Item("Tx_AliquotaPIS") Is DBNull.Value Then
            .TxAliquotaPIS = oDataReader.Item("Tx_AliquotaPIS")
          Else
            .TxAliquotaPIS = String.Empty
          End If
          If Not oDataReader.Item("Vl_PIS") Is DBNull.Value Then
            .VlPIS = oDataReader.Item("Vl_PIS")
          Else
            .VlPIS = String.Empty
          End If
          If Not oDataReader.Item("Vl_BaseCalculoCofins") Is DBNull.Value Then
            .VlBaseCalculoCofins = oDataReader.Item("Vl_BaseCalculoCofins")
          Else
            .VlBaseCalculoCofins = String.Empty
          End If
          If Not oDataReader.Item("Tx_AliquotaCofins") Is DBNull.Value Then
            .TxAliquotaCofins = oDataReader.Item("Tx_AliquotaCofins")
          Else
            .TxAliquotaCofins = String.Empty
          End If
          If Not oDataReader.Item("Vl_Cofins") Is DBNull.Value Then
            .VlCofins = oDataReader.Item("Vl_Cofins")
          Else
            .VlCofins = String.Empty
          End If
          If Not oDataReader.Item("Ic_DestacarIcmsST") Is DBNull.Value Then
            .IcDestacarIcmsST = oDataReader.Item("Ic_DestacarIcmsST")
          Else
            .IcDestacarIcmsST = False
          End If
          If Not oDataReader.Item("No_Tipo") Is DBNull.Value Then
            .NoTipo = oDataReader.Item("No_Tipo")
          Else
            .NoTipo = 0
          End If
          If Not oDataReader.Item("Ds_Observacao") Is DBNull.Value Then
            .DsObservacao = oDataReader.Item("Ds_Observacao")
          Else
            .DsObservacao = String.Empty
          End If
          ' Dates use Date.MinValue as the empty marker; code that checks for a missing emission
          ' or due date must compare against Date.MinValue, not Nothing.
          If Not oDataReader.Item("Dt_Emissao") Is DBNull.Value Then
            .DtEmissao = oDataReader.Item("Dt_Emissao")
          Else
            .DtEmissao = Date.MinValue
          End If
          If Not oDataReader.Item("Dt_Vencimento") Is DBNull.Value Then
            .DtVencimento = oDataReader.Item("Dt_Vencimento")
          Else
            .DtVencimento = Date.MinValue
          End If
          ' The emission time arrives as a separate column and is kept as text, with String.Empty
          ' when NULL.
          If Not oDataReader.Item("Hr_Emissao") Is DBNull.Value Then
            .HrEmissao = oDataReader.Item("Hr_Emissao")
          Else
            .HrEmissao = String.Empty
          End If
          If Not oDataReader.Item("Ic_FazerEntrega") Is DBNull.Value Then
            .IcFazerEntrega = oDataReader.Item("Ic_FazerEntrega")
          Else
            .IcFazerEntrega = False
          End If
          If Not oDataReader.Item("Ic_ParaViagem") Is DBNull.Value Then
            .IcParaViagem = oDataReader.Item("Ic_ParaViagem")
          Else
            .IcParaViagem = False
          End If
          If Not oDataReader.Item("No_AndamentoEntrega") Is DBNull.Value Then
            .NoAndamentoEntrega = oDataReader.Item("No_AndamentoEntrega")
          Else
            .NoAndamentoEntrega = 0
          End If
          If Not oDataReader.Item("Vl_Frete") Is DBNull.Value Then
            .VlFrete = oDataReader.Item("Vl_Frete")
          Else
            .VlFrete = 0
          End If
          If Not oDataReader.Item("Vl_Entrega") Is DBNull.Value Then
            .VlEntrega = oDataReader.Item("Vl_Entrega")
          Else
            .VlEntrega = 0
          End If
          If Not oDataReader.Item("Vl_TotalItem") Is DBNull.Value Then
            .VlTotalItem = oDataReader.Item("Vl_TotalItem")
          Else
            .VlTotalItem = 0
          End If
          If Not oDataReader.Item("No_SenhaChamadaCliente") Is DBNull.Value Then
            .NoSenhaChamadaCliente = oDataReader.Item("No_SenhaChamadaCliente")
          Else
            .NoSenhaChamadaCliente = 0
          End If
          If Not oDataReader.Item("Vl_Comissao") Is DBNull.Value Then
            .VlComissao = oDataReader.Item("Vl_Comissao")
          Else
            .VlComissao = 0
          End If
          If Not oDataReader.Item("Cd_TipoNFFaturamento") Is DBNull.Value Then
            .CdTipoNFFaturamento = oDataReader.Item("Cd_TipoNFFaturamento")
          Else
            .CdTipoNFFaturamento = 0
          End If
          If Not oDataReader.Item("No_NotaFaturamento") Is DBNull.Value Then
            .NoNotaFaturamento = oDataReader.Item("No_NotaFaturamento")
          Else
            .NoNotaFaturamento = 0
          End If
          If Not oDataReader.Item("Vl_FederalSeProdutoNacional") Is DBNull.Value Then
            .VlFederalSeProdutoNacional = oDataReader.Item("Vl_FederalSeProdutoNacional")
          Else
            .VlFederalSeProdutoNacional = 0
          End If
          If Not oDataReader.Item("Vl_EstadualSeProdutoNacional") Is DBNull.Value Then
            .VlEstadualSeProdutoNacional = oDataReader.Item("Vl_EstadualSeProdutoNacional")
          Else
            .VlEstadualSeProdutoNacional = 0
          End If
          If Not oDataReader.Item("Cd_FonteIncidenciaImposto") Is DBNull.Value Then
            .CdFonteIncidenciaImposto = oDataReader.Item("Cd_FonteIncidenciaImposto")
          Else
            .CdFonteIncidenciaImposto = 0
          End If
          ' Every column name read in this block must exist in the DAL result; DbDataReader.Item
          ' raises IndexOutOfRangeException for a missing name, which aborts the whole query
          ' rather than skipping the field.
          If Not oDataReader.Item("No_CheckSum") Is DBNull.Value Then
            .NoCheckSum = oDataReader.Item("No_CheckSum")
          Else
            .NoCheckSum = 0
          End If
        End With
        ' The object is added only after all of its columns have been read, so an exception
        ' mid-row leaves no half-filled item in the list.
        oItemNotaSaidaBOCollection.Add(oItemNotaSaidaBO)

      Loop

    Catch ex As Exception
      Throw ex
    Finally
      ' Runs on success and failure alike, so the connection opened at the start of the method is
      ' released even when the permission check or the mapping throws.
      BDados.FecharConexao()
      If oDataReader IsNot Nothing Then oDataReader.Close()
    End Try
    ' Reached only when no exception escaped; with no matching rows the caller gets an empty list,
    ' never Nothing.
    Return oItemNotaSaidaBOCollection
  End Function
#End Region

#Region "Obter"
  ''' <summary>
  ''' Loads one item by its four key values and returns it, or Nothing when the DAL finds no row.
  ''' </summary>
  Public Function Obter(ByRef CdPessoaUsuaria As Integer, _
                        ByRef CdTipoNF As Byte, _
                        ByRef NoItem As Integer, _
                        ByRef NoNota As Integer) As ItemNotaSaidaBO

    ' The guard fires only when all four keys are zero; a call such as CdPessoaUsuaria = 5 with
    ' the other three at 0 passes and goes to the DAL. The check uses non-short-circuit And, which
    ' is harmless here because all operands are plain comparisons.
    If CdPessoaUsuaria = 0 And CdTipoNF = 0 And NoItem = 0 And NoNota = 0 Then
      Throw New Exception("Erro na consulta da ItemNotaSaida, não foi informado o código para pesquisa")
    End If

    Dim oItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL
    Dim oDataReader As Common.DbDataReader = Nothing
    Dim oItemNotaSaidaBO As ItemNotaSaidaBO = Nothing

    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      ' The same four keys go to the DAL's _obter, which decides how partial keys are matched.
      oDataReader = oItemNotaSaidaDAL._obter(BDados, CdPessoaUsuaria, CdTipoNF, NoItem, NoNota)


      ' Only the first row is read; if the DAL returns more, the rest are ignored and closed with
      ' the reader.
      If oDataReader.Read() Then

        ' The object is created only when a row exists, which is how the Nothing result for a
        ' missing item arises.
        oItemNotaSaidaBO = New ItemNotaSaidaBO(BDados)
        With oItemNotaSaidaBO
   
          If Not oDataReader.Item("Cd_Abastecimento") Is DBNull.Value Then
            .CdAbastecimento = oDataReader.Item("Cd_Abastecimento")
          Else
            .CdAbastecimento = 0
          End If
          If Not oDataReader.Item("Cd_CfopItem") Is DBNull.Value Then
            .CdCfopItem = oDataReader.Item("Cd_CfopItem")
          Else
            .CdCfopItem = String.Empty
          End If
          If Not oDataReader.Item("Cd_CompCFOP") Is DBNull.Value Then
            .CdCompCFOP = oDataReader.Item("Cd_CompCFOP")
          Else
            .CdCompCFOP = String.Empty
          End If
          If Not oDataReader.Item("Cd_Kardex") Is DBNull.Value Then
            .CdKardex = oDataReader.Item("Cd_Kardex")
          Else
            .CdKardex = 0
          End If
          If Not oDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = oDataReader.Item("Cd_PessoaUsuaria")
          Else
            .CdPessoaUsuaria = 0
          End If
          If Not oDataReader.Item("Cd_Produto") Is DBNull.Value Then
            .CdProduto = oDataReader.Item("Cd_Produto")
          Else
            .CdProduto = 0
          End If
          If Not oDataReader.Item("Cd_GrupoProdutoTef") Is DBNull.Value Then
            .CdGrupoProdutoTef = oDataReader.Item("Cd_GrupoProdutoTef")
          Else
            .CdGrupoProdutoTef = 0
          End If
          If Not oDataReader.Item("Cd_TipoNF") Is DBNull.Value Then
            .CdTipoNF = oDataReader.Item("Cd_TipoNF")
          Else
            .CdTipoNF = 0
          End If
          If Not oDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = oDataReader.Item("Ic_Sincronizado")
          Else
            .IcSincronizado = False
          End If
          If Not oDataReader.Item("No_ChecksumPAF") Is DBNull.Value Then
            .NoChecksumPAF = oDataReader.Item("No_ChecksumPAF")
          Else
            .NoChecksumPAF = 0
          End If
          If Not oDataReader.Item("No_CstPisCofins") Is DBNull.Value Then
            .NoCstPisCofins = oDataReader.Item("No_CstPisCofins")
          Else
            .NoCstPisCofins = 0
          End If
          If Not oDataReader.Item("No_Item") Is DBNull.Value Then
            .NoItem = oDataReader.Item("No_Item")
          Else
            .NoItem = 0
          End If
          If Not oDataReader.Item("No_NaturezaReceita") Is DBNull.Value Then
            .NoNaturezaReceita = oDataReader.Item("No_NaturezaReceita")
          Else
            .NoNaturezaReceita = 0
          End If
          If Not oDataReader.Item("No_Nota") Is DBNull.Value Then
            .NoNota = oDataReader.Item("No_Nota")
          Else
            .NoNota = 0
          End If
          If Not oDataReader.Item("No_SitTributaria") Is DBNull.Value Then
            .NoSitTributaria = oDataReader.Item("No_SitTributaria")
          Else
            .NoSitTributaria = String.Empty
          End If
          If Not oDataReader.Item("No_TribIcms") Is DBNull.Value Then
            .NoTribIcms = oDataReader.Item("No_TribIcms")
          Else
            .NoTribIcms = String.Empty
          End If
          If Not oDataReader.Item("Qt_Unidade") Is DBNull.Value Then
            .QtUnidade = oDataReader.Item("Qt_Unidade")
          Else
            .QtUnidade = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaEstadual") Is DBNull.Value Then
            .TxAliquotaEstadual = oDataReader.Item("Tx_AliquotaEstadual")
          Else
            .TxAliquotaEstadual = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaFederal") Is DBNull.Value Then
            .TxAliquotaFederal = oDataReader.Item("Tx_AliquotaFederal")
          Else
            .TxAliquotaFederal = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaMunicipal") Is DBNull.Value Then
            .TxAliquotaMunicipal = oDataReader.Item("Tx_AliquotaMunicipal")
          Else
            .TxAliquotaMunicipal = 0
          End If
          If Not oDataReader.Item("Tx_BaseCalculo") Is DBNull.Value Then
            .TxBaseCalculo = oDataReader.Item("Tx_BaseCalculo")
          Else
            .TxBaseCalculo = 0
          End If
          If Not oDataReader.Item("Tx_Icms") Is DBNull.Value Then
            .TxIcms = oDataReader.Item("Tx_Icms")
          Else
            .TxIcms = 0
          End If
          If Not oDataReader.Item("Tx_IPIItem") Is DBNull.Value Then
            .TxIPIItem = oDataReader.Item("Tx_IPIItem")
          Else
            .TxIPIItem = 0
          End If
          If Not oDataReader.Item("Vl_AcrescimoItem") Is DBNull.Value Then
            .VlAcrescimoItem = oDataReader.Item("Vl_AcrescimoItem")
          Else
            .VlAcrescimoItem = 0
          End If
          If Not oDataReader.Item("Vl_BaseCalculoIcmsStAnterior") Is DBNull.Value Then
            .VlBaseCalculoIcmsStAnterior = oDataReader.Item("Vl_BaseCalculoIcmsStAnterior")
          Else
            .VlBaseCalculoIcmsStAnterior = 0
          End If
          If Not oDataReader.Item("Vl_BCCofins") Is DBNull.Value Then
            .VlBCCofins = oDataReader.Item("Vl_BCCofins")
          Else
            .VlBCCofins = 0
          End If
          If Not oDataReader.Item("Vl_BCIcmsItem") Is DBNull.Value Then
            .VlBCIcmsItem = oDataReader.Item("Vl_BCIcmsItem")
          Else
            .VlBCIcmsItem = 0
          End If
          If Not oDataReader.Item("Vl_BCIcmsSTItem") Is DBNull.Value Then
            .VlBCIcmsSTItem = oDataReader.Item("Vl_BCIcmsSTItem")
          Else
            .VlBCIcmsSTItem = 0
          End If
          If Not oDataReader.Item("Vl_BCPis") Is DBNull.Value Then
            .VlBCPis = oDataReader.Item("Vl_BCPis")
          Else
            .VlBCPis = 0
          End If
          If Not oDataReader.Item("Vl_DescontoItem") Is DBNull.Value Then
            .VlDescontoItem = oDataReader.Item("Vl_DescontoItem")
          Else
            .VlDescontoItem = 0
          End If
          If Not oDataReader.Item("Vl_IcmsItem") Is DBNull.Value Then
            .VlIcmsItem = oDataReader.Item("Vl_IcmsItem")
          Else
            .VlIcmsItem = 0
          End If
          If Not oDataReader.Item("Vl_IcmsStAnterior") Is DBNull.Value Then
            .VlIcmsStAnterior = oDataReader.Item("Vl_IcmsStAnterior")
          Else
            .VlIcmsStAnterior = 0
          End If
          If Not oDataReader.Item("Vl_IcmsSTItem") Is DBNull.Value Then
            .VlIcmsSTItem = oDataReader.Item("Vl_IcmsSTItem")
          Else
            .VlIcmsSTItem = 0
          End If
          If Not oDataReader.Item("Vl_IPIItem") Is DBNull.Value Then
            .VlIPIItem = oDataReader.Item("Vl_IPIItem")
          Else
            .VlIPIItem = 0
          End If
          If Not oDataReader.Item("Vl_OutrasDespesasItem") Is DBNull.Value Then
            .VlOutrasDespesasItem = oDataReader.Item("Vl_OutrasDespesasItem")
          Else
            .VlOutrasDespesasItem = 0
          End If
          If Not oDataReader.Item("Vl_UnitTabela") Is DBNull.Value Then
            .VlUnitTabela = oDataReader.Item("Vl_UnitTabela")
          Else
            .VlUnitTabela = 0
          End If
          If Not oDataReader.Item("Vl_UnitVenda") Is DBNull.Value Then
            .VlUnitVenda = oDataReader.Item("Vl_UnitVenda")
          Else
            .VlUnitVenda = 0
          End If
          If Not oDataReader.Item("Nm_Produto") Is DBNull.Value Then
            .NmProduto = oDataReader.Item("Nm_Produto")
          Else
            .NmProduto = String.Empty
          End If
          If Not oDataReader.Item("Cd_Unidade") Is DBNull.Value Then
            .CdUnidade = oDataReader.Item("Cd_Unidade")
          Else
            .CdUnidade = String.Empty
          End If
          If Not oDataReader.Item("Ds_ClassificacaoFiscal") Is DBNull.Value Then
            .DsClassificacaoFiscal = oDataReader.Item("Ds_ClassificacaoFiscal")
          Else
            .DsClassificacaoFiscal = String.Empty
          End If
          If Not oDataReader.Item("No_CstSaida") Is DBNull.Value Then
            .NoCstSaida = oDataReader.Item("No_CstSaida")
          Else
            .NoCstSaida = String.Empty
          End If
          If Not oDataReader.Item("Vl_BaseCalculoPIS") Is DBNull.Value Then
            .VlBaseCalculoPIS = oDataReader.Item("Vl_BaseCalculoPIS")
          Else
            .VlBaseCalculoPIS = String.Empty
          End If
          If Not oDataReader.Item("Tx_AliquotaPIS") Is DBNull.Value Then
            .TxAliquotaPIS = oDataReader.Item("Tx_AliquotaPIS")
          Else
            .TxAliquotaPIS = String.Empty
          End If
          If Not oDataReader.Item("Vl_PIS") Is DBNull.Value Then
            .VlPIS = oDataReader.Item("Vl_PIS")
          Else
            .VlPIS = String.Empty
          End If
          If Not oDataReader.Item("Vl_BaseCalculoCofins") Is DBNull.Value Then
            .VlBaseCalculoCofins = oDataReader.Item("Vl_BaseCalculoCofins")
          Else
            .VlBaseCalculoCofins = String.Empty
          End If
          If Not oDataReader.Item("Tx_AliquotaCofins") Is DBNull.Value Then
            .TxAliquotaCofins = oDataReader.Item("Tx_AliquotaCofins")
          Else
            .TxAliquotaCofins = String.Empty
          End If
          If Not oDataReader.Item("Vl_Cofins") Is DBNull.Value Then
            .VlCofins = oDataReader.Item("Vl_Cofins")
          Else
            .VlCofins = String.Empty
          End If
          If Not oDataReader.Item("Ic_DestacarIcmsST") Is DBNull.Value Then
            .IcDestacarIcmsST = oDataReader.Item("Ic_DestacarIcmsST")
          Else
            .IcDestacarIcmsST = False
          End If
          If Not oDataReader.Item("No_Tipo") Is DBNull.Value Then
            .NoTipo = oDataReader.Item("No_Tipo")
          Else
            .NoTipo = 0
          End If
          If Not oDataReader.Item("Ds_Observacao") Is DBNull.Value Then
            .DsObservacao = oDataReader.Item("Ds_Observacao")
          Else
            .DsObservacao = String.Empty
          End If
          ' Ic_FazerEntrega and Ic_ParaViagem are read before the dates here and after them in
          ' Consultar; the order is irrelevant because each column is fetched by name.
          If Not oDataReader.Item("Ic_FazerEntrega") Is DBNull.Value Then
            .IcFazerEntrega = oDataReader.Item("Ic_FazerEntrega")
          Else
            .IcFazerEntrega = False
          End If
          If Not oDataReader.Item("Ic_ParaViagem") Is DBNull.Value Then
            .IcParaViagem = oDataReader.Item("Ic_ParaViagem")
          Else
            .IcParaViagem = False
          End If
          If Not oDataReader.Item("Dt_Emissao") Is DBNull.Value Then
            .DtEmissao = oDataReader.Item("Dt_Emissao")
          Else
            .DtEmissao = Date.MinValue
          End If
          If Not oDataReader.Item("Dt_Vencimento") Is DBNull.Value Then
            .DtVencimento = oDataReader.Item("Dt_Vencimento")
          Else
            .DtVencimento = Date.MinValue
          End If
          If Not oDataReader.Item("Hr_Emissao") Is DBNull.Value Then
            .HrEmissao = oDataReader.Item("Hr_Emissao")
          Else
            .HrEmissao = String.Empty
          End If
          If Not oDataReader.Item("No_AndamentoEntrega") Is DBNull.Value Then
            .NoAndamentoEntrega = oDataReader.Item("No_AndamentoEntrega")
          Else
            .NoAndamentoEntrega = 0
          End If
          If Not oDataReader.Item("Vl_Frete") Is DBNull.Value Then
            .VlFrete = oDataReader.Item("Vl_Frete")
          Else
            .VlFrete = 0
          End If
          If Not oDataReader.Item("Vl_Entrega") Is DBNull.Value Then
            .VlEntrega = oDataReader.Item("Vl_Entrega")
          Else
            .VlEntrega = 0
          End If
          If Not oDataReader.Item("Vl_TotalItem") Is DBNull.Value Then
            .VlTotalItem = oDataReader.Item("Vl_TotalItem")
          Else
            .VlTotalItem = 0
          End If
          If Not oDataReader.Item("No_SenhaChamadaCliente") Is DBNull.Value Then
            .NoSenhaChamadaCliente = oDataReader.Item("No_SenhaChamadaCliente")
          Else
            .NoSenhaChamadaCliente = 0
          End If
          If Not oDataReader.Item("Vl_Comissao") Is DBNull.Value Then
            .VlComissao = oDataReader.Item("Vl_Comissao")
          Else
            .VlComissao = 0
          End If
          If Not oDataReader.Item("Cd_TipoNFFaturamento") Is DBNull.Value Then
            .CdTipoNFFaturamento = oDataReader.Item("Cd_TipoNFFaturamento")
          Else
            .CdTipoNFFaturamento = 0
          End If
          If Not oDataReader.Item("No_NotaFaturamento") Is DBNull.Value Then
            .NoNotaFaturamento = oDataReader.Item("No_NotaFaturamento")
          Else
            .NoNotaFaturamento = 0
          End If
          If Not oDataReader.Item("Vl_FederalSeProdutoNacional") Is DBNull.Value Then
            .VlFederalSeProdutoNacional = oDataReader.Item("Vl_FederalSeProdutoNacional")
          Else
            .VlFederalSeProdutoNacional = 0
          End If
          If Not oDataReader.Item("Vl_EstadualSeProdutoNacional") Is DBNull.Value Then
            .VlEstadualSeProdutoNacional = oDataReader.Item("Vl_EstadualSeProdutoNacional")
          Else
            .VlEstadualSeProdutoNacional = 0
          End If
          If Not oDataReader.Item("Cd_FonteIncidenciaImposto") Is DBNull.Value Then
            .CdFonteIncidenciaImposto = oDataReader.Item("Cd_FonteIncidenciaImposto")
          Else
            .CdFonteIncidenciaImposto = 0
          End If
          If Not oDataReader.Item("No_CheckSum") Is DBNull.Value Then
            .NoCheckSum = oDataReader.Item("No_CheckSum")
          Else
            .NoCheckSum = 0
          End If
        End With
      End If

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
      If oDataReader IsNot Nothing Then oDataReader.Close()
    End Try
    ' Nothing when no row was found; callers must test for it before touching the item.
    Return oItemNotaSaidaBO
  End Function
#End Region

#Region "_Consultar"
  ''' <summary>
  ''' Same query and mapping as Consultar, but for callers that built this object over their own
  ''' BancoDeDados: it neither opens nor closes the connection, so BDados must already be open.
  ''' </summary>
  Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, _
                             Optional ByVal CdTipoNF As Byte = 0, _
                             Optional ByVal NoItem As Integer = 0, _
                             Optional ByVal NoNota As Integer = 0, _
                             Optional ByVal CdProduto As Integer = 0, _
                             Optional ByVal CdAbastecimento As Integer = 0) As List(Of ItemNotaSaidaBO)

    Dim oItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL
    Dim oDataReader As Common.DbDataReader = Nothing
    Dim oItemNotaSaidaBOCollection As New List(Of ItemNotaSaidaBO)

    Try

      ' The permission check still runs and, through Contexto._obterUsuario, needs the caller's
      ' connection to be open.
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      ' Runs on the caller's connection, so inside a caller's TransactionScope the read sees that
      ' transaction's data.
      oDataReader = oItemNotaSaidaDAL._consultar(BDados, CdPessoaUsuaria, CdTipoNF, NoItem, NoNota, CdProduto, CdAbastecimento)

      Do While oDataReader.Read()

        Dim oItemNotaSaidaBO As New ItemNotaSaidaBO(BDados)
        With oItemNotaSaidaBO
          If Not oDataReader.Item("Cd_Abastecimento") Is DBNull.Value Then
            .CdAbastecimento = oDataReader.Item("Cd_Abastecimento")
          Else
            .CdAbastecimento = 0
          End If
          If Not oDataReader.Item("Cd_CfopItem") Is DBNull.Value Then
            .CdCfopItem = oDataReader.Item("Cd_CfopItem")
          Else
            .CdCfopItem = String.Empty
          End If
          If Not oDataReader.Item("Cd_CompCFOP") Is DBNull.Value Then
            .CdCompCFOP = oDataReader.Item("Cd_CompCFOP")
          Else
            .CdCompCFOP = String.Empty
          End If
          If Not oDataReader.Item("Cd_Kardex") Is DBNull.Value Then
            .CdKardex = oDataReader.Item("Cd_Kardex")
          Else
            .CdKardex = 0
          End If
          If Not oDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = oDataReader.Item("Cd_PessoaUsuaria")
          Else
            .CdPessoaUsuaria = 0
          End If
          If Not oDataReader.Item("Cd_Produto") Is DBNull.Value Then
            .CdProduto = oDataReader.Item("Cd_Produto")
          Else
            .CdProduto = 0
          End If
          If Not oDataReader.Item("Cd_GrupoProdutoTef") Is DBNull.Value Then
            .CdGrupoProdutoTef = oDataReader.Item("Cd_GrupoProdutoTef")
          Else
            .CdGrupoProdutoTef = 0
          End If
          If Not oDataReader.Item("Cd_TipoNF") Is DBNull.Value Then
            .CdTipoNF = oDataReader.Item("Cd_TipoNF")
          Else
            .CdTipoNF = 0
          End If
          If Not oDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = oDataReader.Item("Ic_Sincronizado")
          Else
            .IcSincronizado = False
          End If
          If Not oDataReader.Item("No_ChecksumPAF") Is DBNull.Value Then
            .NoChecksumPAF = oDataReader.Item("No_ChecksumPAF")
          Else
            .NoChecksumPAF = 0
          End If
          If Not oDataReader.Item("No_CstPisCofins") Is DBNull.Value Then
            .NoCstPisCofins = oDataReader.Item("No_CstPisCofins")
          Else
            .NoCstPisCofins = 0
          End If
          If Not oDataReader.Item("No_Item") Is DBNull.Value Then
            .NoItem = oDataReader.Item("No_Item")
          Else
            .NoItem = 0
          End If
          If Not oDataReader.Item("No_NaturezaReceita") Is DBNull.Value Then
            .NoNaturezaReceita = oDataReader.Item("No_NaturezaReceita")
          Else
            .NoNaturezaReceita = 0
          End If
          If Not oDataReader.Item("No_Nota") Is DBNull.Value Then
            .NoNota = oDataReader.Item("No_Nota")
          Else
            .NoNota = 0
          End If
          If Not oDataReader.Item("No_SitTributaria") Is DBNull.Value Then
            .NoSitTributaria = oDataReader.Item("No_SitTributaria")
          Else
            .NoSitTributaria = String.Empty
          End If
          If Not oDataReader.Item("No_TribIcms") Is DBNull.Value Then
            .NoTribIcms = oDataReader.Item("No_TribIcms")
          Else
            .NoTribIcms = String.Empty
          End If
          If Not oDataReader.Item("Qt_Unidade") Is DBNull.Value Then
            .QtUnidade = oDataReader.Item("Qt_Unidade")
          Else
            .QtUnidade = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaEstadual") Is DBNull.Value Then
            .TxAliquotaEstadual = oDataReader.Item("Tx_AliquotaEstadual")
          Else
            .TxAliquotaEstadual = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaFederal") Is DBNull.Value Then
            .TxAliquotaFederal = oDataReader.Item("Tx_AliquotaFederal")
          Else
            .TxAliquotaFederal = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaMunicipal") Is DBNull.Value Then
            .TxAliquotaMunicipal = oDataReader.Item("Tx_AliquotaMunicipal")
          Else
            .TxAliquotaMunicipal = 0
          End If
          If Not oDataReader.Item("Tx_BaseCalculo") Is DBNull.Value Then
            .TxBaseCalculo = oDataReader.Item("Tx_BaseCalculo")
          Else
            .TxBaseCalculo = 0
          End If
          If Not oDataReader.Item("Tx_Icms") Is DBNull.Value Then
            .TxIcms = oDataReader.Item("Tx_Icms")
          Else
            .TxIcms = 0
          End If
          If Not oDataReader.Item("Tx_IPIItem") Is DBNull.Value Then
            .TxIPIItem = oDataReader.Item("Tx_IPIItem")
          Else
            .TxIPIItem = 0
          End If
          If Not oDataReader.Item("Vl_AcrescimoItem") Is DBNull.Value Then
            .VlAcrescimoItem = oDataReader.Item("Vl_AcrescimoItem")
          Else
            .VlAcrescimoItem = 0
          End If
          If Not oDataReader.Item("Vl_BaseCalculoIcmsStAnterior") Is DBNull.Value Then
            .VlBaseCalculoIcmsStAnterior = oDataReader.Item("Vl_BaseCalculoIcmsStAnterior")
          Else
            .VlBaseCalculoIcmsStAnterior = 0
          End If
          If Not oDataReader.Item("Vl_BCCofins") Is DBNull.Value Then
            .VlBCCofins = oDataReader.Item("Vl_BCCofins")
          Else
            .VlBCCofins = 0
          End If
          If Not oDataReader.Item("Vl_BCIcmsItem") Is DBNull.Value Then
            .VlBCIcmsItem = oDataReader.Item("Vl_BCIcmsItem")
          Else
            .VlBCIcmsItem = 0
          End If
          If Not oDataReader.Item("Vl_BCIcmsSTItem") Is DBNull.Value Then
            .VlBCIcmsSTItem = oDataReader.Item("Vl_BCIcmsSTItem")
          Else
            .VlBCIcmsSTItem = 0
          End If
          If Not oDataReader.Item("Vl_BCPis") Is DBNull.Value Then
            .VlBCPis = oDataReader.Item("Vl_BCPis")
          Else
            .VlBCPis = 0
          End If
          If Not oDataReader.Item("Vl_DescontoItem") Is DBNull.Value Then
            .VlDescontoItem = oDataReader.Item("Vl_DescontoItem")
          Else
            .VlDescontoItem = 0
          End If
          If Not oDataReader.Item("Vl_IcmsItem") Is DBNull.Value Then
            .VlIcmsItem = oDataReader.Item("Vl_IcmsItem")
          Else
            .VlIcmsItem = 0
          End If
          If Not oDataReader.Item("Vl_IcmsStAnterior") Is DBNull.Value Then
            .VlIcmsStAnterior = oDataReader.Item("Vl_IcmsStAnterior")
          Else
            .VlIcmsStAnterior = 0
          End If
          If Not oDataReader.Item("Vl_IcmsSTItem") Is DBNull.Value Then
            .VlIcmsSTItem = oDataReader.Item("Vl_IcmsSTItem")
          Else
            .VlIcmsSTItem = 0
          End If
          If Not oDataReader.Item("Vl_IPIItem") Is DBNull.Value Then
            .VlIPIItem = oDataReader.Item("Vl_IPIItem")
          Else
            .VlIPIItem = 0
          End If
          If Not oDataReader.Item("Vl_OutrasDespesasItem") Is DBNull.Value Then
            .VlOutrasDespesasItem = oDataReader.Item("Vl_OutrasDespesasItem")
          Else
            .VlOutrasDespesasItem = 0
          End If
          If Not oDataReader.Item("Vl_UnitTabela") Is DBNull.Value Then
            .VlUnitTabela = oDataReader.Item("Vl_UnitTabela")
          Else
            .VlUnitTabela = 0
          End If
          If Not oDataReader.Item("Vl_UnitVenda") Is DBNull.Value Then
            .VlUnitVenda = oDataReader.Item("Vl_UnitVenda")
          Else
            .VlUnitVenda = 0
          End If
          If Not oDataReader.Item("Nm_Produto") Is DBNull.Value Then
            .NmProduto = oDataReader.Item("Nm_Produto")
          Else
            .NmProduto = String.Empty
          End If
          If Not oDataReader.Item("Cd_Unidade") Is DBNull.Value Then
            .CdUnidade = oDataReader.Item("Cd_Unidade")
          Else
            .CdUnidade = String.Empty
          End If
          If Not oDataReader.Item("Ds_ClassificacaoFiscal") Is DBNull.Value Then
            .DsClassificacaoFiscal = oDataReader.Item("Ds_ClassificacaoFiscal")
          Else
            .DsClassificacaoFiscal = String.Empty
          End If
          If Not oDataReader.Item("No_CstSaida") Is DBNull.Value Then
            .NoCstSaida = oDataReader.Item("No_CstSaida")
          Else
            .NoCstSaida = String.Empty
          End If
          If Not oDataReader.Item("Vl_BaseCalculoPIS") Is DBNull.Value Then
            .VlBaseCalculoPIS = oDataReader.Item("Vl_BaseCalculoPIS")
          Else
            .VlBaseCalculoPIS = String.Empty
          End If
          If Not oDataReader.Item("Tx_AliquotaPIS") Is DBNull.Value Then
            .TxAliquotaPIS = oDataReader.Item("Tx_AliquotaPIS")
          Else
            .TxAliquotaPIS = String.Empty
          End If
          If Not oDataReader.Item("Vl_PIS") Is DBNull.Value Then
            .VlPIS = oDataReader.Item("Vl_PIS")
          Else
            .VlPIS = String.Empty
          End If
          If Not oDataReader.Item("Vl_BaseCalculoCofins") Is DBNull.Value Then
            .VlBaseCalculoCofins = oDataReader.Item("Vl_BaseCalculoCofins")
          Else
            .VlBaseCalculoCofins = String.Empty
          End If
          If Not oDataReader.Item("Tx_AliquotaCofins") Is DBNull.Value Then
            .TxAliquotaCofins = oDataReader.Item("Tx_AliquotaCofins")
          Else
            .TxAliquotaCofins = String.Empty
          End If
          If Not oDataReader.Item("Vl_Cofins") Is DBNull.Value Then
            .VlCofins = oDataReader.Item("Vl_Cofins")
          Else
            .VlCofins = String.Empty
          End If
          If Not oDataReader.Item("Ic_DestacarIcmsST") Is DBNull.Value Then
            .IcDestacarIcmsST = oDataReader.Item("Ic_DestacarIcmsST")
          Else
            .IcDestacarIcmsST = False
          End If
          If Not oDataReader.Item("No_Tipo") Is DBNull.Value Then
            .NoTipo = oDataReader.Item("No_Tipo")
          Else
            .NoTipo = 0
          End If
          If Not oDataReader.Item("Ds_Observacao") Is DBNull.Value Then
            .DsObservacao = oDataReader.Item("Ds_Observacao")
          Else
            .DsObservacao = String.Empty
          End If
          If Not oDataReader.Item("Dt_Emissao") Is DBNull.Value Then
            .DtEmissao = oDataReader.Item("Dt_Emissao")
          Else
            .DtEmissao = Date.MinValue
          End If
          If Not oDataReader.Item("Dt_Vencimento") Is DBNull.Value Then
            .DtVencimento = oDataReader.Item("Dt_Vencimento")
          Else
            .DtVencimento = Date.MinValue
          End If
          If Not oDataReader.Item("Hr_Emissao") Is DBNull.Value Then
            .HrEmissao = oDataReader.Item("Hr_Emissao")
          Else
            .HrEmissao = String.Empty
          End If
          If Not oDataReader.Item("Ic_FazerEntrega") Is DBNull.Value Then
            .IcFazerEntrega = oDataReader.Item("Ic_FazerEntrega")
          Else
            .IcFazerEntrega = False
          End If
          If Not oDataReader.Item("Ic_ParaViagem") Is DBNull.Value Then
            .IcParaViagem = oDataReader.Item("Ic_ParaViagem")
          Else
            .IcParaViagem = False
          End If
          If Not oDataReader.Item("No_AndamentoEntrega") Is DBNull.Value Then
            .NoAndamentoEntrega = oDataReader.Item("No_AndamentoEntrega")
          Else
            .NoAndamentoEntrega = 0
          End If
          If Not oDataReader.Item("Vl_Frete") Is DBNull.Value Then
            .VlFrete = oDataReader.Item("Vl_Frete")
          Else
            .VlFrete = 0
          End If
          If Not oDataReader.Item("Vl_Entrega") Is DBNull.Value Then
            .VlEntrega = oDataReader.Item("Vl_Entrega")
          Else
            .VlEntrega = 0
          End If
          If Not oDataReader.Item("Vl_TotalItem") Is DBNull.Value Then
            .VlTotalItem = oDataReader.Item("Vl_TotalItem")
          Else
            .VlTotalItem = 0
          End If
          If Not oDataReader.Item("No_SenhaChamadaCliente") Is DBNull.Value Then
            .NoSenhaChamadaCliente = oDataReader.Item("No_SenhaChamadaCliente")
          Else
            .NoSenhaChamadaCliente = 0
          End If
          If Not oDataReader.Item("Vl_Comissao") Is DBNull.Value Then
            .VlComissao = oDataReader.Item("Vl_Comissao")
          Else
            .VlComissao = 0
          End If
          If Not oDataReader.Item("Cd_TipoNFFaturamento") Is DBNull.Value Then
            .CdTipoNFFaturamento = oDataReader.Item("Cd_TipoNFFaturamento")
          Else
            .CdTipoNFFaturamento = 0
          End If
          If Not oDataReader.Item("No_NotaFaturamento") Is DBNull.Value Then
            .NoNotaFaturamento = oDataReader.Item("No_NotaFaturamento")
          Else
            .NoNotaFaturamento = 0
          End If
          If Not oDataReader.Item("Vl_FederalSeProdutoNacional") Is DBNull.Value Then
            .VlFederalSeProdutoNacional = oDataReader.Item("Vl_FederalSeProdutoNacional")
          Else
            .VlFederalSeProdutoNacional = 0
          End If
          If Not oDataReader.Item("Vl_EstadualSeProdutoNacional") Is DBNull.Value Then
            .VlEstadualSeProdutoNacional = oDataReader.Item("Vl_EstadualSeProdutoNacional")
          Else
            .VlEstadualSeProdutoNacional = 0
          End If
          If Not oDataReader.Item("Cd_FonteIncidenciaImposto") Is DBNull.Value Then
            .CdFonteIncidenciaImposto = oDataReader.Item("Cd_FonteIncidenciaImposto")
          Else
            .CdFonteIncidenciaImposto = 0
          End If
          If Not oDataReader.Item("No_CheckSum") Is DBNull.Value Then
            .NoCheckSum = oDataReader.Item("No_CheckSum")
          Else
            .NoCheckSum = 0
          End If
        End With
        oItemNotaSaidaBOCollection.Add(oItemNotaSaidaBO)

      Loop

    Catch ex As Exception
      Throw ex
    Finally
      ' Only the reader is closed here; the connection belongs to the caller and stays open for
      ' its remaining work.
      If oDataReader IsNot Nothing Then oDataReader.Close()
    End Try
    Return oItemNotaSaidaBOCollection
  End Function

#End Region

#Region "_Obter"
  ''' <summary>
  ''' Single-item lookup for callers that own the open connection; same guard, query and mapping as
  ''' Obter, without opening or closing BDados.
  ''' </summary>
  Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoItem As Integer, ByRef NoNota As Integer) As ItemNotaSaidaBO

    ' Same rule as Obter: only an all-zero key set is rejected before any database work.
    If CdPessoaUsuaria = 0 And CdTipoNF = 0 And NoItem = 0 And NoNota = 0 Then
      Throw New Exception("Erro na consulta da ItemNotaSaida, não foi informado o código para pesquisa")
    End If

    Dim oItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL
    Dim oDataReader As Common.DbDataReader = Nothing
    Dim oItemNotaSaidaBO As ItemNotaSaidaBO = Nothing

    Try

      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      oDataReader = oItemNotaSaidaDAL._obter(BDados, CdPessoaUsuaria, CdTipoNF, NoItem, NoNota)
      ' As in Obter, only the first row is mapped and Nothing is returned when there is none.
      If oDataReader.Read() Then

        oItemNotaSaidaBO = New ItemNotaSaidaBO(BDados)
        With oItemNotaSaidaBO
          If Not oDataReader.Item("Cd_Abastecimento") Is DBNull.Value Then
            .CdAbastecimento = oDataReader.Item("Cd_Abastecimento")
          Else
            .CdAbastecimento = 0
          End If
          If Not oDataReader.Item("Cd_CfopItem") Is DBNull.Value Then
            .CdCfopItem = oDataReader.Item("Cd_CfopItem")
          Else
            .CdCfopItem = String.Empty
          End If
          If Not oDataReader.Item("Cd_CompCFOP") Is DBNull.Value Then
            .CdCompCFOP = oDataReader.Item("Cd_CompCFOP")
          Else
            .CdCompCFOP = String.Empty
          End If
          If Not oDataReader.Item("Cd_Kardex") Is DBNull.Value Then
            .CdKardex = oDataReader.Item("Cd_Kardex")
          Else
            .CdKardex = 0
          End If
          If Not oDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = oDataReader.Item("Cd_PessoaUsuaria")
          Else
            .CdPessoaUsuaria = 0
          End If
          If Not oDataReader.Item("Cd_Produto") Is DBNull.Value Then
            .CdProduto = oDataReader.Item("Cd_Produto")
          Else
            .CdProduto = 0
          End If
          If Not oDataReader.Item("Cd_GrupoProdutoTef") Is DBNull.Value Then
            .CdGrupoProdutoTef = oDataReader.Item("Cd_GrupoProdutoTef")
          Else
            .CdGrupoProdutoTef = 0
          End If
          If Not oDataReader.Item("Cd_TipoNF") Is DBNull.Value Then
            .CdTipoNF = oDataReader.Item("Cd_TipoNF")
          Else
            .CdTipoNF = 0
          End If
          If Not oDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = oDataReader.Item("Ic_Sincronizado")
          Else
            .IcSincronizado = False
          End If
          If Not oDataReader.Item("No_ChecksumPAF") Is DBNull.Value Then
            .NoChecksumPAF = oDataReader.Item("No_ChecksumPAF")
          Else
            .NoChecksumPAF = 0
          End If
          If Not oDataReader.Item("No_CstPisCofins") Is DBNull.Value Then
            .NoCstPisCofins = oDataReader.Item("No_CstPisCofins")
          Else
            .NoCstPisCofins = 0
          End If
          If Not oDataReader.Item("No_Item") Is DBNull.Value Then
            .NoItem = oDataReader.Item("No_Item")
          Else
            .NoItem = 0
          End If
          If Not oDataReader.Item("No_NaturezaReceita") Is DBNull.Value Then
            .NoNaturezaReceita = oDataReader.Item("No_NaturezaReceita")
          Else
            .NoNaturezaReceita = 0
          End If
          If Not oDataReader.Item("No_Nota") Is DBNull.Value Then
            .NoNota = oDataReader.Item("No_Nota")
          Else
            .NoNota = 0
          End If
          If Not oDataReader.Item("No_SitTributaria") Is DBNull.Value Then
            .NoSitTributaria = oDataReader.Item("No_SitTributaria")
          Else
            .NoSitTributaria = String.Empty
          End If
          If Not oDataReader.Item("No_TribIcms") Is DBNull.Value Then
            .NoTribIcms = oDataReader.Item("No_TribIcms")
          Else
            .NoTribIcms = String.Empty
          End If
          If Not oDataReader.Item("Qt_Unidade") Is DBNull.Value Then
            .QtUnidade = oDataReader.Item("Qt_Unidade")
          Else
            .QtUnidade = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaEstadual") Is DBNull.Value Then
            .TxAliquotaEstadual = oDataReader.Item("Tx_AliquotaEstadual")
          Else
            .TxAliquotaEstadual = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaFederal") Is DBNull.Value Then
            .TxAliquotaFederal = oDataReader.Item("Tx_AliquotaFederal")
          Else
            .TxAliquotaFederal = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaMunicipal") Is DBNull.Value Then
            .TxAliquotaMunicipal = oDataReader.Item("Tx_AliquotaMunicipal")
          Else
            .TxAliquotaMunicipal = 0
          End If
          If Not oDataReader.Item("Tx_BaseCalculo") Is DBNull.Value Then
            .TxBaseCalculo = oDataReader.Item("Tx_BaseCalculo")
          Else
            .TxBaseCalculo = 0
          End If
          If Not oDataReader.Item("Tx_Icms") Is DBNull.Value Then
            .TxIcms = oDataReader.Item("Tx_Icms")
          Else
            .TxIcms = 0
          End If
          If Not oDataReader.Item("Tx_IPIItem") Is DBNull.Value Then
            .TxIPIItem = oDataReader.Item("Tx_IPIItem")
          Else
            .TxIPIItem = 0
          End If
          If Not oDataReader.Item("Vl_AcrescimoItem") Is DBNull.Value Then
            .VlAcrescimoItem = oDataReader.Item("Vl_AcrescimoItem")
          Else
            .VlAcrescimoItem = 0
          End If
          If Not oDataReader.Item("Vl_BaseCalculoIcmsStAnterior") Is DBNull.Value Then
            .VlBaseCalculoIcmsStAnterior = oDataReader.Item("Vl_BaseCalculoIcmsStAnterior")
          Else
            .VlBaseCalculoIcmsStAnterior = 0
          End If
          If Not oDataReader.Item("Vl_BCCofins") Is DBNull.Value Then
            .VlBCCofins = oDataReader.Item("Vl_BCCofins")
          Else
            .VlBCCofins = 0
          End If
          If Not oDataReader.Item("Vl_BCIcmsItem") Is DBNull.Value Then
            .VlBCIcmsItem = oDataReader.Item("Vl_BCIcmsItem")
          Else
            .VlBCIcmsItem = 0
          End If
          If Not oDataReader.Item("Vl_BCIcmsSTItem") Is DBNull.Value Then
            .VlBCIcmsSTItem = oDataReader.Item("Vl_BCIcmsSTItem")
          Else
            .VlBCIcmsSTItem = 0
          End If
          If Not oDataReader.Item("Vl_BCPis") Is DBNull.Value Then
            .VlBCPis = oDataReader.Item("Vl_BCPis")
          Else
            .VlBCPis = 0
          End If
          If Not oDataReader.Item("Vl_DescontoItem") Is DBNull.Value Then
            .VlDescontoItem = oDataReader.Item("Vl_DescontoItem")
          Else
            .VlDescontoItem = 0
          End If
          If Not oDataReader.Item("Vl_IcmsItem") Is DBNull.Value Then
            .VlIcmsItem = oDataReader.Item("Vl_IcmsItem")
          Else
            .VlIcmsItem = 0
          End If
          If Not oDataReader.Item("Vl_IcmsStAnterior") Is DBNull.Value Then
            .VlIcmsStAnterior = oDataReader.Item("Vl_IcmsStAnterior")
          Else
            .VlIcmsStAnterior = 0
          End If
          If Not oDataReader.Item("Vl_IcmsSTItem") Is DBNull.Value Then
            .VlIcmsSTItem = oDataReader.Item("Vl_IcmsSTItem")
          Else
            .VlIcmsSTItem = 0
          End If
          If Not oDataReader.Item("Vl_IPIItem") Is DBNull.Value Then
            .VlIPIItem = oDataReader.Item("Vl_IPIItem")
          Else
            .VlIPIItem = 0
          End If
          If Not oDataReader.Item("Vl_OutrasDespesasItem") Is DBNull.Value Then
            .VlOutrasDespesasItem = oDataReader.Item("Vl_OutrasDespesasItem")
          Else
            .VlOutrasDespesasItem = 0
          End If
          If Not oDataReader.Item("Vl_UnitTabela") Is DBNull.Value Then
            .VlUnitTabela = oDataReader.Item("Vl_UnitTabela")
          Else
            .VlUnitTabela = 0
          End If
          If Not oDataReader.Item("Vl_UnitVenda") Is DBNull.Value Then
            .VlUnitVenda = oDataReader.Item("Vl_UnitVenda")
          Else
            .VlUnitVenda = 0
          End If
          If Not oDataReader.Item("Nm_Produto") Is DBNull.Value Then
            .NmProduto = oDataReader.Item("Nm_Produto")
          Else
            .NmProduto = String.Empty
          End If
          If Not oDataReader.Item("Cd_Unidade") Is DBNull.Value Then
            .CdUnidade = oDataReader.Item("Cd_Unidade")
          Else
            .CdUnidade = String.Empty
          End If
          If Not oDataReader.Item("Ds_ClassificacaoFiscal") Is DBNull.Value Then
            .DsClassificacaoFiscal = oDataReader.Item("Ds_ClassificacaoFiscal")
          Else
            .DsClassificacaoFiscal = String.Empty
          End If
          If Not oDataReader.Item("No_CstSaida") Is DBNull.Value Then
            .NoCstSaida = oDataReader.Item("No_CstSaida")
          Else
            .NoCstSaida = String.Empty
          End If
          If Not oDataReader.Item("Vl_BaseCalculoPIS") Is DBNull.Value Then
            .VlBaseCalculoPIS = oDataReader.Item("Vl_BaseCalculoPIS")
          Else
            .VlBaseCalculoPIS = String.Empty
          End If
          If Not oDataReader.Item("Tx_AliquotaPIS") Is DBNull.Value Then
            .TxAliquotaPIS = oDataReader.Item("Tx_AliquotaPIS")
          Else
            .TxAliquotaPIS = String.Empty
          End If
          If Not oDataReader.Item("Vl_PIS") Is DBNull.Value Then
            .VlPIS = oDataReader.Item("Vl_PIS")
          Else
            .VlPIS = String.Empty
          End If
          If Not oDataReader.Item("Vl_BaseCalculoCofins") Is DBNull.Value Then
            .VlBaseCalculoCofins = oDataReader.Item("Vl_BaseCalculoCofins")
          Else
            .VlBaseCalculoCofins = String.Empty
          End If
          If Not oDataReader.Item("Tx_AliquotaCofins") Is DBNull.Value Then
            .TxAliquotaCofins = oDataReader.Item("Tx_AliquotaCofins")
          Else
            .TxAliquotaCofins = String.Empty
          End If
          If Not oDataReader.Item("Vl_Cofins") Is DBNull.Value Then
            .VlCofins = oDataReader.Item("Vl_Cofins")
          Else
            .VlCofins = String.Empty
          End If
          If Not oDataReader.Item("Ic_DestacarIcmsST") Is DBNull.Value Then
            .IcDestacarIcmsST = oDataReader.Item("Ic_DestacarIcmsST")
          Else
            .IcDestacarIcmsST = False
          End If
          If Not oDataReader.Item("Ic_DestacarIcmsST") Is DBNull.Value Then
            .IcDestacarIcmsST = oDataReader.Item("Ic_DestacarIcmsST")
          Else
            .IcDestacarIcmsST = False
          End If
          If Not oDataReader.Item("No_Tipo") Is DBNull.Value Then
            .NoTipo = oDataReader.Item("No_Tipo")
          Else
            .NoTipo = 0
          End If
          If Not oDataReader.Item("Ds_Observacao") Is DBNull.Value Then
            .DsObservacao = oDataReader.Item("Ds_Observacao")
          Else
            .DsObservacao = String.Empty
          End If
          If Not oDataReader.Item("Dt_Emissao") Is DBNull.Value Then
            .DtEmissao = oDataReader.Item("Dt_Emissao")
          Else
            .DtEmissao = Date.MinValue
          End If
          If Not oDataReader.Item("Dt_Vencimento") Is DBNull.Value Then
            .DtVencimento = oDataReader.Item("Dt_Vencimento")
          Else
            .DtVencimento = Date.MinValue
          End If
          If Not oDataReader.Item("Hr_Emissao") Is DBNull.Value Then
            .HrEmissao = oDataReader.Item("Hr_Emissao")
          Else
            .HrEmissao = String.Empty
          End If
          If Not oDataReader.Item("Ic_FazerEntrega") Is DBNull.Value Then
            .IcFazerEntrega = oDataReader.Item("Ic_FazerEntrega")
          Else
            .IcFazerEntrega = False
          End If
          If Not oDataReader.Item("Ic_ParaViagem") Is DBNull.Value Then
            .IcParaViagem = oDataReader.Item("Ic_ParaViagem")
          Else
            .IcParaViagem = False
          End If
          If Not oDataReader.Item("No_AndamentoEntrega") Is DBNull.Value Then
            .NoAndamentoEntrega = oDataReader.Item("No_AndamentoEntrega")
          Else
            .NoAndamentoEntrega = 0
          End If
          If Not oDataReader.Item("Vl_Frete") Is DBNull.Value Then
            .VlFrete = oDataReader.Item("Vl_Frete")
          Else
            .VlFrete = 0
          End If
          If Not oDataReader.Item("Vl_Entrega") Is DBNull.Value Then
            .VlEntrega = oDataReader.Item("Vl_Entrega")
          Else
            .VlEntrega = 0
          End If
          If Not oDataReader.Item("Vl_TotalItem") Is DBNull.Value Then
            .VlTotalItem = oDataReader.Item("Vl_TotalItem")
          Else
            .VlTotalItem = 0
          End If
          If Not oDataReader.Item("No_SenhaChamadaCliente") Is DBNull.Value Then
            .NoSenhaChamadaCliente = oDataReader.Item("No_SenhaChamadaCliente")
          Else
            .NoSenhaChamadaCliente = 0
          End If
          If Not oDataReader.Item("Vl_Comissao") Is DBNull.Value Then
            .VlComissao = oDataReader.Item("Vl_Comissao")
          Else
            .VlComissao = 0
          End If
          If Not oDataReader.Item("Cd_TipoNFFaturamento") Is DBNull.Value Then
            .CdTipoNFFaturamento = oDataReader.Item("Cd_TipoNFFaturamento")
          Else
            .CdTipoNFFaturamento = 0
          End If
          If Not oDataReader.Item("No_NotaFaturamento") Is DBNull.Value Then
            .NoNotaFaturamento = oDataReader.Item("No_NotaFaturamento")
          Else
            .NoNotaFaturamento = 0
          End If
          If Not oDataReader.Item("Vl_FederalSeProdutoNacional") Is DBNull.Value Then
            .VlFederalSeProdutoNacional = oDataReader.Item("Vl_FederalSeProdutoNacional")
          Else
            .VlFederalSeProdutoNacional = 0
          End If
          If Not oDataReader.Item("Vl_EstadualSeProdutoNacional") Is DBNull.Value Then
            .VlEstadualSeProdutoNacional = oDataReader.Item("Vl_EstadualSeProdutoNacional")
          Else
            .VlEstadualSeProdutoNacional = 0
          End If
          If Not oDataReader.Item("Cd_FonteIncidenciaImposto") Is DBNull.Value Then
            .CdFonteIncidenciaImposto = oDataReader.Item("Cd_FonteIncidenciaImposto")
          Else
            .CdFonteIncidenciaImposto = 0
          End If
          If Not oDataReader.Item("No_CheckSum") Is DBNull.Value Then
            .NoCheckSum = oDataReader.Item("No_CheckSum")
          Else
            .NoCheckSum = 0
          End If
        End With
      End If
    Catch ex As Exception
      Throw ex
    Finally
      ' Closes the reader only, so the caller's connection and any transaction it carries remain
      ' usable after the lookup.
      If oDataReader IsNot Nothing Then oDataReader.Close()
    End Try
    Return oItemNotaSaidaBO
  End Function
#End Region

#Region "Salvar"

#Region "Salvar(ByRef ItemNotaSaidaBOCollection As List(Of ItemNotaSaidaBO))"
  ''' <summary>
  ''' Saves, in one new transaction, every item of the list flagged as changed.
  ''' </summary>
  Public Sub Salvar(ByRef ItemNotaSaidaBO As List(Of ItemNotaSaidaBO))

    Try
      ' Opened only to run the permission check, which reads the user from the database.
      BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If

      ' Closed again before the scope is created, so that the connection used for the writes is
      ' opened only once the new ambient transaction is current.
      BDados.FecharConexao()

      ' RequiresNew starts a transaction of its own even when the caller is already inside a
      ' scope, so these saves commit or roll back independently of the caller's work.
      Using txEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)

        ' Reopened inside the scope; all item writes below share this one connection.
        BDados.AbrirConexao()
        For Each oColecao In ItemNotaSaidaBO
          ' Items whose FoiAtualizado is False are skipped, so an empty list or a list with no
          ' changed item completes the scope without writing anything.
          If oColecao.FoiAtualizado Then
            ' Rebinding each item to this class's BDados makes its _salvar use the connection
            ' opened inside the scope, even if the item was built by another business object.
            oColecao.DefinirBDados(BDados)
            oColecao._salvar()
          End If
        Next
        ' Reached only when every _salvar returned; if one throws, Complete is skipped and
        ' disposing the scope rolls the transaction back, so earlier items in the loop are not
        ' committed either.
        txEscopo.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      ' Closes the connection whether the scope completed or not; the rollback itself happens when
      ' the Using block disposes the scope.
      BDados.FecharConexao()
    End Try
  End Sub

#End Region

#Region "Salvar(ByRef ItemNotaSaidaBOCollection As ItemNotaSaidaBO)"
  ''' <summary>
  ''' Single-item form of Salvar: same permission check, same close-and-reopen around a RequiresNew
  ''' scope, but the item is saved without testing FoiAtualizado.
  ''' </summary>
  Public Sub Salvar(ByRef ItemNotaSaidaBO As ItemNotaSaidaBO)

    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If

      BDados.FecharConexao()

      Using txEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)

        BDados.AbrirConexao()

        ' The item is rebound to the connection opened inside the scope before its own save logic
        ' runs.
        ItemNotaSaidaBO.DefinirBDados(BDados)
        ItemNotaSaidaBO._salvar()

        ' A failure in _salvar skips this line, so the scope rolls back when disposed.
        txEscopo.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub
#End Region

#End Region

#Region "Novo"
  ''' <summary>
  ''' Returns a blank item bound to BDados after the Alterar permission check. The connection is
  ''' closed in Finally once the object is returned, so the new item holds the wrapper but not an
  ''' open connection; Incluir or Salvar reopen it before writing.
  ''' </summary>
  Public Function Novo() As ItemNotaSaidaBO

    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If

      ' The Return value is computed first; Finally then closes the connection before control
      ' reaches the caller.
      Return New ItemNotaSaidaBO(BDados)

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function
#End Region

#Region "Incluir"
  ''' <summary>
  ''' Inserts one item without a TransactionScope of its own, so it joins whatever ambient
  ''' transaction the caller has, if any, and returns the integer produced by the item's _incluir.
  ''' </summary>
  Public Function Incluir(ByRef ItemNotaSaida As ItemNotaSaidaBO) As Integer

    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Incluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
      End If

      ItemNotaSaida.DefinirBDados(BDados)
      ' The item is bound to this class's connection just before the insert, so an item created
      ' elsewhere still writes through the connection opened here.
      Return ItemNotaSaida._incluir

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function
#End Region

#Region "Alterar"
  ''' <summary>
  ''' Updates one item through its _alterar on this class's connection, with no transaction scope
  ''' created here; a caller's ambient transaction, if present, governs the outcome.
  ''' </summary>
  Public Sub Alterar(ByRef ItemNotaSaida As ItemNotaSaidaBO)

    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If

      ItemNotaSaida.DefinirBDados(BDados)
      ItemNotaSaida._alterar()

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub
#End Region

#Region "Excluir"

#Region "Excluir(ByRef ItemNotaSaidaBOCollection As List(Of ItemNotaSaidaBO))"
  '''<summary> Exclui os itens da coleção ItemNotaSaidaBO</summary>
  '''<param name="ItemNotaSaidaBO"><b>Descrição:</b><br></br>
  ''' <b>Tipo:</b> List(Of ItemNotaSaidaBO)<br></br>
  ''' <b>Default:</b> Nenhum - Parametro obrigatório</param>
  Public Sub Excluir(ByRef ItemNotaSaidaBO As List(Of ItemNotaSaidaBO), Optional ByVal IcSincronizando As Boolean = False)

    ' Unlike the list form of Salvar, every item in the list is deleted, with no change flag
    ' consulted, inside one RequiresNew transaction.
    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If

      ' Closed before the scope so the connection that performs the deletes is opened inside the
      ' new transaction.
      BDados.FecharConexao()

      Using txEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)

        BDados.AbrirConexao()
        ' An empty list completes the scope with nothing deleted; if any _excluir throws, Complete
        ' is skipped and none of the deletes commit.
        For Each oColecao In ItemNotaSaidaBO
          oColecao.DefinirBDados(BDados)
          oColecao._excluir()
        Next
        txEscopo.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub
#End Region

#Region "Excluir(ByRef ItemNotaSaidaBO As ItemNotaSaidaBO)"

  '''<summary> Exclui o item ItemNotaSaidaBO</summary>
  '''<param name="ItemNotaSaidaBO"><b>Descrição:</b><br></br>
  ''' <b>Tipo:</b> ItemNotaSaidaBO<br></br>
  ''' <b>Default:</b> Nenhum - Parametro obrigatório</param>
  Public Sub Excluir(ByRef ItemNotaSaidaBO As ItemNotaSaidaBO, Optional ByVal IcSincronizando As Boolean = False)

    ' Deletes one item in its own RequiresNew transaction, using the same open-check-close-reopen
    ' sequence as the list form.
    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If

      BDados.FecharConexao()

      Using txEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)

        BDados.AbrirConexao()

        ItemNotaSaidaBO.DefinirBDados(BDados)
        ' The item is rebound first so its delete runs on the connection opened inside the scope.
        ItemNotaSaidaBO._excluir()

        txEscopo.Complete()

      End Using

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

#End Region

#End Region

#Region " Métodos auxiliares "

  ''' <summary>
  ''' Builds a new AbastecimentoBP on this object's BancoDeDados and user on each call, so its work
  ''' shares the current connection and any transaction scope active around it.
  ''' </summary>
  Private Function _abastecimentoBP() As AbastecimentoBP
    Dim oAbastecimentoBP As New AbastecimentoBP(BDados, usuarioVO)
    Return oAbastecimentoBP
  End Function

  ''' <summary>
  ''' Permission gate keyed by method name. It returns True for each of the five names listed in the
  ''' Select and throws ErroGenericoException, naming the method, for anything else, so a misspelt
  ''' name at a call site fails at run time instead of returning False.
  ''' </summary>
  Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

    Dim icRetorno As Boolean = False

    ' The user lookup runs before the name is examined and needs BDados open; an error there
    ' propagates to the calling method.
    Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

    ' Names are compared as exact, case-sensitive strings, so a call site must pass one of these
    ' literals exactly.
    Select Case dsMetodo
      Case "Consultar"
        icRetorno = True
      Case "Incluir"
        icRetorno = True
      Case "Alterar"
        icRetorno = True
      Case "Excluir"
        icRetorno = True
      Case "Impremir"
        icRetorno = True
      Case Else
        ' The method name is placed inside the message, letting support see which operation was
        ' refused.
        Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
    End Select

    Return icRetorno

  End Function

#End Region

#Region "ObterNoItemNotaSaida"
  ''' <summary>
  ''' Returns the integer that the DAL's _obterNoItemNotaSaida yields for one note. The parameter
  ''' order here is CdPessoaUsuaria, NoNota, CdTipoNF, which differs from the CdTipoNF-before-NoNota
  ''' order used by Consultar and Obter, so positional calls must follow this signature.
  ''' </summary>
  Public Function ObterNoItemNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal NoNota As Integer, ByVal CdTipoNF As Integer) As Integer

    Try
      BDados.AbrirConexao()

      ' The value is returned from inside Try; Finally still closes the connection afterwards.
      Return _obterNoItemNotaSaida(CdPessoaUsuaria, NoNota, CdTipoNF)

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function
#End Region

#Region "ObterNmClienteDaNotaSaida"
  ''' <summary>
  ''' Opens the connection and returns the text that the Friend helper obtains from the DAL for the
  ''' given client code; no permission check is made on this path.
  ''' </summary>
  Public Function ObterNmClienteDaNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer) As String

    Try
      BDados.AbrirConexao()

      Return _obterNmClienteDaNotaSaida(CdPessoaUsuaria, CdCliente)

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function
#End Region

  ''' <summary>
  ''' Loads the items returned by the DAL's pending-sale query for one user, note type and computer,
  ''' identified by its series and name, with optional cash register, item and note filters. Its
  ''' mapping differs from Consultar: it adds customer, vehicle, km, commitment, sale type, cash
  ''' register and sale-progress columns, and omits delivery, commission and billing columns.
  ''' </summary>
  Public Function ConsultaVendaPendente(ByVal CdPessoaUsuaria As Integer, _
                                        ByVal CdTipoNF As Byte, _
                                        ByVal DsSerieComputador As String, _
                                        ByVal NmComputador As String, _
                                        Optional ByVal CdCaixa As Integer = 0, _
                                        Optional ByVal NoItem As Integer = 0, _
                                        Optional ByVal NoNota As Integer = 0) As List(Of ItemNotaSaidaBO)

    Dim oItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL
    Dim oDataReader As Common.DbDataReader = Nothing
    Dim oItemNotaSaidaBOCollection As New List(Of ItemNotaSaidaBO)

    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      ' All seven filters go to the DAL; which of the optional zero values act as filters is
      ' decided by the DAL query.
      oDataReader = oItemNotaSaidaDAL._consultaVendaPendente(BDados, CdPessoaUsuaria, CdTipoNF, DsSerieComputador, NmComputador, CdCaixa, NoItem, NoNota)

      Do While oDataReader.Read()

        Dim oItemNotaSaidaBO As New ItemNotaSaidaBO(BDados)
        With oItemNotaSaidaBO
          If Not oDataReader.Item("Cd_Abastecimento") Is DBNull.Value Then
            .CdAbastecimento = oDataReader.Item("Cd_Abastecimento")
          Else
            .CdAbastecimento = 0
          End If
          ' Cd_Pessoa, Cd_Veiculo, No_Km and Id_Empenho appear only in the pending-sale mappings,
          ' so the DAL query behind this method must return them or Item raises
          ' IndexOutOfRangeException.
          If Not oDataReader.Item("Cd_Pessoa") Is DBNull.Value Then
            .CdPessoa = oDataReader.Item("Cd_Pessoa")
          Else
            .CdPessoa = 0
          End If
          If Not oDataReader.Item("Cd_Veiculo") Is DBNull.Value Then
            .CdVeiculo = oDataReader.Item("Cd_Veiculo")
          Else
            ' The vehicle code is text, so a NULL becomes String.Empty rather than zero;
            ' Id_Empenho below follows the same rule.
            .CdVeiculo = String.Empty
          End If
          If Not oDataReader.Item("No_Km") Is DBNull.Value Then
            .NoKm = oDataReader.Item("No_Km")
          Else
            .NoKm = 0
          End If
          If Not oDataReader.Item("Id_Empenho") Is DBNull.Value Then
            .IdEmpenho = oDataReader.Item("Id_Empenho")
          Else
            .IdEmpenho = String.Empty
          End If
          If Not oDataReader.Item("Cd_CfopItem") Is DBNull.Value Then
            .CdCfopItem = oDataReader.Item("Cd_CfopItem")
          Else
            .CdCfopItem = String.Empty
          End If
          If Not oDataReader.Item("Cd_TipoVenda") Is DBNull.Value Then
            .CdTipoVenda = oDataReader.Item("Cd_TipoVenda")
          Else
            .CdTipoVenda = 0
          End If
          If Not oDataReader.Item("Cd_CompCFOP") Is DBNull.Value Then
            .CdCompCFOP = oDataReader.Item("Cd_CompCFOP")
          Else
            .CdCompCFOP = String.Empty
          End If
          If Not oDataReader.Item("Cd_Kardex") Is DBNull.Value Then
            .CdKardex = oDataReader.Item("Cd_Kardex")
          Else
            .CdKardex = 0
          End If
          If Not oDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = oDataReader.Item("Cd_PessoaUsuaria")
          Else
            .CdPessoaUsuaria = 0
          End If
          If Not oDataReader.Item("Cd_Produto") Is DBNull.Value Then
            .CdProduto = oDataReader.Item("Cd_Produto")
          Else
            .CdProduto = 0
          End If
          If Not oDataReader.Item("Cd_GrupoProdutoTef") Is DBNull.Value Then
            .CdGrupoProdutoTef = oDataReader.Item("Cd_GrupoProdutoTef")
          Else
            .CdGrupoProdutoTef = 0
          End If
          If Not oDataReader.Item("Cd_TipoNF") Is DBNull.Value Then
            .CdTipoNF = oDataReader.Item("Cd_TipoNF")
          Else
            .CdTipoNF = 0
          End If
          ' Cd_Caixa is mapped here so callers can tell which cash register each pending item
          ' belongs to; NULL becomes 0.
          If Not oDataReader.Item("Cd_Caixa") Is DBNull.Value Then
            .CdCaixa = oDataReader.Item("Cd_Caixa")
          Else
            .CdCaixa = 0
          End If
          If Not oDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = oDataReader.Item("Ic_Sincronizado")
          Else
            .IcSincronizado = False
          End If
          If Not oDataReader.Item("No_ChecksumPAF") Is DBNull.Value Then
            .NoChecksumPAF = oDataReader.Item("No_ChecksumPAF")
          Else
            .NoChecksumPAF = 0
          End If
          If Not oDataReader.Item("No_CstPisCofins") Is DBNull.Value Then
            .NoCstPisCofins = oDataReader.Item("No_CstPisCofins")
          Else
            .NoCstPisCofins = 0
          End If
          If Not oDataReader.Item("No_Item") Is DBNull.Value Then
            .NoItem = oDataReader.Item("No_Item")
          Else
            .NoItem = 0
          End If
          If Not oDataReader.Item("No_NaturezaReceita") Is DBNull.Value Then
            .NoNaturezaReceita = oDataReader.Item("No_NaturezaReceita")
          Else
            .NoNaturezaReceita = 0
          End If
          If Not oDataReader.Item("No_Nota") Is DBNull.Value Then
            .NoNota = oDataReader.Item("No_Nota")
          Else
            .NoNota = 0
          End If
          If Not oDataReader.Item("No_SitTributaria") Is DBNull.Value Then
            .NoSitTributaria = oDataReader.Item("No_SitTributaria")
          Else
            .NoSitTributaria = String.Empty
          End If
          If Not oDataReader.Item("No_TribIcms") Is DBNull.Value Then
            .NoTribIcms = oDataReader.Item("No_TribIcms")
          Else
            .NoTribIcms = String.Empty
          End If
          If Not oDataReader.Item("Qt_Unidade") Is DBNull.Value Then
            .QtUnidade = oDataReader.Item("Qt_Unidade")
          Else
            .QtUnidade = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaEstadual") Is DBNull.Value Then
            .TxAliquotaEstadual = oDataReader.Item("Tx_AliquotaEstadual")
          Else
            .TxAliquotaEstadual = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaFederal") Is DBNull.Value Then
            .TxAliquotaFederal = oDataReader.Item("Tx_AliquotaFederal")
          Else
            .TxAliquotaFederal = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaMunicipal") Is DBNull.Value Then
            .TxAliquotaMunicipal = oDataReader.Item("Tx_AliquotaMunicipal")
          Else
            .TxAliquotaMunicipal = 0
          End If
          If Not oDataReader.Item("Tx_BaseCalculo") Is DBNull.Value Then
            .TxBaseCalculo = oDataReader.Item("Tx_BaseCalculo")
          Else
            .TxBaseCalculo = 0
          End If
          If Not oDataReader.Item("Tx_Icms") Is DBNull.Value Then
            .TxIcms = oDataReader.Item("Tx_Icms")
          Else
            .TxIcms = 0
          End If
          If Not oDataReader.Item("Tx_IPIItem") Is DBNull.Value Then
            .TxIPIItem = oDataReader.Item("Tx_IPIItem")
          Else
            .TxIPIItem = 0
          End If
          If Not oDataReader.Item("Vl_AcrescimoItem") Is DBNull.Value Then
            .VlAcrescimoItem = oDataReader.Item("Vl_AcrescimoItem")
          Else
            .VlAcrescimoItem = 0
          End If
          If Not oDataReader.Item("Vl_BaseCalculoIcmsStAnterior") Is DBNull.Value Then
            .VlBaseCalculoIcmsStAnterior = oDataReader.Item("Vl_BaseCalculoIcmsStAnterior")
          Else
            .VlBaseCalculoIcmsStAnterior = 0
          End If
          If Not oDataReader.Item("Vl_BCCofins") Is DBNull.Value Then
            .VlBCCofins = oDataReader.Item("Vl_BCCofins")
          Else
            .VlBCCofins = 0
          End If
          If Not oDataReader.Item("Vl_BCIcmsItem") Is DBNull.Value Then
            .VlBCIcmsItem = oDataReader.Item("Vl_BCIcmsItem")
          Else
            .VlBCIcmsItem = 0
          End If
          If Not oDataReader.Item("Vl_BCIcmsSTItem") Is DBNull.Value Then
            .VlBCIcmsSTItem = oDataReader.Item("Vl_BCIcmsSTItem")
          Else
            .VlBCIcmsSTItem = 0
          End If
          If Not oDataReader.Item("Vl_BCPis") Is DBNull.Value Then
            .VlBCPis = oDataReader.Item("Vl_BCPis")
          Else
            .VlBCPis = 0
          End If
          If Not oDataReader.Item("Vl_DescontoItem") Is DBNull.Value Then
            .VlDescontoItem = oDataReader.Item("Vl_DescontoItem")
          Else
            .VlDescontoItem = 0
          End If
          If Not oDataReader.Item("Vl_IcmsItem") Is DBNull.Value Then
            .VlIcmsItem = oDataReader.Item("Vl_IcmsItem")
          Else
            .VlIcmsItem = 0
          End If
          If Not oDataReader.Item("Vl_IcmsStAnterior") Is DBNull.Value Then
            .VlIcmsStAnterior = oDataReader.Item("Vl_IcmsStAnterior")
          Else
            .VlIcmsStAnterior = 0
          End If
          If Not oDataReader.Item("Vl_IcmsSTItem") Is DBNull.Value Then
            .VlIcmsSTItem = oDataReader.Item("Vl_IcmsSTItem")
          Else
            .VlIcmsSTItem = 0
          End If
          If Not oDataReader.Item("Vl_IPIItem") Is DBNull.Value Then
            .VlIPIItem = oDataReader.Item("Vl_IPIItem")
          Else
            .VlIPIItem = 0
          End If
          If Not oDataReader.Item("Vl_OutrasDespesasItem") Is DBNull.Value Then
            .VlOutrasDespesasItem = oDataReader.Item("Vl_OutrasDespesasItem")
          Else
            .VlOutrasDespesasItem = 0
          End If
          If Not oDataReader.Item("Vl_UnitTabela") Is DBNull.Value Then
            .VlUnitTabela = oDataReader.Item("Vl_UnitTabela")
          Else
            .VlUnitTabela = 0
          End If
          If Not oDataReader.Item("Vl_UnitVenda") Is DBNull.Value Then
            .VlUnitVenda = oDataReader.Item("Vl_UnitVenda")
          Else
            .VlUnitVenda = 0
          End If
          If Not oDataReader.Item("Nm_Produto") Is DBNull.Value Then
            .NmProduto = oDataReader.Item("Nm_Produto")
          Else
            .NmProduto = String.Empty
          End If
          If Not oDataReader.Item("Cd_Unidade") Is DBNull.Value Then
            .CdUnidade = oDataReader.Item("Cd_Unidade")
          Else
            .CdUnidade = String.Empty
          End If
          If Not oDataReader.Item("Ds_ClassificacaoFiscal") Is DBNull.Value Then
            .DsClassificacaoFiscal = oDataReader.Item("Ds_ClassificacaoFiscal")
          Else
            .DsClassificacaoFiscal = String.Empty
          End If
          If Not oDataReader.Item("No_CstSaida") Is DBNull.Value Then
            .NoCstSaida = oDataReader.Item("No_CstSaida")
          Else
            .NoCstSaida = String.Empty
          End If
          If Not oDataReader.Item("Vl_BaseCalculoPIS") Is DBNull.Value Then
            .VlBaseCalculoPIS = oDataReader.Item("Vl_BaseCalculoPIS")
          Else
            .VlBaseCalculoPIS = String.Empty
          End If
          If Not oDataReader.Item("Tx_AliquotaPIS") Is DBNull.Value Then
            .TxAliquotaPIS = oDataReader.Item("Tx_AliquotaPIS")
          Else
            .TxAliquotaPIS = String.Empty
          End If
          If Not oDataReader.Item("Vl_PIS") Is DBNull.Value Then
            .VlPIS = oDataReader.Item("Vl_PIS")
          Else
            .VlPIS = String.Empty
          End If
          If Not oDataReader.Item("Vl_BaseCalculoCofins") Is DBNull.Value Then
            .VlBaseCalculoCofins = oDataReader.Item("Vl_BaseCalculoCofins")
          Else
            .VlBaseCalculoCofins = String.Empty
          End If
          If Not oDataReader.Item("Tx_AliquotaCofins") Is DBNull.Value Then
            .TxAliquotaCofins = oDataReader.Item("Tx_AliquotaCofins")
          Else
            .TxAliquotaCofins = String.Empty
          End If
          If Not oDataReader.Item("Vl_Cofins") Is DBNull.Value Then
            .VlCofins = oDataReader.Item("Vl_Cofins")
          Else
            .VlCofins = String.Empty
          End If
          If Not oDataReader.Item("Ic_DestacarIcmsST") Is DBNull.Value Then
            .IcDestacarIcmsST = oDataReader.Item("Ic_DestacarIcmsST")
          Else
            .IcDestacarIcmsST = False
          End If
          If Not oDataReader.Item("No_Tipo") Is DBNull.Value Then
            .NoTipo = oDataReader.Item("No_Tipo")
          Else
            .NoTipo = 0
          End If
          ' No_AndamentoVenda is mapped in the pending-sale methods, while the other queries read
          ' No_AndamentoEntrega instead; a NULL becomes 0.
          If Not oDataReader.Item("No_AndamentoVenda") Is DBNull.Value Then
            .NoAndamentoVenda = oDataReader.Item("No_AndamentoVenda")
          Else
            .NoAndamentoVenda = 0
          End If
          If Not oDataReader.Item("Ds_Observacao") Is DBNull.Value Then
            .DsObservacao = oDataReader.Item("Ds_Observacao")
          Else
            .DsObservacao = String.Empty
          End If
          If Not oDataReader.Item("Dt_Emissao") Is DBNull.Value Then
            .DtEmissao = oDataReader.Item("Dt_Emissao")
          Else
            .DtEmissao = Date.MinValue
          End If
          If Not oDataReader.Item("Dt_Vencimento") Is DBNull.Value Then
            .DtVencimento = oDataReader.Item("Dt_Vencimento")
          Else
            .DtVencimento = Date.MinValue
          End If
          If Not oDataReader.Item("Hr_Emissao") Is DBNull.Value Then
            .HrEmissao = oDataReader.Item("Hr_Emissao")
          Else
            .HrEmissao = String.Empty
          End If
          If Not oDataReader.Item("Ic_FazerEntrega") Is DBNull.Value Then
            .IcFazerEntrega = oDataReader.Item("Ic_FazerEntrega")
          Else
            .IcFazerEntrega = False
          End If
          If Not oDataReader.Item("Ic_ParaViagem") Is DBNull.Value Then
            .IcParaViagem = oDataReader.Item("Ic_ParaViagem")
          Else
            .IcParaViagem = False
          End If
          If Not oDataReader.Item("No_AndamentoVenda") Is DBNull.Value Then
            .NoAndamentoVenda = oDataReader.Item("No_AndamentoVenda")
          Else
            .NoAndamentoVenda = 0
          End If
          If Not oDataReader.Item("Vl_Frete") Is DBNull.Value Then
            .VlFrete = oDataReader.Item("Vl_Frete")
          Else
            .VlFrete = 0
          End If
          ' No_CheckSum is the last column read; Vl_Entrega, Vl_TotalItem, Vl_Comissao and the
          ' billing columns are not read here, so those properties keep whatever value the new
          ' object starts with.
          If Not oDataReader.Item("No_CheckSum") Is DBNull.Value Then
            .NoCheckSum = oDataReader.Item("No_CheckSum")
          Else
            .NoCheckSum = 0
          End If
        End With
        ' One object per pending item row, in reader order.
        oItemNotaSaidaBOCollection.Add(oItemNotaSaidaBO)

      Loop

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
      If oDataReader IsNot Nothing Then oDataReader.Close()
    End Try
    Return oItemNotaSaidaBOCollection
  End Function

  ''' <summary>
  ''' Lists pending sales at note level: each row fills only header fields such as user, note,
  ''' customer, vehicle, km, sale type, commitment, cash register, note type, delivery flags and
  ''' sale progress. No item or tax columns are read, so those properties of the returned objects
  ''' keep the values a new ItemNotaSaidaBO starts with.
  ''' </summary>
  Public Function ConsultaVendaPendenteSemItem(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal DsSerieComputador As String, ByVal NmComputador As String) As List(Of ItemNotaSaidaBO)

    Dim oItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL
    Dim oDataReader As Common.DbDataReader = Nothing
    Dim oItemNotaSaidaBOCollection As New List(Of ItemNotaSaidaBO)

    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      ' Here CdTipoNF is an Integer, while ConsultaVendaPendente takes a Byte for the same value;
      ' both are passed unchanged to the DAL.
      oDataReader = oItemNotaSaidaDAL._consultaVendaPendenteSemItem(BDados, CdPessoaUsuaria, CdTipoNF, DsSerieComputador, NmComputador)

      Do While oDataReader.Read()

        Dim oItemNotaSaidaBO As New ItemNotaSaidaBO(BDados)
        With oItemNotaSaidaBO
          ' Only the columns below must exist in the DAL result; this is the smallest mapping
          ' among the pending-sale queries.
          If Not oDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = oDataReader.Item("Cd_PessoaUsuaria")
          Else
            .CdPessoaUsuaria = 0
          End If
          If Not oDataReader.Item("No_Nota") Is DBNull.Value Then
            .NoNota = oDataReader.Item("No_Nota")
          Else
            .NoNota = 0
          End If
          If Not oDataReader.Item("Cd_Pessoa") Is DBNull.Value Then
            .CdPessoa = oDataReader.Item("Cd_Pessoa")
          Else
            .CdPessoa = 0
          End If
          If Not oDataReader.Item("Cd_Veiculo") Is DBNull.Value Then
            .CdVeiculo = oDataReader.Item("Cd_Veiculo")
          Else
            .CdVeiculo = String.Empty
          End If
          If Not oDataReader.Item("No_Km") Is DBNull.Value Then
            .NoKm = oDataReader.Item("No_Km")
          Else
            .NoKm = 0
          End If
          If Not oDataReader.Item("Cd_TipoVenda") Is DBNull.Value Then
            .CdTipoVenda = oDataReader.Item("Cd_TipoVenda")
          Else
            .CdTipoVenda = 0
          End If
          If Not oDataReader.Item("Id_Empenho") Is DBNull.Value Then
            .IdEmpenho = oDataReader.Item("Id_Empenho")
          Else
            .IdEmpenho = String.Empty
          End If
          If Not oDataReader.Item("Cd_Caixa") Is DBNull.Value Then
            .CdCaixa = oDataReader.Item("Cd_Caixa")
          Else
            .CdCaixa = 0
          End If
          If Not oDataReader.Item("Cd_TipoNF") Is DBNull.Value Then
            .CdTipoNF = oDataReader.Item("Cd_TipoNF")
          Else
            .CdTipoNF = 0
          End If
          If Not oDataReader.Item("Ic_FazerEntrega") Is DBNull.Value Then
            .IcFazerEntrega = oDataReader.Item("Ic_FazerEntrega")
          Else
            .IcFazerEntrega = False
          End If
          If Not oDataReader.Item("Ic_ParaViagem") Is DBNull.Value Then
            .IcParaViagem = oDataReader.Item("Ic_ParaViagem")
          Else
            .IcParaViagem = False
          End If
          If Not oDataReader.Item("No_AndamentoVenda") Is DBNull.Value Then
            .NoAndamentoVenda = oDataReader.Item("No_AndamentoVenda")
          Else
            .NoAndamentoVenda = 0
          End If
        End With
        ' Each row yields one object even though it describes a note rather than an item, so
        ' callers count notes by counting list entries.
        oItemNotaSaidaBOCollection.Add(oItemNotaSaidaBO)

      Loop

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
      If oDataReader IsNot Nothing Then oDataReader.Close()
    End Try
    Return oItemNotaSaidaBOCollection
  End Function

  ''' <summary>
  ''' Same mapping as ConsultaVendaPendente, but the DAL is asked through
  ''' _consultaVendaPendenteDeImportacaoXML with a required note number and no cash-register or item
  ''' filter.
  ''' </summary>
  Public Function ConsultaVendaPendenteDeImportacaoXML(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Byte, ByVal DsSerieComputador As String, ByVal NmComputador As String, ByVal NoNota As Integer) As List(Of ItemNotaSaidaBO)

    Dim oItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL
    Dim oDataReader As Common.DbDataReader = Nothing
    Dim oItemNotaSaidaBOCollection As New List(Of ItemNotaSaidaBO)

    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      ' The note number is passed as given; the DAL query decides how it narrows the pending rows.
      oDataReader = oItemNotaSaidaDAL._consultaVendaPendenteDeImportacaoXML(BDados, CdPessoaUsuaria, CdTipoNF, DsSerieComputador, NmComputador, NoNota)

      Do While oDataReader.Read()

        Dim oItemNotaSaidaBO As New ItemNotaSaidaBO(BDados)
        With oItemNotaSaidaBO
          If Not oDataReader.Item("Cd_Abastecimento") Is DBNull.Value Then
            .CdAbastecimento = oDataReader.Item("Cd_Abastecimento")
          Else
            .CdAbastecimento = 0
          End If
          If Not oDataReader.Item("Cd_Pessoa") Is DBNull.Value Then
            .CdPessoa = oDataReader.Item("Cd_Pessoa")
          Else
            .CdPessoa = 0
          End If
          If Not oDataReader.Item("Cd_Veiculo") Is DBNull.Value Then
            .CdVeiculo = oDataReader.Item("Cd_Veiculo")
          Else
            .CdVeiculo = String.Empty
          End If
          If Not oDataReader.Item("No_Km") Is DBNull.Value Then
            .NoKm = oDataReader.Item("No_Km")
          Else
            .NoKm = 0
          End If
          If Not oDataReader.Item("Id_Empenho") Is DBNull.Value Then
            .IdEmpenho = oDataReader.Item("Id_Empenho")
          Else
            .IdEmpenho = String.Empty
          End If
          If Not oDataReader.Item("Cd_CfopItem") Is DBNull.Value Then
            .CdCfopItem = oDataReader.Item("Cd_CfopItem")
          Else
            .CdCfopItem = String.Empty
          End If
          If Not oDataReader.Item("Cd_TipoVenda") Is DBNull.Value Then
            .CdTipoVenda = oDataReader.Item("Cd_TipoVenda")
          Else
            .CdTipoVenda = 0
          End If
          If Not oDataReader.Item("Cd_CompCFOP") Is DBNull.Value Then
            .CdCompCFOP = oDataReader.Item("Cd_CompCFOP")
          Else
            .CdCompCFOP = String.Empty
          End If
          If Not oDataReader.Item("Cd_Kardex") Is DBNull.Value Then
            .CdKardex = oDataReader.Item("Cd_Kardex")
          Else
            .CdKardex = 0
          End If
          If Not oDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = oDataReader.Item("Cd_PessoaUsuaria")
          Else
            .CdPessoaUsuaria = 0
          End If
          If Not oDataReader.Item("Cd_Produto") Is DBNull.Value Then
            .CdProduto = oDataReader.Item("Cd_Produto")
          Else
            .CdProduto = 0
          End If
          If Not oDataReader.Item("Cd_GrupoProdutoTef") Is DBNull.Value Then
            .CdGrupoProdutoTef = oDataReader.Item("Cd_GrupoProdutoTef")
          Else
            .CdGrupoProdutoTef = 0
          End If
          If Not oDataReader.Item("Cd_TipoNF") Is DBNull.Value Then
            .CdTipoNF = oDataReader.Item("Cd_TipoNF")
          Else
            .CdTipoNF = 0
          End If
          If Not oDataReader.Item("Cd_Caixa") Is DBNull.Value Then
            .CdCaixa = oDataReader.Item("Cd_Caixa")
          Else
            .CdCaixa = 0
          End If
          If Not oDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = oDataReader.Item("Ic_Sincronizado")
          Else
            .IcSincronizado = False
          End If
          If Not oDataReader.Item("No_ChecksumPAF") Is DBNull.Value Then
            .NoChecksumPAF = oDataReader.Item("No_ChecksumPAF")
          Else
            .NoChecksumPAF = 0
          End If
          If Not oDataReader.Item("No_CstPisCofins") Is DBNull.Value Then
            .NoCstPisCofins = oDataReader.Item("No_CstPisCofins")
          Else
            .NoCstPisCofins = 0
          End If
          If Not oDataReader.Item("No_Item") Is DBNull.Value Then
            .NoItem = oDataReader.Item("No_Item")
          Else
            .NoItem = 0
          End If
          If Not oDataReader.Item("No_NaturezaReceita") Is DBNull.Value Then
            .NoNaturezaReceita = oDataReader.Item("No_NaturezaReceita")
          Else
            .NoNaturezaReceita = 0
          End If
          If Not oDataReader.Item("No_Nota") Is DBNull.Value Then
            .NoNota = oDataReader.Item("No_Nota")
          Else
            .NoNota = 0
          End If
          If Not oDataReader.Item("No_SitTributaria") Is DBNull.Value Then
            .NoSitTributaria = oDataReader.Item("No_SitTributaria")
          Else
            .NoSitTributaria = String.Empty
          End If
          If Not oDataReader.Item("No_TribIcms") Is DBNull.Value Then
            .NoTribIcms = oDataReader.Item("No_TribIcms")
          Else
            .NoTribIcms = String.Empty
          End If
          If Not oDataReader.Item("Qt_Unidade") Is DBNull.Value Then
            .QtUnidade = oDataReader.Item("Qt_Unidade")
          Else
            .QtUnidade = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaEstadual") Is DBNull.Value Then
            .TxAliquotaEstadual = oDataReader.Item("Tx_AliquotaEstadual")
          Else
            .TxAliquotaEstadual = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaFederal") Is DBNull.Value Then
            .TxAliquotaFederal = oDataReader.Item("Tx_AliquotaFederal")
          Else
            .TxAliquotaFederal = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaMunicipal") Is DBNull.Value Then
            .TxAliquotaMunicipal = oDataReader.Item("Tx_AliquotaMunicipal")
          Else
            .TxAliquotaMunicipal = 0
          End If
          If Not oDataReader.Item("Tx_BaseCalculo") Is DBNull.Value Then
            .TxBaseCalculo = oDataReader.Item("Tx_BaseCalculo")
          Else
            .TxBaseCalculo = 0
          End If
          If Not oDataReader.Item("Tx_Icms") Is DBNull.Value Then
            .TxIcms = oDataReader.Item("Tx_Icms")
          Else
            .TxIcms = 0
          End If
          If Not oDataReader.Item("Tx_IPIItem") Is DBNull.Value Then
            .TxIPIItem = oDataReader.Item("Tx_IPIItem")
          Else
            .TxIPIItem = 0
          End If
          If Not oDataReader.Item("Vl_AcrescimoItem") Is DBNull.Value Then
            .VlAcrescimoItem = oDataReader.Item("Vl_AcrescimoItem")
          Else
            .VlAcrescimoItem = 0
          End If
          If Not oDataReader.Item("Vl_BaseCalculoIcmsStAnterior") Is DBNull.Value Then
            .VlBaseCalculoIcmsStAnterior = oDataReader.Item("Vl_BaseCalculoIcmsStAnterior")
          Else
            .VlBaseCalculoIcmsStAnterior = 0
          End If
          If Not oDataReader.Item("Vl_BCCofins") Is DBNull.Value Then
            .VlBCCofins = oDataReader.Item("Vl_BCCofins")
          Else
            .VlBCCofins = 0
          End If
          If Not oDataReader.Item("Vl_BCIcmsItem") Is DBNull.Value Then
            .VlBCIcmsItem = oDataReader.Item("Vl_BCIcmsItem")
          Else
            .VlBCIcmsItem = 0
          End If
          If Not oDataReader.Item("Vl_BCIcmsSTItem") Is DBNull.Value Then
            .VlBCIcmsSTItem = oDataReader.Item("Vl_BCIcmsSTItem")
          Else
            .VlBCIcmsSTItem = 0
          End If
          If Not oDataReader.Item("Vl_BCPis") Is DBNull.Value Then
            .VlBCPis = oDataReader.Item("Vl_BCPis")
          Else
            .VlBCPis = 0
          End If
          If Not oDataReader.Item("Vl_DescontoItem") Is DBNull.Value Then
            .VlDescontoItem = oDataReader.Item("Vl_DescontoItem")
          Else
            .VlDescontoItem = 0
          End If
          If Not oDataReader.Item("Vl_IcmsItem") Is DBNull.Value Then
            .VlIcmsItem = oDataReader.Item("Vl_IcmsItem")
          Else
            .VlIcmsItem = 0
          End If
          If Not oDataReader.Item("Vl_IcmsStAnterior") Is DBNull.Value Then
            .VlIcmsStAnterior = oDataReader.Item("Vl_IcmsStAnterior")
          Else
            .VlIcmsStAnterior = 0
          End If
          If Not oDataReader.Item("Vl_IcmsSTItem") Is DBNull.Value Then
            .VlIcmsSTItem = oDataReader.Item("Vl_IcmsSTItem")
          Else
            .VlIcmsSTItem = 0
          End If
          If Not oDataReader.Item("Vl_IPIItem") Is DBNull.Value Then
            .VlIPIItem = oDataReader.Item("Vl_IPIItem")
          Else
            .VlIPIItem = 0
          End If
          If Not oDataReader.Item("Vl_OutrasDespesasItem") Is DBNull.Value Then
            .VlOutrasDespesasItem = oDataReader.Item("Vl_OutrasDespesasItem")
          Else
            .VlOutrasDespesasItem = 0
          End If
          If Not oDataReader.Item("Vl_UnitTabela") Is DBNull.Value Then
            .VlUnitTabela = oDataReader.Item("Vl_UnitTabela")
          Else
            .VlUnitTabela = 0
          End If
          If Not oDataReader.Item("Vl_UnitVenda") Is DBNull.Value Then
            .VlUnitVenda = oDataReader.Item("Vl_UnitVenda")
          Else
            .VlUnitVenda = 0
          End If
          If Not oDataReader.Item("Nm_Produto") Is DBNull.Value Then
            .NmProduto = oDataReader.Item("Nm_Produto")
          Else
            .NmProduto = String.Empty
          End If
          If Not oDataReader.Item("Cd_Unidade") Is DBNull.Value Then
            .CdUnidade = oDataReader.Item("Cd_Unidade")
          Else
            .CdUnidade = String.Empty
          End If
          If Not oDataReader.Item("Ds_ClassificacaoFiscal") Is DBNull.Value Then
            .DsClassificacaoFiscal = oDataReader.Item("Ds_ClassificacaoFiscal")
          Else
            .DsClassificacaoFiscal = String.Empty
          End If
          If Not oDataReader.Item("No_CstSaida") Is DBNull.Value Then
            .NoCstSaida = oDataReader.Item("No_CstSaida")
          Else
            .NoCstSaida = String.Empty
          End If
          If Not oDataReader.Item("Vl_BaseCalculoPIS") Is DBNull.Value Then
            .VlBaseCalculoPIS = oDataReader.Item("Vl_BaseCalculoPIS")
          Else
            .VlBaseCalculoPIS = String.Empty
          End If
          If Not oDataReader.Item("Tx_AliquotaPIS") Is DBNull.Value Then
            .TxAliquotaPIS = oDataReader.Item("Tx_AliquotaPIS")
          Else
            .TxAliquotaPIS = String.Empty
          End If
          If Not oDataReader.Item("Vl_PIS") Is DBNull.Value Then
            .VlPIS = oDataReader.Item("Vl_PIS")
          Else
            .VlPIS = String.Empty
          End If
          If Not oDataReader.Item("Vl_BaseCalculoCofins") Is DBNull.Value Then
            .VlBaseCalculoCofins = oDataReader.Item("Vl_BaseCalculoCofins")
          Else
            .VlBaseCalculoCofins = String.Empty
          End If
          If Not oDataReader.Item("Tx_AliquotaCofins") Is DBNull.Value Then
            .TxAliquotaCofins = oDataReader.Item("Tx_AliquotaCofins")
          Else
            .TxAliquotaCofins = String.Empty
          End If
          If Not oDataReader.Item("Vl_Cofins") Is DBNull.Value Then
            .VlCofins = oDataReader.Item("Vl_Cofins")
          Else
            .VlCofins = String.Empty
          End If
          If Not oDataReader.Item("Ic_DestacarIcmsST") Is DBNull.Value Then
            .IcDestacarIcmsST = oDataReader.Item("Ic_DestacarIcmsST")
          Else
            .IcDestacarIcmsST = False
          End If
          If Not oDataReader.Item("No_Tipo") Is DBNull.Value Then
            .NoTipo = oDataReader.Item("No_Tipo")
          Else
            .NoTipo = 0
          End If
          If Not oDataReader.Item("No_AndamentoVenda") Is DBNull.Value Then
            .NoAndamentoVenda = oDataReader.Item("No_AndamentoVenda")
          Else
            .NoAndamentoVenda = 0
          End If
          If Not oDataReader.Item("Ds_Observacao") Is DBNull.Value Then
            .DsObservacao = oDataReader.Item("Ds_Observacao")
          Else
            .DsObservacao = String.Empty
          End If
          If Not oDataReader.Item("Dt_Emissao") Is DBNull.Value Then
            .DtEmissao = oDataReader.Item("Dt_Emissao")
          Else
            .DtEmissao = Date.MinValue
          End If
          If Not oDataReader.Item("Dt_Vencimento") Is DBNull.Value Then
            .DtVencimento = oDataReader.Item("Dt_Vencimento")
          Else
            .DtVencimento = Date.MinValue
          End If
          If Not oDataReader.Item("Hr_Emissao") Is DBNull.Value Then
            .HrEmissao = oDataReader.Item("Hr_Emissao")
          Else
            .HrEmissao = String.Empty
          End If
          If Not oDataReader.Item("Ic_FazerEntrega") Is DBNull.Value Then
            .IcFazerEntrega = oDataReader.Item("Ic_FazerEntrega")
          Else
            .IcFazerEntrega = False
          End If
          If Not oDataReader.Item("Ic_ParaViagem") Is DBNull.Value Then
            .IcParaViagem = oDataReader.Item("Ic_ParaViagem")
          Else
            .IcParaViagem = False
          End If
          If Not oDataReader.Item("No_AndamentoVenda") Is DBNull.Value Then
            .NoAndamentoVenda = oDataReader.Item("No_AndamentoVenda")
          Else
            .NoAndamentoVenda = 0
          End If
          If Not oDataReader.Item("Vl_Frete") Is DBNull.Value Then
            .VlFrete = oDataReader.Item("Vl_Frete")
          Else
            .VlFrete = 0
          End If
          ' As in ConsultaVendaPendente, the mapping ends with No_CheckSum and leaves delivery,
          ' commission and billing properties unread.
          If Not oDataReader.Item("No_CheckSum") Is DBNull.Value Then
            .NoCheckSum = oDataReader.Item("No_CheckSum")
          Else
            .NoCheckSum = 0
          End If
        End With
        oItemNotaSaidaBOCollection.Add(oItemNotaSaidaBO)

      Loop

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
      If oDataReader IsNot Nothing Then oDataReader.Close()
    End Try
    Return oItemNotaSaidaBOCollection
  End Function


  ''' <summary>
  ''' Removes one item row through the DAL and, when it was tied to an abastecimento, first returns
  ''' that abastecimento to pending, both inside one new transaction.
  ''' </summary>
  Public Sub ExcluirItemNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoItem As Integer, ByVal NoNota As Integer, ByVal CdAbastecimento As Integer)
    Dim oItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL
    Try

      ' Nothing is opened before the scope here, so the single AbrirConexao below already happens
      ' under the new transaction.
      Using txEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)

        BDados.AbrirConexao()

        ' Runs only for a positive code: CdAbastecimento = 0 skips straight to the delete, while
        ' 57 first resets abastecimento 57 through an AbastecimentoBP that shares this connection.
        If CdAbastecimento > 0 Then Call _abastecimentoBP._voltarAbastecimentoParaPendente(CdPessoaUsuaria, CdAbastecimento)

        ' The delete comes after the abastecimento update; if either throws, Complete is skipped
        ' and the scope rolls both back.
        oItemNotaSaidaDAL._excluirItemNotaSaida(BDados, CdPessoaUsuaria, CdTipoNF, NoItem, NoNota)
        ' Reached only when both steps succeeded, committing the abastecimento reset and the item
        ' delete together.
        txEscopo.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Loads the reduced item view the DAL returns for a set of notes given as one string, ListNota,
  ''' which is passed through unchanged. Only product, tax, quantity and value columns are mapped,
  ''' including Vl_SomaItem, which no other query in this class reads.
  ''' </summary>
  Public Function ObterItensDeNfce(ByVal CdPessoaUsuaria As Integer, ByVal ListNota As String) As List(Of ItemNotaSaidaBO)

    Dim oItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL
    Dim oDataReader As Common.DbDataReader = Nothing
    Dim oItemNotaSaidaBOCollection As New List(Of ItemNotaSaidaBO)

    Try

      BDados.AbrirConexao()

      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      ' The format of ListNota is whatever the DAL's _obterItensDeNfce expects; this method
      ' neither parses nor checks it.
      oDataReader = oItemNotaSaidaDAL._obterItensDeNfce(BDados, CdPessoaUsuaria, ListNota)

      Do While oDataReader.Read()

        Dim oItemNotaSaidaBO As New ItemNotaSaidaBO(BDados)
        With oItemNotaSaidaBO
          If Not oDataReader.Item("Cd_Produto") Is DBNull.Value Then
            .CdProduto = oDataReader.Item("Cd_Produto")
          Else
            .CdProduto = 0
          End If
          If Not oDataReader.Item("Nm_Produto") Is DBNull.Value Then
            .NmProduto = oDataReader.Item("Nm_Produto")
          Else
            .NmProduto = String.Empty
          End If
          If Not oDataReader.Item("No_SitTributaria") Is DBNull.Value Then
            .NoSitTributaria = oDataReader.Item("No_SitTributaria")
          Else
            .NoSitTributaria = String.Empty
          End If
          If Not oDataReader.Item("Tx_Icms") Is DBNull.Value Then
            .TxIcms = oDataReader.Item("Tx_Icms")
          Else
            .TxIcms = 0
          End If
          If Not oDataReader.Item("Tx_BaseCalculo") Is DBNull.Value Then
            .TxBaseCalculo = oDataReader.Item("Tx_BaseCalculo")
          Else
            .TxBaseCalculo = 0
          End If
          If Not oDataReader.Item("No_TribIcms") Is DBNull.Value Then
            .NoTribIcms = oDataReader.Item("No_TribIcms")
          Else
            .NoTribIcms = String.Empty
          End If
          If Not oDataReader.Item("No_Tipo") Is DBNull.Value Then
            .NoTipo = oDataReader.Item("No_Tipo")
          Else
            .NoTipo = 0
          End If
          If Not oDataReader.Item("Qt_Unidade") Is DBNull.Value Then
            .QtUnidade = oDataReader.Item("Qt_Unidade")
          Else
            .QtUnidade = 0
          End If
          ' Vl_SomaItem is filled only by this query; objects from the other queries leave it as a
          ' new object holds it.
          If Not oDataReader.Item("Vl_SomaItem") Is DBNull.Value Then
            .VlSomaItem = oDataReader.Item("Vl_SomaItem")
          Else
            .VlSomaItem = 0
          End If
          If Not oDataReader.Item("Vl_UnitVenda") Is DBNull.Value Then
            .VlUnitVenda = oDataReader.Item("Vl_UnitVenda")
          Else
            .VlUnitVenda = 0
          End If
          If Not oDataReader.Item("Vl_DescontoItem") Is DBNull.Value Then
            .VlDescontoItem = oDataReader.Item("Vl_DescontoItem")
          Else
            .VlDescontoItem = 0
          End If
        End With
        oItemNotaSaidaBOCollection.Add(oItemNotaSaidaBO)

      Loop

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
      If oDataReader IsNot Nothing Then oDataReader.Close()
    End Try
    Return oItemNotaSaidaBOCollection
  End Function

  ''' <summary>
  ''' Sends the new sale price for one item straight to the DAL, without loading the item and
  ''' without a transaction scope. Note the parameter order NoNota before NoItem, the reverse of
  ''' Consultar and Obter.
  ''' </summary>
  Public Sub AlterarPrecoDeVendaDoItemNota(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal NoItem As Integer, ByVal VlPrecoVenda As Decimal)
    Dim oItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL
    Try
      BDados.AbrirConexao()
      ' The DAL performs the update directly on the open connection; no ItemNotaSaidaBO is
      ' involved.
      oItemNotaSaidaDAL._alterarPrecoDeVendaDoItemNota(BDados, CdPessoaUsuaria, CdTipoNF, NoNota, NoItem, VlPrecoVenda)
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Returns the table unit price the DAL reports for one item; the value comes from the database,
  ''' not from any ItemNotaSaidaBO, and uses the same NoNota-before-NoItem order as
  ''' AlterarPrecoDeVendaDoItemNota.
  ''' </summary>
  Public Function ObterVlUnitTabelaNoItemDaNota(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal NoItem As Integer) As Decimal
    Dim oItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL
    Try
      BDados.AbrirConexao()
      ' Returned from inside Try; the Finally block closes the connection once the value is
      ' produced.
      Return oItemNotaSaidaDAL._obterVlUnitTabelaNoItemDaNota(BDados, CdPessoaUsuaria, CdTipoNF, NoNota, NoItem)
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function

#Region " ConsultarNotaDeFaturamentoSeExistir "
  ''' <summary>
  ''' Opens the connection and returns the integer that the Friend helper gets from the DAL for one
  ''' note; callers that already hold an open shared connection can call
  ''' _consultarNotaDeFaturamentoSeExistir directly.
  ''' </summary>
  Public Function ConsultarNotaDeFaturamentoSeExistir(CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As Integer
    Try
      BDados.AbrirConexao()
      Return _consultarNotaDeFaturamentoSeExistir(CdPessoaUsuaria, CdTipoNF, NoNota)
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function
#End Region

  ''' <summary>
  ''' Asks the DAL to recompute commission for one user over the DtInicial to DtFinal range; how the
  ''' bounds are applied is decided by the DAL.
  ''' </summary>
  Public Sub AtualizarComissao(ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date)
    Dim oItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL
    Try
      BDados.AbrirConexao()
      oItemNotaSaidaDAL._atualizarComissao(BDados, CdPessoaUsuaria, DtInicial, DtFinal)
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Public entry for the items-without-kardex check: it opens the connection and passes the
  ''' Consultar gate, then reuses the Friend method, which relies on the connection opened here.
  ''' </summary>
  Public Function ItemNotaSaidaSemKardex(CdPessoaUsuaria As Integer, DtFechamento As Date) As List(Of ItemNotaSaidaBO)
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      ' The Friend method returns before Finally runs, so the connection stays open throughout its
      ' reading.
      Return _itemNotaSaidaSemKardex(CdPessoaUsuaria, DtFechamento)
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function

#Region " ItemNotaSaidaCombustivelSemAbastecimentoCorrespondente "
  ''' <summary>
  ''' Lists fuel items that the DAL query reports without a matching abastecimento up to
  ''' DtFechamento. VerificarItemNotaSaidaCombustivelSemAbastecimentoCorrespondente turns each
  ''' returned row into one line of its message.
  ''' </summary>
  Public Function ItemNotaSaidaCombustivelSemAbastecimentoCorrespondente(ByVal CdPessoaUsuaria As Integer, ByVal DtFechamento As Date) As List(Of ItemNotaSaidaBO)

    Dim oItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL
    Dim oDataReader As Common.DbDataReader = Nothing
    Dim oItemNotaSaidaBOCollection As New List(Of ItemNotaSaidaBO)

    Try
      BDados.AbrirConexao()

      ' No permission gate is applied before this query; the connection is opened only for the DAL
      ' call and the read loop.
      oDataReader = oItemNotaSaidaDAL._itemNotaSaidaCombustivelSemAbastecimentoCorrespondente(BDados, CdPessoaUsuaria, DtFechamento)

      Do While oDataReader.Read()

        Dim oItemNotaSaidaBO As New ItemNotaSaidaBO(BDados)
        With oItemNotaSaidaBO
          If Not oDataReader.Item("Cd_Abastecimento") Is DBNull.Value Then
            .CdAbastecimento = oDataReader.Item("Cd_Abastecimento")
          Else
            .CdAbastecimento = 0
          End If
          If Not oDataReader.Item("Cd_CfopItem") Is DBNull.Value Then
            .CdCfopItem = oDataReader.Item("Cd_CfopItem")
          Else
            .CdCfopItem = String.Empty
          End If
          If Not oDataReader.Item("Cd_CompCFOP") Is DBNull.Value Then
            .CdCompCFOP = oDataReader.Item("Cd_CompCFOP")
          Else
            .CdCompCFOP = String.Empty
          End If
          If Not oDataReader.Item("Cd_Kardex") Is DBNull.Value Then
            .CdKardex = oDataReader.Item("Cd_Kardex")
          Else
            .CdKardex = 0
          End If
          If Not oDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = oDataReader.Item("Cd_PessoaUsuaria")
          Else
            .CdPessoaUsuaria = 0
          End If
          If Not oDataReader.Item("Cd_Produto") Is DBNull.Value Then
            .CdProduto = oDataReader.Item("Cd_Produto")
          Else
            .CdProduto = 0
          End If
          If Not oDataReader.Item("Cd_TipoNF") Is DBNull.Value Then
            .CdTipoNF = oDataReader.Item("Cd_TipoNF")
          Else
            .CdTipoNF = 0
          End If
          If Not oDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = oDataReader.Item("Ic_Sincronizado")
          Else
            .IcSincronizado = False
          End If
          If Not oDataReader.Item("No_ChecksumPAF") Is DBNull.Value Then
            .NoChecksumPAF = oDataReader.Item("No_ChecksumPAF")
          Else
            .NoChecksumPAF = 0
          End If
          If Not oDataReader.Item("No_CstPisCofins") Is DBNull.Value Then
            .NoCstPisCofins = oDataReader.Item("No_CstPisCofins")
          Else
            .NoCstPisCofins = 0
          End If
          If Not oDataReader.Item("No_Item") Is DBNull.Value Then
            .NoItem = oDataReader.Item("No_Item")
          Else
            .NoItem = 0
          End If
          If Not oDataReader.Item("No_NaturezaReceita") Is DBNull.Value Then
            .NoNaturezaReceita = oDataReader.Item("No_NaturezaReceita")
          Else
            .NoNaturezaReceita = 0
          End If
          If Not oDataReader.Item("No_Nota") Is DBNull.Value Then
            .NoNota = oDataReader.Item("No_Nota")
          Else
            .NoNota = 0
          End If
          If Not oDataReader.Item("No_SitTributaria") Is DBNull.Value Then
            .NoSitTributaria = oDataReader.Item("No_SitTributaria")
          Else
            .NoSitTributaria = String.Empty
          End If
          If Not oDataReader.Item("No_TribIcms") Is DBNull.Value Then
            .NoTribIcms = oDataReader.Item("No_TribIcms")
          Else
            .NoTribIcms = String.Empty
          End If
          If Not oDataReader.Item("Qt_Unidade") Is DBNull.Value Then
            .QtUnidade = oDataReader.Item("Qt_Unidade")
          Else
            .QtUnidade = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaEstadual") Is DBNull.Value Then
            .TxAliquotaEstadual = oDataReader.Item("Tx_AliquotaEstadual")
          Else
            .TxAliquotaEstadual = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaFederal") Is DBNull.Value Then
            .TxAliquotaFederal = oDataReader.Item("Tx_AliquotaFederal")
          Else
            .TxAliquotaFederal = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaMunicipal") Is DBNull.Value Then
            .TxAliquotaMunicipal = oDataReader.Item("Tx_AliquotaMunicipal")
          Else
            .TxAliquotaMunicipal = 0
          End If
          If Not oDataReader.Item("Tx_BaseCalculo") Is DBNull.Value Then
            .TxBaseCalculo = oDataReader.Item("Tx_BaseCalculo")
          Else
            .TxBaseCalculo = 0
          End If
          If Not oDataReader.Item("Tx_Icms") Is DBNull.Value Then
            .TxIcms = oDataReader.Item("Tx_Icms")
          Else
            .TxIcms = 0
          End If
          If Not oDataReader.Item("Tx_IPIItem") Is DBNull.Value Then
            .TxIPIItem = oDataReader.Item("Tx_IPIItem")
          Else
            .TxIPIItem = 0
          End If
          If Not oDataReader.Item("Vl_AcrescimoItem") Is DBNull.Value Then
            .VlAcrescimoItem = oDataReader.Item("Vl_AcrescimoItem")
          Else
            .VlAcrescimoItem = 0
          End If
          If Not oDataReader.Item("Vl_BaseCalculoIcmsStAnterior") Is DBNull.Value Then
            .VlBaseCalculoIcmsStAnterior = oDataReader.Item("Vl_BaseCalculoIcmsStAnterior")
          Else
            .VlBaseCalculoIcmsStAnterior = 0
          End If
          If Not oDataReader.Item("Vl_BCCofins") Is DBNull.Value Then
            .VlBCCofins = oDataReader.Item("Vl_BCCofins")
          Else
            .VlBCCofins = 0
          End If
          If Not oDataReader.Item("Vl_BCIcmsItem") Is DBNull.Value Then
            .VlBCIcmsItem = oDataReader.Item("Vl_BCIcmsItem")
          Else
            .VlBCIcmsItem = 0
          End If
          If Not oDataReader.Item("Vl_BCIcmsSTItem") Is DBNull.Value Then
            .VlBCIcmsSTItem = oDataReader.Item("Vl_BCIcmsSTItem")
          Else
            .VlBCIcmsSTItem = 0
          End If
          If Not oDataReader.Item("Vl_BCPis") Is DBNull.Value Then
            .VlBCPis = oDataReader.Item("Vl_BCPis")
          Else
            .VlBCPis = 0
          End If
          If Not oDataReader.Item("Vl_DescontoItem") Is DBNull.Value Then
            .VlDescontoItem = oDataReader.Item("Vl_DescontoItem")
          Else
            .VlDescontoItem = 0
          End If
          If Not oDataReader.Item("Vl_IcmsItem") Is DBNull.Value Then
            .VlIcmsItem = oDataReader.Item("Vl_IcmsItem")
          Else
            .VlIcmsItem = 0
          End If
          If Not oDataReader.Item("Vl_IcmsStAnterior") Is DBNull.Value Then
            .VlIcmsStAnterior = oDataReader.Item("Vl_IcmsStAnterior")
          Else
            .VlIcmsStAnterior = 0
          End If
          If Not oDataReader.Item("Vl_IcmsSTItem") Is DBNull.Value Then
            .VlIcmsSTItem = oDataReader.Item("Vl_IcmsSTItem")
          Else
            .VlIcmsSTItem = 0
          End If
          If Not oDataReader.Item("Vl_IPIItem") Is DBNull.Value Then
            .VlIPIItem = oDataReader.Item("Vl_IPIItem")
          Else
            .VlIPIItem = 0
          End If
          If Not oDataReader.Item("Vl_OutrasDespesasItem") Is DBNull.Value Then
            .VlOutrasDespesasItem = oDataReader.Item("Vl_OutrasDespesasItem")
          Else
            .VlOutrasDespesasItem = 0
          End If
          If Not oDataReader.Item("Vl_UnitTabela") Is DBNull.Value Then
            .VlUnitTabela = oDataReader.Item("Vl_UnitTabela")
          Else
            .VlUnitTabela = 0
          End If
          If Not oDataReader.Item("Vl_UnitVenda") Is DBNull.Value Then
            .VlUnitVenda = oDataReader.Item("Vl_UnitVenda")
          Else
            .VlUnitVenda = 0
          End If
          ' The billing note type and number are the last fields mapped here; text, delivery and
          ' checksum columns are not read in this query.
          If Not oDataReader.Item("Cd_TipoNFFaturamento") Is DBNull.Value Then
            .CdTipoNFFaturamento = oDataReader.Item("Cd_TipoNFFaturamento")
          Else
            .CdTipoNFFaturamento = 0
          End If
          If Not oDataReader.Item("No_NotaFaturamento") Is DBNull.Value Then
            .NoNotaFaturamento = oDataReader.Item("No_NotaFaturamento")
          Else
            .NoNotaFaturamento = 0
          End If
        End With
        oItemNotaSaidaBOCollection.Add(oItemNotaSaidaBO)

      Loop

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
      If oDataReader IsNot Nothing Then oDataReader.Close()
    End Try
    Return oItemNotaSaidaBOCollection
  End Function
#End Region

#Region " QuantidadeBaixaEAbastecimento "
  ''' <summary>
  ''' Returns one object per row of the DAL's quantity comparison, carrying only the abastecimento
  ''' code and two quantities: Qt_Unidade from the item side and Qt_Litros from the abastecimento
  ''' side, as VerificarQuantidadeBaixaEAbastecimento reports them.
  ''' </summary>
  Public Function QuantidadeBaixaEAbastecimento(ByVal CdPessoaUsuaria As Integer, ByVal DtFechamento As Date) As List(Of ItemNotaSaidaBO)

    Dim oItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL
    Dim oDataReader As Common.DbDataReader = Nothing
    Dim oItemNotaSaidaBOCollection As New List(Of ItemNotaSaidaBO)

    Try
      BDados.AbrirConexao()

      ' No permission gate is applied; the DAL query alone decides which rows count as a mismatch.
      oDataReader = oItemNotaSaidaDAL._quantidadeBaixaEAbastecimento(BDados, CdPessoaUsuaria, DtFechamento)

      Do While oDataReader.Read()

        Dim oItemNotaSaidaBO As New ItemNotaSaidaBO(BDados)
        With oItemNotaSaidaBO
          If Not oDataReader.Item("Cd_Abastecimento") Is DBNull.Value Then
            .CdAbastecimento = oDataReader.Item("Cd_Abastecimento")
          Else
            .CdAbastecimento = 0
          End If
          If Not oDataReader.Item("Qt_Unidade") Is DBNull.Value Then
            .QtUnidade = oDataReader.Item("Qt_Unidade")
          Else
            .QtUnidade = 0
          End If
          ' QtLitros is filled only by this query, which is why
          ' VerificarQuantidadeBaixaEAbastecimento reads it from these objects.
          If Not oDataReader.Item("Qt_Litros") Is DBNull.Value Then
            .QtLitros = oDataReader.Item("Qt_Litros")
          Else
            .QtLitros = 0
          End If
        End With
        oItemNotaSaidaBOCollection.Add(oItemNotaSaidaBO)

      Loop

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
      If oDataReader IsNot Nothing Then oDataReader.Close()
    End Try
    Return oItemNotaSaidaBOCollection
  End Function
#End Region

#Region "VerificarItemNotaSaidaCombustivelSemAbastecimentoCorrespondente"
  ''' <summary>
  ''' Returns True when the query finds no rows; otherwise appends one message per row to
  ''' DsResultado and returns False.
  ''' </summary>
  Public Function VerificarItemNotaSaidaCombustivelSemAbastecimentoCorrespondente(CdPessoaUsuaria As Integer, DtFechamento As Date, ByRef DsResultado As String) As Boolean
    Dim oItemNotaSaidaBOCollection As New List(Of ItemNotaSaidaBO)
    Try
      ' The inner query opens and closes BDados on its own, so this outer open only brackets that
      ' call and the message building that follows.
      BDados.AbrirConexao()
      oItemNotaSaidaBOCollection = ItemNotaSaidaCombustivelSemAbastecimentoCorrespondente(CdPessoaUsuaria, DtFechamento)
      ' The early return leaves DsResultado exactly as the caller passed it.
      If oItemNotaSaidaBOCollection.Count = 0 Then Return True

      For Each oItemNotaSaidaBO As ItemNotaSaidaBO In oItemNotaSaidaBOCollection
        ' A carriage return is inserted only when DsResultado already holds text, so with "" on
        ' entry and two rows the result is message one, vbCr, message two, with no leading
        ' separator.
        If DsResultado <> "" Then DsResultado += vbCr
        ' The code is formatted with grouping and no decimals in the current culture; for example,
        ' 1234567 shows as 1,234,567 under en-US, and 0 shows as 0.
        DsResultado += "O abastecimento :" &
                        Format(oItemNotaSaidaBO.CdAbastecimento, "###,###,##0") &
                        " foi baixado em duplicidade, solicite orientação ao suporte técnico."
        ' Assigning to the function name sets the return value without leaving the loop, so every
        ' row is still reported and the method ends returning False.
        VerificarItemNotaSaidaCombustivelSemAbastecimentoCorrespondente = False
      Next
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function
#End Region

#Region "VerificarQuantidadeBaixaEAbastecimento"
  ''' <summary>
  ''' Same pattern as the check above, built on QuantidadeBaixaEAbastecimento: True when no rows,
  ''' otherwise False with one message per mismatch appended to DsResultado.
  ''' </summary>
  Public Function VerificarQuantidadeBaixaEAbastecimento(CdPessoaUsuaria As Integer, DtFechamento As Date, ByRef DsResultado As String) As Boolean
    Dim oItemNotaSaidaBOCollection As New List(Of ItemNotaSaidaBO)
    Try
      BDados.AbrirConexao()
      ' The inner method also opens and closes BDados, and it applies no permission gate.
      oItemNotaSaidaBOCollection = QuantidadeBaixaEAbastecimento(CdPessoaUsuaria, DtFechamento)
      If oItemNotaSaidaBOCollection.Count = 0 Then Return True

      For Each oItemNotaSaidaBO As ItemNotaSaidaBO In oItemNotaSaidaBOCollection
        If DsResultado <> "" Then DsResultado += vbCr
        ' Quantities use up to three decimals with at least one; for example, 12.5 prints as 12.5,
        ' 3 as 3.0, and 1234.56789 as 1,234.568 under en-US. Each message ends with a semicolon,
        ' and messages are separated by vbCr as above.
        DsResultado += "Encontrado divergência baixa do abastecimento:" &
                        Format(oItemNotaSaidaBO.CdAbastecimento, "") &
                        ", quantidade do abastecimento:" & Format(oItemNotaSaidaBO.QtLitros, "###,###,##0.0##") &
                        " quantidade baixado:" & Format(oItemNotaSaidaBO.QtUnidade, "###,###,##0.0##") & ";"
        ' As in the other check, every row is reported before the method returns False.
        VerificarQuantidadeBaixaEAbastecimento = False
      Next
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function
#End Region

#Region "_obterNoItemNotaSaida"
  ''' <summary>
  ''' Thin pass-through to the DAL for callers holding an open shared connection;
  ''' ObterNoItemNotaSaida wraps it with open and close.
  ''' </summary>
  Friend Function _obterNoItemNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal NoNota As Integer, ByVal CdTipoNF As Integer) As Integer

    Dim oItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL
    Return oItemNotaSaidaDAL._obterNoItemNotaSaida(BDados, CdPessoaUsuaria, NoNota, CdTipoNF)

  End Function
#End Region

#Region "_obterNmClienteDaNotaSaida"
  ''' <summary>
  ''' Pass-through to the DAL that needs BDados open; ObterNmClienteDaNotaSaida is the public form
  ''' that manages the connection.
  ''' </summary>
  Friend Function _obterNmClienteDaNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer) As String

    Dim oItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL
    Return oItemNotaSaidaDAL._obterNmClienteDaNotaSaida(BDados, CdPessoaUsuaria, CdCliente)

  End Function
#End Region

#Region "_consultarNotaDeFaturamentoSeExistir"
  ''' <summary>
  ''' Pass-through for callers with an open connection; ConsultarNotaDeFaturamentoSeExistir is the
  ''' public form.
  ''' </summary>
  Friend Function _consultarNotaDeFaturamentoSeExistir(CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As Integer
    Dim oItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL
    Return oItemNotaSaidaDAL._consultarNotaDeFaturamentoSeExistir(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
  End Function
#End Region

#Region "_ordernarItensDaItemNotaSaida"
  ''' <summary>
  ''' Has no public wrapper here, so only code built over a shared BancoDeDados can call it, and it
  ''' runs inside whatever transaction that code holds.
  ''' </summary>
  Friend Sub _ordernarItensDaItemNotaSaida(CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer)
    Dim oItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL
    oItemNotaSaidaDAL._ordernarItensDaItemNotaSaida(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
  End Sub
#End Region

#Region "_itemNotaSaidaSemKardex"
  ''' <summary>
  ''' Maps the rows the DAL reports as items without kardex up to DtFechamento, on an already open
  ''' connection and without a permission check of its own; ItemNotaSaidaSemKardex performs both.
  ''' </summary>
  Friend Function _itemNotaSaidaSemKardex(ByVal CdPessoaUsuaria As Integer, DtFechamento As Date) As List(Of ItemNotaSaidaBO)

    Dim oItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL
    Dim oDataReader As Common.DbDataReader = Nothing
    Dim oItemNotaSaidaBOCollection As New List(Of ItemNotaSaidaBO)

    Try

      ' The reader runs on the caller's connection, which must stay open until the loop below
      ' finishes.
      oDataReader = oItemNotaSaidaDAL._itemNotaSaidaSemKardex(BDados, CdPessoaUsuaria, DtFechamento)

      Do While oDataReader.Read()

        Dim oItemNotaSaidaBO As New ItemNotaSaidaBO(BDados)
        With oItemNotaSaidaBO
          If Not oDataReader.Item("Cd_Abastecimento") Is DBNull.Value Then
            .CdAbastecimento = oDataReader.Item("Cd_Abastecimento")
          Else
            .CdAbastecimento = 0
          End If
          If Not oDataReader.Item("Cd_CfopItem") Is DBNull.Value Then
            .CdCfopItem = oDataReader.Item("Cd_CfopItem")
          Else
            .CdCfopItem = String.Empty
          End If
          If Not oDataReader.Item("Cd_CompCFOP") Is DBNull.Value Then
            .CdCompCFOP = oDataReader.Item("Cd_CompCFOP")
          Else
            .CdCompCFOP = String.Empty
          End If
          If Not oDataReader.Item("Cd_Kardex") Is DBNull.Value Then
            .CdKardex = oDataReader.Item("Cd_Kardex")
          Else
            .CdKardex = 0
          End If
          If Not oDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = oDataReader.Item("Cd_PessoaUsuaria")
          Else
            .CdPessoaUsuaria = 0
          End If
          If Not oDataReader.Item("Cd_Produto") Is DBNull.Value Then
            .CdProduto = oDataReader.Item("Cd_Produto")
          Else
            .CdProduto = 0
          End If
          If Not oDataReader.Item("Cd_GrupoProdutoTef") Is DBNull.Value Then
            .CdGrupoProdutoTef = oDataReader.Item("Cd_GrupoProdutoTef")
          Else
            .CdGrupoProdutoTef = 0
          End If
          If Not oDataReader.Item("Cd_TipoNF") Is DBNull.Value Then
            .CdTipoNF = oDataReader.Item("Cd_TipoNF")
          Else
            .CdTipoNF = 0
          End If
          If Not oDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = oDataReader.Item("Ic_Sincronizado")
          Else
            .IcSincronizado = False
          End If
          If Not oDataReader.Item("No_ChecksumPAF") Is DBNull.Value Then
            .NoChecksumPAF = oDataReader.Item("No_ChecksumPAF")
          Else
            .NoChecksumPAF = 0
          End If
          If Not oDataReader.Item("No_CstPisCofins") Is DBNull.Value Then
            .NoCstPisCofins = oDataReader.Item("No_CstPisCofins")
          Else
            .NoCstPisCofins = 0
          End If
          If Not oDataReader.Item("No_Item") Is DBNull.Value Then
            .NoItem = oDataReader.Item("No_Item")
          Else
            .NoItem = 0
          End If
          If Not oDataReader.Item("No_NaturezaReceita") Is DBNull.Value Then
            .NoNaturezaReceita = oDataReader.Item("No_NaturezaReceita")
          Else
            .NoNaturezaReceita = 0
          End If
          If Not oDataReader.Item("No_Nota") Is DBNull.Value Then
            .NoNota = oDataReader.Item("No_Nota")
          Else
            .NoNota = 0
          End If
          If Not oDataReader.Item("No_SitTributaria") Is DBNull.Value Then
            .NoSitTributaria = oDataReader.Item("No_SitTributaria")
          Else
            .NoSitTributaria = String.Empty
          End If
          If Not oDataReader.Item("No_TribIcms") Is DBNull.Value Then
            .NoTribIcms = oDataReader.Item("No_TribIcms")
          Else
            .NoTribIcms = String.Empty
          End If
          If Not oDataReader.Item("Qt_Unidade") Is DBNull.Value Then
            .QtUnidade = oDataReader.Item("Qt_Unidade")
          Else
            .QtUnidade = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaEstadual") Is DBNull.Value Then
            .TxAliquotaEstadual = oDataReader.Item("Tx_AliquotaEstadual")
          Else
            .TxAliquotaEstadual = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaFederal") Is DBNull.Value Then
            .TxAliquotaFederal = oDataReader.Item("Tx_AliquotaFederal")
          Else
            .TxAliquotaFederal = 0
          End If
          If Not oDataReader.Item("Tx_AliquotaMunicipal") Is DBNull.Value Then
            .TxAliquotaMunicipal = oDataReader.Item("Tx_AliquotaMunicipal")
          Else
            .TxAliquotaMunicipal = 0
          End If
          If Not oDataReader.Item("Tx_BaseCalculo") Is DBNull.Value Then
            .TxBaseCalculo = oDataReader.Item("Tx_BaseCalculo")
          Else
            .TxBaseCalculo = 0
          End If
          If Not oDataReader.Item("Tx_Icms") Is DBNull.Value Then
            .TxIcms = oDataReader.Item("Tx_Icms")
          Else
            .TxIcms = 0
          End If
          If Not oDataReader.Item("Tx_IPIItem") Is DBNull.Value Then
            .TxIPIItem = oDataReader.Item("Tx_IPIItem")
          Else
            .TxIPIItem = 0
          End If
          If Not oDataReader.Item("Vl_AcrescimoItem") Is DBNull.Value Then
            .VlAcrescimoItem = oDataReader.Item("Vl_AcrescimoItem")
          Else
            .VlAcrescimoItem = 0
          End If
          If Not oDataReader.Item("Vl_BaseCalculoIcmsStAnterior") Is DBNull.Value Then
            .VlBaseCalculoIcmsStAnterior = oDataReader.Item("Vl_BaseCalculoIcmsStAnterior")
          Else
            .VlBaseCalculoIcmsStAnterior = 0
          End If
          If Not oDataReader.Item("Vl_BCCofins") Is DBNull.Value Then
            .VlBCCofins = oDataReader.Item("Vl_BCCofins")
          Else
            .VlBCCofins = 0
          End If
          If Not oDataReader.Item("Vl_BCIcmsItem") Is DBNull.Value Then
            .VlBCIcmsItem = oDataReader.Item("Vl_BCIcmsItem")
          Else
            .VlBCIcmsItem = 0
          End If
          If Not oDataReader.Item("Vl_BCIcmsSTItem") Is DBNull.Value Then
            .VlBCIcmsSTItem = oDataReader.Item("Vl_BCIcmsSTItem")
          Else
            .VlBCIcmsSTItem = 0
          End If
          If Not oDataReader.Item("Vl_BCPis") Is DBNull.Value Then
            .VlBCPis = oDataReader.Item("Vl_BCPis")
          Else
            .VlBCPis = 0
          End If
          If Not oDataReader.Item("Vl_DescontoItem") Is DBNull.Value Then
            .VlDescontoItem = oDataReader.Item("Vl_DescontoItem")
          Else
            .VlDescontoItem = 0
          End If
          If Not oDataReader.Item("Vl_IcmsItem") Is DBNull.Value Then
            .VlIcmsItem = oDataReader.Item("Vl_IcmsItem")
          Else
            .VlIcmsItem = 0
          End If
          If Not oDataReader.Item("Vl_IcmsStAnterior") Is DBNull.Value Then
            .VlIcmsStAnterior = oDataReader.Item("Vl_IcmsStAnterior")
          Else
            .VlIcmsStAnterior = 0
          End If
          If Not oDataReader.Item("Vl_IcmsSTItem") Is DBNull.Value Then
            .VlIcmsSTItem = oDataReader.Item("Vl_IcmsSTItem")
          Else
            .VlIcmsSTItem = 0
          End If
          If Not oDataReader.Item("Vl_IPIItem") Is DBNull.Value Then
            .VlIPIItem = oDataReader.Item("Vl_IPIItem")
          Else
            .VlIPIItem = 0
          End If
          If Not oDataReader.Item("Vl_OutrasDespesasItem") Is DBNull.Value Then
            .VlOutrasDespesasItem = oDataReader.Item("Vl_OutrasDespesasItem")
          Else
            .VlOutrasDespesasItem = 0
          End If
          If Not oDataReader.Item("Vl_UnitTabela") Is DBNull.Value Then
            .VlUnitTabela = oDataReader.Item("Vl_UnitTabela")
          Else
            .VlUnitTabela = 0
          End If
          If Not oDataReader.Item("Vl_UnitVenda") Is DBNull.Value Then
            .VlUnitVenda = oDataReader.Item("Vl_UnitVenda")
          Else
            .VlUnitVenda = 0
          End If
          If Not oDataReader.Item("Nm_Produto") Is DBNull.Value Then
            .NmProduto = oDataReader.Item("Nm_Produto")
          Else
            .NmProduto = String.Empty
          End If
          If Not oDataReader.Item("Cd_Unidade") Is DBNull.Value Then
            .CdUnidade = oDataReader.Item("Cd_Unidade")
          Else
            .CdUnidade = String.Empty
          End If
          If Not oDataReader.Item("Ds_ClassificacaoFiscal") Is DBNull.Value Then
            .DsClassificacaoFiscal = oDataReader.Item("Ds_ClassificacaoFiscal")
          Else
            .DsClassificacaoFiscal = String.Empty
          End If
          If Not oDataReader.Item("No_CstSaida") Is DBNull.Value Then
            .NoCstSaida = oDataReader.Item("No_CstSaida")
          Else
            .NoCstSaida = String.Empty
          End If
          ' This mapping reads No_Tipo and the delivery and billing columns but no PIS or COFINS
          ' columns, so those properties keep the values a new object starts with.
          If Not oDataReader.Item("No_Tipo") Is DBNull.Value Then
            .NoTipo = oDataReader.Item("No_Tipo")
          Else
            .NoTipo = 0
          End If
          If Not oDataReader.Item("Ds_Observacao") Is DBNull.Value Then
            .DsObservacao = oDataReader.Item("Ds_Observacao")
          Else
            .DsObservacao = String.Empty
          End If
          If Not oDataReader.Item("Dt_Emissao") Is DBNull.Value Then
            .DtEmissao = oDataReader.Item("Dt_Emissao")
          Else
            .DtEmissao = Date.MinValue
          End If
          If Not oDataReader.Item("Dt_Vencimento") Is DBNull.Value Then
            .DtVencimento = oDataReader.Item("Dt_Vencimento")
          Else
            .DtVencimento = Date.MinValue
          End If
          If Not oDataReader.Item("Hr_Emissao") Is DBNull.Value Then
            .HrEmissao = oDataReader.Item("Hr_Emissao")
          Else
            .HrEmissao = String.Empty
          End If
          If Not oDataReader.Item("Ic_FazerEntrega") Is DBNull.Value Then
            .IcFazerEntrega = oDataReader.Item("Ic_FazerEntrega")
          Else
            .IcFazerEntrega = False
          End If
          If Not oDataReader.Item("Ic_ParaViagem") Is DBNull.Value Then
            .IcParaViagem = oDataReader.Item("Ic_ParaViagem")
          Else
            .IcParaViagem = False
          End If
          If Not oDataReader.Item("No_AndamentoEntrega") Is DBNull.Value Then
            .NoAndamentoEntrega = oDataReader.Item("No_AndamentoEntrega")
          Else
            .NoAndamentoEntrega = 0
          End If
          If Not oDataReader.Item("Vl_Frete") Is DBNull.Value Then
            .VlFrete = oDataReader.Item("Vl_Frete")
          Else
            .VlFrete = 0
          End If
          If Not oDataReader.Item("Vl_Entrega") Is DBNull.Value Then
            .VlEntrega = oDataReader.Item("Vl_Entrega")
          Else
            .VlEntrega = 0
          End If
          If Not oDataReader.Item("No_SenhaChamadaCliente") Is DBNull.Value Then
            .NoSenhaChamadaCliente = oDataReader.Item("No_SenhaChamadaCliente")
          Else
            .NoSenhaChamadaCliente = 0
          End If
          If Not oDataReader.Item("Vl_Comissao") Is DBNull.Value Then
            .VlComissao = oDataReader.Item("Vl_Comissao")
          Else
            .VlComissao = 0
          End If
          If Not oDataReader.Item("Cd_TipoNFFaturamento") Is DBNull.Value Then
            .CdTipoNFFaturamento = oDataReader.Item("Cd_TipoNFFaturamento")
          Else
            .CdTipoNFFaturamento = 0
          End If
          If Not oDataReader.Item("No_NotaFaturamento") Is DBNull.Value Then
            .NoNotaFaturamento = oDataReader.Item("No_NotaFaturamento")
          Else
            .NoNotaFaturamento = 0
          End If
          If Not oDataReader.Item("Vl_FederalSeProdutoNacional") Is DBNull.Value Then
            .VlFederalSeProdutoNacional = oDataReader.Item("Vl_FederalSeProdutoNacional")
          Else
            .VlFederalSeProdutoNacional = 0
          End If
          If Not oDataReader.Item("Vl_EstadualSeProdutoNacional") Is DBNull.Value Then
            .VlEstadualSeProdutoNacional = oDataReader.Item("Vl_EstadualSeProdutoNacional")
          Else
            .VlEstadualSeProdutoNacional = 0
          End If
          If Not oDataReader.Item("Cd_FonteIncidenciaImposto") Is DBNull.Value Then
            .CdFonteIncidenciaImposto = oDataReader.Item("Cd_FonteIncidenciaImposto")
          Else
            .CdFonteIncidenciaImposto = 0
          End If
        End With
        oItemNotaSaidaBOCollection.Add(oItemNotaSaidaBO)

      Loop

    Catch ex As Exception
      Throw ex
    Finally
      ' Only the reader is closed; the connection stays open for the caller, as with the other
      ' Friend readers.
      If oDataReader IsNot Nothing Then oDataReader.Close()
    End Try
    ' An empty list when the DAL reports no rows; callers test Count rather than Nothing.
    Return oItemNotaSaidaBOCollection
  End Function
#End Region

End Class
