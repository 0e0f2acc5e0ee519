' Business layer for CTe records and for the NFe keys and transport services linked to them. It
' checks access, manages the shared connection and transactions, and turns DAL data readers into
' CTeBO, NFeCTeBO and ServicoCTeBO objects. Most public CTe methods follow one path: open BDados,
' run _acessoPermitido, call a DAL built by FabricaDeDados or a BO method, then close the
' connection in Finally. The underscore-prefixed methods leave the connection alone and expect the
' caller to have opened BDados, so they can run inside a caller's TransactionScope. Writes
' spanning several rows reopen the connection inside a RequiresNew scope and call Complete only
' after every step succeeds. A separate helper prints a PDF file to a named printer.
Imports System.Transactions
Imports System.Drawing.Printing

''' <summary>
''' Every CTe, NFe-link and service operation goes through one instance, which holds a single
''' BancoDeDados and a single user for its lifetime.
''' </summary>
Public Class CTeBP


   ''' <summary>
   ''' Database handle shared by every DAL call and handed to every BO built here, so they all work
   ''' on the same connection. Only the constructors assign it; no method replaces it.
   ''' </summary>
   Private _BDados As BancoDeDados


   ''' <summary>
   ''' User given at construction; _acessoPermitido resolves it through Contexto, and _ComputadorBP
   ''' forwards it to the BP it creates.
   ''' </summary>
   Private _usuarioVO As Comum.UsuarioVO

   ''' <summary>
   ''' Any call to this constructor throws ContrutorBPSemModuloException, so every usable instance
   ''' comes from one of the two constructors that take a module or a BancoDeDados.
   ''' </summary>
   Public Sub New()
       Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CTeBP sem informar o módulo do Sistema")
   End Sub

   ''' <summary>
   ''' Creates a BancoDeDados for the given module, always passing an empty second argument. Ten
   ''' module values have a Case. Any other value matches none, so _BDados stays Nothing, and the
   ''' first AbrirConexao on it raises NullReferenceException. The parameters are ByRef but neither
   ''' is written back.
   ''' </summary>
   Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

       Select Case NoModuloSistema
           Case Comum.Enumerador.ModuloSistema.Fornecimento
               Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fornecimento, "")
           Case Comum.Enumerador.ModuloSistema.OrdemDeServico
               Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.OrdemDeServico, "")
           Case Comum.Enumerador.ModuloSistema.PCP
               Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PCP, "")
           Case Comum.Enumerador.ModuloSistema.Venda
               Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Venda, "")
           Case Comum.Enumerador.ModuloSistema.WMS
               Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.WMS, "")
           Case Comum.Enumerador.ModuloSistema.Faturamento
               Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Faturamento, "")
           Case Comum.Enumerador.ModuloSistema.Compra
               Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Compra, "")
           Case Comum.Enumerador.ModuloSistema.Consignacao
               Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Consignacao, "")
           Case Comum.Enumerador.ModuloSistema.FaturamentoCte
               Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FaturamentoCte, "")
           Case Comum.Enumerador.ModuloSistema.Financeiro
               Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
       End Select

       ' The user is stored regardless of which module branch ran, including when no branch ran.
       Me._usuarioVO = UsuarioVO

   End Sub


   ''' <summary>
   ''' Reuses an existing BancoDeDados instead of creating one. Code in the same assembly can then
   ''' build this BP on a connection it already holds and share any transaction opened on it.
   ''' </summary>
   Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
       Me._BDados = BDados
       Me._usuarioVO = UsuarioVO
   End Sub

   ''' <summary>
   ''' Read-only access to the shared handle; the methods below reach the connection through this
   ''' property rather than through the field.
   ''' </summary>
   Public ReadOnly Property BDados() As BancoDeDados
       Get
           Return Me._BDados

       End Get
   End Property


   ''' <summary>
   ''' Read-only access to the stored user, used by _acessoPermitido and _ComputadorBP.
   ''' </summary>
   Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
       Get
           Return Me._usuarioVO
       End Get
   End Property

   Public Event AndamentoCTe(ByVal DsAndamento As String)

   ''' <summary>
   ''' Filtered search over CTe records. Every filter is forwarded to the DAL unchanged. Numeric
   ''' filters default to 0, text filters to empty strings, and the two dates to Nothing, which for
   ''' Date means Date.MinValue. NoStatusCTe is the one filter whose default is -1. The result is a
   ''' new list that is empty when no row matches, never Nothing.
   ''' </summary>
   Public Function Consultar(Optional ByVal CdCidadeFim As Integer = 0,
                        Optional ByVal CdCidadeInicio As Integer = 0,
                        Optional ByVal CdPessoaDestinatario As Integer = 0,
                        Optional ByVal CdPessoaEmitente As Integer = 0,
                        Optional ByVal CdPessoaExpedidor As Integer = 0,
                        Optional ByVal CdPessoaRecebedor As Integer = 0,
                        Optional ByVal CdPessoaRemetente As Integer = 0,
                        Optional ByVal CdPessoaSeguradora As Integer = 0,
                        Optional ByVal CdPessoaUsuaria As Integer = 0,
                        Optional ByVal CdTipoCTe As Integer = 0,
                        Optional ByVal DsChaveCTe As String = "",
                        Optional ByVal DsMotivoRejeicao As String = "",
                        Optional ByVal HrEmissaoInicial As Date = Nothing,
                        Optional ByVal HrEmissaoFinal As Date = Nothing,
                        Optional ByVal NoCTe As Integer = 0,
                        Optional ByVal NoModal As Integer = 0,
                        Optional ByVal NoModelo As Integer = 0,
                        Optional ByVal NoSerie As Integer = 0,
                        Optional ByVal NoStatusCTe As Integer = -1,
                        Optional ByVal NoTipoCTe As Integer = 0,
                        Optional ByVal NoTipoEmissao As Integer = 0,
                        Optional ByVal NmPessoaDestinatario As String = ""
                        ) As List(Of CTeBO)

       Dim __CTeDAL As ICTeDAL = FabricaDeDados.FabricarCTeDAL
       Dim _dr As Common.DbDataReader = Nothing
       ' The list is created before the Try so it can be returned after Finally has closed the
       ' reader and the connection.
       Dim __Lista As New List(Of CTeBO)


       Try
           ' Opened before the access check, since _acessoPermitido hands BDados to
           ' Contexto._obterUsuario. Finally closes the connection on every path, including when
           ' the check throws.
           Me.BDados.AbrirConexao()

           If Not Me._acessoPermitido("Consultar") Then
               Throw New ErroGenericoException("Usuário não tem permissão para consultar")
           End If

           ' NmPessoaDestinatario is the last DAL argument; the Friend _consultar always sends an
           ' empty string in that slot.
           _dr = __CTeDAL._consultar(Me.BDados, CdCidadeFim, CdCidadeInicio, CdPessoaDestinatario, CdPessoaEmitente, CdPessoaExpedidor, CdPessoaRecebedor, CdPessoaRemetente, CdPessoaSeguradora, CdPessoaUsuaria, CdTipoCTe, DsChaveCTe, DsMotivoRejeicao, HrEmissaoInicial, HrEmissaoFinal, NoCTe, NoModal, NoModelo, NoSerie, NoStatusCTe, NoTipoCTe, NoTipoEmissao, NmPessoaDestinatario)

           ' Every row read becomes its own CTeBO, so the list length equals the number of rows
           ' returned.
           Do While _dr.Read

               ' Each object is bound to this BP's BDados, so it can later be passed back to
               ' Salvar, Alterar or Excluir without being rebound first.
               Dim __CTeBO As New CTeBO(Me.BDados)


               ' Every column is copied the same way. DBNull becomes Nothing for codes, numbers,
               ' dates and flags, and String.Empty for Ds and Nm text. Assigning Nothing to a
               ' value-typed property gives that type's default. So if CdCfop is an Integer, a
               ' NULL Cd_Cfop arrives as 0, and a NULL Hr_Emissao in a Date property arrives as
               ' Date.MinValue.
               __CTeBO.CdCfop = If(_dr("Cd_Cfop") Is System.DBNull.Value, Nothing, _dr("Cd_Cfop"))
               __CTeBO.CdCidadeFim = If(_dr("Cd_CidadeFim") Is System.DBNull.Value, Nothing, _dr("Cd_CidadeFim"))
               __CTeBO.CdCidadeInicio = If(_dr("Cd_CidadeInicio") Is System.DBNull.Value, Nothing, _dr("Cd_CidadeInicio"))
               __CTeBO.CdPessoaDestinatario = If(_dr("Cd_PessoaDestinatario") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaDestinatario"))
               __CTeBO.CdPessoaEmitente = If(_dr("Cd_PessoaEmitente") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaEmitente"))
               __CTeBO.CdPessoaExpedidor = If(_dr("Cd_PessoaExpedidor") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaExpedidor"))
               __CTeBO.CdPessoaRecebedor = If(_dr("Cd_PessoaRecebedor") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaRecebedor"))
               __CTeBO.CdPessoaRemetente = If(_dr("Cd_PessoaRemetente") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaRemetente"))
               __CTeBO.CdPessoaSeguradora = If(_dr("Cd_PessoaSeguradora") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaSeguradora"))
               __CTeBO.CdPessoaUsuaria = If(_dr("Cd_PessoaUsuaria") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaUsuaria"))
               __CTeBO.CdTipoCTe = If(_dr("Cd_TipoCTe") Is System.DBNull.Value, Nothing, _dr("Cd_TipoCTe"))
               __CTeBO.DsChaveCTe = If(_dr("Ds_ChaveCTe") Is System.DBNull.Value, String.Empty, _dr("Ds_ChaveCTe"))
               __CTeBO.DsClienteRetira = If(_dr("Ds_ClienteRetira") Is System.DBNull.Value, String.Empty, _dr("Ds_ClienteRetira"))
               __CTeBO.DsCst = If(_dr("Ds_Cst") Is System.DBNull.Value, String.Empty, _dr("Ds_Cst"))
               __CTeBO.DsInformacoesComplmentares = If(_dr("Ds_InformacoesComplmentares") Is System.DBNull.Value, String.Empty, _dr("Ds_InformacoesComplmentares"))
               __CTeBO.DsMotivoRejeicao = If(_dr("Ds_MotivoRejeicao") Is System.DBNull.Value, String.Empty, _dr("Ds_MotivoRejeicao"))
               __CTeBO.DsOutrasCaracteristicasDaCarga = If(_dr("Ds_OutrasCaracteristicasDaCarga") Is System.DBNull.Value, String.Empty, _dr("Ds_OutrasCaracteristicasDaCarga"))
               __CTeBO.DsProdutoPredominante = If(_dr("Ds_ProdutoPredominante") Is System.DBNull.Value, String.Empty, _dr("Ds_ProdutoPredominante"))
               __CTeBO.DsProtocoloCTe = If(_dr("Ds_ProtocoloCTe") Is System.DBNull.Value, String.Empty, _dr("Ds_ProtocoloCTe"))
               __CTeBO.DtPrevistaEntrega = If(_dr("Dt_PrevistaEntrega") Is System.DBNull.Value, Nothing, _dr("Dt_PrevistaEntrega"))
               __CTeBO.HrEmissao = If(_dr("Hr_Emissao") Is System.DBNull.Value, Nothing, _dr("Hr_Emissao"))
               __CTeBO.IcClienteRetira = If(_dr("Ic_ClienteRetira") Is System.DBNull.Value, Nothing, _dr("Ic_ClienteRetira"))
               __CTeBO.IcSincronizado = If(_dr("Ic_Sincronizado") Is System.DBNull.Value, Nothing, _dr("Ic_Sincronizado"))
               __CTeBO.NoCTe = If(_dr("No_CTe") Is System.DBNull.Value, Nothing, _dr("No_CTe"))
               __CTeBO.NoModal = If(_dr("No_Modal") Is System.DBNull.Value, Nothing, _dr("No_Modal"))
               __CTeBO.NoModelo = If(_dr("No_Modelo") Is System.DBNull.Value, Nothing, _dr("No_Modelo"))
               __CTeBO.NoSerie = If(_dr("No_Serie") Is System.DBNull.Value, Nothing, _dr("No_Serie"))
               __CTeBO.NoStatusCTe = If(_dr("No_StatusCTe") Is System.DBNull.Value, Nothing, _dr("No_StatusCTe"))
               __CTeBO.NoTipoCTe = If(_dr("No_TipoCTe") Is System.DBNull.Value, Nothing, _dr("No_TipoCTe"))
               __CTeBO.NoTipoEmissao = If(_dr("No_TipoEmissao") Is System.DBNull.Value, Nothing, _dr("No_TipoEmissao"))
               __CTeBO.NoTipoMedida = If(_dr("No_TipoMedida") Is System.DBNull.Value, Nothing, _dr("No_TipoMedida"))
               __CTeBO.NoTipoMedida1 = If(_dr("No_TipoMedida1") Is System.DBNull.Value, Nothing, _dr("No_TipoMedida1"))
               __CTeBO.NoTomador = If(_dr("No_Tomador") Is System.DBNull.Value, Nothing, _dr("No_Tomador"))
               __CTeBO.NoUnidadeMedida = If(_dr("No_UnidadeMedida") Is System.DBNull.Value, Nothing, _dr("No_UnidadeMedida"))
               __CTeBO.QtCarga = If(_dr("Qt_Carga") Is System.DBNull.Value, Nothing, _dr("Qt_Carga"))
               __CTeBO.QtPesoCarga = If(_dr("Qt_PesoCarga") Is System.DBNull.Value, Nothing, _dr("Qt_PesoCarga"))
               __CTeBO.QtVolume = If(_dr("Qt_Volume") Is System.DBNull.Value, Nothing, _dr("Qt_Volume"))
               __CTeBO.TxIcms = If(_dr("Tx_Icms") Is System.DBNull.Value, Nothing, _dr("Tx_Icms"))
               __CTeBO.TxReducaoBaseCalculo = If(_dr("Tx_ReducaoBaseCalculo") Is System.DBNull.Value, Nothing, _dr("Tx_ReducaoBaseCalculo"))
               __CTeBO.VlBaseCalculoICMS = If(_dr("Vl_BaseCalculoICMS") Is System.DBNull.Value, Nothing, _dr("Vl_BaseCalculoICMS"))
               __CTeBO.VlCredito = If(_dr("Vl_Credito") Is System.DBNull.Value, Nothing, _dr("Vl_Credito"))
               __CTeBO.VlFrete = If(_dr("Vl_Frete") Is System.DBNull.Value, Nothing, _dr("Vl_Frete"))
               __CTeBO.VlIcms = If(_dr("Vl_Icms") Is System.DBNull.Value, Nothing, _dr("Vl_Icms"))
               __CTeBO.VlReceber = If(_dr("Vl_Receber") Is System.DBNull.Value, Nothing, _dr("Vl_Receber"))
               __CTeBO.VlTotalCarga = If(_dr("Vl_TotalCarga") Is System.DBNull.Value, Nothing, _dr("Vl_TotalCarga"))
               __CTeBO.DsStatusCTe = If(_dr("Ds_StatusCTe") Is System.DBNull.Value, String.Empty, _dr("Ds_StatusCTe"))
               __CTeBO.NmPessoaEmitente = If(_dr("Nm_PessoaEmitente") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaEmitente"))
               __CTeBO.NmPessoaRemetente = If(_dr("Nm_PessoaRemetente") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaRemetente"))
               __CTeBO.NmPessoaExpedidor = If(_dr("Nm_PessoaExpedidor") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaExpedidor"))
               __CTeBO.NmPessoaRecebedor = If(_dr("Nm_PessoaRecebedor") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaRecebedor"))
               __CTeBO.NmPessoaDestinatario = If(_dr("Nm_PessoaDestinatario") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaDestinatario"))
               ' Ds_XML falls back to Nothing, not String.Empty as the other Ds columns do. If
               ' DsXML is a String, a NULL column leaves it Nothing and callers must allow for
               ' that.
               __CTeBO.DsXML = If(_dr("Ds_XML") Is System.DBNull.Value, Nothing, _dr("Ds_XML"))
               __CTeBO.NocCT = If(_dr("No_cCT") Is System.DBNull.Value, Nothing, _dr("No_cCT"))
               __CTeBO.CdContaAReceber = If(_dr("Cd_ContaAReceber") Is System.DBNull.Value, Nothing, _dr("Cd_ContaAReceber"))
               __CTeBO.CdPessoaTomador = If(_dr("Cd_PessoaTomador") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaTomador"))
               __CTeBO.NmPessoaTomador = If(_dr("Nm_PessoaTomador") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaTomador"))
               __CTeBO.NoCheckSum = If(_dr("No_CheckSum") Is System.DBNull.Value, Nothing, _dr("No_CheckSum"))
               ' The object is added only after every column has been copied, so a missing column
               ' throws before a half-filled CTeBO reaches the list.
               __Lista.Add(__CTeBO)
           Loop

       Catch ex As Exception
           Throw ex
       Finally
           ' Closes the connection first and the reader second. The reader is closed only if the
           ' DAL returned one, since _dr starts as Nothing and stays Nothing when an earlier step
           ' throws.
           Me.BDados.FecharConexao()
           If _dr IsNot Nothing Then
               _dr.Close()
           End If
       End Try

       Return __Lista

   End Function

   ''' <summary>
   ''' Loads one CTe by emitter, user, type and number. The guard throws only when all four are 0.
   ''' Any single non-zero value, for example NoCTe 5 with the rest 0, reaches the DAL. Only the
   ''' first row read is mapped; with no row the method returns Nothing.
   ''' </summary>
   Public Function Obter(ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer) As CTeBO

       ' And evaluates all four comparisons; the exception fires only for the all-zero case,
       ' before any connection is opened.
       If CdPessoaEmitente = 0 And CdPessoaUsuaria = 0 And CdTipoCTe = 0 And NoCTe = 0 Then
           Throw New Exception("Erro na consulta da CTe, não foi informado o código para pesquisa")
       End If

       Dim __CTeDAL As ICTeDAL = FabricaDeDados.FabricarCTeDAL
       Dim _dr As Common.DbDataReader
       Dim _CTe As CTeBO = Nothing

       Try

           ' Same open-then-check order as Consultar; Finally closes the connection even when the
           ' check throws.
           Me.BDados.AbrirConexao()

           If Not Me._acessoPermitido("Consultar") Then
               Throw New ErroGenericoException("Usuário não tem permissão para consultar")
           End If

           _dr = __CTeDAL._obter(Me.BDados, CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe)

           ' If, not Do While, so any rows after the first are ignored.
           If _dr.Read Then
               Dim __CTeBO As New CTeBO(Me.BDados)


               ' Same column mapping as Consultar. A column added to the table has to be added to
               ' each method here that fills a full CTeBO: Consultar, Obter, _consultar and
               ' _obter.
               __CTeBO.CdCfop = If(_dr("Cd_Cfop") Is System.DBNull.Value, Nothing, _dr("Cd_Cfop"))
               __CTeBO.CdCidadeFim = If(_dr("Cd_CidadeFim") Is System.DBNull.Value, Nothing, _dr("Cd_CidadeFim"))
               __CTeBO.CdCidadeInicio = If(_dr("Cd_CidadeInicio") Is System.DBNull.Value, Nothing, _dr("Cd_CidadeInicio"))
               __CTeBO.CdPessoaDestinatario = If(_dr("Cd_PessoaDestinatario") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaDestinatario"))
               __CTeBO.CdPessoaEmitente = If(_dr("Cd_PessoaEmitente") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaEmitente"))
               __CTeBO.CdPessoaExpedidor = If(_dr("Cd_PessoaExpedidor") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaExpedidor"))
               __CTeBO.CdPessoaRecebedor = If(_dr("Cd_PessoaRecebedor") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaRecebedor"))
               __CTeBO.CdPessoaRemetente = If(_dr("Cd_PessoaRemetente") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaRemetente"))
               __CTeBO.CdPessoaSeguradora = If(_dr("Cd_PessoaSeguradora") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaSeguradora"))
               __CTeBO.CdPessoaUsuaria = If(_dr("Cd_PessoaUsuaria") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaUsuaria"))
               __CTeBO.CdTipoCTe = If(_dr("Cd_TipoCTe") Is System.DBNull.Value, Nothing, _dr("Cd_TipoCTe"))
               __CTeBO.DsChaveCTe = If(_dr("Ds_ChaveCTe") Is System.DBNull.Value, String.Empty, _dr("Ds_ChaveCTe"))
               __CTeBO.DsClienteRetira = If(_dr("Ds_ClienteRetira") Is System.DBNull.Value, String.Empty, _dr("Ds_ClienteRetira"))
               __CTeBO.DsCst = If(_dr("Ds_Cst") Is System.DBNull.Value, String.Empty, _dr("Ds_Cst"))
               __CTeBO.DsInformacoesComplmentares = If(_dr("Ds_InformacoesComplmentares") Is System.DBNull.Value, String.Empty, _dr("Ds_InformacoesComplmentares"))
               __CTeBO.DsMotivoRejeicao = If(_dr("Ds_MotivoRejeicao") Is System.DBNull.Value, String.Empty, _dr("Ds_MotivoRejeicao"))
               __CTeBO.DsOutrasCaracteristicasDaCarga = If(_dr("Ds_OutrasCaracteristicasDaCarga") Is System.DBNull.Value, String.Empty, _dr("Ds_OutrasCaracteristicasDaCarga"))
               __CTeBO.DsProdutoPredominante = If(_dr("Ds_ProdutoPredominante") Is System.DBNull.Value, String.Empty, _dr("Ds_ProdutoPredominante"))
               __CTeBO.DsProtocoloCTe = If(_dr("Ds_ProtocoloCTe") Is System.DBNull.Value, String.Empty, _dr("Ds_ProtocoloCTe"))
               __CTeBO.DtPrevistaEntrega = If(_dr("Dt_PrevistaEntrega") Is System.DBNull.Value, Nothing, _dr("Dt_PrevistaEntrega"))
               __CTeBO.HrEmissao = If(_dr("Hr_Emissao") Is System.DBNull.Value, Nothing, _dr("Hr_Emissao"))
               __CTeBO.IcClienteRetira = If(_dr("Ic_ClienteRetira") Is System.DBNull.Value, Nothing, _dr("Ic_ClienteRetira"))
               __CTeBO.IcSincronizado = If(_dr("Ic_Sincronizado") Is System.DBNull.Value, Nothing, _dr("Ic_Sincronizado"))
               __CTeBO.NoCTe = If(_dr("No_CTe") Is System.DBNull.Value, Nothing, _dr("No_CTe"))
               __CTeBO.NoModal = If(_dr("No_Modal") Is System.DBNull.Value, Nothing, _dr("No_Modal"))
               __CTeBO.NoModelo = If(_dr("No_Modelo") Is System.DBNull.Value, Nothing, _dr("No_Modelo"))
               __CTeBO.NoSerie = If(_dr("No_Serie") Is System.DBNull.Value, Nothing, _dr("No_Serie"))
               __CTeBO.NoStatusCTe = If(_dr("No_StatusCTe") Is System.DBNull.Value, Nothing, _dr("No_StatusCTe"))
               __CTeBO.NoTipoCTe = If(_dr("No_TipoCTe") Is System.DBNull.Value, Nothing, _dr("No_TipoCTe"))
               __CTeBO.NoTipoEmissao = If(_dr("No_TipoEmissao") Is System.DBNull.Value, Nothing, _dr("No_TipoEmissao"))
               __CTeBO.NoTipoMedida = If(_dr("No_TipoMedida") Is System.DBNull.Value, Nothing, _dr("No_TipoMedida"))
               __CTeBO.NoTipoMedida1 = If(_dr("No_TipoMedida1") Is System.DBNull.Value, Nothing, _dr("No_TipoMedida1"))
               __CTeBO.NoTomador = If(_dr("No_Tomador") Is System.DBNull.Value, Nothing, _dr("No_Tomador"))
               __CTeBO.NoUnidadeMedida = If(_dr("No_UnidadeMedida") Is System.DBNull.Value, Nothing, _dr("No_UnidadeMedida"))
               __CTeBO.QtCarga = If(_dr("Qt_Carga") Is System.DBNull.Value, Nothing, _dr("Qt_Carga"))
               __CTeBO.QtPesoCarga = If(_dr("Qt_PesoCarga") Is System.DBNull.Value, Nothing, _dr("Qt_PesoCarga"))
               __CTeBO.QtVolume = If(_dr("Qt_Volume") Is System.DBNull.Value, Nothing, _dr("Qt_Volume"))
               __CTeBO.TxIcms = If(_dr("Tx_Icms") Is System.DBNull.Value, Nothing, _dr("Tx_Icms"))
               __CTeBO.TxReducaoBaseCalculo = If(_dr("Tx_ReducaoBaseCalculo") Is System.DBNull.Value, Nothing, _dr("Tx_ReducaoBaseCalculo"))
               __CTeBO.VlBaseCalculoICMS = If(_dr("Vl_BaseCalculoICMS") Is System.DBNull.Value, Nothing, _dr("Vl_BaseCalculoICMS"))
               __CTeBO.VlCredito = If(_dr("Vl_Credito") Is System.DBNull.Value, Nothing, _dr("Vl_Credito"))
               __CTeBO.VlFrete = If(_dr("Vl_Frete") Is System.DBNull.Value, Nothing, _dr("Vl_Frete"))
               __CTeBO.VlIcms = If(_dr("Vl_Icms") Is System.DBNull.Value, Nothing, _dr("Vl_Icms"))
               __CTeBO.VlReceber = If(_dr("Vl_Receber") Is System.DBNull.Value, Nothing, _dr("Vl_Receber"))
               __CTeBO.VlTotalCarga = If(_dr("Vl_TotalCarga") Is System.DBNull.Value, Nothing, _dr("Vl_TotalCarga"))
               __CTeBO.DsStatusCTe = If(_dr("Ds_StatusCTe") Is System.DBNull.Value, String.Empty, _dr("Ds_StatusCTe"))
               __CTeBO.NmPessoaEmitente = If(_dr("Nm_PessoaEmitente") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaEmitente"))
               __CTeBO.NmPessoaRemetente = If(_dr("Nm_PessoaRemetente") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaRemetente"))
               __CTeBO.NmPessoaExpedidor = If(_dr("Nm_PessoaExpedidor") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaExpedidor"))
               __CTeBO.NmPessoaRecebedor = If(_dr("Nm_PessoaRecebedor") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaRecebedor"))
               __CTeBO.NmPessoaDestinatario = If(_dr("Nm_PessoaDestinatario") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaDestinatario"))
               __CTeBO.DsXML = If(_dr("Ds_XML") Is System.DBNull.Value, Nothing, _dr("Ds_XML"))
               __CTeBO.NocCT = If(_dr("No_cCT") Is System.DBNull.Value, Nothing, _dr("No_cCT"))
               __CTeBO.CdContaAReceber = If(_dr("Cd_ContaAReceber") Is System.DBNull.Value, Nothing, _dr("Cd_ContaAReceber"))
               __CTeBO.CdPessoaTomador = If(_dr("Cd_PessoaTomador") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaTomador"))
               __CTeBO.NmPessoaTomador = If(_dr("Nm_PessoaTomador") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaTomador"))
               __CTeBO.NoCheckSum = If(_dr("No_CheckSum") Is System.DBNull.Value, Nothing, _dr("No_CheckSum"))
               ' The result is assigned only after every column is copied; any failure before this
               ' leaves _CTe as Nothing and the exception propagates.
               _CTe = __CTeBO
           End If
       Catch ex As Exception
           Throw ex
       Finally
           Me.BDados.FecharConexao()
           If _dr IsNot Nothing Then
               _dr.Close()
           End If
       End Try

       Return _CTe
   End Function

   ''' <summary>
   ''' Same search as Consultar, but it neither opens nor closes the connection. It can therefore
   ''' run on a connection the caller already opened, for example inside a TransactionScope. It has
   ''' no recipient-name filter and always sends an empty string for it. The access check still
   ''' runs.
   ''' </summary>
   Friend Function _consultar(Optional ByVal CdCidadeFim As Integer = 0,
                        Optional ByVal CdCidadeInicio As Integer = 0,
                        Optional ByVal CdPessoaDestinatario As Integer = 0,
                        Optional ByVal CdPessoaEmitente As Integer = 0,
                        Optional ByVal CdPessoaExpedidor As Integer = 0,
                        Optional ByVal CdPessoaRecebedor As Integer = 0,
                        Optional ByVal CdPessoaRemetente As Integer = 0,
                        Optional ByVal CdPessoaSeguradora As Integer = 0,
                        Optional ByVal CdPessoaUsuaria As Integer = 0,
                        Optional ByVal CdTipoCTe As Integer = 0,
                        Optional ByVal DsChaveCTe As String = "",
                        Optional ByVal DsMotivoRejeicao As String = "",
                        Optional ByVal HrEmissaoInicial As Date = Nothing,
                        Optional ByVal HrEmissaoFinal As Date = Nothing,
                        Optional ByVal NoCTe As Integer = 0,
                        Optional ByVal NoModal As Integer = 0,
                        Optional ByVal NoModelo As Integer = 0,
                        Optional ByVal NoSerie As Integer = 0,
                        Optional ByVal NoStatusCTe As Integer = -1,
                        Optional ByVal NoTipoCTe As Integer = 0,
                        Optional ByVal NoTipoEmissao As Integer = 0
                        ) As List(Of CTeBO)

       Dim __CTeDAL As ICTeDAL = FabricaDeDados.FabricarCTeDAL
       Dim _dr As Common.DbDataReader = Nothing
       Dim __Lista As New List(Of CTeBO)


       Try


           ' No AbrirConexao precedes this check; the caller's connection state is whatever it was
           ' on entry.
           If Not Me._acessoPermitido("Consultar") Then
               Throw New ErroGenericoException("Usuário não tem permissão para consultar")
           End If

           ' The trailing empty string fills the NmPessoaDestinatario slot that the public
           ' Consultar exposes.
           _dr = __CTeDAL._consultar(Me.BDados, CdCidadeFim, CdCidadeInicio, CdPessoaDestinatario, CdPessoaEmitente, CdPessoaExpedidor, CdPessoaRecebedor, CdPessoaRemetente, CdPessoaSeguradora, CdPessoaUsuaria, CdTipoCTe, DsChaveCTe, DsMotivoRejeicao, HrEmissaoInicial, HrEmissaoFinal, NoCTe, NoModal, NoModelo, NoSerie, NoStatusCTe, NoTipoCTe, NoTipoEmissao, "")

           Do While _dr.Read

               Dim __CTeBO As New CTeBO(Me.BDados)


               __CTeBO.CdCfop = If(_dr("Cd_Cfop") Is System.DBNull.Value, Nothing, _dr("Cd_Cfop"))
               __CTeBO.CdCidadeFim = If(_dr("Cd_CidadeFim") Is System.DBNull.Value, Nothing, _dr("Cd_CidadeFim"))
               __CTeBO.CdCidadeInicio = If(_dr("Cd_CidadeInicio") Is System.DBNull.Value, Nothing, _dr("Cd_CidadeInicio"))
               __CTeBO.CdPessoaDestinatario = If(_dr("Cd_PessoaDestinatario") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaDestinatario"))
               __CTeBO.CdPessoaEmitente = If(_dr("Cd_PessoaEmitente") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaEmitente"))
               __CTeBO.CdPessoaExpedidor = If(_dr("Cd_PessoaExpedidor") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaExpedidor"))
               __CTeBO.CdPessoaRecebedor = If(_dr("Cd_PessoaRecebedor") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaRecebedor"))
               __CTeBO.CdPessoaRemetente = If(_dr("Cd_PessoaRemetente") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaRemetente"))
               __CTeBO.CdPessoaSeguradora = If(_dr("Cd_PessoaSeguradora") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaSeguradora"))
               __CTeBO.CdPessoaUsuaria = If(_dr("Cd_PessoaUsuaria") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaUsuaria"))
               __CTeBO.CdTipoCTe = If(_dr("Cd_TipoCTe") Is System.DBNull.Value, Nothing, _dr("Cd_TipoCTe"))
               __CTeBO.DsChaveCTe = If(_dr("Ds_ChaveCTe") Is System.DBNull.Value, String.Empty, _dr("Ds_ChaveCTe"))
               __CTeBO.DsClienteRetira = If(_dr("Ds_ClienteRetira") Is System.DBNull.Value, String.Empty, _dr("Ds_ClienteRetira"))
               __CTeBO.DsCst = If(_dr("Ds_Cst") Is System.DBNull.Value, String.Empty, _dr("Ds_Cst"))
               __CTeBO.DsInformacoesComplmentares = If(_dr("Ds_InformacoesComplmentares") Is System.DBNull.Value, String.Empty, _dr("Ds_InformacoesComplmentares"))
               __CTeBO.DsMotivoRejeicao = If(_dr("Ds_MotivoRejeicao") Is System.DBNull.Value, String.Empty, _dr("Ds_MotivoRejeicao"))
               __CTeBO.DsOutrasCaracteristicasDaCarga = If(_dr("Ds_OutrasCaracteristicasDaCarga") Is System.DBNull.Value, String.Empty, _dr("Ds_OutrasCaracteristicasDaCarga"))
               __CTeBO.DsProdutoPredominante = If(_dr("Ds_ProdutoPredominante") Is System.DBNull.Value, String.Empty, _dr("Ds_ProdutoPredominante"))
               __CTeBO.DsProtocoloCTe = If(_dr("Ds_ProtocoloCTe") Is System.DBNull.Value, String.Empty, _dr("Ds_ProtocoloCTe"))
               __CTeBO.DtPrevistaEntrega = If(_dr("Dt_PrevistaEntrega") Is System.DBNull.Value, Nothing, _dr("Dt_PrevistaEntrega"))
               __CTeBO.HrEmissao = If(_dr("Hr_Emissao") Is System.DBNull.Value, Nothing, _dr("Hr_Emissao"))
               __CTeBO.IcClienteRetira = If(_dr("Ic_ClienteRetira") Is System.DBNull.Value, Nothing, _dr("Ic_ClienteRetira"))
               __CTeBO.IcSincronizado = If(_dr("Ic_Sincronizado") Is System.DBNull.Value, Nothing, _dr("Ic_Sincronizado"))
               __CTeBO.NoCTe = If(_dr("No_CTe") Is System.DBNull.Value, Nothing, _dr("No_CTe"))
               __CTeBO.NoModal = If(_dr("No_Modal") Is System.DBNull.Value, Nothing, _dr("No_Modal"))
               __CTeBO.NoModelo = If(_dr("No_Modelo") Is System.DBNull.Value, Nothing, _dr("No_Modelo"))
               __CTeBO.NoSerie = If(_dr("No_Serie") Is System.DBNull.Value, Nothing, _dr("No_Serie"))
               __CTeBO.NoStatusCTe = If(_dr("No_StatusCTe") Is System.DBNull.Value, Nothing, _dr("No_StatusCTe"))
               __CTeBO.NoTipoCTe = If(_dr("No_TipoCTe") Is System.DBNull.Value, Nothing, _dr("No_TipoCTe"))
               __CTeBO.NoTipoEmissao = If(_dr("No_TipoEmissao") Is System.DBNull.Value, Nothing, _dr("No_TipoEmissao"))
               __CTeBO.NoTipoMedida = If(_dr("No_TipoMedida") Is System.DBNull.Value, Nothing, _dr("No_TipoMedida"))
               __CTeBO.NoTipoMedida1 = If(_dr("No_TipoMedida1") Is System.DBNull.Value, Nothing, _dr("No_TipoMedida1"))
               __CTeBO.NoTomador = If(_dr("No_Tomador") Is System.DBNull.Value, Nothing, _dr("No_Tomador"))
               __CTeBO.NoUnidadeMedida = If(_dr("No_UnidadeMedida") Is System.DBNull.Value, Nothing, _dr("No_UnidadeMedida"))
               __CTeBO.QtCarga = If(_dr("Qt_Carga") Is System.DBNull.Value, Nothing, _dr("Qt_Carga"))
               __CTeBO.QtPesoCarga = If(_dr("Qt_PesoCarga") Is System.DBNull.Value, Nothing, _dr("Qt_PesoCarga"))
               __CTeBO.QtVolume = If(_dr("Qt_Volume") Is System.DBNull.Value, Nothing, _dr("Qt_Volume"))
               __CTeBO.TxIcms = If(_dr("Tx_Icms") Is System.DBNull.Value, Nothing, _dr("Tx_Icms"))
               __CTeBO.TxReducaoBaseCalculo = If(_dr("Tx_ReducaoBaseCalculo") Is System.DBNull.Value, Nothing, _dr("Tx_ReducaoBaseCalculo"))
               __CTeBO.VlBaseCalculoICMS = If(_dr("Vl_BaseCalculoICMS") Is System.DBNull.Value, Nothing, _dr("Vl_BaseCalculoICMS"))
               __CTeBO.VlCredito = If(_dr("Vl_Credito") Is System.DBNull.Value, Nothing, _dr("Vl_Credito"))
               __CTeBO.VlFrete = If(_dr("Vl_Frete") Is System.DBNull.Value, Nothing, _dr("Vl_Frete"))
               __CTeBO.VlIcms = If(_dr("Vl_Icms") Is System.DBNull.Value, Nothing, _dr("Vl_Icms"))
               __CTeBO.VlReceber = If(_dr("Vl_Receber") Is System.DBNull.Value, Nothing, _dr("Vl_Receber"))
               __CTeBO.VlTotalCarga = If(_dr("Vl_TotalCarga") Is System.DBNull.Value, Nothing, _dr("Vl_TotalCarga"))
               __CTeBO.DsStatusCTe = If(_dr("Ds_StatusCTe") Is System.DBNull.Value, String.Empty, _dr("Ds_StatusCTe"))
               __CTeBO.NmPessoaEmitente = If(_dr("Nm_PessoaEmitente") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaEmitente"))
               __CTeBO.NmPessoaRemetente = If(_dr("Nm_PessoaRemetente") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaRemetente"))
               __CTeBO.NmPessoaExpedidor = If(_dr("Nm_PessoaExpedidor") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaExpedidor"))
               __CTeBO.NmPessoaRecebedor = If(_dr("Nm_PessoaRecebedor") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaRecebedor"))
               __CTeBO.NmPessoaDestinatario = If(_dr("Nm_PessoaDestinatario") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaDestinatario"))
               __CTeBO.DsXML = If(_dr("Ds_XML") Is System.DBNull.Value, Nothing, _dr("Ds_XML"))
               __CTeBO.NocCT = If(_dr("No_cCT") Is System.DBNull.Value, Nothing, _dr("No_cCT"))
               __CTeBO.CdContaAReceber = If(_dr("Cd_ContaAReceber") Is System.DBNull.Value, Nothing, _dr("Cd_ContaAReceber"))
               __CTeBO.CdPessoaTomador = If(_dr("Cd_PessoaTomador") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaTomador"))
               __CTeBO.NmPessoaTomador = If(_dr("Nm_PessoaTomador") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaTomador"))
               __CTeBO.NoCheckSum = If(_dr("No_CheckSum") Is System.DBNull.Value, Nothing, _dr("No_CheckSum"))
               __Lista.Add(__CTeBO)
           Loop

       Catch ex As Exception
           Throw ex
       Finally

           ' Only the reader is closed here; the connection is left as the caller had it.
           If _dr IsNot Nothing Then
               _dr.Close()
           End If
       End Try

       Return __Lista

   End Function

   ''' <summary>
   ''' Single-record lookup that leaves the connection to the caller. It has the same all-zero guard
   ''' and first-row-only mapping as Obter and returns Nothing when no row matches.
   ''' </summary>
   Friend Function _obter(ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer) As CTeBO

       If CdPessoaEmitente = 0 And CdPessoaUsuaria = 0 And CdTipoCTe = 0 And NoCTe = 0 Then
           Throw New Exception("Erro na consulta da CTe, não foi informado o código para pesquisa")
       End If

       Dim __CTeDAL As ICTeDAL = FabricaDeDados.FabricarCTeDAL
       Dim _dr As Common.DbDataReader
       Dim _CTe As CTeBO = Nothing

       Try

           If Not Me._acessoPermitido("Consultar") Then
               Throw New ErroGenericoException("Usuário não tem permissão para consultar")
           End If

           ' Runs on BDados in whatever state the caller left it; no AbrirConexao is made here.
           _dr = __CTeDAL._obter(Me.BDados, CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe)

           If _dr.Read Then
               Dim __CTeBO As New CTeBO(Me.BDados)


               __CTeBO.CdCfop = If(_dr("Cd_Cfop") Is System.DBNull.Value, Nothing, _dr("Cd_Cfop"))
               __CTeBO.CdCidadeFim = If(_dr("Cd_CidadeFim") Is System.DBNull.Value, Nothing, _dr("Cd_CidadeFim"))
               __CTeBO.CdCidadeInicio = If(_dr("Cd_CidadeInicio") Is System.DBNull.Value, Nothing, _dr("Cd_CidadeInicio"))
               __CTeBO.CdPessoaDestinatario = If(_dr("Cd_PessoaDestinatario") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaDestinatario"))
               __CTeBO.CdPessoaEmitente = If(_dr("Cd_PessoaEmitente") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaEmitente"))
               __CTeBO.CdPessoaExpedidor = If(_dr("Cd_PessoaExpedidor") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaExpedidor"))
               __CTeBO.CdPessoaRecebedor = If(_dr("Cd_PessoaRecebedor") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaRecebedor"))
               __CTeBO.CdPessoaRemetente = If(_dr("Cd_PessoaRemetente") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaRemetente"))
               __CTeBO.CdPessoaSeguradora = If(_dr("Cd_PessoaSeguradora") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaSeguradora"))
               __CTeBO.CdPessoaUsuaria = If(_dr("Cd_PessoaUsuaria") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaUsuaria"))
               __CTeBO.CdTipoCTe = If(_dr("Cd_TipoCTe") Is System.DBNull.Value, Nothing, _dr("Cd_TipoCTe"))
               __CTeBO.DsChaveCTe = If(_dr("Ds_ChaveCTe") Is System.DBNull.Value, String.Empty, _dr("Ds_ChaveCTe"))
               __CTeBO.DsClienteRetira = If(_dr("Ds_ClienteRetira") Is System.DBNull.Value, String.Empty, _dr("Ds_ClienteRetira"))
               __CTeBO.DsCst = If(_dr("Ds_Cst") Is System.DBNull.Value, String.Empty, _dr("Ds_Cst"))
               __CTeBO.DsInformacoesComplmentares = If(_dr("Ds_InformacoesComplmentares") Is System.DBNull.Value, String.Empty, _dr("Ds_InformacoesComplmentares"))
               __CTeBO.DsMotivoRejeicao = If(_dr("Ds_MotivoRejeicao") Is System.DBNull.Value, String.Empty, _dr("Ds_MotivoRejeicao"))
               __CTeBO.DsOutrasCaracteristicasDaCarga = If(_dr("Ds_OutrasCaracteristicasDaCarga") Is System.DBNull.Value, String.Empty, _dr("Ds_OutrasCaracteristicasDaCarga"))
               __CTeBO.DsProdutoPredominante = If(_dr("Ds_ProdutoPredominante") Is System.DBNull.Value, String.Empty, _dr("Ds_ProdutoPredominante"))
               __CTeBO.DsProtocoloCTe = If(_dr("Ds_ProtocoloCTe") Is System.DBNull.Value, String.Empty, _dr("Ds_ProtocoloCTe"))
               __CTeBO.DtPrevistaEntrega = If(_dr("Dt_PrevistaEntrega") Is System.DBNull.Value, Nothing, _dr("Dt_PrevistaEntrega"))
               __CTeBO.HrEmissao = If(_dr("Hr_Emissao") Is System.DBNull.Value, Nothing, _dr("Hr_Emissao"))
               __CTeBO.IcClienteRetira = If(_dr("Ic_ClienteRetira") Is System.DBNull.Value, Nothing, _dr("Ic_ClienteRetira"))
               __CTeBO.IcSincronizado = If(_dr("Ic_Sincronizado") Is System.DBNull.Value, Nothing, _dr("Ic_Sincronizado"))
               __CTeBO.NoCTe = If(_dr("No_CTe") Is System.DBNull.Value, Nothing, _dr("No_CTe"))
               __CTeBO.NoModal = If(_dr("No_Modal") Is System.DBNull.Value, Nothing, _dr("No_Modal"))
               __CTeBO.NoModelo = If(_dr("No_Modelo") Is System.DBNull.Value, Nothing, _dr("No_Modelo"))
               __CTeBO.NoSerie = If(_dr("No_Serie") Is System.DBNull.Value, Nothing, _dr("No_Serie"))
               __CTeBO.NoStatusCTe = If(_dr("No_StatusCTe") Is System.DBNull.Value, Nothing, _dr("No_StatusCTe"))
               __CTeBO.NoTipoCTe = If(_dr("No_TipoCTe") Is System.DBNull.Value, Nothing, _dr("No_TipoCTe"))
               __CTeBO.NoTipoEmissao = If(_dr("No_TipoEmissao") Is System.DBNull.Value, Nothing, _dr("No_TipoEmissao"))
               __CTeBO.NoTipoMedida = If(_dr("No_TipoMedida") Is System.DBNull.Value, Nothing, _dr("No_TipoMedida"))
               __CTeBO.NoTipoMedida1 = If(_dr("No_TipoMedida1") Is System.DBNull.Value, Nothing, _dr("No_TipoMedida1"))
               __CTeBO.NoTomador = If(_dr("No_Tomador") Is System.DBNull.Value, Nothing, _dr("No_Tomador"))
               __CTeBO.NoUnidadeMedida = If(_dr("No_UnidadeMedida") Is System.DBNull.Value, Nothing, _dr("No_UnidadeMedida"))
               __CTeBO.QtCarga = If(_dr("Qt_Carga") Is System.DBNull.Value, Nothing, _dr("Qt_Carga"))
               __CTeBO.QtPesoCarga = If(_dr("Qt_PesoCarga") Is System.DBNull.Value, Nothing, _dr("Qt_PesoCarga"))
               __CTeBO.QtVolume = If(_dr("Qt_Volume") Is System.DBNull.Value, Nothing, _dr("Qt_Volume"))
               __CTeBO.TxIcms = If(_dr("Tx_Icms") Is System.DBNull.Value, Nothing, _dr("Tx_Icms"))
               __CTeBO.TxReducaoBaseCalculo = If(_dr("Tx_ReducaoBaseCalculo") Is System.DBNull.Value, Nothing, _dr("Tx_ReducaoBaseCalculo"))
               __CTeBO.VlBaseCalculoICMS = If(_dr("Vl_BaseCalculoICMS") Is System.DBNull.Value, Nothing, _dr("Vl_BaseCalculoICMS"))
               __CTeBO.VlCredito = If(_dr("Vl_Credito") Is System.DBNull.Value, Nothing, _dr("Vl_Credito"))
               __CTeBO.VlFrete = If(_dr("Vl_Frete") Is System.DBNull.Value, Nothing, _dr("Vl_Frete"))
               __CTeBO.VlIcms = If(_dr("Vl_Icms") Is System.DBNull.Value, Nothing, _dr("Vl_Icms"))
               __CTeBO.VlReceber = If(_dr("Vl_Receber") Is System.DBNull.Value, Nothing, _dr("Vl_Receber"))
               __CTeBO.VlTotalCarga = If(_dr("Vl_TotalCarga") Is System.DBNull.Value, Nothing, _dr("Vl_TotalCarga"))
               __CTeBO.DsStatusCTe = If(_dr("Ds_StatusCTe") Is System.DBNull.Value, String.Empty, _dr("Ds_StatusCTe"))
               __CTeBO.NmPessoaEmitente = If(_dr("Nm_PessoaEmitente") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaEmitente"))
               __CTeBO.NmPessoaRemetente = If(_dr("Nm_PessoaRemetente") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaRemetente"))
               __CTeBO.NmPessoaExpedidor = If(_dr("Nm_PessoaExpedidor") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaExpedidor"))
               __CTeBO.NmPessoaRecebedor = If(_dr("Nm_PessoaRecebedor") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaRecebedor"))
               __CTeBO.NmPessoaDestinatario = If(_dr("Nm_PessoaDestinatario") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaDestinatario"))
               __CTeBO.DsXML = If(_dr("Ds_XML") Is System.DBNull.Value, Nothing, _dr("Ds_XML"))
               __CTeBO.NocCT = If(_dr("No_cCT") Is System.DBNull.Value, Nothing, _dr("No_cCT"))
               __CTeBO.CdContaAReceber = If(_dr("Cd_ContaAReceber") Is System.DBNull.Value, Nothing, _dr("Cd_ContaAReceber"))
               __CTeBO.CdPessoaTomador = If(_dr("Cd_PessoaTomador") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaTomador"))
               __CTeBO.NmPessoaTomador = If(_dr("Nm_PessoaTomador") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaTomador"))
               __CTeBO.NoCheckSum = If(_dr("No_CheckSum") Is System.DBNull.Value, Nothing, _dr("No_CheckSum"))
               _CTe = __CTeBO
           End If
       Catch ex As Exception
           Throw ex
       Finally

           ' Closes only the reader; the caller's connection stays open for whatever it does next.
           If _dr IsNot Nothing Then
               _dr.Close()
           End If
       End Try

       Return _CTe
   End Function

   ''' <summary>
   ''' Saves each CTe in the list whose FoiAtualizado is true; the others are skipped. All saves
   ''' share one RequiresNew scope. If any _salvar throws, Complete is never reached and disposing
   ''' the scope commits none of them. An empty list opens and completes the scope with nothing
   ''' written.
   ''' </summary>
   Public Sub Salvar(ByRef CTeBO As List(Of CTeBO))
       Try
           ' This first open serves only the access check; it is closed again before the
           ' transaction starts.
           Me.BDados.AbrirConexao()

           If Not Me._acessoPermitido("Alterar") Then
               Throw New ErroGenericoException("Usuário não tem permissão para salvar")
           End If

           ' Closed here and reopened inside the scope, so the saves run on a connection opened
           ' while the new scope's transaction is ambient, not on one opened before it.
           Me.BDados.FecharConexao()

           ' RequiresNew starts a transaction independent of any ambient one the caller has, so
           ' the caller's rollback does not undo these saves once completed.
           Using __trn As New TransactionScope(TransactionScopeOption.RequiresNew)
               Me.BDados.AbrirConexao()
               For Each _CTe In CTeBO
                   If _CTe.FoiAtualizado Then
                       ' Each item is rebound to this BP's BDados before saving. Objects obtained
                       ' from another BP, or created earlier, then write through the connection
                       ' opened in this scope.
                       _CTe.DefinirBDados(Me.BDados)
                       _CTe._salvar()
                   End If
               Next
               ' Reached only after every flagged item has saved; leaving the Using block without
               ' it rolls the whole batch back.
               __trn.Complete()
           End Using
       Catch ex As Exception
           Throw ex
       Finally
           ' Closes the connection on success and on failure; on failure the scope has already
           ' been disposed without Complete.
           Me.BDados.FecharConexao()
       End Try
   End Sub

   ''' <summary>
   ''' Saves one CTe unconditionally, with no FoiAtualizado test, inside its own RequiresNew scope.
   ''' It uses the same close-then-reopen sequence as the list overload.
   ''' </summary>
   Public Sub Salvar(ByRef CTeBO As CTeBO)
       Try
           Me.BDados.AbrirConexao()

           If Not Me._acessoPermitido("Alterar") Then
               Throw New ErroGenericoException("Usuário não tem permissão para salvar")
           End If

           Me.BDados.FecharConexao()

           Using __trn As New TransactionScope(TransactionScopeOption.RequiresNew)
               Me.BDados.AbrirConexao()
               ' Rebinding makes the BO use the connection opened inside this scope, whichever
               ' BancoDeDados it held before.
               CTeBO.DefinirBDados(Me.BDados)
               CTeBO._salvar()
               __trn.Complete()
           End Using
       Catch ex As Exception
           Throw ex
       Finally
           Me.BDados.FecharConexao()
       End Try

   End Sub

   ''' <summary>
   ''' Returns an empty CTeBO bound to BDados after the Incluir check. Finally runs after the return
   ''' value is built, so FecharConexao has already been called on the returned object's
   ''' BancoDeDados when the caller receives it.
   ''' </summary>
   Public Function Novo() As CTeBO
       Try
           Me.BDados.AbrirConexao()

           If Not Me._acessoPermitido("Incluir") Then
               Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
           End If

           Return New CTeBO(Me.BDados)
       Catch ex As Exception
           Throw ex
       Finally
           Me.BDados.FecharConexao()
       End Try
   End Function

   ''' <summary>
   ''' Inserts one CTe after the Incluir check and returns whatever _incluir returns. No
   ''' TransactionScope is opened, so _incluir runs on the plain open connection and any ambient
   ''' transaction of the caller.
   ''' </summary>
   Public Function Incluir(ByRef CTe As CTeBO) As Integer
       Try

           Me.BDados.AbrirConexao()

           If Not Me._acessoPermitido("Incluir") Then
               Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
           End If

           ' Rebinding first ensures the insert uses the connection this method just opened.
           CTe.DefinirBDados(Me.BDados)
           Return CTe._incluir()
       Catch ex As Exception
           Throw ex
       Finally
           Me.BDados.FecharConexao()
       End Try
   End Function

   ''' <summary>
   ''' Updates one CTe through _alterar after the Alterar check. Like Incluir, it opens no scope of
   ''' its own.
   ''' </summary>
   Public Sub Alterar(ByRef CTe As CTeBO)
       Try

           Me.BDados.AbrirConexao()

           If Not Me._acessoPermitido("Alterar") Then
               Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
           End If

           CTe.DefinirBDados(Me.BDados)
           CTe._alterar()
       Catch ex As Exception
           Throw ex
       Finally
           Me.BDados.FecharConexao()
       End Try
   End Sub


   ''' <summary>
   ''' Deletes every CTe in the list inside one RequiresNew scope; a failure on any item leaves
   ''' Complete unreached, so none are deleted. This overload calls only _excluir on each item,
   ''' without first removing service or NFe rows as the single-item overload does.
   ''' </summary>
   Public Sub Excluir(ByRef CTeBO As List(Of CTeBO), Optional ByVal IcSincronizando As Boolean = False)
       Try
           Me.BDados.AbrirConexao()

           If Not Me._acessoPermitido("Excluir") Then
               Throw New ErroGenericoException("Usuário não tem permissão para excluir")
           End If

           ' Same close-and-reopen step as Salvar, so the deletes run on a connection opened
           ' inside the new scope.
           Me.BDados.FecharConexao()

           Using __trn As New TransactionScope(TransactionScopeOption.RequiresNew)
               Me.BDados.AbrirConexao()
               For Each _CTe In CTeBO
                   _CTe.DefinirBDados(Me.BDados)
                   _CTe._excluir()
               Next
               __trn.Complete()
           End Using
       Catch ex As Exception
           Throw ex
       Finally
           Me.BDados.FecharConexao()
       End Try
   End Sub

   ''' <summary>
   ''' Deletes one CTe together with the service and NFe rows keyed by its emitter, user, type and
   ''' number. All three steps share one RequiresNew scope, so they commit or roll back together.
   ''' </summary>
   Public Sub Excluir(ByRef CTeBO As CTeBO, Optional ByVal IcSincronizando As Boolean = False)
       Try
           Me.BDados.AbrirConexao()

           If Not Me._acessoPermitido("Excluir") Then
               Throw New ErroGenericoException("Usuário não tem permissão para excluir")
           End If

           Me.BDados.FecharConexao()

           Using __trn As New TransactionScope(TransactionScopeOption.RequiresNew)

               Me.BDados.AbrirConexao()
               CTeBO.DefinirBDados(Me.BDados)
               ' CdTipoCTe and NoCTe are passed in the order that lands them in
               ' _excluirServicoCTe's NoCTe and CdTipoCTe slots. That method swaps them back when
               ' it calls _consultarServicoCTe. For example, type 2 and number 15 reach the
               ' service lookup as CdTipoCTe 2 and NoCTe 15. Reordering only one of the two calls
               ' would send the type as the number.
               Me._excluirServicoCTe(CTeBO.CdPessoaEmitente, CTeBO.CdPessoaUsuaria, CTeBO.CdTipoCTe, CTeBO.NoCTe)
               ' Removes every NFe link of this CTe via the four-argument _excluirNFeCTe, which
               ' lists them first and then deletes each.
               Me._excluirNFeCTe(CTeBO.CdPessoaEmitente, CTeBO.CdPessoaUsuaria, CTeBO.CdTipoCTe, CTeBO.NoCTe)
               ' The CTe row itself goes last, after its services and NFe links have been removed
               ' in the same transaction.
               CTeBO._excluir()
               ' Without this call the Using block's disposal undoes all three deletions.
               __trn.Complete()
           End Using

       Catch ex As Exception
           Throw ex
       Finally
           Me.BDados.FecharConexao()
       End Try
   End Sub


   Public Event Andamento(ByVal QtRegistroFeito As Integer, ByVal QtRegistroTotal As Integer)
   Public Event ProcessandoCTe()
   Public Event IcProcessando()

   ''' <summary>
   ''' Creates a ComputadorBP on this BP's BDados and user, so it shares the same connection and any
   ''' transaction active on it.
   ''' </summary>
   Public Function _ComputadorBP() As ComputadorBP
       Return New ComputadorBP(Me.BDados, Me.usuarioVO)
   End Function

   ''' <summary>
   ''' Maps an operation name to a permission. The five names Consultar, Incluir, Alterar, Excluir
   ''' and Imprimir each yield True. Any other name throws ErroGenericoException whose message
   ''' contains that name, so a misspelled name at a call site fails at run time rather than
   ''' returning False.
   ''' </summary>
   Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
       Dim _permitido As Boolean = False

       ' The user is looked up with the shared BDados; every public caller in this class calls
       ' AbrirConexao before reaching this check.
       Dim _usuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

       Select Case dsMetodo
           Case "Consultar"
               _permitido = True
           Case "Incluir"
               _permitido = True
           Case "Alterar"
               _permitido = True
           Case "Excluir"
               _permitido = True
           Case "Imprimir"
               _permitido = True
           Case Else
               Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
       End Select

       Return _permitido

   End Function

   ''' <summary>
   ''' Prints a PDF file through PdfiumViewer on the named printer. Returns True after Print
   ''' returns, or False if anything in the block throws, such as a file that cannot be loaded. The
   ''' exception itself is not passed on, so callers see only the Boolean.
   ''' </summary>
   Public Function PrintPDF(ByVal printer As String, ByVal paperName As String, ByVal filename As String, ByVal copies As Integer) As Boolean
       Try

           Dim _printerSettings = New PrinterSettings()
           _printerSettings.PrinterName = printer
           ' Copies is applied through PrinterSettings, which is assigned to the print document
           ' below.
           _printerSettings.Copies = copies

           Dim _PageSettings = New PageSettings(_printerSettings)
           ' Zero margins on the page settings mean this code adds no margins of its own around
           ' the rendered page.
           _PageSettings.Margins = New Margins(0, 0, 0, 0)
           ' Picks the first paper size whose name contains paperName as a substring; "A4" would
           ' match a size named "A4 210 x 297 mm". With no match, the printer's default size
           ' stays. An empty paperName matches the first size listed, since every string contains
           ' the empty string.
           For Each paperSize As System.Drawing.Printing.PaperSize In _printerSettings.PaperSizes

               If paperSize.PaperName.Contains(paperName) Then
                   _PageSettings.PaperSize = paperSize
                   Exit For
               End If

           Next

           ' Both the PDF document and the print document are disposed when printing ends,
           ' including when Print throws.
           Using document = PdfiumViewer.PdfDocument.Load(filename)
               Using printDocument = document.CreatePrintDocument()
                   printDocument.PrinterSettings = _printerSettings
                   printDocument.DefaultPageSettings = _PageSettings
                   ' StandardPrintController prints without the progress dialog that a
                   ' PrintDocument otherwise shows when Windows Forms is available.
                   printDocument.PrintController = New StandardPrintController()
                   printDocument.Print()
               End Using
           End Using

           Return True

       Catch
           Return False
       End Try

   End Function


   ''' <summary>
   ''' Searches CTe records through the DAL's _consultarCTeAFaturar by user, emitter, type, emission
   ''' date range, client and number. It maps a smaller set of columns than Consultar. Properties
   ''' not read here, such as the city codes, cargo quantities, tax values and XML, keep whatever a
   ''' new CTeBO starts with.
   ''' </summary>
   Public Function ConsultarCTeAFaturar(ByVal CdPessoaUsuaria As Integer, ByVal CdPessoaEmitente As Integer, ByVal CdTipoCTe As Integer, ByVal DtEmissaoInicial As Date, ByVal DtEmissaoFinal As Date, ByVal CdCliente As Integer, ByVal NoCTe As Integer) As List(Of CTeBO)
       Dim __CTeDAL As ICTeDAL = FabricaDeDados.FabricarCTeDAL
       Dim _dr As Common.DbDataReader = Nothing
       Dim __Lista As New List(Of CTeBO)


       Try
           ' Same open-then-check order as the other public queries; the connection is closed in
           ' Finally even if the check fails.
           Me.BDados.AbrirConexao()

           If Not Me._acessoPermitido("Consultar") Then
               Throw New ErroGenericoException("Usuário não tem permissão para consultar")
           End If

           ' Every argument is forwarded in the DAL's order; there are no optional parameters
           ' here, so callers must supply both dates.
           _dr = __CTeDAL._consultarCTeAFaturar(Me.BDados, CdPessoaUsuaria, CdPessoaEmitente, CdTipoCTe, DtEmissaoInicial, DtEmissaoFinal, CdCliente, NoCTe)

           Do While _dr.Read

               Dim __CTeBO As New CTeBO(Me.BDados)


               ' Only these columns are read, so the DAL's result set must contain each of them;
               ' reading a column name the reader lacks makes the indexer throw.
               __CTeBO.CdCfop = If(_dr("Cd_Cfop") Is System.DBNull.Value, Nothing, _dr("Cd_Cfop"))
               __CTeBO.CdPessoaTomador = If(_dr("Cd_PessoaTomador") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaTomador"))
               __CTeBO.CdPessoaDestinatario = If(_dr("Cd_PessoaDestinatario") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaDestinatario"))
               __CTeBO.CdPessoaEmitente = If(_dr("Cd_PessoaEmitente") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaEmitente"))
               __CTeBO.CdPessoaExpedidor = If(_dr("Cd_PessoaExpedidor") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaExpedidor"))
               __CTeBO.CdPessoaRecebedor = If(_dr("Cd_PessoaRecebedor") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaRecebedor"))
               __CTeBO.CdPessoaRemetente = If(_dr("Cd_PessoaRemetente") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaRemetente"))
               __CTeBO.CdPessoaUsuaria = If(_dr("Cd_PessoaUsuaria") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaUsuaria"))
               __CTeBO.CdTipoCTe = If(_dr("Cd_TipoCTe") Is System.DBNull.Value, Nothing, _dr("Cd_TipoCTe"))
               __CTeBO.DsChaveCTe = If(_dr("Ds_ChaveCTe") Is System.DBNull.Value, String.Empty, _dr("Ds_ChaveCTe"))
               __CTeBO.DsCst = If(_dr("Ds_Cst") Is System.DBNull.Value, String.Empty, _dr("Ds_Cst"))
               __CTeBO.DsInformacoesComplmentares = If(_dr("Ds_InformacoesComplmentares") Is System.DBNull.Value, String.Empty, _dr("Ds_InformacoesComplmentares"))
               __CTeBO.DtPrevistaEntrega = If(_dr("Dt_PrevistaEntrega") Is System.DBNull.Value, Nothing, _dr("Dt_PrevistaEntrega"))
               __CTeBO.HrEmissao = If(_dr("Hr_Emissao") Is System.DBNull.Value, Nothing, _dr("Hr_Emissao"))
               __CTeBO.NoCTe = If(_dr("No_CTe") Is System.DBNull.Value, Nothing, _dr("No_CTe"))
               __CTeBO.NoModelo = If(_dr("No_Modelo") Is System.DBNull.Value, Nothing, _dr("No_Modelo"))
               __CTeBO.NoSerie = If(_dr("No_Serie") Is System.DBNull.Value, Nothing, _dr("No_Serie"))
               __CTeBO.NoStatusCTe = If(_dr("No_StatusCTe") Is System.DBNull.Value, Nothing, _dr("No_StatusCTe"))
               __CTeBO.NoTipoCTe = If(_dr("No_TipoCTe") Is System.DBNull.Value, Nothing, _dr("No_TipoCTe"))
               __CTeBO.NoTipoEmissao = If(_dr("No_TipoEmissao") Is System.DBNull.Value, Nothing, _dr("No_TipoEmissao"))
               __CTeBO.NoTomador = If(_dr("No_Tomador") Is System.DBNull.Value, Nothing, _dr("No_Tomador"))
               __CTeBO.VlFrete = If(_dr("Vl_Frete") Is System.DBNull.Value, Nothing, _dr("Vl_Frete"))
               __CTeBO.VlReceber = If(_dr("Vl_Receber") Is System.DBNull.Value, Nothing, _dr("Vl_Receber"))
               __CTeBO.VlTotalCarga = If(_dr("Vl_TotalCarga") Is System.DBNull.Value, Nothing, _dr("Vl_TotalCarga"))
               __CTeBO.NmPessoaTomador = If(_dr("Nm_PessoaTomador") Is System.DBNull.Value, String.Empty, _dr("Nm_PessoaTomador"))
               __CTeBO.NocCT = If(_dr("No_cCT") Is System.DBNull.Value, Nothing, _dr("No_cCT"))
               __CTeBO.CdContaAReceber = If(_dr("Cd_ContaAReceber") Is System.DBNull.Value, Nothing, _dr("Cd_ContaAReceber"))
               __Lista.Add(__CTeBO)
           Loop

       Catch ex As Exception
           Throw ex
       Finally
           Me.BDados.FecharConexao()
           If _dr IsNot Nothing Then
               _dr.Close()
           End If
       End Try

       Return __Lista

   End Function

   ''' <summary>
   ''' Passes user, emitter, type, number and a receivable code to the DAL to mark a CTe as
   ''' invoiced. It runs on a freshly opened connection with no access check and no TransactionScope
   ''' of its own.
   ''' </summary>
   Public Sub AlterarCTeParaFaturado(ByVal CdPessoaUsuaria As Integer, ByVal CdPessoaEmitente As Integer, ByVal CdTipoCTe As Integer, ByVal NoCTe As Integer, ByVal CdContaAReceber As Integer)
       Dim __CTeDAL As ICTeDAL = FabricaDeDados.FabricarCTeDAL
       Dim _dr As Common.DbDataReader = Nothing

       Try
           Me.BDados.AbrirConexao()

           ' The DAL call returns nothing that is used here; success is signalled only by the
           ' absence of an exception.
           __CTeDAL._alterarCTeParaFaturado(Me.BDados, CdPessoaUsuaria, CdPessoaEmitente, CdTipoCTe, NoCTe, CdContaAReceber)

       Catch ex As Exception
           Throw ex
       Finally
           Me.BDados.FecharConexao()
           If _dr IsNot Nothing Then
               _dr.Close()
           End If
       End Try

   End Sub

   ''' <summary>
   ''' Sends only the user and the receivable code to the DAL, so which CTe rows change is decided
   ''' by the DAL from those two values alone. Like AlterarCTeParaFaturado, it has no access check
   ''' or scope.
   ''' </summary>
   Public Sub AlterarCTeParaNaoFaturado(ByVal CdPessoaUsuaria As Integer, ByVal CdContaAReceber As Integer)
       Dim __CTeDAL As ICTeDAL = FabricaDeDados.FabricarCTeDAL
       Dim _dr As Common.DbDataReader = Nothing

       Try
           Me.BDados.AbrirConexao()

           __CTeDAL._alterarCTeParaNaoFaturado(Me.BDados, CdPessoaUsuaria, CdContaAReceber)

       Catch ex As Exception
           Throw ex
       Finally
           Me.BDados.FecharConexao()
           If _dr IsNot Nothing Then
               _dr.Close()
           End If
       End Try

   End Sub


   ''' <summary>
   ''' Saves one NFe link through _salvarNFeCTe inside its own RequiresNew scope. No access check
   ''' runs, and the connection is opened inside the scope.
   ''' </summary>
   Public Sub SalvarNFeCTe(ByVal NFeCTeBO As NFeCTeBO)
       Try
           Using __trn As New TransactionScope(TransactionScopeOption.RequiresNew)
               Me.BDados.AbrirConexao()
               Me._salvarNFeCTe(NFeCTeBO)
               __trn.Complete()
           End Using
       Catch ex As Exception
           Throw ex
       Finally
           Me.BDados.FecharConexao()
       End Try
   End Sub

   ''' <summary>
   ''' Removes every NFe link of one CTe in one scope through the list-based _excluirNFeCTe. Either
   ''' all of them are deleted or, on failure, none.
   ''' </summary>
   Public Sub ExcluirNFeCTe(ByVal CdPessoaEmitente As Integer, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoCTe As Integer, ByVal NoCTe As Integer)
       Try
           Using __trn As New TransactionScope(TransactionScopeOption.RequiresNew)

               Me.BDados.AbrirConexao()
               Me._excluirNFeCTe(CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe)
               __trn.Complete()

           End Using

       Catch ex As Exception
           Throw ex
       Finally
           Me.BDados.FecharConexao()
       End Try
   End Sub

   ''' <summary>
   ''' Removes a single NFe link identified by the CTe key plus DsChaveNFe, in its own scope.
   ''' </summary>
   Public Sub ExcluirNFeCTe(ByVal CdPessoaEmitente As Integer, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoCTe As Integer, ByVal NoCTe As Integer, ByVal DsChaveNFe As String)
       Try
           Using __trn As New TransactionScope(TransactionScopeOption.RequiresNew)

               Me.BDados.AbrirConexao()
               Me._excluirNFeCTe(CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe, DsChaveNFe)
               __trn.Complete()

           End Using

       Catch ex As Exception
           Throw ex
       Finally
           Me.BDados.FecharConexao()
       End Try
   End Sub

   ''' <summary>
   ''' Wraps _obterNFeCTe with connection handling. It returns Nothing when no row matches. A Return
   ''' inside Try still runs Finally, so the connection closes after the value is computed.
   ''' </summary>
   Public Function ObterNFeCTe(ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer, ByRef DsChaveNFe As String, ByRef NoCTe As Integer) As Valor.NFeCTeBO
       Try
           Me.BDados.AbrirConexao()
           Return Me._obterNFeCTe(CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, DsChaveNFe, NoCTe)
       Catch ex As Exception
           Throw ex
       Finally
           Me.BDados.FecharConexao()
       End Try
   End Function

   ''' <summary>
   ''' Wraps _consultarNFeCTe with connection handling; the list it returns is empty, not Nothing,
   ''' when the CTe has no links.
   ''' </summary>
   Public Function ConsultarNFeCTe(ByVal CdPessoaEmitente As Integer, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoCTe As Integer, ByVal NoCTe As Integer) As List(Of NFeCTeBO)
       Try
           Me.BDados.AbrirConexao()
           Return Me._consultarNFeCTe(CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe)
       Catch ex As Exception
           Throw ex
       Finally
           Me.BDados.FecharConexao()
       End Try
   End Function

   ''' <summary>
   ''' Builds a fresh NFeCTeBO from the argument's key fields, runs _consultar on it, then sets
   ''' VlNFe and saves. Only the key fields and VlNFe come from the argument; its other properties
   ''' are not carried over. The method returns the new object, not the one passed in.
   ''' </summary>
   Friend Function _salvarNFeCTe(ByVal NFeCTeBO As NFeCTeBO) As NFeCTeBO
       Dim __NFeCTeBO As New NFeCTeBO(Me.BDados)

       With NFeCTeBO
           __NFeCTeBO.CdPessoaUsuaria = .CdPessoaUsuaria
           __NFeCTeBO.CdPessoaEmitente = .CdPessoaEmitente
           __NFeCTeBO.NoCTe = .NoCTe
           __NFeCTeBO.CdTipoCTe = .CdTipoCTe
           __NFeCTeBO.DsChaveNFe = .DsChaveNFe
           __NFeCTeBO._consultar()
           ' VlNFe is assigned after _consultar, so whatever _consultar puts on the object, the
           ' value saved is the caller's.
           __NFeCTeBO.VlNFe = .VlNFe
           __NFeCTeBO._salvar()
       End With

       Return __NFeCTeBO
   End Function

   ''' <summary>
   ''' Deletes one NFe link. The CTe key and DsChaveNFe are set on a new NFeCTeBO, _consultar runs
   ''' on it, and then _excluir. It relies on the caller's open connection.
   ''' </summary>
   Friend Sub _excluirNFeCTe(ByVal CdPessoaEmitente As Integer, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoCTe As Integer, ByVal NoCTe As Integer, ByVal DsChaveNFe As String)
       Dim __NFeCTeBO As New NFeCTeBO(Me.BDados)

       With __NFeCTeBO
           .CdPessoaUsuaria = CdPessoaUsuaria
           .CdPessoaEmitente = CdPessoaEmitente
           .NoCTe = NoCTe
           .CdTipoCTe = CdTipoCTe
           .DsChaveNFe = DsChaveNFe
           ._consultar()
           ._excluir()
       End With

   End Sub

   ''' <summary>
   ''' Deletes all NFe links of one CTe. It lists them with _consultarNFeCTe, then rebinds each one
   ''' to BDados and calls _consultar and _excluir. An empty list deletes nothing and raises
   ''' nothing.
   ''' </summary>
   Friend Sub _excluirNFeCTe(ByVal CdPessoaEmitente As Integer, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoCTe As Integer, ByVal NoCTe As Integer)
       ' The whole list is read, and its reader closed by _consultarNFeCTe's Finally, before the
       ' first delete runs. No delete is issued while that reader is open on the connection.
       Dim __ListaNFeCTeBO As List(Of NFeCTeBO) = Me._consultarNFeCTe(CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe)

       For Each _NFeCTeBO In __ListaNFeCTeBO
           With _NFeCTeBO
               .DefinirBDados(Me.BDados)
               ._consultar()
               ._excluir()
           End With
       Next

   End Sub

   ''' <summary>
   ''' Throws only when all five keys are empty. A Nothing DsChaveNFe also counts as empty, because
   ''' VB's = treats Nothing and String.Empty as equal. Only the first row is mapped, and the method
   ''' returns Nothing when there is none. It never opens or closes the connection.
   ''' </summary>
   Private Function _obterNFeCTe(ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer, ByRef DsChaveNFe As String, ByRef NoCTe As Integer) As Valor.NFeCTeBO

       If CdPessoaEmitente = 0 And CdPessoaUsuaria = 0 And CdTipoCTe = 0 And DsChaveNFe = String.Empty And NoCTe = 0 Then
           Throw New Exception("Erro na consulta da NFeCTe, não foi informado o código para pesquisa")
       End If

       Dim __NFeCTeDAL As INFeCTeDAL = FabricaDeDados.FabricarNFeCTeDAL

       Dim _dr As Common.DbDataReader
       Dim _NFeCTeBO As NFeCTeBO = Nothing

       Try
           _dr = __NFeCTeDAL._obter(Me.BDados, CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, DsChaveNFe, NoCTe)

           If _dr.Read Then
               Dim __NFeCTeBO As New NFeCTeBO(Me.BDados)


               ' Same DBNull rule as the CTe mappings: Nothing for numbers and flags, String.Empty
               ' for the key text.
               __NFeCTeBO.CdPessoaEmitente = If(_dr("Cd_PessoaEmitente") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaEmitente"))
               __NFeCTeBO.CdPessoaUsuaria = If(_dr("Cd_PessoaUsuaria") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaUsuaria"))
               __NFeCTeBO.CdTipoCTe = If(_dr("Cd_TipoCTe") Is System.DBNull.Value, Nothing, _dr("Cd_TipoCTe"))
               __NFeCTeBO.DsChaveNFe = If(_dr("Ds_ChaveNFe") Is System.DBNull.Value, String.Empty, _dr("Ds_ChaveNFe"))
               __NFeCTeBO.IcSincronizado = If(_dr("Ic_Sincronizado") Is System.DBNull.Value, Nothing, _dr("Ic_Sincronizado"))
               __NFeCTeBO.NoCTe = If(_dr("No_CTe") Is System.DBNull.Value, Nothing, _dr("No_CTe"))
               __NFeCTeBO.VlNFe = If(_dr("Vl_NFe") Is System.DBNull.Value, Nothing, _dr("Vl_NFe"))
               __NFeCTeBO.NoCheckSum = If(_dr("No_CheckSum") Is System.DBNull.Value, Nothing, _dr("No_CheckSum"))
               _NFeCTeBO = __NFeCTeBO
           End If
       Catch ex As Exception
           Throw ex
       Finally

           ' Only the reader is closed; the connection stays with the caller.
           If _dr IsNot Nothing Then
               _dr.Close()
           End If

       End Try

       Return _NFeCTeBO

   End Function

   ''' <summary>
   ''' Lists the NFe links of a CTe key without touching the connection. Each key filter defaults to
   ''' 0. The NFe key filter is always sent as an empty string and the value filter as 0D.
   ''' </summary>
   Friend Function _consultarNFeCTe(Optional ByVal CdPessoaEmitente As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoCTe As Integer = 0, Optional ByVal NoCTe As Integer = 0) As List(Of NFeCTeBO)

       Dim __NFeCTeDAL As INFeCTeDAL = FabricaDeDados.FabricarNFeCTeDAL
       Dim _dr As Common.DbDataReader = Nothing
       Dim __Lista As New List(Of NFeCTeBO)


       Try

           ' The empty string and 0D fill the DAL's NFe-key and value parameters, which this
           ' method does not expose.
           _dr = __NFeCTeDAL._consultar(Me.BDados, CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, "", NoCTe, 0D)

           Do While _dr.Read

               Dim __NFeCTeBO As New NFeCTeBO(Me.BDados)


               __NFeCTeBO.CdPessoaEmitente = If(_dr("Cd_PessoaEmitente") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaEmitente"))
               __NFeCTeBO.CdPessoaUsuaria = If(_dr("Cd_PessoaUsuaria") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaUsuaria"))
               __NFeCTeBO.CdTipoCTe = If(_dr("Cd_TipoCTe") Is System.DBNull.Value, Nothing, _dr("Cd_TipoCTe"))
               __NFeCTeBO.DsChaveNFe = If(_dr("Ds_ChaveNFe") Is System.DBNull.Value, String.Empty, _dr("Ds_ChaveNFe"))
               __NFeCTeBO.IcSincronizado = If(_dr("Ic_Sincronizado") Is System.DBNull.Value, Nothing, _dr("Ic_Sincronizado"))
               __NFeCTeBO.NoCTe = If(_dr("No_CTe") Is System.DBNull.Value, Nothing, _dr("No_CTe"))
               __NFeCTeBO.VlNFe = If(_dr("Vl_NFe") Is System.DBNull.Value, Nothing, _dr("Vl_NFe"))
               __NFeCTeBO.NoCheckSum = If(_dr("No_CheckSum") Is System.DBNull.Value, Nothing, _dr("No_CheckSum"))
               __Lista.Add(__NFeCTeBO)
           Loop

       Catch ex As Exception
           Throw ex
       Finally

           If _dr IsNot Nothing Then
               _dr.Close()
           End If

       End Try

       Return __Lista

   End Function


   ''' <summary>
   ''' Saves one service row through _salvarServicoCTe in its own RequiresNew scope, with no access
   ''' check.
   ''' </summary>
   Public Sub SalvarServicoCTe(ByVal ServicoCTeBO As ServicoCTeBO)
       Try
           Using __trn As New TransactionScope(TransactionScopeOption.RequiresNew)
               Me.BDados.AbrirConexao()
               Me._salvarServicoCTe(ServicoCTeBO)
               __trn.Complete()
           End Using
       Catch ex As Exception
           Throw ex
       Finally
           Me.BDados.FecharConexao()
       End Try
   End Sub

   ''' <summary>
   ''' Takes NoCTe before CdTipoCTe but passes them on as CdTipoCTe, NoCTe. The Friend method swaps
   ''' them back when it calls _consultarServicoCTe. For example, NoCTe 15 and type 2 given here
   ''' reach that lookup as number 15 and type 2. Deletes every service of the CTe in one scope.
   ''' </summary>
   Public Sub ExcluirServicoCTe(ByVal CdPessoaEmitente As Integer, ByVal CdPessoaUsuaria As Integer, ByVal NoCTe As Integer, ByVal CdTipoCTe As Integer)
       Try
           Using __trn As New TransactionScope(TransactionScopeOption.RequiresNew)

               Me.BDados.AbrirConexao()
               Me._excluirServicoCTe(CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe)
               __trn.Complete()

           End Using

       Catch ex As Exception
           Throw ex
       Finally
           Me.BDados.FecharConexao()
       End Try
   End Sub

   ''' <summary>
   ''' This overload passes its arguments in the same order as the Friend signature (NoCTe, then
   ''' CdTipoCTe), with no swap. It deletes the single service given by CdServicoTransporte.
   ''' </summary>
   Public Sub ExcluirServicoCTe(ByVal CdPessoaEmitente As Integer, ByVal CdPessoaUsuaria As Integer, ByVal NoCTe As Integer, ByVal CdTipoCTe As Integer, ByVal CdServicoTransporte As Integer)
       Try
           Using __trn As New TransactionScope(TransactionScopeOption.RequiresNew)

               Me.BDados.AbrirConexao()
               Me._excluirServicoCTe(CdPessoaEmitente, CdPessoaUsuaria, NoCTe, CdTipoCTe, CdServicoTransporte)
               __trn.Complete()

           End Using

       Catch ex As Exception
           Throw ex
       Finally
           Me.BDados.FecharConexao()
       End Try
   End Sub

   ''' <summary>
   ''' Wraps _obterServicoCTe with connection handling; returns Nothing when no row matches.
   ''' </summary>
   Public Function ObterServicoCTe(ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdServicoTransporte As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer) As Valor.ServicoCTeBO
       Try
           Me.BDados.AbrirConexao()
           Return Me._obterServicoCTe(CdPessoaEmitente, CdPessoaUsuaria, CdServicoTransporte, CdTipoCTe, NoCTe)
       Catch ex As Exception
           Throw ex
       Finally
           Me.BDados.FecharConexao()
       End Try
   End Function

   ''' <summary>
   ''' Wraps _consultarServicoCTe with connection handling; all four filters default to 0.
   ''' </summary>
   Public Function ConsultarServicoCTe(Optional ByVal CdPessoaEmitente As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoCTe As Integer = 0, Optional ByVal NoCTe As Integer = 0) As List(Of ServicoCTeBO)
       Try
           Me.BDados.AbrirConexao()
           Return Me._consultarServicoCTe(CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe)
       Catch ex As Exception
           Throw ex
       Finally
           Me.BDados.FecharConexao()
       End Try
   End Function


   ''' <summary>
   ''' Re-saves each service row returned by _consultarServicoCTe, rebinding each to BDados first.
   ''' Positionally, CdPessoaUsuaria fills that method's CdPessoaEmitente parameter and
   ''' CdTransferenciaAlmoxarifado its CdPessoaUsuaria parameter, with type and number sent as 0.
   ''' </summary>
   Friend Sub _salvarServicoCTe(ByVal CdPessoaUsuaria As Integer, ByVal CdTransferenciaAlmoxarifado As Integer)
       Dim __ListaServicoCTeBO As List(Of ServicoCTeBO) = Me._consultarServicoCTe(CdPessoaUsuaria, CdTransferenciaAlmoxarifado, 0, 0)

       For Each _ServicoCTeBO In __ListaServicoCTeBO
           With _ServicoCTeBO
               .DefinirBDados(Me.BDados)
               ._salvar()
           End With
       Next

   End Sub

   ''' <summary>
   ''' Builds a fresh ServicoCTeBO from the argument's key fields, including CdServicoTransporte,
   ''' runs _consultar on it, then sets VlServico and saves. Only the keys and VlServico come from
   ''' the argument, and the new object is returned.
   ''' </summary>
   Friend Function _salvarServicoCTe(ByVal ServicoCTeBO As ServicoCTeBO) As ServicoCTeBO

       Dim __ServicoCTeBO As New ServicoCTeBO(Me.BDados)

       With ServicoCTeBO
           __ServicoCTeBO.CdPessoaUsuaria = .CdPessoaUsuaria
           __ServicoCTeBO.CdPessoaEmitente = .CdPessoaEmitente
           __ServicoCTeBO.NoCTe = .NoCTe
           __ServicoCTeBO.CdTipoCTe = .CdTipoCTe
           __ServicoCTeBO.CdServicoTransporte = .CdServicoTransporte
           __ServicoCTeBO._consultar()
           ' Assigned after _consultar, so the value saved is the caller's whatever _consultar
           ' sets.
           __ServicoCTeBO.VlServico = .VlServico
           __ServicoCTeBO._salvar()
       End With

       Return __ServicoCTeBO

   End Function

   ''' <summary>
   ''' Deletes one service row identified by the CTe key plus CdServicoTransporte, by running
   ''' _consultar and then _excluir on a new ServicoCTeBO over the caller's connection.
   ''' </summary>
   Friend Sub _excluirServicoCTe(ByVal CdPessoaEmitente As Integer, ByVal CdPessoaUsuaria As Integer, ByVal NoCTe As Integer, ByVal CdTipoCTe As Integer, ByVal CdServicoTransporte As Integer)

       Dim __ServicoCTeBO As New ServicoCTeBO(Me.BDados)

       With __ServicoCTeBO
           .CdPessoaEmitente = CdPessoaEmitente
           .CdPessoaUsuaria = CdPessoaUsuaria
           .NoCTe = NoCTe
           .CdTipoCTe = CdTipoCTe
           .CdServicoTransporte = CdServicoTransporte
           ._consultar()
           ._excluir()
       End With

   End Sub

   ''' <summary>
   ''' Deletes every service row of one CTe: it lists them, then rebinds each to BDados and calls
   ''' _consultar and _excluir. An empty list deletes nothing.
   ''' </summary>
   Friend Sub _excluirServicoCTe(ByVal CdPessoaEmitente As Integer, ByVal CdPessoaUsuaria As Integer, ByVal NoCTe As Integer, ByVal CdTipoCTe As Integer)

       ' NoCTe and CdTipoCTe are passed positionally into _consultarServicoCTe's CdTipoCTe and
       ' NoCTe slots. This reverses the order in which Excluir and ExcluirServicoCTe pass them in,
       ' so the values arrive at the DAL in their matching filters.
       Dim __ListaServicoCTeBO As List(Of ServicoCTeBO) = Me._consultarServicoCTe(CdPessoaEmitente, CdPessoaUsuaria, NoCTe, CdTipoCTe)

       For Each _ServicoCTeBO In __ListaServicoCTeBO
           With _ServicoCTeBO
               .DefinirBDados(Me.BDados)
               ._consultar()
               ._excluir()
           End With
       Next

   End Sub


   ''' <summary>
   ''' Public despite its leading underscore. It opens no connection, so an outside caller must have
   ''' BDados open first, as ObterServicoCTe does. It throws only when all five keys are 0, maps
   ''' only the first row, and returns Nothing when there is none.
   ''' </summary>
   Public Function _obterServicoCTe(ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdServicoTransporte As Integer, ByRef CdTipoCTe As Integer, ByRef NoCTe As Integer) As Valor.ServicoCTeBO
       If CdPessoaEmitente = 0 And CdPessoaUsuaria = 0 And CdServicoTransporte = 0 And CdTipoCTe = 0 And NoCTe = 0 Then
           Throw New Exception("Erro na consulta da ServicoCTe, não foi informado o código para pesquisa")
       End If

       Dim __ServicoCTeDAL As IServicoCTeDAL = FabricaDeDados.FabricarServicoCTeDAL

       Dim _dr As Common.DbDataReader
       Dim _ServicoCTeBO As ServicoCTeBO = Nothing

       Try
           ' Argument order follows the DAL's _obter signature: emitter, user, service code, type,
           ' number.
           _dr = __ServicoCTeDAL._obter(Me.BDados, CdPessoaEmitente, CdPessoaUsuaria, CdServicoTransporte, CdTipoCTe, NoCTe)

           If _dr.Read Then
               Dim __ServicoCTeBO As New ServicoCTeBO(Me.BDados)


               __ServicoCTeBO.CdPessoaEmitente = If(_dr("Cd_PessoaEmitente") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaEmitente"))
               __ServicoCTeBO.CdPessoaUsuaria = If(_dr("Cd_PessoaUsuaria") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaUsuaria"))
               __ServicoCTeBO.CdServicoTransporte = If(_dr("Cd_ServicoTransporte") Is System.DBNull.Value, Nothing, _dr("Cd_ServicoTransporte"))
               __ServicoCTeBO.CdTipoCTe = If(_dr("Cd_TipoCTe") Is System.DBNull.Value, Nothing, _dr("Cd_TipoCTe"))
               __ServicoCTeBO.IcSincronizado = If(_dr("Ic_Sincronizado") Is System.DBNull.Value, Nothing, _dr("Ic_Sincronizado"))
               __ServicoCTeBO.NoCTe = If(_dr("No_CTe") Is System.DBNull.Value, Nothing, _dr("No_CTe"))
               __ServicoCTeBO.VlServico = If(_dr("Vl_Servico") Is System.DBNull.Value, Nothing, _dr("Vl_Servico"))
               __ServicoCTeBO.DsServicoTransporte = If(_dr("Ds_ServicoTransporte") Is System.DBNull.Value, String.Empty, _dr("Ds_ServicoTransporte"))
               __ServicoCTeBO.NoCheckSum = If(_dr("No_CheckSum") Is System.DBNull.Value, Nothing, _dr("No_CheckSum"))
               _ServicoCTeBO = __ServicoCTeBO
           End If
       Catch ex As Exception
           Throw ex
       Finally
           If _dr IsNot Nothing Then
               _dr.Close()
           End If

       End Try

       Return _ServicoCTeBO

   End Function


   ''' <summary>
   ''' Public and connection-free. It lists the service rows of a CTe key, is used by the list-based
   ''' save and delete, and is wrapped by ConsultarServicoCTe. The result is empty, not Nothing,
   ''' when no row matches.
   ''' </summary>
   Public Function _consultarServicoCTe(Optional ByVal CdPessoaEmitente As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoCTe As Integer = 0, Optional ByVal NoCTe As Integer = 0) As List(Of ServicoCTeBO)
       Dim __ServicoCTeDAL As IServicoCTeDAL = FabricaDeDados.FabricarServicoCTeDAL
       Dim _dr As Common.DbDataReader = Nothing
       Dim __Lista As New List(Of ServicoCTeBO)

       Try

           ' The service-code and value filters are fixed at 0 and 0D; only emitter, user, type
           ' and number come from the caller.
           _dr = __ServicoCTeDAL._consultar(Me.BDados, CdPessoaEmitente, CdPessoaUsuaria, 0, CdTipoCTe, NoCTe, 0D)

           ' Rows are read to the end, and the reader is closed in Finally before the list reaches
           ' callers. Those callers can then issue their own commands on the same connection.
           Do While _dr.Read
               Dim __ServicoCTeBO As New ServicoCTeBO(Me.BDados)


               __ServicoCTeBO.CdPessoaEmitente = If(_dr("Cd_PessoaEmitente") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaEmitente"))
               __ServicoCTeBO.CdPessoaUsuaria = If(_dr("Cd_PessoaUsuaria") Is System.DBNull.Value, Nothing, _dr("Cd_PessoaUsuaria"))
               __ServicoCTeBO.CdServicoTransporte = If(_dr("Cd_ServicoTransporte") Is System.DBNull.Value, Nothing, _dr("Cd_ServicoTransporte"))
               __ServicoCTeBO.CdTipoCTe = If(_dr("Cd_TipoCTe") Is System.DBNull.Value, Nothing, _dr("Cd_TipoCTe"))
               __ServicoCTeBO.IcSincronizado = If(_dr("Ic_Sincronizado") Is System.DBNull.Value, Nothing, _dr("Ic_Sincronizado"))
               __ServicoCTeBO.NoCTe = If(_dr("No_CTe") Is System.DBNull.Value, Nothing, _dr("No_CTe"))
               __ServicoCTeBO.VlServico = If(_dr("Vl_Servico") Is System.DBNull.Value, Nothing, _dr("Vl_Servico"))
               __ServicoCTeBO.DsServicoTransporte = If(_dr("Ds_ServicoTransporte") Is System.DBNull.Value, String.Empty, _dr("Ds_ServicoTransporte"))
               __ServicoCTeBO.NoCheckSum = If(_dr("No_CheckSum") Is System.DBNull.Value, Nothing, _dr("No_CheckSum"))
               __Lista.Add(__ServicoCTeBO)
           Loop

       Catch ex As Exception
           Throw ex
       Finally

           If _dr IsNot Nothing Then
               _dr.Close()
           End If
       End Try

       Return __Lista

   End Function


End Class
