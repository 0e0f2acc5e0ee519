' Provides the business layer for ItemCupomFiscalBO records. Each public operation opens the
' shared BancoDeDados, checks the caller's permission through _acessoPermitido, then either asks
' the IItemCupomFiscalDAL built by FabricaDeDados for a DbDataReader or calls the item's own
' _salvar, _incluir, _alterar or _excluir, and closes the connection in a Finally block. Reads
' turn each row into an ItemCupomFiscalBO column by column, replacing database nulls with 0,
' String.Empty, False or the default Date. Saves and deletes run inside a new TransactionScope, so
' the items handled by one call are committed together or not at all. The Friend constructor,
' _consultar and _obter work on a BancoDeDados supplied by the calling class and leave opening and
' closing of the connection to that caller.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports System.Transactions

''' <summary>
''' An instance keeps one BancoDeDados and one UsuarioVO for its whole lifetime. Every method below
''' uses these same two objects, so an instance is tied to one user and one database object.
''' </summary>
Public Class ItemCupomFiscalBP
  ''' <summary>
  ''' Banco de Dados
  ''' </summary>
  Dim _BDados As BancoDeDados
  ''' <summary>
  ''' Every method here passes this same instance to the DAL and to each item it builds or saves.
  ''' Items and this class therefore work against one connection object.
  ''' </summary>
  Public ReadOnly Property BDados() As BancoDeDados
    Get
      Return _BDados
    End Get
  End Property

  ''' <summary>
  ''' Usuario
  ''' </summary>
  Dim _usuarioVO As UsuarioVO
  ''' <summary>
  ''' Read only by _acessoPermitido, which hands it with BDados to Contexto._obterUsuario on every
  ''' permission check.
  ''' </summary>
  Public ReadOnly Property usuarioVO As UsuarioVO
    Get
      Return _usuarioVO
    End Get
  End Property

  ''' <summary>
  ''' Contrutor Padrao
  ''' </summary>
  Public Sub New()
    ' Building an instance without a module is refused outright. Every usable instance therefore
    ' gets its BancoDeDados from one of the two constructors below.
    Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ItemCupomFiscalBP sem informar o módulo do Sistema")
  End Sub

  ''' <summary>
  ''' Construtor Padrao
  ''' </summary>
  ''' <param name="NoModuloSistema">Número do Módulo utilizado na BP</param>
  ''' <param name="UsuarioVO">Usuário</param>
  Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
    ' Each case builds a BancoDeDados for exactly the module value it matched. _BDados is set only
    ' for these listed members, so the module passed must be one of them before any other method
    ' is called.
    Select Case NoModuloSistema
      Case Enumerador.ModuloSistema.Web
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Web)
      Case Enumerador.ModuloSistema.Windows
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Windows)
      Case Enumerador.ModuloSistema.WindowsAdmin
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.WindowsAdmin)
      Case Enumerador.ModuloSistema.WindowsPontoVenda
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.WindowsPontoVenda)
      Case Enumerador.ModuloSistema.ServicoWCF
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.ServicoWCF)
      Case Enumerador.ModuloSistema.FonteCupomFiscal
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.FonteCupomFiscal)
      Case Enumerador.ModuloSistema.WindowsBalanca
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.WindowsBalanca)
      Case Enumerador.ModuloSistema.WindowsPaf
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.WindowsPaf)
      Case Enumerador.ModuloSistema.WindowsReplicador
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.WindowsReplicador)
      Case Enumerador.ModuloSistema.ModuloComum
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.ModuloComum)
    End Select

    ' The UsuarioVO is stored as given. Nothing is checked against the database until the first
    ' operation calls _acessoPermitido.
    _usuarioVO = UsuarioVO
  End Sub
  ''' <summary>
  ''' Lets another class in the same assembly pass in a BancoDeDados it already holds, so this
  ''' object and the items it builds run on that caller's connection. This is the construction path
  ''' that fits _consultar and _obter, which never open or close the connection themselves.
  ''' </summary>
  Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
    _BDados = BDados
    _usuarioVO = UsuarioVO
  End Sub

  Public Event AndamentoItemCupomFiscal(ByVal DsAndamento As String)

#Region "ItemCupomFiscal"

#Region "Consultar"
  ''' <summary>
  ''' Realiza uma consulta na tabela ItemCupomFiscal
  ''' </summary>
  ''' <param name="CdPessoaUsuaria">Código da Pessoa Usuaria (PK)</param>
  ''' <param name="DtEmissao">Código do Data Emissao (PK)</param>
  ''' <returns>Um Objeto do tipo List(Of ItemCupomFiscal)</returns>
  Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtEmissao As Date = Nothing,
                              Optional NoCupomFiscal As Integer = 0,
                              Optional NoImpressora As Byte = 0,
                              Optional NoItem As Byte = 0) As List(Of ItemCupomFiscalBO)

    ' A new DAL is taken from the factory on each call, so no DAL instance is kept between calls.
    Dim ItemCupomFiscalDAL As IItemCupomFiscalDAL = FabricaDeDados.FabricarItemCupomFiscalDAL
    ' Starts as Nothing so the Finally block can tell whether the DAL ever returned a reader
    ' before trying to close it.
    Dim drItemCupomFiscal As DbDataReader = Nothing
    Dim lstItemCupomFiscal As New List(Of ItemCupomFiscalBO)
    Try
      ' The connection is opened before the permission check because _acessoPermitido loads the
      ' user through BDados.
      BDados.AbrirConexao()
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      ' The filter arguments, including the 0 and Nothing defaults, are forwarded unchanged. How a
      ' default value narrows or widens the query is decided inside the DAL.
      drItemCupomFiscal = ItemCupomFiscalDAL._consultar(BDados, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, NoItem)
      ' Each pass of Read advances one row. An empty result leaves the loop at once, so the method
      ' returns an empty list and never Nothing.
      Do While drItemCupomFiscal.Read
        ' Each item is built with the shared BDados, so it refers to the same database object as
        ' this class from the start.
        Dim ItemCupomFiscal As New ItemCupomFiscalBO(BDados)
        With ItemCupomFiscal
          ' Every column below follows one rule. A DBNull becomes the property's neutral value: 0
          ' for numbers, String.Empty for codes and names, False for flags, the default Date for
          ' dates. Any other value is assigned through implicit conversion from Object, which
          ' throws InvalidCastException when the column type cannot convert to the property type.
          If Not drItemCupomFiscal("Cd_Abastecimento") Is DBNull.Value Then
            .CdAbastecimento = drItemCupomFiscal("Cd_Abastecimento")
          Else
            .CdAbastecimento = 0
          End If
          If Not drItemCupomFiscal("Cd_Bico") Is DBNull.Value Then
            .CdBico = drItemCupomFiscal("Cd_Bico")
          Else
            .CdBico = 0
          End If
          ' Cd_CFOP and Cd_CompCFOP fall back to String.Empty rather than 0, so these codes are
          ' handled as text and not as numbers.
          If Not drItemCupomFiscal("Cd_CFOP") Is DBNull.Value Then
            .CdCFOP = drItemCupomFiscal("Cd_CFOP")
          Else
            .CdCFOP = String.Empty
          End If
          If Not drItemCupomFiscal("Cd_CompCFOP") Is DBNull.Value Then
            .CdCompCFOP = drItemCupomFiscal("Cd_CompCFOP")
          Else
            .CdCompCFOP = String.Empty
          End If
          If Not drItemCupomFiscal("Cd_Kardex") Is DBNull.Value Then
            .CdKardex = drItemCupomFiscal("Cd_Kardex")
          Else
            .CdKardex = 0
          End If
          ' Cd_PessoaUsuaria, read here, is the same value Consultar accepts as its first filter.
          ' Items returned with a filter of 0 can carry any user code the DAL returns.
          If Not drItemCupomFiscal("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = drItemCupomFiscal("Cd_PessoaUsuaria")
          Else
            .CdPessoaUsuaria = 0
          End If
          If Not drItemCupomFiscal("Cd_PonVen") Is DBNull.Value Then
            .CdPonVen = drItemCupomFiscal("Cd_PonVen")
          Else
            .CdPonVen = 0
          End If
          If Not drItemCupomFiscal("Cd_Produto") Is DBNull.Value Then
            .CdProduto = drItemCupomFiscal("Cd_Produto")
          Else
            .CdProduto = 0
          End If
          If Not drItemCupomFiscal("Cd_SisTubulacao") Is DBNull.Value Then
            .CdSisTubulacao = drItemCupomFiscal("Cd_SisTubulacao")
          Else
            .CdSisTubulacao = 0
          End If
          ' Cd_Unidade is text and defaults to String.Empty, while the quantities Qt_Unidade and
          ' Qt_UnidadeECF further down default to 0.
          If Not drItemCupomFiscal("Cd_Unidade") Is DBNull.Value Then
            .CdUnidade = drItemCupomFiscal("Cd_Unidade")
          Else
            .CdUnidade = String.Empty
          End If
          ' A NULL Dt_Emissao leaves DtEmissao at Date.MinValue. This is the same value the
          ' optional DtEmissao parameter uses as its default.
          If Not drItemCupomFiscal("Dt_Emissao") Is DBNull.Value Then
            .DtEmissao = drItemCupomFiscal("Dt_Emissao")
          Else
            .DtEmissao = Nothing
          End If
          ' The two flag columns default to False, so a NULL reads back the same as an explicit
          ' false.
          If Not drItemCupomFiscal("Ic_Excluido") Is DBNull.Value Then
            .IcExcluido = drItemCupomFiscal("Ic_Excluido")
          Else
            .IcExcluido = False
          End If
          If Not drItemCupomFiscal("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = drItemCupomFiscal("Ic_Sincronizado")
          Else
            .IcSincronizado = False
          End If
          ' No_ChecksumPAF here and No_CheckSum at the end of the row are separate columns mapped
          ' to separate properties. Each falls back to 0 on its own.
          If Not drItemCupomFiscal("No_ChecksumPAF") Is DBNull.Value Then
            .NoChecksumPAF = drItemCupomFiscal("No_ChecksumPAF")
          Else
            .NoChecksumPAF = 0
          End If
          If Not drItemCupomFiscal("No_CstPisCofins") Is DBNull.Value Then
            .NoCstPisCofins = drItemCupomFiscal("No_CstPisCofins")
          Else
            .NoCstPisCofins = 0
          End If
          ' No_CupomFiscal, No_Impressora and No_Item are the same fields the method takes as
          ' filters. A NULL in any of them reads back as 0, the value those parameters use as
          ' their default.
          If Not drItemCupomFiscal("No_CupomFiscal") Is DBNull.Value Then
            .NoCupomFiscal = drItemCupomFiscal("No_CupomFiscal")
          Else
            .NoCupomFiscal = 0
          End If
          If Not drItemCupomFiscal("No_Impressora") Is DBNull.Value Then
            .NoImpressora = drItemCupomFiscal("No_Impressora")
          Else
            .NoImpressora = 0
          End If
          If Not drItemCupomFiscal("No_Item") Is DBNull.Value Then
            .NoItem = drItemCupomFiscal("No_Item")
          Else
            .NoItem = 0
          End If
          If Not drItemCupomFiscal("No_NaturezaReceita") Is DBNull.Value Then
            .NoNaturezaReceita = drItemCupomFiscal("No_NaturezaReceita")
          Else
            .NoNaturezaReceita = 0
          End If
          ' The tax-situation codes No_SitTributaria and No_TribIcms are text and default to
          ' String.Empty. No_NaturezaReceita, just above, defaults to 0.
          If Not drItemCupomFiscal("No_SitTributaria") Is DBNull.Value Then
            .NoSitTributaria = drItemCupomFiscal("No_SitTributaria")
          Else
            .NoSitTributaria = String.Empty
          End If
          If Not drItemCupomFiscal("No_TribIcms") Is DBNull.Value Then
            .NoTribIcms = drItemCupomFiscal("No_TribIcms")
          Else
            .NoTribIcms = String.Empty
          End If
          If Not drItemCupomFiscal("Qt_KmPorLitro") Is DBNull.Value Then
            .QtKmPorLitro = drItemCupomFiscal("Qt_KmPorLitro")
          Else
            .QtKmPorLitro = 0
          End If
          If Not drItemCupomFiscal("Qt_Unidade") Is DBNull.Value Then
            .QtUnidade = drItemCupomFiscal("Qt_Unidade")
          Else
            .QtUnidade = 0
          End If
          If Not drItemCupomFiscal("Qt_UnidadeECF") Is DBNull.Value Then
            .QtUnidadeECF = drItemCupomFiscal("Qt_UnidadeECF")
          Else
            .QtUnidadeECF = 0
          End If
          ' The rate columns from here to Tx_Iss each default to 0 independently. For example, a
          ' row with only Tx_Icms filled gives TxIcms with its value and every other rate 0.
          If Not drItemCupomFiscal("Tx_AliquotaEstadual") Is DBNull.Value Then
            .TxAliquotaEstadual = drItemCupomFiscal("Tx_AliquotaEstadual")
          Else
            .TxAliquotaEstadual = 0
          End If
          If Not drItemCupomFiscal("Tx_AliquotaFederal") Is DBNull.Value Then
            .TxAliquotaFederal = drItemCupomFiscal("Tx_AliquotaFederal")
          Else
            .TxAliquotaFederal = 0
          End If
          If Not drItemCupomFiscal("Tx_AliquotaMunicipal") Is DBNull.Value Then
            .TxAliquotaMunicipal = drItemCupomFiscal("Tx_AliquotaMunicipal")
          Else
            .TxAliquotaMunicipal = 0
          End If
          If Not drItemCupomFiscal("Tx_BaseCalculo") Is DBNull.Value Then
            .TxBaseCalculo = drItemCupomFiscal("Tx_BaseCalculo")
          Else
            .TxBaseCalculo = 0
          End If
          If Not drItemCupomFiscal("Tx_Icms") Is DBNull.Value Then
            .TxIcms = drItemCupomFiscal("Tx_Icms")
          Else
            .TxIcms = 0
          End If
          If Not drItemCupomFiscal("Tx_Iss") Is DBNull.Value Then
            .TxIss = drItemCupomFiscal("Tx_Iss")
          Else
            .TxIss = 0
          End If
          ' The value columns from Vl_AltAut to Vl_UnitVenda default to 0 when NULL. Arithmetic
          ' done on them by callers will therefore see 0 rather than an error.
          If Not drItemCupomFiscal("Vl_AltAut") Is DBNull.Value Then
            .VlAltAut = drItemCupomFiscal("Vl_AltAut")
          Else
            .VlAltAut = 0
          End If
          If Not drItemCupomFiscal("Vl_AltDig") Is DBNull.Value Then
            .VlAltDig = drItemCupomFiscal("Vl_AltDig")
          Else
            .VlAltDig = 0
          End If
          If Not drItemCupomFiscal("Vl_AltFinalCupom") Is DBNull.Value Then
            .VlAltFinalCupom = drItemCupomFiscal("Vl_AltFinalCupom")
          Else
            .VlAltFinalCupom = 0
          End If
          If Not drItemCupomFiscal("Vl_BCCofins") Is DBNull.Value Then
            .VlBCCofins = drItemCupomFiscal("Vl_BCCofins")
          Else
            .VlBCCofins = 0
          End If
          If Not drItemCupomFiscal("Vl_BCPis") Is DBNull.Value Then
            .VlBCPis = drItemCupomFiscal("Vl_BCPis")
          Else
            .VlBCPis = 0
          End If
          If Not drItemCupomFiscal("Vl_ComissaoVendedor") Is DBNull.Value Then
            .VlComissaoVendedor = drItemCupomFiscal("Vl_ComissaoVendedor")
          Else
            .VlComissaoVendedor = 0
          End If
          If Not drItemCupomFiscal("Vl_UnitTabela") Is DBNull.Value Then
            .VlUnitTabela = drItemCupomFiscal("Vl_UnitTabela")
          Else
            .VlUnitTabela = 0
          End If
          If Not drItemCupomFiscal("Vl_UnitVenda") Is DBNull.Value Then
            .VlUnitVenda = drItemCupomFiscal("Vl_UnitVenda")
          Else
            .VlUnitVenda = 0
          End If
          ' Every column name read above must be present in the DAL's result set. A missing name
          ' makes the reader's indexer throw, which ends the whole call rather than falling back
          ' to a default.
          If Not drItemCupomFiscal("Nm_Produto") Is DBNull.Value Then
            .NmProduto = drItemCupomFiscal("Nm_Produto")
          Else
            .NmProduto = String.Empty
          End If
          If Not drItemCupomFiscal("No_CheckSum") Is DBNull.Value Then
            .NoCheckSum = drItemCupomFiscal("No_CheckSum")
          Else
            .NoCheckSum = 0
          End If
        End With
        ' An item is added only after all of its columns have mapped. A conversion failure on any
        ' row therefore ends the call with no partial list returned.
        lstItemCupomFiscal.Add(ItemCupomFiscal)
      Loop
    Catch ex As Exception
      ' Any failure, including the permission exception, reaches the caller after the Finally
      ' block has run.
      Throw ex
    Finally
      ' Runs on success and on failure. It closes the connection, then the reader if one was
      ' obtained.
      BDados.FecharConexao()
      If drItemCupomFiscal IsNot Nothing Then drItemCupomFiscal.Close()
    End Try
    Return lstItemCupomFiscal
  End Function
#End Region

#Region "Carregar"
  ''' <summary>
  ''' Realiza uma consulta na tabela ItemCupomFiscal
  ''' </summary>
  ''' <param name="CdPessoaUsuaria">Código da Pessoa Usuaria (PK)</param>
  ''' <param name="DtEmissao">Código do Data Emissao (PK)</param>
  ''' <returns>Um Objeto do tipo ItemCupomFiscal</returns>
  Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date,
                        ByRef NoCupomFiscal As Integer,
                        ByRef NoImpressora As Byte,
                        ByRef NoItem As Byte) As ItemCupomFiscalBO
    ' The guard throws only when every key part equals its type's default (0, or Date.MinValue for
    ' the date). Because And evaluates all five comparisons, each one is tested. A call with even
    ' one non-default part, such as NoItem = 3 with all others at their defaults, goes on to the
    ' DAL.
    If CdPessoaUsuaria = Nothing And DtEmissao = Nothing And
       NoCupomFiscal = Nothing And
       NoImpressora = Nothing And
       NoItem = Nothing Then
      Throw New Exception("Erro na consulta da ItemCupomFiscal, não foi informado o código para pesquisa")
    End If
    ' The factory is called after the guard, so a rejected key never creates a DAL.
    Dim ItemCupomFiscalDAL As IItemCupomFiscalDAL = FabricaDeDados.FabricarItemCupomFiscalDAL
    Dim drItemCupomFiscal As DbDataReader
    Dim ItemCupomFiscalBO As ItemCupomFiscalBO = Nothing
    Try
      ' As in Consultar, the connection must be open before _acessoPermitido loads the user.
      BDados.AbrirConexao()
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      ' The key parts are passed through to the DAL as received. Nothing in this method reassigns
      ' the ByRef arguments.
      drItemCupomFiscal = ItemCupomFiscalDAL._obter(BDados, CdPessoaUsuaria, DtEmissao,
                                                  NoCupomFiscal,
                                                  NoImpressora,
                                                  NoItem)
      ' Only the first row is mapped. With no row the method returns Nothing, and any further rows
      ' are left unread when the reader is closed.
      If drItemCupomFiscal.Read Then
        Dim ItemCupomFiscal As New ItemCupomFiscalBO(BDados)
        With ItemCupomFiscal
          ' This is the same null-to-default mapping as Consultar. A change to a column name or a
          ' default has to be made in all four mapping blocks of this class to keep their results
          ' alike.
          If Not drItemCupomFiscal("Cd_Abastecimento") Is DBNull.Value Then
            .CdAbastecimento = drItemCupomFiscal("Cd_Abastecimento")
          Else
            .CdAbastecimento = 0
          End If
          If Not drItemCupomFiscal("Cd_Bico") Is DBNull.Value Then
            .CdBico = drItemCupomFiscal("Cd_Bico")
          Else
            .CdBico = 0
          End If
          If Not drItemCupomFiscal("Cd_CFOP") Is DBNull.Value Then
            .CdCFOP = drItemCupomFiscal("Cd_CFOP")
          Else
            .CdCFOP = String.Empty
          End If
          If Not drItemCupomFiscal("Cd_CompCFOP") Is DBNull.Value Then
            .CdCompCFOP = drItemCupomFiscal("Cd_CompCFOP")
          Else
            .CdCompCFOP = String.Empty
          End If
          If Not drItemCupomFiscal("Cd_Kardex") Is DBNull.Value Then
            .CdKardex = drItemCupomFiscal("Cd_Kardex")
          Else
            .CdKardex = 0
          End If
          If Not drItemCupomFiscal("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = drItemCupomFiscal("Cd_PessoaUsuaria")
          Else
            .CdPessoaUsuaria = 0
          End If
          If Not drItemCupomFiscal("Cd_PonVen") Is DBNull.Value Then
            .CdPonVen = drItemCupomFiscal("Cd_PonVen")
          Else
            .CdPonVen = 0
          End If
          If Not drItemCupomFiscal("Cd_Produto") Is DBNull.Value Then
            .CdProduto = drItemCupomFiscal("Cd_Produto")
          Else
            .CdProduto = 0
          End If
          If Not drItemCupomFiscal("Cd_SisTubulacao") Is DBNull.Value Then
            .CdSisTubulacao = drItemCupomFiscal("Cd_SisTubulacao")
          Else
            .CdSisTubulacao = 0
          End If
          If Not drItemCupomFiscal("Cd_Unidade") Is DBNull.Value Then
            .CdUnidade = drItemCupomFiscal("Cd_Unidade")
          Else
            .CdUnidade = String.Empty
          End If
          ' When the item is found by date, DtEmissao is read back from the row. It is
          ' Date.MinValue only if the stored column is NULL.
          If Not drItemCupomFiscal("Dt_Emissao") Is DBNull.Value Then
            .DtEmissao = drItemCupomFiscal("Dt_Emissao")
          Else
            .DtEmissao = Nothing
          End If
          If Not drItemCupomFiscal("Ic_Excluido") Is DBNull.Value Then
            .IcExcluido = drItemCupomFiscal("Ic_Excluido")
          Else
            .IcExcluido = False
          End If
          If Not drItemCupomFiscal("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = drItemCupomFiscal("Ic_Sincronizado")
          Else
            .IcSincronizado = False
          End If
          If Not drItemCupomFiscal("No_ChecksumPAF") Is DBNull.Value Then
            .NoChecksumPAF = drItemCupomFiscal("No_ChecksumPAF")
          Else
            .NoChecksumPAF = 0
          End If
          If Not drItemCupomFiscal("No_CstPisCofins") Is DBNull.Value Then
            .NoCstPisCofins = drItemCupomFiscal("No_CstPisCofins")
          Else
            .NoCstPisCofins = 0
          End If
          If Not drItemCupomFiscal("No_CupomFiscal") Is DBNull.Value Then
            .NoCupomFiscal = drItemCupomFiscal("No_CupomFiscal")
          Else
            .NoCupomFiscal = 0
          End If
          If Not drItemCupomFiscal("No_Impressora") Is DBNull.Value Then
            .NoImpressora = drItemCupomFiscal("No_Impressora")
          Else
            .NoImpressora = 0
          End If
          If Not drItemCupomFiscal("No_Item") Is DBNull.Value Then
            .NoItem = drItemCupomFiscal("No_Item")
          Else
            .NoItem = 0
          End If
          If Not drItemCupomFiscal("No_NaturezaReceita") Is DBNull.Value Then
            .NoNaturezaReceita = drItemCupomFiscal("No_NaturezaReceita")
          Else
            .NoNaturezaReceita = 0
          End If
          If Not drItemCupomFiscal("No_SitTributaria") Is DBNull.Value Then
            .NoSitTributaria = drItemCupomFiscal("No_SitTributaria")
          Else
            .NoSitTributaria = String.Empty
          End If
          If Not drItemCupomFiscal("No_TribIcms") Is DBNull.Value Then
            .NoTribIcms = drItemCupomFiscal("No_TribIcms")
          Else
            .NoTribIcms = String.Empty
          End If
          If Not drItemCupomFiscal("Qt_KmPorLitro") Is DBNull.Value Then
            .QtKmPorLitro = drItemCupomFiscal("Qt_KmPorLitro")
          Else
            .QtKmPorLitro = 0
          End If
          ' Qt_Unidade and Qt_UnidadeECF are mapped independently, so a row may carry one quantity
          ' and 0 for the other.
          If Not drItemCupomFiscal("Qt_Unidade") Is DBNull.Value Then
            .QtUnidade = drItemCupomFiscal("Qt_Unidade")
          Else
            .QtUnidade = 0
          End If
          If Not drItemCupomFiscal("Qt_UnidadeECF") Is DBNull.Value Then
            .QtUnidadeECF = drItemCupomFiscal("Qt_UnidadeECF")
          Else
            .QtUnidadeECF = 0
          End If
          If Not drItemCupomFiscal("Tx_AliquotaEstadual") Is DBNull.Value Then
            .TxAliquotaEstadual = drItemCupomFiscal("Tx_AliquotaEstadual")
          Else
            .TxAliquotaEstadual = 0
          End If
          If Not drItemCupomFiscal("Tx_AliquotaFederal") Is DBNull.Value Then
            .TxAliquotaFederal = drItemCupomFiscal("Tx_AliquotaFederal")
          Else
            .TxAliquotaFederal = 0
          End If
          If Not drItemCupomFiscal("Tx_AliquotaMunicipal") Is DBNull.Value Then
            .TxAliquotaMunicipal = drItemCupomFiscal("Tx_AliquotaMunicipal")
          Else
            .TxAliquotaMunicipal = 0
          End If
          If Not drItemCupomFiscal("Tx_BaseCalculo") Is DBNull.Value Then
            .TxBaseCalculo = drItemCupomFiscal("Tx_BaseCalculo")
          Else
            .TxBaseCalculo = 0
          End If
          If Not drItemCupomFiscal("Tx_Icms") Is DBNull.Value Then
            .TxIcms = drItemCupomFiscal("Tx_Icms")
          Else
            .TxIcms = 0
          End If
          If Not drItemCupomFiscal("Tx_Iss") Is DBNull.Value Then
            .TxIss = drItemCupomFiscal("Tx_Iss")
          Else
            .TxIss = 0
          End If
          If Not drItemCupomFiscal("Vl_AltAut") Is DBNull.Value Then
            .VlAltAut = drItemCupomFiscal("Vl_AltAut")
          Else
            .VlAltAut = 0
          End If
          If Not drItemCupomFiscal("Vl_AltDig") Is DBNull.Value Then
            .VlAltDig = drItemCupomFiscal("Vl_AltDig")
          Else
            .VlAltDig = 0
          End If
          If Not drItemCupomFiscal("Vl_AltFinalCupom") Is DBNull.Value Then
            .VlAltFinalCupom = drItemCupomFiscal("Vl_AltFinalCupom")
          Else
            .VlAltFinalCupom = 0
          End If
          If Not drItemCupomFiscal("Vl_BCCofins") Is DBNull.Value Then
            .VlBCCofins = drItemCupomFiscal("Vl_BCCofins")
          Else
            .VlBCCofins = 0
          End If
          If Not drItemCupomFiscal("Vl_BCPis") Is DBNull.Value Then
            .VlBCPis = drItemCupomFiscal("Vl_BCPis")
          Else
            .VlBCPis = 0
          End If
          If Not drItemCupomFiscal("Vl_ComissaoVendedor") Is DBNull.Value Then
            .VlComissaoVendedor = drItemCupomFiscal("Vl_ComissaoVendedor")
          Else
            .VlComissaoVendedor = 0
          End If
          If Not drItemCupomFiscal("Vl_UnitTabela") Is DBNull.Value Then
            .VlUnitTabela = drItemCupomFiscal("Vl_UnitTabela")
          Else
            .VlUnitTabela = 0
          End If
          If Not drItemCupomFiscal("Vl_UnitVenda") Is DBNull.Value Then
            .VlUnitVenda = drItemCupomFiscal("Vl_UnitVenda")
          Else
            .VlUnitVenda = 0
          End If
          If Not drItemCupomFiscal("Nm_Produto") Is DBNull.Value Then
            .NmProduto = drItemCupomFiscal("Nm_Produto")
          Else
            .NmProduto = String.Empty
          End If
          ' No_CheckSum is the last column read for each item, here as in the other three mapping
          ' blocks.
          If Not drItemCupomFiscal("No_CheckSum") Is DBNull.Value Then
            .NoCheckSum = drItemCupomFiscal("No_CheckSum")
          Else
            .NoCheckSum = 0
          End If
        End With
        ' The result variable is assigned only after every column has mapped, so a failure partway
        ' through the row never returns a half-filled item.
        ItemCupomFiscalBO = ItemCupomFiscal
      End If
    Catch ex As Exception
      Throw ex
    Finally
      ' Closes the connection first, then the reader if the DAL returned one.
      BDados.FecharConexao()
      If drItemCupomFiscal IsNot Nothing Then drItemCupomFiscal.Close()
    End Try
    ' Returns Nothing when the key matched no row. Callers must test for Nothing before using the
    ' result.
    Return ItemCupomFiscalBO
  End Function
#End Region

#Region "_Métodos de Banco"

  ''' <summary>
  ''' Realiza uma consulta na tabela ItemCupomFiscal
  ''' </summary>
  ''' <param name="CdPessoaUsuaria">Código da Pessoa Usuaria (PK)</param>
  ''' <param name="DtEmissao">Código do Data Emissao (PK)</param>
  ''' <returns>Um Objeto do tipo List(Of ItemCupomFiscal)</returns>
  Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtEmissao As Date = Nothing,
                              Optional NoCupomFiscal As Integer = 0,
                              Optional NoImpressora As Byte = 0,
                              Optional NoItem As Byte = 0) As List(Of ItemCupomFiscalBO)

    ' Same query and mapping as Consultar, but without AbrirConexao or FecharConexao. BDados must
    ' already be open when this is called, and the connection is left in whatever state the caller
    ' put it.
    Dim ItemCupomFiscalDAL As IItemCupomFiscalDAL = FabricaDeDados.FabricarItemCupomFiscalDAL
    Dim drItemCupomFiscal As DbDataReader = Nothing
    Dim lstItemCupomFiscal As New List(Of ItemCupomFiscalBO)
    Try
      ' The permission check also reaches the database, through Contexto._obterUsuario, so it too
      ' depends on the caller's open connection.
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      ' The reader comes from the caller's connection, so it must be fully read and closed before
      ' the caller reuses that connection for another command.
      drItemCupomFiscal = ItemCupomFiscalDAL._consultar(BDados, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, NoItem)
      Do While drItemCupomFiscal.Read
        ' Items are bound to the BancoDeDados received from the caller, so later saves on them
        ' default to that caller's connection.
        Dim ItemCupomFiscal As New ItemCupomFiscalBO(BDados)
        With ItemCupomFiscal
          If Not drItemCupomFiscal("Cd_Abastecimento") Is DBNull.Value Then
            .CdAbastecimento = drItemCupomFiscal("Cd_Abastecimento")
          Else
            .CdAbastecimento = 0
          End If
          If Not drItemCupomFiscal("Cd_Bico") Is DBNull.Value Then
            .CdBico = drItemCupomFiscal("Cd_Bico")
          Else
            .CdBico = 0
          End If
          If Not drItemCupomFiscal("Cd_CFOP") Is DBNull.Value Then
            .CdCFOP = drItemCupomFiscal("Cd_CFOP")
          Else
            .CdCFOP = String.Empty
          End If
          If Not drItemCupomFiscal("Cd_CompCFOP") Is DBNull.Value Then
            .CdCompCFOP = drItemCupomFiscal("Cd_CompCFOP")
          Else
            .CdCompCFOP = String.Empty
          End If
          If Not drItemCupomFiscal("Cd_Kardex") Is DBNull.Value Then
            .CdKardex = drItemCupomFiscal("Cd_Kardex")
          Else
            .CdKardex = 0
          End If
          If Not drItemCupomFiscal("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = drItemCupomFiscal("Cd_PessoaUsuaria")
          Else
            .CdPessoaUsuaria = 0
          End If
          If Not drItemCupomFiscal("Cd_PonVen") Is DBNull.Value Then
            .CdPonVen = drItemCupomFiscal("Cd_PonVen")
          Else
            .CdPonVen = 0
          End If
          If Not drItemCupomFiscal("Cd_Produto") Is DBNull.Value Then
            .CdProduto = drItemCupomFiscal("Cd_Produto")
          Else
            .CdProduto = 0
          End If
          If Not drItemCupomFiscal("Cd_SisTubulacao") Is DBNull.Value Then
            .CdSisTubulacao = drItemCupomFiscal("Cd_SisTubulacao")
          Else
            .CdSisTubulacao = 0
          End If
          If Not drItemCupomFiscal("Cd_Unidade") Is DBNull.Value Then
            .CdUnidade = drItemCupomFiscal("Cd_Unidade")
          Else
            .CdUnidade = String.Empty
          End If
          ' As in the public methods, a NULL emission date becomes Date.MinValue rather than
          ' raising an error.
          If Not drItemCupomFiscal("Dt_Emissao") Is DBNull.Value Then
            .DtEmissao = drItemCupomFiscal("Dt_Emissao")
          Else
            .DtEmissao = Nothing
          End If
          If Not drItemCupomFiscal("Ic_Excluido") Is DBNull.Value Then
            .IcExcluido = drItemCupomFiscal("Ic_Excluido")
          Else
            .IcExcluido = False
          End If
          If Not drItemCupomFiscal("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = drItemCupomFiscal("Ic_Sincronizado")
          Else
            .IcSincronizado = False
          End If
          If Not drItemCupomFiscal("No_ChecksumPAF") Is DBNull.Value Then
            .NoChecksumPAF = drItemCupomFiscal("No_ChecksumPAF")
          Else
            .NoChecksumPAF = 0
          End If
          If Not drItemCupomFiscal("No_CstPisCofins") Is DBNull.Value Then
            .NoCstPisCofins = drItemCupomFiscal("No_CstPisCofins")
          Else
            .NoCstPisCofins = 0
          End If
          If Not drItemCupomFiscal("No_CupomFiscal") Is DBNull.Value Then
            .NoCupomFiscal = drItemCupomFiscal("No_CupomFiscal")
          Else
            .NoCupomFiscal = 0
          End If
          If Not drItemCupomFiscal("No_Impressora") Is DBNull.Value Then
            .NoImpressora = drItemCupomFiscal("No_Impressora")
          Else
            .NoImpressora = 0
          End If
          If Not drItemCupomFiscal("No_Item") Is DBNull.Value Then
            .NoItem = drItemCupomFiscal("No_Item")
          Else
            .NoItem = 0
          End If
          If Not drItemCupomFiscal("No_NaturezaReceita") Is DBNull.Value Then
            .NoNaturezaReceita = drItemCupomFiscal("No_NaturezaReceita")
          Else
            .NoNaturezaReceita = 0
          End If
          If Not drItemCupomFiscal("No_SitTributaria") Is DBNull.Value Then
            .NoSitTributaria = drItemCupomFiscal("No_SitTributaria")
          Else
            .NoSitTributaria = String.Empty
          End If
          If Not drItemCupomFiscal("No_TribIcms") Is DBNull.Value Then
            .NoTribIcms = drItemCupomFiscal("No_TribIcms")
          Else
            .NoTribIcms = String.Empty
          End If
          If Not drItemCupomFiscal("Qt_KmPorLitro") Is DBNull.Value Then
            .QtKmPorLitro = drItemCupomFiscal("Qt_KmPorLitro")
          Else
            .QtKmPorLitro = 0
          End If
          If Not drItemCupomFiscal("Qt_Unidade") Is DBNull.Value Then
            .QtUnidade = drItemCupomFiscal("Qt_Unidade")
          Else
            .QtUnidade = 0
          End If
          If Not drItemCupomFiscal("Qt_UnidadeECF") Is DBNull.Value Then
            .QtUnidadeECF = drItemCupomFiscal("Qt_UnidadeECF")
          Else
            .QtUnidadeECF = 0
          End If
          If Not drItemCupomFiscal("Tx_AliquotaEstadual") Is DBNull.Value Then
            .TxAliquotaEstadual = drItemCupomFiscal("Tx_AliquotaEstadual")
          Else
            .TxAliquotaEstadual = 0
          End If
          If Not drItemCupomFiscal("Tx_AliquotaFederal") Is DBNull.Value Then
            .TxAliquotaFederal = drItemCupomFiscal("Tx_AliquotaFederal")
          Else
            .TxAliquotaFederal = 0
          End If
          If Not drItemCupomFiscal("Tx_AliquotaMunicipal") Is DBNull.Value Then
            .TxAliquotaMunicipal = drItemCupomFiscal("Tx_AliquotaMunicipal")
          Else
            .TxAliquotaMunicipal = 0
          End If
          If Not drItemCupomFiscal("Tx_BaseCalculo") Is DBNull.Value Then
            .TxBaseCalculo = drItemCupomFiscal("Tx_BaseCalculo")
          Else
            ' A NULL Tx_BaseCalculo reads as 0, like the tax rates around it.
            .TxBaseCalculo = 0
          End If
          If Not drItemCupomFiscal("Tx_Icms") Is DBNull.Value Then
            .TxIcms = drItemCupomFiscal("Tx_Icms")
          Else
            .TxIcms = 0
          End If
          If Not drItemCupomFiscal("Tx_Iss") Is DBNull.Value Then
            .TxIss = drItemCupomFiscal("Tx_Iss")
          Else
            .TxIss = 0
          End If
          If Not drItemCupomFiscal("Vl_AltAut") Is DBNull.Value Then
            .VlAltAut = drItemCupomFiscal("Vl_AltAut")
          Else
            .VlAltAut = 0
          End If
          If Not drItemCupomFiscal("Vl_AltDig") Is DBNull.Value Then
            .VlAltDig = drItemCupomFiscal("Vl_AltDig")
          Else
            .VlAltDig = 0
          End If
          If Not drItemCupomFiscal("Vl_AltFinalCupom") Is DBNull.Value Then
            .VlAltFinalCupom = drItemCupomFiscal("Vl_AltFinalCupom")
          Else
            .VlAltFinalCupom = 0
          End If
          If Not drItemCupomFiscal("Vl_BCCofins") Is DBNull.Value Then
            .VlBCCofins = drItemCupomFiscal("Vl_BCCofins")
          Else
            .VlBCCofins = 0
          End If
          If Not drItemCupomFiscal("Vl_BCPis") Is DBNull.Value Then
            .VlBCPis = drItemCupomFiscal("Vl_BCPis")
          Else
            .VlBCPis = 0
          End If
          If Not drItemCupomFiscal("Vl_ComissaoVendedor") Is DBNull.Value Then
            .VlComissaoVendedor = drItemCupomFiscal("Vl_ComissaoVendedor")
          Else
            .VlComissaoVendedor = 0
          End If
          If Not drItemCupomFiscal("Vl_UnitTabela") Is DBNull.Value Then
            .VlUnitTabela = drItemCupomFiscal("Vl_UnitTabela")
          Else
            .VlUnitTabela = 0
          End If
          If Not drItemCupomFiscal("Vl_UnitVenda") Is DBNull.Value Then
            .VlUnitVenda = drItemCupomFiscal("Vl_UnitVenda")
          Else
            .VlUnitVenda = 0
          End If
          If Not drItemCupomFiscal("Nm_Produto") Is DBNull.Value Then
            .NmProduto = drItemCupomFiscal("Nm_Produto")
          Else
            .NmProduto = String.Empty
          End If
          If Not drItemCupomFiscal("No_CheckSum") Is DBNull.Value Then
            .NoCheckSum = drItemCupomFiscal("No_CheckSum")
          Else
            .NoCheckSum = 0
          End If
        End With
        ' Rows are appended in the order the DAL's reader returns them; no sorting happens here.
        lstItemCupomFiscal.Add(ItemCupomFiscal)
      Loop
    Catch ex As Exception
      Throw ex
    Finally
      ' Only the reader is closed here. The connection stays open for the caller's further work.
      If drItemCupomFiscal IsNot Nothing Then drItemCupomFiscal.Close()
    End Try
    Return lstItemCupomFiscal
  End Function

  ''' <summary>
  ''' Single-row counterpart of _consultar with the same all-defaults guard as Obter. It returns
  ''' Nothing when no row matches and never changes whether the connection is open.
  ''' </summary>
  Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date,
                        ByRef NoCupomFiscal As Integer,
                        ByRef NoImpressora As Byte,
                        ByRef NoItem As Byte) As ItemCupomFiscalBO
    If CdPessoaUsuaria = Nothing And DtEmissao = Nothing And
       NoCupomFiscal = Nothing And
       NoImpressora = Nothing And
       NoItem = Nothing Then
      Throw New Exception("Erro na consulta da ItemCupomFiscal, não foi informado o código para pesquisa")
    End If
    Dim ItemCupomFiscalDAL As IItemCupomFiscalDAL = FabricaDeDados.FabricarItemCupomFiscalDAL
    Dim drItemCupomFiscal As DbDataReader
    Dim ItemCupomFiscalBO As ItemCupomFiscalBO = Nothing
    Try
      ' Runs only after the guard has accepted the key, and needs the caller's open connection to
      ' load the user.
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      drItemCupomFiscal = ItemCupomFiscalDAL._obter(BDados, CdPessoaUsuaria, DtEmissao,
                                                  NoCupomFiscal,
                                                  NoImpressora,
                                                  NoItem)
      ' Reads one row at most; extra matches are ignored, as in Obter.
      If drItemCupomFiscal.Read Then
        Dim ItemCupomFiscal As New ItemCupomFiscalBO(BDados)
        With ItemCupomFiscal
          ' Same column-by-column defaults as the three other mapping blocks in this class.
          If Not drItemCupomFiscal("Cd_Abastecimento") Is DBNull.Value Then
            .CdAbastecimento = drItemCupomFiscal("Cd_Abastecimento")
          Else
            .CdAbastecimento = 0
          End If
          If Not drItemCupomFiscal("Cd_Bico") Is DBNull.Value Then
            .CdBico = drItemCupomFiscal("Cd_Bico")
          Else
            .CdBico = 0
          End If
          If Not drItemCupomFiscal("Cd_CFOP") Is DBNull.Value Then
            .CdCFOP = drItemCupomFiscal("Cd_CFOP")
          Else
            .CdCFOP = String.Empty
          End If
          If Not drItemCupomFiscal("Cd_CompCFOP") Is DBNull.Value Then
            .CdCompCFOP = drItemCupomFiscal("Cd_CompCFOP")
          Else
            .CdCompCFOP = String.Empty
          End If
          If Not drItemCupomFiscal("Cd_Kardex") Is DBNull.Value Then
            .CdKardex = drItemCupomFiscal("Cd_Kardex")
          Else
            .CdKardex = 0
          End If
          If Not drItemCupomFiscal("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = drItemCupomFiscal("Cd_PessoaUsuaria")
          Else
            .CdPessoaUsuaria = 0
          End If
          If Not drItemCupomFiscal("Cd_PonVen") Is DBNull.Value Then
            .CdPonVen = drItemCupomFiscal("Cd_PonVen")
          Else
            .CdPonVen = 0
          End If
          If Not drItemCupomFiscal("Cd_Produto") Is DBNull.Value Then
            .CdProduto = drItemCupomFiscal("Cd_Produto")
          Else
            .CdProduto = 0
          End If
          If Not drItemCupomFiscal("Cd_SisTubulacao") Is DBNull.Value Then
            .CdSisTubulacao = drItemCupomFiscal("Cd_SisTubulacao")
          Else
            .CdSisTubulacao = 0
          End If
          If Not drItemCupomFiscal("Cd_Unidade") Is DBNull.Value Then
            .CdUnidade = drItemCupomFiscal("Cd_Unidade")
          Else
            .CdUnidade = String.Empty
          End If
          If Not drItemCupomFiscal("Dt_Emissao") Is DBNull.Value Then
            .DtEmissao = drItemCupomFiscal("Dt_Emissao")
          Else
            .DtEmissao = Nothing
          End If
          If Not drItemCupomFiscal("Ic_Excluido") Is DBNull.Value Then
            .IcExcluido = drItemCupomFiscal("Ic_Excluido")
          Else
            .IcExcluido = False
          End If
          If Not drItemCupomFiscal("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = drItemCupomFiscal("Ic_Sincronizado")
          Else
            .IcSincronizado = False
          End If
          If Not drItemCupomFiscal("No_ChecksumPAF") Is DBNull.Value Then
            .NoChecksumPAF = drItemCupomFiscal("No_ChecksumPAF")
          Else
            .NoChecksumPAF = 0
          End If
          If Not drItemCupomFiscal("No_CstPisCofins") Is DBNull.Value Then
            .NoCstPisCofins = drItemCupomFiscal("No_CstPisCofins")
          Else
            .NoCstPisCofins = 0
          End If
          If Not drItemCupomFiscal("No_CupomFiscal") Is DBNull.Value Then
            .NoCupomFiscal = drItemCupomFiscal("No_CupomFiscal")
          Else
            .NoCupomFiscal = 0
          End If
          If Not drItemCupomFiscal("No_Impressora") Is DBNull.Value Then
            .NoImpressora = drItemCupomFiscal("No_Impressora")
          Else
            .NoImpressora = 0
          End If
          If Not drItemCupomFiscal("No_Item") Is DBNull.Value Then
            .NoItem = drItemCupomFiscal("No_Item")
          Else
            .NoItem = 0
          End If
          If Not drItemCupomFiscal("No_NaturezaReceita") Is DBNull.Value Then
            .NoNaturezaReceita = drItemCupomFiscal("No_NaturezaReceita")
          Else
            .NoNaturezaReceita = 0
          End If
          If Not drItemCupomFiscal("No_SitTributaria") Is DBNull.Value Then
            .NoSitTributaria = drItemCupomFiscal("No_SitTributaria")
          Else
            .NoSitTributaria = String.Empty
          End If
          If Not drItemCupomFiscal("No_TribIcms") Is DBNull.Value Then
            .NoTribIcms = drItemCupomFiscal("No_TribIcms")
          Else
            .NoTribIcms = String.Empty
          End If
          If Not drItemCupomFiscal("Qt_KmPorLitro") Is DBNull.Value Then
            .QtKmPorLitro = drItemCupomFiscal("Qt_KmPorLitro")
          Else
            .QtKmPorLitro = 0
          End If
          If Not drItemCupomFiscal("Qt_Unidade") Is DBNull.Value Then
            .QtUnidade = drItemCupomFiscal("Qt_Unidade")
          Else
            .QtUnidade = 0
          End If
          If Not drItemCupomFiscal("Qt_UnidadeECF") Is DBNull.Value Then
            .QtUnidadeECF = drItemCupomFiscal("Qt_UnidadeECF")
          Else
            .QtUnidadeECF = 0
          End If
          If Not drItemCupomFiscal("Tx_AliquotaEstadual") Is DBNull.Value Then
            .TxAliquotaEstadual = drItemCupomFiscal("Tx_AliquotaEstadual")
          Else
            .TxAliquotaEstadual = 0
          End If
          If Not drItemCupomFiscal("Tx_AliquotaFederal") Is DBNull.Value Then
            .TxAliquotaFederal = drItemCupomFiscal("Tx_AliquotaFederal")
          Else
            .TxAliquotaFederal = 0
          End If
          If Not drItemCupomFiscal("Tx_AliquotaMunicipal") Is DBNull.Value Then
            .TxAliquotaMunicipal = drItemCupomFiscal("Tx_AliquotaMunicipal")
          Else
            .TxAliquotaMunicipal = 0
          End If
          If Not drItemCupomFiscal("Tx_BaseCalculo") Is DBNull.Value Then
            .TxBaseCalculo = drItemCupomFiscal("Tx_BaseCalculo")
          Else
            .TxBaseCalculo = 0
          End If
          If Not drItemCupomFiscal("Tx_Icms") Is DBNull.Value Then
            .TxIcms = drItemCupomFiscal("Tx_Icms")
          Else
            .TxIcms = 0
          End If
          If Not drItemCupomFiscal("Tx_Iss") Is DBNull.Value Then
            .TxIss = drItemCupomFiscal("Tx_Iss")
          Else
            .TxIss = 0
          End If
          If Not drItemCupomFiscal("Vl_AltAut") Is DBNull.Value Then
            .VlAltAut = drItemCupomFiscal("Vl_AltAut")
          Else
            .VlAltAut = 0
          End If
          If Not drItemCupomFiscal("Vl_AltDig") Is DBNull.Value Then
            .VlAltDig = drItemCupomFiscal("Vl_AltDig")
          Else
            .VlAltDig = 0
          End If
          If Not drItemCupomFiscal("Vl_AltFinalCupom") Is DBNull.Value Then
            .VlAltFinalCupom = drItemCupomFiscal("Vl_AltFinalCupom")
          Else
            .VlAltFinalCupom = 0
          End If
          If Not drItemCupomFiscal("Vl_BCCofins") Is DBNull.Value Then
            .VlBCCofins = drItemCupomFiscal("Vl_BCCofins")
          Else
            .VlBCCofins = 0
          End If
          If Not drItemCupomFiscal("Vl_BCPis") Is DBNull.Value Then
            .VlBCPis = drItemCupomFiscal("Vl_BCPis")
          Else
            .VlBCPis = 0
          End If
          If Not drItemCupomFiscal("Vl_ComissaoVendedor") Is DBNull.Value Then
            .VlComissaoVendedor = drItemCupomFiscal("Vl_ComissaoVendedor")
          Else
            .VlComissaoVendedor = 0
          End If
          If Not drItemCupomFiscal("Vl_UnitTabela") Is DBNull.Value Then
            .VlUnitTabela = drItemCupomFiscal("Vl_UnitTabela")
          Else
            .VlUnitTabela = 0
          End If
          If Not drItemCupomFiscal("Vl_UnitVenda") Is DBNull.Value Then
            .VlUnitVenda = drItemCupomFiscal("Vl_UnitVenda")
          Else
            .VlUnitVenda = 0
          End If
          If Not drItemCupomFiscal("Nm_Produto") Is DBNull.Value Then
            .NmProduto = drItemCupomFiscal("Nm_Produto")
          Else
            .NmProduto = String.Empty
          End If
          If Not drItemCupomFiscal("No_CheckSum") Is DBNull.Value Then
            .NoCheckSum = drItemCupomFiscal("No_CheckSum")
          Else
            .NoCheckSum = 0
          End If
        End With
        ' Set only once the whole row has mapped, so the method returns either a complete item or
        ' Nothing.
        ItemCupomFiscalBO = ItemCupomFiscal
      End If
    Catch ex As Exception
      Throw ex
    Finally
      ' Closes just the reader, leaving the connection to the caller as in _consultar.
      If drItemCupomFiscal IsNot Nothing Then drItemCupomFiscal.Close()
    End Try
    Return ItemCupomFiscalBO
  End Function
#End Region

#Region "Salvar"
  ''' <summary>
  ''' Salva um List(Of ItemCupomFiscal) no banco de dados
  ''' </summary>
  ''' <param name="ItemCupomFiscalBO">Objeto List(Of ItemCupomFiscal) a ser salvo</param>
  Public Sub Salvar(ByRef ItemCupomFiscalBO As List(Of ItemCupomFiscalBO))
    ' The list is read through ByRef, but the method never replaces it; only the items inside are
    ' modified.
    Try
      ' Opened only so _acessoPermitido can load the user, then closed again before the
      ' transaction starts.
      BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      ' Closing here and reopening inside the scope means the connection is opened while the
      ' ambient transaction exists. That is when providers that support System.Transactions enlist
      ' a connection in it.
      BDados.FecharConexao()
      ' RequiresNew starts a transaction of its own even if the caller is already inside one.
      ' These saves therefore commit or roll back independently of any transaction the caller
      ' holds.
      Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        For Each ItemCupomFiscal As ItemCupomFiscalBO In ItemCupomFiscalBO
          ' Items whose FoiAtualizado is False are skipped, so an unchanged list produces no
          ' writes. For example, a list of five items with two changed saves exactly two.
          If ItemCupomFiscal.FoiAtualizado Then
            ' Rebinding each item makes its save run on the connection opened inside the scope,
            ' whatever BancoDeDados the item was built with.
            ItemCupomFiscal.DefinirBDados(BDados)
            ItemCupomFiscal._salvar(False)
          End If
        Next
        ' Reached only if every save returned normally. If any _salvar throws, Complete is skipped
        ' and disposing the scope rolls back the saves already made in this call.
        escopo.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      ' Closes the connection after the scope has been disposed, on both the success and the
      ' failure path.
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Salva um objeto ItemCupomFiscal no banco de dados
  ''' </summary>
  ''' <param name="ItemCupomFiscalBO">Objeto ItemCupomFiscal</param>
  Public Sub Salvar(ByRef ItemCupomFiscalBO As ItemCupomFiscalBO)
    ' Unlike the list overload, this saves the item without looking at FoiAtualizado, inside its
    ' own RequiresNew transaction.
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      BDados.FecharConexao()
      Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        ' Binding happens after the reopen inside the scope, so the save uses the enlisted
        ' connection.
        ItemCupomFiscalBO.DefinirBDados(BDados)
        ' Passes the same False argument that the list overload passes to _salvar.
        ItemCupomFiscalBO._salvar(False)
        ' Without this call, disposing the scope would roll the save back even though _salvar
        ' returned normally.
        escopo.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

#End Region

#Region "Novo"

  ''' <summary>
  ''' Obtem um Novo ItemCupomFiscal
  ''' </summary>
  Public Function Novo() As ItemCupomFiscalBO
    ' The connection is opened only for the permission lookup. The new item is created unsaved and
    ' bound to BDados, and the Finally block closes the connection after the return value has been
    ' computed.
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If
      ' Nothing is written to the database here. The item reaches the table only through Incluir
      ' or Salvar.
      Return New ItemCupomFiscalBO(BDados)
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function

#End Region

#Region "Incluir"

  ''' <summary>
  ''' Insere um objeto ItemCupomFiscal no banco de dados
  ''' </summary>
  ''' <param name="ItemCupomFiscal">Objeto ItemCupomFiscal</param>
  Public Function Incluir(ByRef ItemCupomFiscal As ItemCupomFiscalBO) As Integer
    ' Unlike Salvar and Excluir, no TransactionScope is created here. The insert runs under
    ' whatever transaction, if any, is ambient at the call.
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Incluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
      End If
      ' Binding the item to this BDados before the insert makes it use the connection opened just
      ' above.
      ItemCupomFiscal.DefinirBDados(BDados)
      ' Returns the Integer produced by the item's _incluir unchanged. The Finally block still
      ' closes the connection after the value is taken.
      Return ItemCupomFiscal._incluir()
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function

#End Region

#Region "Alterar"

  ''' <summary>
  ''' Altera um ItemCupomFiscal no banco de dados
  ''' </summary>
  ''' <param name="ItemCupomFiscal">Objeto ItemCupomFiscal a ser alterado</param>
  Public Sub Alterar(ByRef ItemCupomFiscal As ItemCupomFiscalBO)
    ' Like Incluir, this updates one item on the open connection without creating a
    ' TransactionScope of its own.
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If
      ItemCupomFiscal.DefinirBDados(BDados)
      ' The update is delegated entirely to the item, which uses the BancoDeDados bound on the
      ' line above.
      ItemCupomFiscal._alterar()
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

#End Region

#Region "Excluir"

  ''' <summary>
  ''' Excluir um List(Of ItemCupomFiscal) do banco de dados
  ''' </summary>
  ''' <param name="ItemCupomFiscalBO">Objeto List(Of ItemCupomFiscal) a ser removido</param>
  Public Sub Excluir(ByRef ItemCupomFiscalBO As List(Of ItemCupomFiscalBO), Optional ByVal IcSincronizando As Boolean = False)
    ' All deletions share one RequiresNew transaction: an exception on any item skips Complete and
    ' rolls back the items already deleted in this call. Unlike the list Salvar, every item is
    ' processed, with no FoiAtualizado filter.
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      ' Same close-then-reopen order as Salvar, so the deleting connection is opened inside the
      ' new scope.
      BDados.FecharConexao()
      Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        For Each ItemCupomFiscal As ItemCupomFiscalBO In ItemCupomFiscalBO
          ' Each item is rebound before deletion, so the delete runs on the connection enlisted in
          ' this scope.
          ItemCupomFiscal.DefinirBDados(BDados)
          ItemCupomFiscal._excluir()
        Next
        ' Marks the whole batch for commit only after the last item has been deleted without
        ' error.
        escopo.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Excluir um ItemCupomFiscal do banco de dados
  ''' </summary>
  ''' <param name="ItemCupomFiscalBO">Objeto ItemCupomFiscal a ser removido</param>
  Public Sub Excluir(ByRef ItemCupomFiscalBO As ItemCupomFiscalBO, Optional ByVal IcSincronizando As Boolean = False)
    ' Removes a single item in its own RequiresNew transaction, following the same open, check,
    ' close and reopen sequence as the list overload.
    Try
      BDados.AbrirConexao()
      If Not _acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      BDados.FecharConexao()
      Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        ItemCupomFiscalBO.DefinirBDados(BDados)
        ' If _excluir throws, Complete below is skipped and the scope rolls the deletion back on
        ' disposal.
        ItemCupomFiscalBO._excluir()
        escopo.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

#End Region

#End Region

#Region "Metodos Privados"

  ''' <summary>
  ''' Verifica ao acesso do método para o usuário
  ''' </summary>
  ''' <param name="dsMetodo">nome do método, Ex: buscar, novo, salvar, incluir, alterar, excluir</param>
  Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
    ' The result starts as False but is replaced in every matched case. No path returns False to
    ' the caller.
    Dim AcessoPermitido As Boolean = False
    ' The user is loaded through Contexto._obterUsuario before the name is examined, so a failure
    ' there propagates even for a recognised name. The BancoDeDados passed must already be open,
    ' which is why every caller opens it first or relies on its own caller to.
    Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
    ' Each of the five listed names, spelled exactly as written, including "Impremir", leads to
    ' True. Callers pass "Consultar", "Incluir", "Alterar" and "Excluir".
    Select Case dsMetodo
      Case "Consultar"
        AcessoPermitido = True
      Case "Incluir"
        AcessoPermitido = True
      Case "Alterar"
        AcessoPermitido = True
      Case "Excluir"
        AcessoPermitido = True
      Case "Impremir"
        AcessoPermitido = True
      Case Else
        ' Any other name throws rather than returning False. For example, passing "Buscar" raises
        ' ErroGenericoException with that name inside its message.
        Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
    End Select
    ' Reached only for a recognised name, so the value returned here is always True.
    Return AcessoPermitido
  End Function

#End Region

End Class
