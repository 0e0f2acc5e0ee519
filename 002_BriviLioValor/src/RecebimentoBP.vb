' Mediates between callers and the receipt (Recebimento) data layer. Most public methods follow
' the same steps: open the shared BancoDeDados connection, usually ask _acessoPermitido about the
' named operation, get a fresh IRecebimentoDAL from FabricaDeDados, then either copy each
' DbDataReader row into a RecebimentoBO or VendaPorGrupoCaixaVO, or rebind a BO to BDados and call
' its own _salvar, _incluir, _alterar or _excluir. Every BO built or rebound here shares this
' class's BDados, so its later writes go over the same connection. Multi-step writes (Salvar,
' Excluir, ReceberContaAReceber, both AlterarRecebimento methods, ExcluirHaverEmitido) run inside
' a RequiresNew TransactionScope whose Complete is reached only after every step returns. The
' Friend methods whose names start with an underscore do the same work but never open or close the
' connection, so they rely on a caller that already has BDados open, possibly inside its own
' transaction.
Imports System.Data.Common
Imports System.Transactions


''' <summary>
''' Keeps one database object and one user for its whole lifetime. All queries, permission checks
''' and BO writes started from an instance go through that pair, which is why the only usable
''' constructors are the two that supply them.
''' </summary>
Public Class RecebimentoBP
   ''' <summary>
   ''' Database object shared with every RecebimentoBO, ContaAReceberBO, HaverBO, ChequeTrocoBO and
   ''' TipoRecebimentoBP this class creates, and with every BO passed to DefinirBDados here. A
   ''' constructor sets it once and it is never replaced afterwards.
   ''' </summary>
   Private _BDados As BancoDeDados
   ''' <summary>
   ''' User this instance acts for. _acessoPermitido hands it to Contexto._obterUsuario, and
   ''' _tipoRecebimentoBP gives it to every TipoRecebimentoBP it creates.
   ''' </summary>
   Private _usuarioVO As Comum.UsuarioVO

#Region " Construtores "
   ''' <summary>
   ''' Throws ContrutorBPSemModuloException on every call. An instance can therefore come only from
   ''' the two constructors below, and both of them supply a database object.
   ''' </summary>
   Public Sub New()
      Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RecebimentoBP sem informar o módulo do Sistema")
   End Sub

   ''' <summary>
   ''' Each listed module value builds a BancoDeDados for that same module, so the thirteen cases
   ''' only decide which modules are accepted. A value outside them skips every case and leaves
   ''' _BDados as Nothing, while _usuarioVO is still stored below.
   ''' </summary>
   Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
      Select Case NoModuloSistema
         Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorPosSitef
            _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorPosSitef)
         Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.sdwCaixa
            _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.sdwCaixa)
         Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Posto
            _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Posto)
         Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.FretePosto
            _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.FretePosto)
         Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.FreteTransportadora
            _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.FreteTransportadora)
         Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Embarcador
            _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Embarcador)
         Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Loteria
            _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Loteria)
         Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Academia
            _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Academia)
         Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Pedido
            _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Pedido)
         Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Faculdade
            _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Faculdade)
         Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Padaria
            _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Padaria)
         Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Vendas
            _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Vendas)
         Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Apresentação
            _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Apresentação)
      End Select

      ' The user is stored after the Select, so it is kept even when no case matched.
      _usuarioVO = UsuarioVO
   End Sub

   ''' <summary>
   ''' Adopts a database object that some other process class already owns. Work done through this
   ''' instance then runs over that caller's connection, and inside whatever transaction that
   ''' connection is part of. This is the form _tipoRecebimentoBP uses when it hands this class's
   ''' BDados to TipoRecebimentoBP.
   ''' </summary>
   Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
      _BDados = BDados
      _usuarioVO = UsuarioVO
   End Sub
#End Region

#Region " Metodos Publicos "
   ''' <summary>
   ''' Gives read access to the shared database object. The methods of this class reach _BDados
   ''' through this property, and callers can pass it on to other objects that must use the same
   ''' connection.
   ''' </summary>
   Public ReadOnly Property BDados() As BancoDeDados
      Get
         Return _BDados
      End Get
   End Property

   ''' <summary>
   ''' Gives read access to the user passed to the constructor. _acessoPermitido and
   ''' _tipoRecebimentoBP read the user through here.
   ''' </summary>
   Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
      Get
         Return _usuarioVO
      End Get
   End Property


   Public Event AndamentoRecebimento(ByVal DsAndamento As String)


   ''' <summary>
   ''' Returns one RecebimentoBO for each row matched by the data layer's _consultar, or an empty
   ''' list when no row matches. Integer filters left out arrive as 0, Date filters as the minimum
   ''' Date, and string filters as empty; how those values narrow the query is decided inside
   ''' IRecebimentoDAL._consultar. IcDepositado and IcSuprimento are Integers defaulting to -1,
   ''' which gives them a third value besides 0 and 1. DsCampoOrderBy is passed through unchanged.
   ''' </summary>
   Public Function Consultar(Optional ByVal CdCaixa As Integer = Nothing,
                             Optional ByVal CdCmc7Rec As String = "",
                             Optional ByVal CdContaAReceber As Integer = Nothing,
                             Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                             Optional ByVal CdSequencialCartaFrete As Integer = Nothing,
                             Optional ByVal CdTipoRecebimento As Integer = Nothing,
                             Optional ByVal DtLancamentoInicial As Date = Nothing,
                             Optional ByVal DtLancamentoFinal As Date = Nothing,
                             Optional ByVal DtRecebimentoInicial As Date = Nothing,
                             Optional ByVal DtRecebimentoFinal As Date = Nothing, Optional ByVal NoLancamentoCaixaGeral As Integer = Nothing,
                             Optional ByVal NoLanCcBancaria As Integer = Nothing,
                             Optional ByVal NoRecebimento As Integer = Nothing,
                             Optional ByVal NmFuncionario As String = "", Optional ByVal CdBancoRec As Integer = Nothing,
                             Optional ByVal NmIdDocumentoRec As String = "", Optional ByVal VlRecebimento As Integer = Nothing,
                             Optional ByVal IcResgateCheque As Boolean = Nothing, Optional ByVal IcDepositado As Integer = -1, Optional ByVal IcSuprimento As Integer = -1,
                             Optional ByVal DsCampoOrderBy As String = "") As List(Of RecebimentoBO)
      ' A new data-access object is taken from the factory on each call, so nothing is cached
      ' between calls or shared with other methods.
      Dim RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL
      ' Starts as Nothing so that Finally can tell whether _consultar ever returned a reader
      ' before trying to close it. An exception raised by the open or by the permission check
      ' leaves it Nothing.
      Dim dbDataReader As DbDataReader = Nothing
      ' Created before the query, so a query with no rows returns an empty list rather than
      ' Nothing.
      Dim _listRecebimentoBO As New List(Of RecebimentoBO)

      Try
         ' The connection is opened first because _acessoPermitido passes BDados to
         ' Contexto._obterUsuario, so the check runs with the connection already open.
         BDados.AbrirConexao()
         ' "Consultar" is one of the names _acessoPermitido accepts. For an accepted name that
         ' method either returns True or throws; it never returns False, so in practice this Throw
         ' is not what stops a caller.
         If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

         ' The 21 filters are passed in the order IRecebimentoDAL._consultar declares them. The
         ' reader stays open while the loop walks it and is closed in Finally, whether the loop
         ' ends normally or throws.
         dbDataReader = RecebimentoDAL._consultar(BDados, CdCaixa, CdCmc7Rec, CdContaAReceber, CdPessoaUsuaria, CdSequencialCartaFrete, CdTipoRecebimento, DtLancamentoInicial, DtLancamentoFinal, DtRecebimentoInicial, DtRecebimentoFinal, NoLancamentoCaixaGeral, NoLanCcBancaria, NoRecebimento, NmFuncionario, CdBancoRec, NmIdDocumentoRec, VlRecebimento, IcResgateCheque, IcDepositado, IcSuprimento, DsCampoOrderBy)
         While dbDataReader.Read
            ' Each row gets its own BO built over this class's BDados. A later _salvar or _alterar
            ' on a returned object therefore uses the same database object unless DefinirBDados
            ' rebinds it.
            Dim _RecebimentoBO = New RecebimentoBO(BDados)
            With _RecebimentoBO
               ' Every column is tested against DBNull.Value before conversion because CType on
               ' DBNull throws InvalidCastException. A null integer code becomes 0, so a missing
               ' agency and agency 0 look the same to callers.
               If Not dbDataReader.Item("Cd_AgenciaRec") Is DBNull.Value Then
                  .CdAgenciaRec = CType(dbDataReader.Item("Cd_AgenciaRec"), Integer)
               Else
                  .CdAgenciaRec = 0
               End If
               If Not dbDataReader.Item("Cd_BancoRec") Is DBNull.Value Then
                  .CdBancoRec = CType(dbDataReader.Item("Cd_BancoRec"), Integer)
               Else
                  .CdBancoRec = 0
               End If
               If Not dbDataReader.Item("Cd_Caixa") Is DBNull.Value Then
                  .CdCaixa = CType(dbDataReader.Item("Cd_Caixa"), Integer)
               Else
                  .CdCaixa = 0
               End If
               ' CPF/CNPJ columns are read as strings, and a null one becomes String.Empty rather
               ' than Nothing. Callers can call string members on the result without testing for
               ' null first.
               If Not dbDataReader.Item("Cd_CgcCpf0") Is DBNull.Value Then
                  .CdCgcCpf0 = CType(dbDataReader.Item("Cd_CgcCpf0"), String)
               Else
                  .CdCgcCpf0 = String.Empty
               End If
               If Not dbDataReader.Item("Cd_CgcCpf1") Is DBNull.Value Then
                  .CdCgcCpf1 = CType(dbDataReader.Item("Cd_CgcCpf1"), String)
               Else
                  .CdCgcCpf1 = String.Empty
               End If
               ' The CMC7 line is kept as the stored text. ReceberContaAReceber stores it only
               ' after RetirarMarcadores, so values written by that method come back in that
               ' cleaned form.
               If Not dbDataReader.Item("Cd_Cmc7Rec") Is DBNull.Value Then
                  .CdCmc7Rec = CType(dbDataReader.Item("Cd_Cmc7Rec"), String)
               Else
                  .CdCmc7Rec = String.Empty
               End If
               If Not dbDataReader.Item("Cd_ContaAReceber") Is DBNull.Value Then
                  .CdContaAReceber = CType(dbDataReader.Item("Cd_ContaAReceber"), Integer)
               Else
                  .CdContaAReceber = 0
               End If
               ' The account number is read as a string, so leading zeros such as 00123 survive.
               ' The bank and agency codes next to it are read as Integers.
               If Not dbDataReader.Item("Cd_ContaRec") Is DBNull.Value Then
                  .CdContaRec = CType(dbDataReader.Item("Cd_ContaRec"), String)
               Else
                  .CdContaRec = String.Empty
               End If
               If Not dbDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                  .CdPessoaUsuaria = CType(dbDataReader.Item("Cd_PessoaUsuaria"), Integer)
               Else
                  .CdPessoaUsuaria = 0
               End If
               ' A zero here means no carta frete is linked to the receipt. ReceberContaAReceber
               ' writes 0 for receipt types that are not carta frete, and the AlterarRecebimento
               ' methods clear the link in the same situation.
               If Not dbDataReader.Item("Cd_SequencialCartaFrete") Is DBNull.Value Then
                  .CdSequencialCartaFrete = CType(dbDataReader.Item("Cd_SequencialCartaFrete"), Integer)
               Else
                  .CdSequencialCartaFrete = 0
               End If
               If Not dbDataReader.Item("Cd_Tipo0") Is DBNull.Value Then
                  .CdTipo0 = CType(dbDataReader.Item("Cd_Tipo0"), Integer)
               Else
                  .CdTipo0 = 0
               End If
               If Not dbDataReader.Item("Cd_Tipo1") Is DBNull.Value Then
                  .CdTipo1 = CType(dbDataReader.Item("Cd_Tipo1"), Integer)
               Else
                  .CdTipo1 = 0
               End If
               If Not dbDataReader.Item("Cd_TipoRecebimento") Is DBNull.Value Then
                  .CdTipoRecebimento = CType(dbDataReader.Item("Cd_TipoRecebimento"), Integer)
               Else
                  .CdTipoRecebimento = 0
               End If
               ' A null date becomes Nothing, which for a Date is 01/01/0001 00:00:00. An unset
               ' date therefore reads back as that minimum value, not as a null reference.
               If Not dbDataReader.Item("Dt_Lancamento") Is DBNull.Value Then
                  .DtLancamento = CType(dbDataReader.Item("Dt_Lancamento"), Date)
               Else
                  .DtLancamento = Nothing
               End If
               If Not dbDataReader.Item("Dt_Recebimento") Is DBNull.Value Then
                  .DtRecebimento = CType(dbDataReader.Item("Dt_Recebimento"), Date)
               Else
                  .DtRecebimento = Nothing
               End If
               ' CType to Boolean accepts a bit column or a number: 0 gives False and any other
               ' number gives True. A null flag is read as False.
               If Not dbDataReader.Item("Ic_AjusteTipoRecebimento") Is DBNull.Value Then
                  .IcAjusteTipoRecebimento = CType(dbDataReader.Item("Ic_AjusteTipoRecebimento"), Boolean)
               Else
                  .IcAjusteTipoRecebimento = False
               End If
               If Not dbDataReader.Item("Ic_Depositado") Is DBNull.Value Then
                  .IcDepositado = CType(dbDataReader.Item("Ic_Depositado"), Boolean)
               Else
                  .IcDepositado = False
               End If
               If Not dbDataReader.Item("Ic_Recebido") Is DBNull.Value Then
                  .IcRecebido = CType(dbDataReader.Item("Ic_Recebido"), Boolean)
               Else
                  .IcRecebido = False
               End If
               If Not dbDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
                  .IcSincronizado = CType(dbDataReader.Item("Ic_Sincronizado"), Boolean)
               Else
                  .IcSincronizado = False
               End If
               If Not dbDataReader.Item("Ic_Suprimento") Is DBNull.Value Then
                  .IcSuprimento = CType(dbDataReader.Item("Ic_Suprimento"), Boolean)
               Else
                  .IcSuprimento = False
               End If
               If Not dbDataReader.Item("Nm_IdDocumentoRec") Is DBNull.Value Then
                  .NmIdDocumentoRec = CType(dbDataReader.Item("Nm_IdDocumentoRec"), String)
               Else
                  .NmIdDocumentoRec = String.Empty
               End If
               If Not dbDataReader.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                  .NoLancamentoCaixaGeral = CType(dbDataReader.Item("No_LancamentoCaixaGeral"), Integer)
               Else
                  .NoLancamentoCaixaGeral = 0
               End If
               If Not dbDataReader.Item("No_LanCcBancaria") Is DBNull.Value Then
                  .NoLanCcBancaria = CType(dbDataReader.Item("No_LanCcBancaria"), Integer)
               Else
                  .NoLanCcBancaria = 0
               End If
               If Not dbDataReader.Item("No_Recebimento") Is DBNull.Value Then
                  .NoRecebimento = CType(dbDataReader.Item("No_Recebimento"), Integer)
               Else
                  .NoRecebimento = 0
               End If
               ' A receipt with no sangria reads 0 here, the same value a receipt stored with
               ' sangria 0 would give.
               If Not dbDataReader.Item("No_Sangria") Is DBNull.Value Then
                  .NoSangria = CType(dbDataReader.Item("No_Sangria"), Integer)
               Else
                  .NoSangria = 0
               End If
               If Not dbDataReader.Item("Qt_DiasAtraso") Is DBNull.Value Then
                  .QtDiasAtraso = CType(dbDataReader.Item("Qt_DiasAtraso"), Integer)
               Else
                  .QtDiasAtraso = 0
               End If
               ' CType to Byte throws OverflowException for anything outside 0 to 255. A stored
               ' 300 in Tp_DocDebito would end the whole call with an exception, while a value
               ' such as 2 converts unchanged.
               If Not dbDataReader.Item("Tp_DocDebito") Is DBNull.Value Then
                  .TpDocDebito = CType(dbDataReader.Item("Tp_DocDebito"), Byte)
               Else
                  .TpDocDebito = 0
               End If
               If Not dbDataReader.Item("Tp_Operacao") Is DBNull.Value Then
                  .TpOperacao = CType(dbDataReader.Item("Tp_Operacao"), Byte)
               Else
                  .TpOperacao = 0
               End If
               ' Money and rate columns are converted to Decimal, so amounts such as 10.35 stay
               ' exact instead of passing through floating point.
               If Not dbDataReader.Item("Tx_MoraRec") Is DBNull.Value Then
                  .TxMoraRec = CType(dbDataReader.Item("Tx_MoraRec"), Decimal)
               Else
                  .TxMoraRec = 0.0
               End If
               If Not dbDataReader.Item("Vl_Amortizacao") Is DBNull.Value Then
                  .VlAmortizacao = CType(dbDataReader.Item("Vl_Amortizacao"), Decimal)
               Else
                  .VlAmortizacao = 0.0
               End If
               If Not dbDataReader.Item("Vl_JurosRec") Is DBNull.Value Then
                  .VlJurosRec = CType(dbDataReader.Item("Vl_JurosRec"), Decimal)
               Else
                  .VlJurosRec = 0.0
               End If
               If Not dbDataReader.Item("Vl_Recebimento") Is DBNull.Value Then
                  .VlRecebimento = CType(dbDataReader.Item("Vl_Recebimento"), Decimal)
               Else
                  .VlRecebimento = 0.0
               End If


               ' Among the full-row mappings in this class, Cd_Funcionario is read here, in Obter
               ' and in ConsultarRecebimentoNotaSaida. The Friend _consultar and _obter do not set
               ' it.
               If Not dbDataReader.Item("Cd_Funcionario") Is DBNull.Value Then
                  .CdFuncionario = CType(dbDataReader.Item("Cd_Funcionario"), Integer)
               Else
                  .CdFuncionario = Nothing
               End If

               If Not dbDataReader.Item("Nm_Funcionario") Is DBNull.Value Then
                  .NmFuncionario = CType(dbDataReader.Item("Nm_Funcionario"), String)
               Else
                  .NmFuncionario = String.Empty
               End If
               If Not dbDataReader.Item("OrigemRecebimento") Is DBNull.Value Then
                  .OrigemRecebimento = CType(dbDataReader.Item("OrigemRecebimento"), String)
               Else
                  .OrigemRecebimento = String.Empty
               End If
               If Not dbDataReader.Item("Nm_TipoRecebimento") Is DBNull.Value Then
                  .NmTipoRecebimento = CType(dbDataReader.Item("Nm_TipoRecebimento"), String)
               Else
                  .NmTipoRecebimento = String.Empty
               End If
               If Not dbDataReader.Item("Ds_Abertura") Is DBNull.Value Then
                  .DsAbertura = CType(dbDataReader.Item("Ds_Abertura"), String)
               Else
                  .DsAbertura = String.Empty
               End If
               ' No_Sequencial is read as a string here, even though it is a count-like name. A
               ' null value becomes String.Empty, not 0.
               If Not dbDataReader.Item("No_Sequencial") Is DBNull.Value Then
                  .NoSequencial = CType(dbDataReader.Item("No_Sequencial"), String)
               Else
                  .NoSequencial = String.Empty
               End If
               If Not dbDataReader.Item("Ds_Autorizacao") Is DBNull.Value Then
                  .DsAutorizacao = CType(dbDataReader.Item("Ds_Autorizacao"), String)
               Else
                  .DsAutorizacao = String.Empty
               End If
               ' The card fields are all read as Integers and default to 0. A receipt that is not
               ' a card payment therefore reads brand 0, 0 instalments and a term of 0.
               If Not dbDataReader.Item("Cd_BandeiraCartao") Is DBNull.Value Then
                  .CdBandeiraCartao = CType(dbDataReader.Item("Cd_BandeiraCartao"), Integer)
               Else
                  .CdBandeiraCartao = 0
               End If
               If Not dbDataReader.Item("Qt_Parcelas") Is DBNull.Value Then
                  .QtParcelas = CType(dbDataReader.Item("Qt_Parcelas"), Integer)
               Else
                  .QtParcelas = 0
               End If
               If Not dbDataReader.Item("Qt_PrazoRecebimento") Is DBNull.Value Then
                  .QtPrazoRecebimento = CType(dbDataReader.Item("Qt_PrazoRecebimento"), Integer)
               Else
                  .QtPrazoRecebimento = 0
               End If
               If Not dbDataReader.Item("Cd_CaixaOrigem") Is DBNull.Value Then
                  .CdCaixaOrigem = CType(dbDataReader.Item("Cd_CaixaOrigem"), Integer)
               Else
                  .CdCaixaOrigem = 0
               End If
               If Not dbDataReader.Item("Vl_Tarifa") Is DBNull.Value Then
                  .VlTarifa = CType(dbDataReader.Item("Vl_Tarifa"), Decimal)
               Else
                  .VlTarifa = 0
               End If
               ' No_Transacao is read as Long, so transaction numbers above Integer.MaxValue
               ' (2,147,483,647) still fit. The same column is read as Long by every mapping in
               ' this class that reads it.
               If Not dbDataReader.Item("No_Transacao") Is DBNull.Value Then
                  .NoTransacao = CType(dbDataReader.Item("No_Transacao"), Long)
               Else
                  .NoTransacao = 0
               End If
               If Not dbDataReader.Item("No_TipoBandeiraCartao") Is DBNull.Value Then
                  .NoTipoBandeiraCartao = CType(dbDataReader.Item("No_TipoBandeiraCartao"), Integer)
               Else
                  .NoTipoBandeiraCartao = 0
               End If
               If Not dbDataReader.Item("Ic_TransacaoTEF") Is DBNull.Value Then
                  .IcTransacaoTEF = CType(dbDataReader.Item("Ic_TransacaoTEF"), Boolean)
               Else
                  .IcTransacaoTEF = False
               End If
               ' Cd_TipoNF and No_Nota are the pair ConsultarRecebimentoNotaSaida filters by.
               ' Consultar and _consultar read them; Obter and _obter do not.
               If Not dbDataReader.Item("Cd_TipoNF") Is DBNull.Value Then
                  .CdTipoNF = CType(dbDataReader.Item("Cd_TipoNF"), Integer)
               Else
                  .CdTipoNF = 0
               End If
               If Not dbDataReader.Item("No_Nota") Is DBNull.Value Then
                  .NoNota = CType(dbDataReader.Item("No_Nota"), Integer)
               Else
                  .NoNota = 0
               End If
               If Not dbDataReader.Item("Cd_GrupoTipoRecebimento") Is DBNull.Value Then
                  .CdGrupoTipoRecebimento = CType(dbDataReader.Item("Cd_GrupoTipoRecebimento"), Integer)
               Else
                  .CdGrupoTipoRecebimento = 0
               End If
               ' The checksum is copied exactly as read. Nothing in this class recomputes it or
               ' compares it with anything.
               If Not dbDataReader.Item("No_CheckSum") Is DBNull.Value Then
                  .NoCheckSum = CType(dbDataReader.Item("No_CheckSum"), Integer)
               Else
                  .NoCheckSum = 0
               End If
            End With
            ' The BO is added only after all of its columns are mapped. A conversion error in any
            ' row ends the call with an exception, and no partial list is returned.
            _listRecebimentoBO.Add(_RecebimentoBO)
         End While
      Catch ex As Exception
         Throw ex
      Finally
         ' The connection is closed on every path, including a thrown permission error, so no
         ' caller inherits an open connection from this method. The reader is closed after it.
         BDados.FecharConexao()
         If dbDataReader IsNot Nothing Then dbDataReader.Close()
      End Try

      Return _listRecebimentoBO
   End Function


   ''' <summary>
   ''' Método responsável por retornar uma Recebimento do Banco de dados.
   ''' </summary>
   Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer) As RecebimentoBO
      ' And evaluates both comparisons, and for Integers "= Nothing" means "= 0". The guard throws
      ' only when both keys are 0: (5, 0) passes on to the data layer, while (0, 0) throws a plain
      ' Exception before any connection is opened.
      If ((CdPessoaUsuaria = Nothing) And (NoRecebimento = Nothing)) Then
         Throw New Exception("Erro na consulta da Recebimento, não foi informado o código para pesquisa")
      End If
      ' Stays Nothing unless a row is read, and Nothing is what the caller receives when the key
      ' matches no receipt.
      Dim _Recebimento As RecebimentoBO = Nothing
      Dim RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL
      Dim dbDataReader As DbDataReader = Nothing
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Consultar") Then
            Throw New ErroGenericoException("Usuário não tem permissão para consultar")
         End If
         ' Only the first row is read. Any further rows the data layer returns for the same key
         ' are ignored.
         dbDataReader = RecebimentoDAL._obter(BDados, CdPessoaUsuaria, NoRecebimento)
         If dbDataReader.Read Then
            Dim _RecebimentoBO = New RecebimentoBO(BDados)
            With _RecebimentoBO
               ' The column mapping matches Consultar's, including the DBNull defaults, except
               ' that Cd_TipoNF and No_Nota are not read.
               If Not dbDataReader.Item("Cd_AgenciaRec") Is DBNull.Value Then
                  .CdAgenciaRec = CType(dbDataReader.Item("Cd_AgenciaRec"), Integer)
               Else
                  .CdAgenciaRec = 0
               End If
               If Not dbDataReader.Item("Cd_BancoRec") Is DBNull.Value Then
                  .CdBancoRec = CType(dbDataReader.Item("Cd_BancoRec"), Integer)
               Else
                  .CdBancoRec = 0
               End If
               If Not dbDataReader.Item("Cd_Caixa") Is DBNull.Value Then
                  .CdCaixa = CType(dbDataReader.Item("Cd_Caixa"), Integer)
               Else
                  .CdCaixa = 0
               End If
               If Not dbDataReader.Item("Cd_CgcCpf0") Is DBNull.Value Then
                  .CdCgcCpf0 = CType(dbDataReader.Item("Cd_CgcCpf0"), String)
               Else
                  .CdCgcCpf0 = String.Empty
               End If
               If Not dbDataReader.Item("Cd_CgcCpf1") Is DBNull.Value Then
                  .CdCgcCpf1 = CType(dbDataReader.Item("Cd_CgcCpf1"), String)
               Else
                  .CdCgcCpf1 = String.Empty
               End If
               If Not dbDataReader.Item("Cd_Cmc7Rec") Is DBNull.Value Then
                  .CdCmc7Rec = CType(dbDataReader.Item("Cd_Cmc7Rec"), String)
               Else
                  .CdCmc7Rec = String.Empty
               End If
               If Not dbDataReader.Item("Cd_ContaAReceber") Is DBNull.Value Then
                  .CdContaAReceber = CType(dbDataReader.Item("Cd_ContaAReceber"), Integer)
               Else
                  .CdContaAReceber = 0
               End If
               If Not dbDataReader.Item("Cd_ContaRec") Is DBNull.Value Then
                  .CdContaRec = CType(dbDataReader.Item("Cd_ContaRec"), String)
               Else
                  .CdContaRec = String.Empty
               End If
               If Not dbDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                  .CdPessoaUsuaria = CType(dbDataReader.Item("Cd_PessoaUsuaria"), Integer)
               Else
                  .CdPessoaUsuaria = 0
               End If
               If Not dbDataReader.Item("Cd_SequencialCartaFrete") Is DBNull.Value Then
                  .CdSequencialCartaFrete = CType(dbDataReader.Item("Cd_SequencialCartaFrete"), Integer)
               Else
                  .CdSequencialCartaFrete = 0
               End If
               If Not dbDataReader.Item("Cd_Tipo0") Is DBNull.Value Then
                  .CdTipo0 = CType(dbDataReader.Item("Cd_Tipo0"), Integer)
               Else
                  .CdTipo0 = 0
               End If
               If Not dbDataReader.Item("Cd_Tipo1") Is DBNull.Value Then
                  .CdTipo1 = CType(dbDataReader.Item("Cd_Tipo1"), Integer)
               Else
                  .CdTipo1 = 0
               End If
               If Not dbDataReader.Item("Cd_TipoRecebimento") Is DBNull.Value Then
                  .CdTipoRecebimento = CType(dbDataReader.Item("Cd_TipoRecebimento"), Integer)
               Else
                  .CdTipoRecebimento = 0
               End If
               If Not dbDataReader.Item("Dt_Lancamento") Is DBNull.Value Then
                  .DtLancamento = CType(dbDataReader.Item("Dt_Lancamento"), Date)
               Else
                  .DtLancamento = Nothing
               End If
               If Not dbDataReader.Item("Dt_Recebimento") Is DBNull.Value Then
                  .DtRecebimento = CType(dbDataReader.Item("Dt_Recebimento"), Date)
               Else
                  .DtRecebimento = Nothing
               End If
               If Not dbDataReader.Item("Ic_AjusteTipoRecebimento") Is DBNull.Value Then
                  .IcAjusteTipoRecebimento = CType(dbDataReader.Item("Ic_AjusteTipoRecebimento"), Boolean)
               Else
                  .IcAjusteTipoRecebimento = False
               End If
               If Not dbDataReader.Item("Ic_Depositado") Is DBNull.Value Then
                  .IcDepositado = CType(dbDataReader.Item("Ic_Depositado"), Boolean)
               Else
                  .IcDepositado = False
               End If
               If Not dbDataReader.Item("Ic_Recebido") Is DBNull.Value Then
                  .IcRecebido = CType(dbDataReader.Item("Ic_Recebido"), Boolean)
               Else
                  .IcRecebido = False
               End If
               If Not dbDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
                  .IcSincronizado = CType(dbDataReader.Item("Ic_Sincronizado"), Boolean)
               Else
                  .IcSincronizado = False
               End If
               If Not dbDataReader.Item("Ic_Suprimento") Is DBNull.Value Then
                  .IcSuprimento = CType(dbDataReader.Item("Ic_Suprimento"), Boolean)
               Else
                  .IcSuprimento = False
               End If
               If Not dbDataReader.Item("Nm_IdDocumentoRec") Is DBNull.Value Then
                  .NmIdDocumentoRec = CType(dbDataReader.Item("Nm_IdDocumentoRec"), String)
               Else
                  .NmIdDocumentoRec = String.Empty
               End If
               If Not dbDataReader.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                  .NoLancamentoCaixaGeral = CType(dbDataReader.Item("No_LancamentoCaixaGeral"), Integer)
               Else
                  .NoLancamentoCaixaGeral = 0
               End If
               If Not dbDataReader.Item("No_LanCcBancaria") Is DBNull.Value Then
                  .NoLanCcBancaria = CType(dbDataReader.Item("No_LanCcBancaria"), Integer)
               Else
                  .NoLanCcBancaria = 0
               End If
               If Not dbDataReader.Item("No_Recebimento") Is DBNull.Value Then
                  .NoRecebimento = CType(dbDataReader.Item("No_Recebimento"), Integer)
               Else
                  .NoRecebimento = 0
               End If
               If Not dbDataReader.Item("No_Sangria") Is DBNull.Value Then
                  .NoSangria = CType(dbDataReader.Item("No_Sangria"), Integer)
               Else
                  .NoSangria = 0
               End If
               If Not dbDataReader.Item("Qt_DiasAtraso") Is DBNull.Value Then
                  .QtDiasAtraso = CType(dbDataReader.Item("Qt_DiasAtraso"), Integer)
               Else
                  .QtDiasAtraso = 0
               End If
               If Not dbDataReader.Item("Tp_DocDebito") Is DBNull.Value Then
                  .TpDocDebito = CType(dbDataReader.Item("Tp_DocDebito"), Byte)
               Else
                  .TpDocDebito = 0
               End If
               If Not dbDataReader.Item("Tp_Operacao") Is DBNull.Value Then
                  .TpOperacao = CType(dbDataReader.Item("Tp_Operacao"), Byte)
               Else
                  .TpOperacao = 0
               End If
               If Not dbDataReader.Item("Tx_MoraRec") Is DBNull.Value Then
                  .TxMoraRec = CType(dbDataReader.Item("Tx_MoraRec"), Decimal)
               Else
                  .TxMoraRec = 0.0
               End If
               If Not dbDataReader.Item("Vl_Amortizacao") Is DBNull.Value Then
                  .VlAmortizacao = CType(dbDataReader.Item("Vl_Amortizacao"), Decimal)
               Else
                  .VlAmortizacao = 0.0
               End If
               If Not dbDataReader.Item("Vl_JurosRec") Is DBNull.Value Then
                  .VlJurosRec = CType(dbDataReader.Item("Vl_JurosRec"), Decimal)
               Else
                  .VlJurosRec = 0.0
               End If
               If Not dbDataReader.Item("Vl_Recebimento") Is DBNull.Value Then
                  .VlRecebimento = CType(dbDataReader.Item("Vl_Recebimento"), Decimal)
               Else
                  .VlRecebimento = 0.0
               End If
               If Not dbDataReader.Item("Cd_Funcionario") Is DBNull.Value Then
                  .CdFuncionario = CType(dbDataReader.Item("Cd_Funcionario"), Integer)
               Else
                  .CdFuncionario = Nothing
               End If

               If Not dbDataReader.Item("Nm_Funcionario") Is DBNull.Value Then
                  .NmFuncionario = CType(dbDataReader.Item("Nm_Funcionario"), String)
               Else
                  .NmFuncionario = String.Empty
               End If
               If Not dbDataReader.Item("OrigemRecebimento") Is DBNull.Value Then
                  .OrigemRecebimento = CType(dbDataReader.Item("OrigemRecebimento"), String)
               Else
                  .OrigemRecebimento = String.Empty
               End If
               If Not dbDataReader.Item("Nm_TipoRecebimento") Is DBNull.Value Then
                  .NmTipoRecebimento = CType(dbDataReader.Item("Nm_TipoRecebimento"), String)
               Else
                  .NmTipoRecebimento = String.Empty
               End If
               If Not dbDataReader.Item("Ds_Abertura") Is DBNull.Value Then
                  .DsAbertura = CType(dbDataReader.Item("Ds_Abertura"), String)
               Else
                  .DsAbertura = String.Empty
               End If
               If Not dbDataReader.Item("No_Sequencial") Is DBNull.Value Then
                  .NoSequencial = CType(dbDataReader.Item("No_Sequencial"), String)
               Else
                  .NoSequencial = String.Empty
               End If
               If Not dbDataReader.Item("Ds_Autorizacao") Is DBNull.Value Then
                  .DsAutorizacao = CType(dbDataReader.Item("Ds_Autorizacao"), String)
               Else
                  .DsAutorizacao = String.Empty
               End If
               If Not dbDataReader.Item("Cd_BandeiraCartao") Is DBNull.Value Then
                  .CdBandeiraCartao = CType(dbDataReader.Item("Cd_BandeiraCartao"), Integer)
               Else
                  .CdBandeiraCartao = 0
               End If
               If Not dbDataReader.Item("Qt_Parcelas") Is DBNull.Value Then
                  .QtParcelas = CType(dbDataReader.Item("Qt_Parcelas"), Integer)
               Else
                  .QtParcelas = 0
               End If
               If Not dbDataReader.Item("Qt_PrazoRecebimento") Is DBNull.Value Then
                  .QtPrazoRecebimento = CType(dbDataReader.Item("Qt_PrazoRecebimento"), Integer)
               Else
                  .QtPrazoRecebimento = 0
               End If
               If Not dbDataReader.Item("Cd_CaixaOrigem") Is DBNull.Value Then
                  .CdCaixaOrigem = CType(dbDataReader.Item("Cd_CaixaOrigem"), Integer)
               Else
                  .CdCaixaOrigem = 0
               End If
               If Not dbDataReader.Item("Vl_Tarifa") Is DBNull.Value Then
                  .VlTarifa = CType(dbDataReader.Item("Vl_Tarifa"), Decimal)
               Else
                  .VlTarifa = 0
               End If
               If Not dbDataReader.Item("No_Transacao") Is DBNull.Value Then
                  .NoTransacao = CType(dbDataReader.Item("No_Transacao"), Long)
               Else
                  .NoTransacao = 0
               End If
               If Not dbDataReader.Item("No_TipoBandeiraCartao") Is DBNull.Value Then
                  .NoTipoBandeiraCartao = CType(dbDataReader.Item("No_TipoBandeiraCartao"), Integer)
               Else
                  .NoTipoBandeiraCartao = 0
               End If
               If Not dbDataReader.Item("Ic_TransacaoTEF") Is DBNull.Value Then
                  .IcTransacaoTEF = CType(dbDataReader.Item("Ic_TransacaoTEF"), Boolean)
               Else
                  .IcTransacaoTEF = False
               End If
               If Not dbDataReader.Item("Cd_GrupoTipoRecebimento") Is DBNull.Value Then
                  .CdGrupoTipoRecebimento = CType(dbDataReader.Item("Cd_GrupoTipoRecebimento"), Integer)
               Else
                  .CdGrupoTipoRecebimento = 0
               End If
               If Not dbDataReader.Item("No_CheckSum") Is DBNull.Value Then
                  .NoCheckSum = CType(dbDataReader.Item("No_CheckSum"), Integer)
               Else
                  .NoCheckSum = 0
               End If
            End With
            ' The result is set only after the whole row is mapped. A conversion failure makes the
            ' method throw rather than return a half-filled BO.
            _Recebimento = _RecebimentoBO
         End If
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
         If dbDataReader IsNot Nothing Then dbDataReader.Close()
      End Try
      Return _Recebimento
   End Function

   ''' <summary>
   ''' Friend form of Consultar for callers that already have BDados open, for example inside their
   ''' own TransactionScope. It never opens or closes the connection, so the caller can keep using
   ''' it for later steps of the same transaction. Its mapping does not read Cd_Funcionario.
   ''' </summary>
   Friend Function _consultar(Optional ByVal CdCaixa As Integer = Nothing,
                             Optional ByVal CdCmc7Rec As String = "",
                             Optional ByVal CdContaAReceber As Integer = Nothing,
                             Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                             Optional ByVal CdSequencialCartaFrete As Integer = Nothing,
                             Optional ByVal CdTipoRecebimento As Integer = Nothing,
                             Optional ByVal DtLancamentoInicial As Date = Nothing,
                             Optional ByVal DtLancamentoFinal As Date = Nothing,
                             Optional ByVal DtRecebimentoInicial As Date = Nothing,
                             Optional ByVal DtRecebimentoFinal As Date = Nothing, Optional ByVal NoLancamentoCaixaGeral As Integer = Nothing,
                             Optional ByVal NoLanCcBancaria As Integer = Nothing,
                             Optional ByVal NoRecebimento As Integer = Nothing,
                             Optional ByVal NmFuncionario As String = "", Optional ByVal CdBancoRec As Integer = Nothing,
                             Optional ByVal NmIdDocumentoRec As String = "", Optional ByVal VlRecebimento As Integer = Nothing,
                             Optional ByVal IcResgateCheque As Boolean = Nothing, Optional ByVal IcDepositado As Integer = -1, Optional ByVal IcSuprimento As Integer = -1,
                             Optional ByVal DsCampoOrderBy As String = "") As List(Of RecebimentoBO)
      Dim RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL
      Dim dbDataReader As DbDataReader = Nothing
      Dim _listRecebimentoBO As New List(Of RecebimentoBO)

      Try
         ' The permission check still runs, and _acessoPermitido uses BDados, so the caller's
         ' connection has to be open before this line.
         If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

         ' The same 21 filters go to the data layer in the same order as in Consultar, unchanged.
         dbDataReader = RecebimentoDAL._consultar(BDados, CdCaixa, CdCmc7Rec, CdContaAReceber, CdPessoaUsuaria, CdSequencialCartaFrete, CdTipoRecebimento, DtLancamentoInicial, DtLancamentoFinal, DtRecebimentoInicial, DtRecebimentoFinal, NoLancamentoCaixaGeral, NoLanCcBancaria, NoRecebimento, NmFuncionario, CdBancoRec, NmIdDocumentoRec, VlRecebimento, IcResgateCheque, IcDepositado, IcSuprimento, DsCampoOrderBy)
         While dbDataReader.Read
            Dim _RecebimentoBO = New RecebimentoBO(BDados)
            With _RecebimentoBO
               ' Row mapping and DBNull defaults are the same as in Consultar, including Cd_TipoNF
               ' and No_Nota. The Cd_Funcionario column is the one that is skipped.
               If Not dbDataReader.Item("Cd_AgenciaRec") Is DBNull.Value Then
                  .CdAgenciaRec = CType(dbDataReader.Item("Cd_AgenciaRec"), Integer)
               Else
                  .CdAgenciaRec = 0
               End If
               If Not dbDataReader.Item("Cd_BancoRec") Is DBNull.Value Then
                  .CdBancoRec = CType(dbDataReader.Item("Cd_BancoRec"), Integer)
               Else
                  .CdBancoRec = 0
               End If
               If Not dbDataReader.Item("Cd_Caixa") Is DBNull.Value Then
                  .CdCaixa = CType(dbDataReader.Item("Cd_Caixa"), Integer)
               Else
                  .CdCaixa = 0
               End If
               If Not dbDataReader.Item("Cd_CgcCpf0") Is DBNull.Value Then
                  .CdCgcCpf0 = CType(dbDataReader.Item("Cd_CgcCpf0"), String)
               Else
                  .CdCgcCpf0 = String.Empty
               End If
               If Not dbDataReader.Item("Cd_CgcCpf1") Is DBNull.Value Then
                  .CdCgcCpf1 = CType(dbDataReader.Item("Cd_CgcCpf1"), String)
               Else
                  .CdCgcCpf1 = String.Empty
               End If
               If Not dbDataReader.Item("Cd_Cmc7Rec") Is DBNull.Value Then
                  .CdCmc7Rec = CType(dbDataReader.Item("Cd_Cmc7Rec"), String)
               Else
                  .CdCmc7Rec = String.Empty
               End If
               If Not dbDataReader.Item("Cd_ContaAReceber") Is DBNull.Value Then
                  .CdContaAReceber = CType(dbDataReader.Item("Cd_ContaAReceber"), Integer)
               Else
                  .CdContaAReceber = 0
               End If
               If Not dbDataReader.Item("Cd_ContaRec") Is DBNull.Value Then
                  .CdContaRec = CType(dbDataReader.Item("Cd_ContaRec"), String)
               Else
                  .CdContaRec = String.Empty
               End If
               If Not dbDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                  .CdPessoaUsuaria = CType(dbDataReader.Item("Cd_PessoaUsuaria"), Integer)
               Else
                  .CdPessoaUsuaria = 0
               End If
               If Not dbDataReader.Item("Cd_SequencialCartaFrete") Is DBNull.Value Then
                  .CdSequencialCartaFrete = CType(dbDataReader.Item("Cd_SequencialCartaFrete"), Integer)
               Else
                  .CdSequencialCartaFrete = 0
               End If
               If Not dbDataReader.Item("Cd_Tipo0") Is DBNull.Value Then
                  .CdTipo0 = CType(dbDataReader.Item("Cd_Tipo0"), Integer)
               Else
                  .CdTipo0 = 0
               End If
               If Not dbDataReader.Item("Cd_Tipo1") Is DBNull.Value Then
                  .CdTipo1 = CType(dbDataReader.Item("Cd_Tipo1"), Integer)
               Else
                  .CdTipo1 = 0
               End If
               If Not dbDataReader.Item("Cd_TipoRecebimento") Is DBNull.Value Then
                  .CdTipoRecebimento = CType(dbDataReader.Item("Cd_TipoRecebimento"), Integer)
               Else
                  .CdTipoRecebimento = 0
               End If
               If Not dbDataReader.Item("Dt_Lancamento") Is DBNull.Value Then
                  .DtLancamento = CType(dbDataReader.Item("Dt_Lancamento"), Date)
               Else
                  .DtLancamento = Nothing
               End If
               If Not dbDataReader.Item("Dt_Recebimento") Is DBNull.Value Then
                  .DtRecebimento = CType(dbDataReader.Item("Dt_Recebimento"), Date)
               Else
                  .DtRecebimento = Nothing
               End If
               If Not dbDataReader.Item("Ic_AjusteTipoRecebimento") Is DBNull.Value Then
                  .IcAjusteTipoRecebimento = CType(dbDataReader.Item("Ic_AjusteTipoRecebimento"), Boolean)
               Else
                  .IcAjusteTipoRecebimento = False
               End If
               If Not dbDataReader.Item("Ic_Depositado") Is DBNull.Value Then
                  .IcDepositado = CType(dbDataReader.Item("Ic_Depositado"), Boolean)
               Else
                  .IcDepositado = False
               End If
               If Not dbDataReader.Item("Ic_Recebido") Is DBNull.Value Then
                  .IcRecebido = CType(dbDataReader.Item("Ic_Recebido"), Boolean)
               Else
                  .IcRecebido = False
               End If
               If Not dbDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
                  .IcSincronizado = CType(dbDataReader.Item("Ic_Sincronizado"), Boolean)
               Else
                  .IcSincronizado = False
               End If
               If Not dbDataReader.Item("Ic_Suprimento") Is DBNull.Value Then
                  .IcSuprimento = CType(dbDataReader.Item("Ic_Suprimento"), Boolean)
               Else
                  .IcSuprimento = False
               End If
               If Not dbDataReader.Item("Nm_IdDocumentoRec") Is DBNull.Value Then
                  .NmIdDocumentoRec = CType(dbDataReader.Item("Nm_IdDocumentoRec"), String)
               Else
                  .NmIdDocumentoRec = String.Empty
               End If
               If Not dbDataReader.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                  .NoLancamentoCaixaGeral = CType(dbDataReader.Item("No_LancamentoCaixaGeral"), Integer)
               Else
                  .NoLancamentoCaixaGeral = 0
               End If
               If Not dbDataReader.Item("No_LanCcBancaria") Is DBNull.Value Then
                  .NoLanCcBancaria = CType(dbDataReader.Item("No_LanCcBancaria"), Integer)
               Else
                  .NoLanCcBancaria = 0
               End If
               If Not dbDataReader.Item("No_Recebimento") Is DBNull.Value Then
                  .NoRecebimento = CType(dbDataReader.Item("No_Recebimento"), Integer)
               Else
                  .NoRecebimento = 0
               End If
               If Not dbDataReader.Item("No_Sangria") Is DBNull.Value Then
                  .NoSangria = CType(dbDataReader.Item("No_Sangria"), Integer)
               Else
                  .NoSangria = 0
               End If
               If Not dbDataReader.Item("Qt_DiasAtraso") Is DBNull.Value Then
                  .QtDiasAtraso = CType(dbDataReader.Item("Qt_DiasAtraso"), Integer)
               Else
                  .QtDiasAtraso = 0
               End If
               If Not dbDataReader.Item("Tp_DocDebito") Is DBNull.Value Then
                  .TpDocDebito = CType(dbDataReader.Item("Tp_DocDebito"), Byte)
               Else
                  .TpDocDebito = 0
               End If
               If Not dbDataReader.Item("Tp_Operacao") Is DBNull.Value Then
                  .TpOperacao = CType(dbDataReader.Item("Tp_Operacao"), Byte)
               Else
                  .TpOperacao = 0
               End If
               If Not dbDataReader.Item("Tx_MoraRec") Is DBNull.Value Then
                  .TxMoraRec = CType(dbDataReader.Item("Tx_MoraRec"), Decimal)
               Else
                  .TxMoraRec = 0.0
               End If
               If Not dbDataReader.Item("Vl_Amortizacao") Is DBNull.Value Then
                  .VlAmortizacao = CType(dbDataReader.Item("Vl_Amortizacao"), Decimal)
               Else
                  .VlAmortizacao = 0.0
               End If
               If Not dbDataReader.Item("Vl_JurosRec") Is DBNull.Value Then
                  .VlJurosRec = CType(dbDataReader.Item("Vl_JurosRec"), Decimal)
               Else
                  .VlJurosRec = 0.0
               End If
               If Not dbDataReader.Item("Vl_Recebimento") Is DBNull.Value Then
                  .VlRecebimento = CType(dbDataReader.Item("Vl_Recebimento"), Decimal)
               Else
                  .VlRecebimento = 0.0
               End If
               If Not dbDataReader.Item("Nm_Funcionario") Is DBNull.Value Then
                  .NmFuncionario = CType(dbDataReader.Item("Nm_Funcionario"), String)
               Else
                  .NmFuncionario = String.Empty
               End If
               If Not dbDataReader.Item("OrigemRecebimento") Is DBNull.Value Then
                  .OrigemRecebimento = CType(dbDataReader.Item("OrigemRecebimento"), String)
               Else
                  .OrigemRecebimento = String.Empty
               End If
               If Not dbDataReader.Item("Nm_TipoRecebimento") Is DBNull.Value Then
                  .NmTipoRecebimento = CType(dbDataReader.Item("Nm_TipoRecebimento"), String)
               Else
                  .NmTipoRecebimento = String.Empty
               End If
               If Not dbDataReader.Item("Ds_Abertura") Is DBNull.Value Then
                  .DsAbertura = CType(dbDataReader.Item("Ds_Abertura"), String)
               Else
                  .DsAbertura = String.Empty
               End If
               If Not dbDataReader.Item("No_Sequencial") Is DBNull.Value Then
                  .NoSequencial = CType(dbDataReader.Item("No_Sequencial"), String)
               Else
                  .NoSequencial = String.Empty
               End If
               If Not dbDataReader.Item("Ds_Autorizacao") Is DBNull.Value Then
                  .DsAutorizacao = CType(dbDataReader.Item("Ds_Autorizacao"), String)
               Else
                  .DsAutorizacao = String.Empty
               End If
               If Not dbDataReader.Item("Cd_BandeiraCartao") Is DBNull.Value Then
                  .CdBandeiraCartao = CType(dbDataReader.Item("Cd_BandeiraCartao"), Integer)
               Else
                  .CdBandeiraCartao = 0
               End If
               If Not dbDataReader.Item("Qt_Parcelas") Is DBNull.Value Then
                  .QtParcelas = CType(dbDataReader.Item("Qt_Parcelas"), Integer)
               Else
                  .QtParcelas = 0
               End If
               If Not dbDataReader.Item("Qt_PrazoRecebimento") Is DBNull.Value Then
                  .QtPrazoRecebimento = CType(dbDataReader.Item("Qt_PrazoRecebimento"), Integer)
               Else
                  .QtPrazoRecebimento = 0
               End If
               If Not dbDataReader.Item("Cd_CaixaOrigem") Is DBNull.Value Then
                  .CdCaixaOrigem = CType(dbDataReader.Item("Cd_CaixaOrigem"), Integer)
               Else
                  .CdCaixaOrigem = 0
               End If
               If Not dbDataReader.Item("Vl_Tarifa") Is DBNull.Value Then
                  .VlTarifa = CType(dbDataReader.Item("Vl_Tarifa"), Decimal)
               Else
                  .VlTarifa = 0
               End If
               If Not dbDataReader.Item("No_Transacao") Is DBNull.Value Then
                  .NoTransacao = CType(dbDataReader.Item("No_Transacao"), Long)
               Else
                  .NoTransacao = 0
               End If
               If Not dbDataReader.Item("No_TipoBandeiraCartao") Is DBNull.Value Then
                  .NoTipoBandeiraCartao = CType(dbDataReader.Item("No_TipoBandeiraCartao"), Integer)
               Else
                  .NoTipoBandeiraCartao = 0
               End If
               If Not dbDataReader.Item("Ic_TransacaoTEF") Is DBNull.Value Then
                  .IcTransacaoTEF = CType(dbDataReader.Item("Ic_TransacaoTEF"), Boolean)
               Else
                  .IcTransacaoTEF = False
               End If
               If Not dbDataReader.Item("Cd_TipoNF") Is DBNull.Value Then
                  .CdTipoNF = CType(dbDataReader.Item("Cd_TipoNF"), Integer)
               Else
                  .CdTipoNF = 0
               End If
               If Not dbDataReader.Item("No_Nota") Is DBNull.Value Then
                  .NoNota = CType(dbDataReader.Item("No_Nota"), Integer)
               Else
                  .NoNota = 0
               End If
               If Not dbDataReader.Item("Cd_GrupoTipoRecebimento") Is DBNull.Value Then
                  .CdGrupoTipoRecebimento = CType(dbDataReader.Item("Cd_GrupoTipoRecebimento"), Integer)
               Else
                  .CdGrupoTipoRecebimento = 0
               End If
               If Not dbDataReader.Item("No_CheckSum") Is DBNull.Value Then
                  .NoCheckSum = CType(dbDataReader.Item("No_CheckSum"), Integer)
               Else
                  .NoCheckSum = 0
               End If
            End With
            _listRecebimentoBO.Add(_RecebimentoBO)
         End While
      Catch ex As Exception
         Throw ex
      Finally
         ' Only the reader is closed here. The connection belongs to the caller and stays open for
         ' whatever the caller does next.
         If dbDataReader IsNot Nothing Then dbDataReader.Close()
      End Try

      Return _listRecebimentoBO
   End Function


   ''' <summary>
   ''' Método responsável por retornar uma Recebimento do Banco de dados.
   ''' </summary>
   Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer) As RecebimentoBO
      ' Same guard as Obter: with both keys 0 it throws a plain Exception, not an
      ' ErroGenericoException. Callers that catch only that type will not catch it.
      If ((CdPessoaUsuaria = Nothing) And (NoRecebimento = Nothing)) Then
         Throw New Exception("Erro na consulta da Recebimento, não foi informado o código para pesquisa")
      End If
      Dim _Recebimento As RecebimentoBO = Nothing
      Dim RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL
      Dim dbDataReader As DbDataReader = Nothing
      ' No connection handling happens here. The caller opens BDados, and this method reads at
      ' most one row and closes its reader.
      Try
         If Not _acessoPermitido("Consultar") Then
            Throw New ErroGenericoException("Usuário não tem permissão para consultar")
         End If
         dbDataReader = RecebimentoDAL._obter(BDados, CdPessoaUsuaria, NoRecebimento)
         If dbDataReader.Read Then
            Dim _RecebimentoBO = New RecebimentoBO(BDados)
            With _RecebimentoBO
               ' The mapping matches Obter's: Cd_TipoNF, No_Nota and Cd_Funcionario are not read.
               If Not dbDataReader.Item("Cd_AgenciaRec") Is DBNull.Value Then
                  .CdAgenciaRec = CType(dbDataReader.Item("Cd_AgenciaRec"), Integer)
               Else
                  .CdAgenciaRec = 0
               End If
               If Not dbDataReader.Item("Cd_BancoRec") Is DBNull.Value Then
                  .CdBancoRec = CType(dbDataReader.Item("Cd_BancoRec"), Integer)
               Else
                  .CdBancoRec = 0
               End If
               If Not dbDataReader.Item("Cd_Caixa") Is DBNull.Value Then
                  .CdCaixa = CType(dbDataReader.Item("Cd_Caixa"), Integer)
               Else
                  .CdCaixa = 0
               End If
               If Not dbDataReader.Item("Cd_CgcCpf0") Is DBNull.Value Then
                  .CdCgcCpf0 = CType(dbDataReader.Item("Cd_CgcCpf0"), String)
               Else
                  .CdCgcCpf0 = String.Empty
               End If
               If Not dbDataReader.Item("Cd_CgcCpf1") Is DBNull.Value Then
                  .CdCgcCpf1 = CType(dbDataReader.Item("Cd_CgcCpf1"), String)
               Else
                  .CdCgcCpf1 = String.Empty
               End If
               If Not dbDataReader.Item("Cd_Cmc7Rec") Is DBNull.Value Then
                  .CdCmc7Rec = CType(dbDataReader.Item("Cd_Cmc7Rec"), String)
               Else
                  .CdCmc7Rec = String.Empty
               End If
               If Not dbDataReader.Item("Cd_ContaAReceber") Is DBNull.Value Then
                  .CdContaAReceber = CType(dbDataReader.Item("Cd_ContaAReceber"), Integer)
               Else
                  .CdContaAReceber = 0
               End If
               If Not dbDataReader.Item("Cd_ContaRec") Is DBNull.Value Then
                  .CdContaRec = CType(dbDataReader.Item("Cd_ContaRec"), String)
               Else
                  .CdContaRec = String.Empty
               End If
               If Not dbDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                  .CdPessoaUsuaria = CType(dbDataReader.Item("Cd_PessoaUsuaria"), Integer)
               Else
                  .CdPessoaUsuaria = 0
               End If
               If Not dbDataReader.Item("Cd_SequencialCartaFrete") Is DBNull.Value Then
                  .CdSequencialCartaFrete = CType(dbDataReader.Item("Cd_SequencialCartaFrete"), Integer)
               Else
                  .CdSequencialCartaFrete = 0
               End If
               If Not dbDataReader.Item("Cd_Tipo0") Is DBNull.Value Then
                  .CdTipo0 = CType(dbDataReader.Item("Cd_Tipo0"), Integer)
               Else
                  .CdTipo0 = 0
               End If
               If Not dbDataReader.Item("Cd_Tipo1") Is DBNull.Value Then
                  .CdTipo1 = CType(dbDataReader.Item("Cd_Tipo1"), Integer)
               Else
                  .CdTipo1 = 0
               End If
               If Not dbDataReader.Item("Cd_TipoRecebimento") Is DBNull.Value Then
                  .CdTipoRecebimento = CType(dbDataReader.Item("Cd_TipoRecebimento"), Integer)
               Else
                  .CdTipoRecebimento = 0
               End If
               If Not dbDataReader.Item("Dt_Lancamento") Is DBNull.Value Then
                  .DtLancamento = CType(dbDataReader.Item("Dt_Lancamento"), Date)
               Else
                  .DtLancamento = Nothing
               End If
               If Not dbDataReader.Item("Dt_Recebimento") Is DBNull.Value Then
                  .DtRecebimento = CType(dbDataReader.Item("Dt_Recebimento"), Date)
               Else
                  .DtRecebimento = Nothing
               End If
               If Not dbDataReader.Item("Ic_AjusteTipoRecebimento") Is DBNull.Value Then
                  .IcAjusteTipoRecebimento = CType(dbDataReader.Item("Ic_AjusteTipoRecebimento"), Boolean)
               Else
                  .IcAjusteTipoRecebimento = False
               End If
               If Not dbDataReader.Item("Ic_Depositado") Is DBNull.Value Then
                  .IcDepositado = CType(dbDataReader.Item("Ic_Depositado"), Boolean)
               Else
                  .IcDepositado = False
               End If
               If Not dbDataReader.Item("Ic_Recebido") Is DBNull.Value Then
                  .IcRecebido = CType(dbDataReader.Item("Ic_Recebido"), Boolean)
               Else
                  .IcRecebido = False
               End If
               If Not dbDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
                  .IcSincronizado = CType(dbDataReader.Item("Ic_Sincronizado"), Boolean)
               Else
                  .IcSincronizado = False
               End If
               If Not dbDataReader.Item("Ic_Suprimento") Is DBNull.Value Then
                  .IcSuprimento = CType(dbDataReader.Item("Ic_Suprimento"), Boolean)
               Else
                  .IcSuprimento = False
               End If
               If Not dbDataReader.Item("Nm_IdDocumentoRec") Is DBNull.Value Then
                  .NmIdDocumentoRec = CType(dbDataReader.Item("Nm_IdDocumentoRec"), String)
               Else
                  .NmIdDocumentoRec = String.Empty
               End If
               If Not dbDataReader.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                  .NoLancamentoCaixaGeral = CType(dbDataReader.Item("No_LancamentoCaixaGeral"), Integer)
               Else
                  .NoLancamentoCaixaGeral = 0
               End If
               If Not dbDataReader.Item("No_LanCcBancaria") Is DBNull.Value Then
                  .NoLanCcBancaria = CType(dbDataReader.Item("No_LanCcBancaria"), Integer)
               Else
                  .NoLanCcBancaria = 0
               End If
               If Not dbDataReader.Item("No_Recebimento") Is DBNull.Value Then
                  .NoRecebimento = CType(dbDataReader.Item("No_Recebimento"), Integer)
               Else
                  .NoRecebimento = 0
               End If
               If Not dbDataReader.Item("No_Sangria") Is DBNull.Value Then
                  .NoSangria = CType(dbDataReader.Item("No_Sangria"), Integer)
               Else
                  .NoSangria = 0
               End If
               If Not dbDataReader.Item("Qt_DiasAtraso") Is DBNull.Value Then
                  .QtDiasAtraso = CType(dbDataReader.Item("Qt_DiasAtraso"), Integer)
               Else
                  .QtDiasAtraso = 0
               End If
               If Not dbDataReader.Item("Tp_DocDebito") Is DBNull.Value Then
                  .TpDocDebito = CType(dbDataReader.Item("Tp_DocDebito"), Byte)
               Else
                  .TpDocDebito = 0
               End If
               If Not dbDataReader.Item("Tp_Operacao") Is DBNull.Value Then
                  .TpOperacao = CType(dbDataReader.Item("Tp_Operacao"), Byte)
               Else
                  .TpOperacao = 0
               End If
               If Not dbDataReader.Item("Tx_MoraRec") Is DBNull.Value Then
                  .TxMoraRec = CType(dbDataReader.Item("Tx_MoraRec"), Decimal)
               Else
                  .TxMoraRec = 0.0
               End If
               If Not dbDataReader.Item("Vl_Amortizacao") Is DBNull.Value Then
                  .VlAmortizacao = CType(dbDataReader.Item("Vl_Amortizacao"), Decimal)
               Else
                  .VlAmortizacao = 0.0
               End If
               If Not dbDataReader.Item("Vl_JurosRec") Is DBNull.Value Then
                  .VlJurosRec = CType(dbDataReader.Item("Vl_JurosRec"), Decimal)
               Else
                  .VlJurosRec = 0.0
               End If
               If Not dbDataReader.Item("Vl_Recebimento") Is DBNull.Value Then
                  .VlRecebimento = CType(dbDataReader.Item("Vl_Recebimento"), Decimal)
               Else
                  .VlRecebimento = 0.0
               End If
               If Not dbDataReader.Item("Nm_Funcionario") Is DBNull.Value Then
                  .NmFuncionario = CType(dbDataReader.Item("Nm_Funcionario"), String)
               Else
                  .NmFuncionario = String.Empty
               End If
               If Not dbDataReader.Item("OrigemRecebimento") Is DBNull.Value Then
                  .OrigemRecebimento = CType(dbDataReader.Item("OrigemRecebimento"), String)
               Else
                  .OrigemRecebimento = String.Empty
               End If
               If Not dbDataReader.Item("Nm_TipoRecebimento") Is DBNull.Value Then
                  .NmTipoRecebimento = CType(dbDataReader.Item("Nm_TipoRecebimento"), String)
               Else
                  .NmTipoRecebimento = String.Empty
               End If
               If Not dbDataReader.Item("Ds_Abertura") Is DBNull.Value Then
                  .DsAbertura = CType(dbDataReader.Item("Ds_Abertura"), String)
               Else
                  .DsAbertura = String.Empty
               End If
               If Not dbDataReader.Item("No_Sequencial") Is DBNull.Value Then
                  .NoSequencial = CType(dbDataReader.Item("No_Sequencial"), String)
               Else
                  .NoSequencial = String.Empty
               End If
               If Not dbDataReader.Item("Ds_Autorizacao") Is DBNull.Value Then
                  .DsAutorizacao = CType(dbDataReader.Item("Ds_Autorizacao"), String)
               Else
                  .DsAutorizacao = String.Empty
               End If
               If Not dbDataReader.Item("Cd_BandeiraCartao") Is DBNull.Value Then
                  .CdBandeiraCartao = CType(dbDataReader.Item("Cd_BandeiraCartao"), Integer)
               Else
                  .CdBandeiraCartao = 0
               End If
               If Not dbDataReader.Item("Qt_Parcelas") Is DBNull.Value Then
                  .QtParcelas = CType(dbDataReader.Item("Qt_Parcelas"), Integer)
               Else
                  .QtParcelas = 0
               End If
               If Not dbDataReader.Item("Qt_PrazoRecebimento") Is DBNull.Value Then
                  .QtPrazoRecebimento = CType(dbDataReader.Item("Qt_PrazoRecebimento"), Integer)
               Else
                  .QtPrazoRecebimento = 0
               End If
               If Not dbDataReader.Item("Cd_CaixaOrigem") Is DBNull.Value Then
                  .CdCaixaOrigem = CType(dbDataReader.Item("Cd_CaixaOrigem"), Integer)
               Else
                  .CdCaixaOrigem = 0
               End If
               If Not dbDataReader.Item("Vl_Tarifa") Is DBNull.Value Then
                  .VlTarifa = CType(dbDataReader.Item("Vl_Tarifa"), Decimal)
               Else
                  .VlTarifa = 0
               End If
               If Not dbDataReader.Item("No_Transacao") Is DBNull.Value Then
                  .NoTransacao = CType(dbDataReader.Item("No_Transacao"), Long)
               Else
                  .NoTransacao = 0
               End If
               If Not dbDataReader.Item("No_TipoBandeiraCartao") Is DBNull.Value Then
                  .NoTipoBandeiraCartao = CType(dbDataReader.Item("No_TipoBandeiraCartao"), Integer)
               Else
                  .NoTipoBandeiraCartao = 0
               End If
               If Not dbDataReader.Item("Ic_TransacaoTEF") Is DBNull.Value Then
                  .IcTransacaoTEF = CType(dbDataReader.Item("Ic_TransacaoTEF"), Boolean)
               Else
                  .IcTransacaoTEF = False
               End If
               If Not dbDataReader.Item("Cd_GrupoTipoRecebimento") Is DBNull.Value Then
                  .CdGrupoTipoRecebimento = CType(dbDataReader.Item("Cd_GrupoTipoRecebimento"), Integer)
               Else
                  .CdGrupoTipoRecebimento = 0
               End If
               If Not dbDataReader.Item("No_CheckSum") Is DBNull.Value Then
                  .NoCheckSum = CType(dbDataReader.Item("No_CheckSum"), Integer)
               Else
                  .NoCheckSum = 0
               End If
            End With
            _Recebimento = _RecebimentoBO
         End If
      Catch ex As Exception
         Throw ex
      Finally
         If dbDataReader IsNot Nothing Then dbDataReader.Close()
      End Try
      Return _Recebimento
   End Function

   ''' <summary>
   ''' Grava no banco de dados a Recebimento passada como parametro
   ''' </summary>
   Public Sub Salvar(ByRef RecebimentoBO As List(Of RecebimentoBO))
      ' Saves the changed receipts of the list as one unit: permission first, then every save
      ' inside a single transaction.
      Try
         ' The permission check runs on a short-lived connection that is closed before the
         ' TransactionScope starts. The connection is opened again inside the scope, so the saves
         ' run after the ambient transaction exists.
         BDados.AbrirConexao()
         If Not _acessoPermitido("Alterar") Then
            Throw New ErroGenericoException("Usuário não tem permissão para salvar")
         End If
         BDados.FecharConexao()
         ' RequiresNew starts a transaction of its own even when the caller already has one. These
         ' saves therefore commit or roll back independently of the caller's work.
         Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
            BDados.AbrirConexao()
            For Each _Objeto In RecebimentoBO
               ' Objects whose FoiAtualizado is False are skipped. A list of only unchanged
               ' objects, or an empty list, completes the scope with no writes at all.
               If _Objeto.FoiAtualizado Then
                  ' Each BO is rebound to this class's BDados, so its _salvar uses the connection
                  ' just opened inside the scope, even when the BO was built over another database
                  ' object.
                  _Objeto.DefinirBDados(BDados)
                  _Objeto._salvar()
               End If
            Next
            ' Complete is reached only if every _salvar returned. An exception skips it, and
            ' disposing an uncompleted scope at End Using aborts the transaction that all saves of
            ' this loop ran in.
            ts.Complete()
         End Using
      Catch ex As Exception
         Throw ex
      Finally
         ' Closes the connection whether the scope completed, aborted, or the permission check
         ' threw.
         BDados.FecharConexao()
      End Try

   End Sub

   ''' <summary>
   ''' Grava no banco de dados a Recebimento passada como parametro
   ''' </summary>
   Public Sub Salvar(ByRef RecebimentoBO As RecebimentoBO)
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Alterar") Then
            Throw New ErroGenericoException("Usuário não tem permissão para salvar")
         End If
         BDados.FecharConexao()
         ' Single-object form of the list overload, with the same close-then-reopen order around
         ' the scope. The BO is saved without any FoiAtualizado test.
         Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
            BDados.AbrirConexao()
            RecebimentoBO.DefinirBDados(BDados)
            RecebimentoBO._salvar()
            ts.Complete()
         End Using
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Sub

   ''' <summary>
   ''' Returns a new RecebimentoBO bound to BDados after the Alterar permission check, without
   ''' writing anything. Finally closes the connection after the Return value has been taken.
   ''' </summary>
   Public Function Novo() As RecebimentoBO
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Alterar") Then
            Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
         End If
         Dim RecebimentoBO As New RecebimentoBO(BDados)

         Return RecebimentoBO
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Function

   ''' <summary>
   ''' Inserts one receipt and returns the Integer produced by the BO's _incluir. No
   ''' TransactionScope is opened here, so the insert stands on its own unless the caller already
   ''' has an ambient transaction.
   ''' </summary>
   Public Function Incluir(ByRef Recebimento As RecebimentoBO) As Integer
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Incluir") Then
            Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
         End If
         ' Rebinding before _incluir makes the insert use the connection opened two lines up, not
         ' whatever database object the caller's BO was built with.
         Recebimento.DefinirBDados(BDados)
         Return Recebimento._incluir
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Function

   ''' <summary>
   ''' Updates one receipt through its _alterar over a connection opened here, without a transaction
   ''' of its own. A failure in _alterar propagates after Finally closes the connection.
   ''' </summary>
   Public Sub Alterar(ByRef Recebimento As RecebimentoBO)
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Alterar") Then
            Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
         End If
         Recebimento.DefinirBDados(BDados)
         Recebimento._alterar()
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Sub

   ''' <summary>
   ''' Deletes every BO in the list inside one RequiresNew scope. If the third delete throws, the
   ''' first two roll back with it. No FoiAtualizado test is made, so each element is deleted.
   ''' </summary>
   Public Sub Excluir(ByRef RecebimentoBO As List(Of RecebimentoBO), Optional IcSincronizando As Boolean = False)
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Excluir") Then
            Throw New ErroGenericoException("Usuário não tem permissão para excluir")
         End If
         BDados.FecharConexao()
         Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
            BDados.AbrirConexao()
            For Each _RecebimentoBO In RecebimentoBO
               ' Each BO is rebound to BDados before _excluir, so all deletes share the connection
               ' opened inside the scope.
               _RecebimentoBO.DefinirBDados(BDados)
               _RecebimentoBO._excluir()
            Next
            ts.Complete()
         End Using
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Sub

   ''' <summary>
   ''' One-element form of the list overload. It has the same Excluir permission check and its own
   ''' RequiresNew transaction around the single _excluir.
   ''' </summary>
   Public Sub Excluir(ByRef RecebimentoBO As RecebimentoBO, Optional IcSincronizando As Boolean = False)
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Excluir") Then
            Throw New ErroGenericoException("Usuário não tem permissão para excluir")
         End If
         BDados.FecharConexao()
         Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
            BDados.AbrirConexao()
            RecebimentoBO.DefinirBDados(BDados)
            RecebimentoBO._excluir()
            ts.Complete()
         End Using
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Sub

#End Region

#Region " Metodos Privados "
   ''' <summary>
   ''' Builds a new TipoRecebimentoBP over this class's BDados and user on every call. Type lookups
   ''' therefore share this connection and any transaction it is in. ReceberContaAReceber calls it
   ''' several times for each receipt and gets a fresh instance each time.
   ''' </summary>
   Public Function _tipoRecebimentoBP() As TipoRecebimentoBP
      Return New TipoRecebimentoBP(BDados, Me.usuarioVO)
   End Function

   ''' <summary>
   ''' Contexto._obterUsuario runs first with this class's user and BDados, so an error there
   ''' surfaces before dsMetodo is examined. After that the result depends on dsMetodo alone: the
   ''' five names below return True, and any other name throws ErroGenericoException. The method
   ''' therefore either returns True or throws.
   ''' </summary>
   Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
      _acessoPermitido = False
      Dim _Usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

      Select Case dsMetodo
         Case "Consultar"
            _acessoPermitido = True
         Case "Incluir"
            _acessoPermitido = True
         Case "Alterar"
            _acessoPermitido = True
         Case "Excluir"
            _acessoPermitido = True
         ' This key is matched exactly as written. A caller passing any other spelling falls to
         ' Case Else and gets an exception.
         Case "Impremir"
            _acessoPermitido = True
         Case Else
            ' The concatenation inside String.Format puts the method name and the support hint
            ' together into the single {0} slot of the message.
            Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
      End Select

      Return _acessoPermitido
   End Function

   ''' <summary>
   ''' Returns the rows that the data layer's _recebimentoPorCartaoNaoFaturado gives for a user and
   ''' caixa, filling seven fields of each BO; every other property keeps whatever the RecebimentoBO
   ''' constructor leaves. Although Public, it neither opens the connection nor checks permission,
   ''' so BDados has to be open already.
   ''' </summary>
   Public Function RecebimentoPorCartaoNaoFaturado(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As List(Of RecebimentoBO)
      Dim RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL
      Dim dbDataReader As DbDataReader = Nothing
      Dim _listRecebimentoBO As New List(Of RecebimentoBO)

      Try
         dbDataReader = RecebimentoDAL._recebimentoPorCartaoNaoFaturado(BDados, CdPessoaUsuaria, CdCaixa)
         While dbDataReader.Read
            Dim _RecebimentoBO = New RecebimentoBO(BDados)
            With _RecebimentoBO
               If Not dbDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                  .CdPessoaUsuaria = CType(dbDataReader.Item("Cd_PessoaUsuaria"), Integer)
               Else
                  .CdPessoaUsuaria = 0
               End If
               If Not dbDataReader.Item("No_Recebimento") Is DBNull.Value Then
                  .NoRecebimento = CType(dbDataReader.Item("No_Recebimento"), Integer)
               Else
                  .NoRecebimento = 0
               End If
               If Not dbDataReader.Item("Cd_BandeiraCartao") Is DBNull.Value Then
                  .CdBandeiraCartao = CType(dbDataReader.Item("Cd_BandeiraCartao"), Integer)
               Else
                  .CdBandeiraCartao = 0
               End If
               If Not dbDataReader.Item("Vl_Recebimento") Is DBNull.Value Then
                  .VlRecebimento = CType(dbDataReader.Item("Vl_Recebimento"), Decimal)
               Else
                  .VlRecebimento = 0.0
               End If
               If Not dbDataReader.Item("Qt_Parcelas") Is DBNull.Value Then
                  .QtParcelas = CType(dbDataReader.Item("Qt_Parcelas"), Integer)
               Else
                  .QtParcelas = 0
               End If
               If Not dbDataReader.Item("Qt_PrazoRecebimento") Is DBNull.Value Then
                  .QtPrazoRecebimento = CType(dbDataReader.Item("Qt_PrazoRecebimento"), Integer)
               Else
                  .QtPrazoRecebimento = 0
               End If
               If Not dbDataReader.Item("Dt_Recebimento") Is DBNull.Value Then
                  .DtRecebimento = CType(dbDataReader.Item("Dt_Recebimento"), Date)
               Else
                  .DtRecebimento = Nothing
               End If
            End With
            _listRecebimentoBO.Add(_RecebimentoBO)
         End While
      Catch ex As Exception
         Throw ex
      Finally
         ' Only the reader is closed. The connection stays in whatever state the caller left it.
         If dbDataReader IsNot Nothing Then dbDataReader.Close()
      End Try

      Return _listRecebimentoBO
   End Function

   ''' <summary>
   ''' Opens the connection around the Friend _obterAcumulosRecebimentoEmCheque and returns its
   ''' Decimal unchanged. No permission check is made.
   ''' </summary>
   Public Function ObterAcumulosRecebimentoEmCheque(ByVal CdCgcCpfEmitente As String,
                                                    ByVal CdCgcCpfTerceiro As String,
                                                    ByVal DtRecebimento As Date) As Decimal


      Try
         BDados.AbrirConexao()
         ' Return inside Try still lets Finally close the connection, after the value has been
         ' computed.
         Return _obterAcumulosRecebimentoEmCheque(CdCgcCpfEmitente, CdCgcCpfTerceiro, DtRecebimento)
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Function

   ''' <summary>
   ''' Returns every receipt the data layer links to one note, given by CdTipoNF and NoNota for a
   ''' user; an empty list means none. The mapping follows Consultar's up to Vl_Tarifa and adds
   ''' No_CheckSum. It skips No_Transacao, No_TipoBandeiraCartao, Ic_TransacaoTEF, Cd_TipoNF,
   ''' No_Nota and Cd_GrupoTipoRecebimento.
   ''' </summary>
   Public Function ConsultarRecebimentoNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As List(Of RecebimentoBO)
      Dim RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL
      Dim dbDataReader As DbDataReader = Nothing
      Dim _listRecebimentoBO As New List(Of RecebimentoBO)

      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

         ' The note keys go to the data layer as given. A note with no receipts gives an empty
         ' list rather than an exception.
         dbDataReader = RecebimentoDAL._consultarRecebimentoNotaSaida(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
         While dbDataReader.Read
            Dim _RecebimentoBO = New RecebimentoBO(BDados)
            With _RecebimentoBO
               If Not dbDataReader.Item("Cd_AgenciaRec") Is DBNull.Value Then
                  .CdAgenciaRec = CType(dbDataReader.Item("Cd_AgenciaRec"), Integer)
               Else
                  .CdAgenciaRec = 0
               End If
               If Not dbDataReader.Item("Cd_BancoRec") Is DBNull.Value Then
                  .CdBancoRec = CType(dbDataReader.Item("Cd_BancoRec"), Integer)
               Else
                  .CdBancoRec = 0
               End If
               If Not dbDataReader.Item("Cd_Caixa") Is DBNull.Value Then
                  .CdCaixa = CType(dbDataReader.Item("Cd_Caixa"), Integer)
               Else
                  .CdCaixa = 0
               End If
               If Not dbDataReader.Item("Cd_CgcCpf0") Is DBNull.Value Then
                  .CdCgcCpf0 = CType(dbDataReader.Item("Cd_CgcCpf0"), String)
               Else
                  .CdCgcCpf0 = String.Empty
               End If
               If Not dbDataReader.Item("Cd_CgcCpf1") Is DBNull.Value Then
                  .CdCgcCpf1 = CType(dbDataReader.Item("Cd_CgcCpf1"), String)
               Else
                  .CdCgcCpf1 = String.Empty
               End If
               If Not dbDataReader.Item("Cd_Cmc7Rec") Is DBNull.Value Then
                  .CdCmc7Rec = CType(dbDataReader.Item("Cd_Cmc7Rec"), String)
               Else
                  .CdCmc7Rec = String.Empty
               End If
               If Not dbDataReader.Item("Cd_ContaAReceber") Is DBNull.Value Then
                  .CdContaAReceber = CType(dbDataReader.Item("Cd_ContaAReceber"), Integer)
               Else
                  .CdContaAReceber = 0
               End If
               If Not dbDataReader.Item("Cd_ContaRec") Is DBNull.Value Then
                  .CdContaRec = CType(dbDataReader.Item("Cd_ContaRec"), String)
               Else
                  .CdContaRec = String.Empty
               End If
               If Not dbDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                  .CdPessoaUsuaria = CType(dbDataReader.Item("Cd_PessoaUsuaria"), Integer)
               Else
                  .CdPessoaUsuaria = 0
               End If
               If Not dbDataReader.Item("Cd_SequencialCartaFrete") Is DBNull.Value Then
                  .CdSequencialCartaFrete = CType(dbDataReader.Item("Cd_SequencialCartaFrete"), Integer)
               Else
                  .CdSequencialCartaFrete = 0
               End If
               If Not dbDataReader.Item("Cd_Tipo0") Is DBNull.Value Then
                  .CdTipo0 = CType(dbDataReader.Item("Cd_Tipo0"), Integer)
               Else
                  .CdTipo0 = 0
               End If
               If Not dbDataReader.Item("Cd_Tipo1") Is DBNull.Value Then
                  .CdTipo1 = CType(dbDataReader.Item("Cd_Tipo1"), Integer)
               Else
                  .CdTipo1 = 0
               End If
               If Not dbDataReader.Item("Cd_TipoRecebimento") Is DBNull.Value Then
                  .CdTipoRecebimento = CType(dbDataReader.Item("Cd_TipoRecebimento"), Integer)
               Else
                  .CdTipoRecebimento = 0
               End If
               If Not dbDataReader.Item("Dt_Lancamento") Is DBNull.Value Then
                  .DtLancamento = CType(dbDataReader.Item("Dt_Lancamento"), Date)
               Else
                  .DtLancamento = Nothing
               End If
               If Not dbDataReader.Item("Dt_Recebimento") Is DBNull.Value Then
                  .DtRecebimento = CType(dbDataReader.Item("Dt_Recebimento"), Date)
               Else
                  .DtRecebimento = Nothing
               End If
               If Not dbDataReader.Item("Ic_AjusteTipoRecebimento") Is DBNull.Value Then
                  .IcAjusteTipoRecebimento = CType(dbDataReader.Item("Ic_AjusteTipoRecebimento"), Boolean)
               Else
                  .IcAjusteTipoRecebimento = False
               End If
               If Not dbDataReader.Item("Ic_Depositado") Is DBNull.Value Then
                  .IcDepositado = CType(dbDataReader.Item("Ic_Depositado"), Boolean)
               Else
                  .IcDepositado = False
               End If
               If Not dbDataReader.Item("Ic_Recebido") Is DBNull.Value Then
                  .IcRecebido = CType(dbDataReader.Item("Ic_Recebido"), Boolean)
               Else
                  .IcRecebido = False
               End If
               If Not dbDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
                  .IcSincronizado = CType(dbDataReader.Item("Ic_Sincronizado"), Boolean)
               Else
                  .IcSincronizado = False
               End If
               If Not dbDataReader.Item("Ic_Suprimento") Is DBNull.Value Then
                  .IcSuprimento = CType(dbDataReader.Item("Ic_Suprimento"), Boolean)
               Else
                  .IcSuprimento = False
               End If
               If Not dbDataReader.Item("Nm_IdDocumentoRec") Is DBNull.Value Then
                  .NmIdDocumentoRec = CType(dbDataReader.Item("Nm_IdDocumentoRec"), String)
               Else
                  .NmIdDocumentoRec = String.Empty
               End If
               If Not dbDataReader.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                  .NoLancamentoCaixaGeral = CType(dbDataReader.Item("No_LancamentoCaixaGeral"), Integer)
               Else
                  .NoLancamentoCaixaGeral = 0
               End If
               If Not dbDataReader.Item("No_LanCcBancaria") Is DBNull.Value Then
                  .NoLanCcBancaria = CType(dbDataReader.Item("No_LanCcBancaria"), Integer)
               Else
                  .NoLanCcBancaria = 0
               End If
               If Not dbDataReader.Item("No_Recebimento") Is DBNull.Value Then
                  .NoRecebimento = CType(dbDataReader.Item("No_Recebimento"), Integer)
               Else
                  .NoRecebimento = 0
               End If
               If Not dbDataReader.Item("No_Sangria") Is DBNull.Value Then
                  .NoSangria = CType(dbDataReader.Item("No_Sangria"), Integer)
               Else
                  .NoSangria = 0
               End If
               If Not dbDataReader.Item("Qt_DiasAtraso") Is DBNull.Value Then
                  .QtDiasAtraso = CType(dbDataReader.Item("Qt_DiasAtraso"), Integer)
               Else
                  .QtDiasAtraso = 0
               End If
               If Not dbDataReader.Item("Tp_DocDebito") Is DBNull.Value Then
                  .TpDocDebito = CType(dbDataReader.Item("Tp_DocDebito"), Byte)
               Else
                  .TpDocDebito = 0
               End If
               If Not dbDataReader.Item("Tp_Operacao") Is DBNull.Value Then
                  .TpOperacao = CType(dbDataReader.Item("Tp_Operacao"), Byte)
               Else
                  .TpOperacao = 0
               End If
               If Not dbDataReader.Item("Tx_MoraRec") Is DBNull.Value Then
                  .TxMoraRec = CType(dbDataReader.Item("Tx_MoraRec"), Decimal)
               Else
                  .TxMoraRec = 0.0
               End If
               If Not dbDataReader.Item("Vl_Amortizacao") Is DBNull.Value Then
                  .VlAmortizacao = CType(dbDataReader.Item("Vl_Amortizacao"), Decimal)
               Else
                  .VlAmortizacao = 0.0
               End If
               If Not dbDataReader.Item("Vl_JurosRec") Is DBNull.Value Then
                  .VlJurosRec = CType(dbDataReader.Item("Vl_JurosRec"), Decimal)
               Else
                  .VlJurosRec = 0.0
               End If
               If Not dbDataReader.Item("Vl_Recebimento") Is DBNull.Value Then
                  .VlRecebimento = CType(dbDataReader.Item("Vl_Recebimento"), Decimal)
               Else
                  .VlRecebimento = 0.0
               End If
               ' Unlike Consultar and Obter, which assign Nothing, a null Cd_Funcionario is set to
               ' 0 explicitly here.
               If Not dbDataReader.Item("Cd_Funcionario") Is DBNull.Value Then
                  .CdFuncionario = CType(dbDataReader.Item("Cd_Funcionario"), Integer)
               Else
                  .CdFuncionario = 0
               End If
               If Not dbDataReader.Item("Nm_Funcionario") Is DBNull.Value Then
                  .NmFuncionario = CType(dbDataReader.Item("Nm_Funcionario"), String)
               Else
                  .NmFuncionario = String.Empty
               End If
               If Not dbDataReader.Item("OrigemRecebimento") Is DBNull.Value Then
                  .OrigemRecebimento = CType(dbDataReader.Item("OrigemRecebimento"), String)
               Else
                  .OrigemRecebimento = String.Empty
               End If
               If Not dbDataReader.Item("Nm_TipoRecebimento") Is DBNull.Value Then
                  .NmTipoRecebimento = CType(dbDataReader.Item("Nm_TipoRecebimento"), String)
               Else
                  .NmTipoRecebimento = String.Empty
               End If
               If Not dbDataReader.Item("Ds_Abertura") Is DBNull.Value Then
                  .DsAbertura = CType(dbDataReader.Item("Ds_Abertura"), String)
               Else
                  .DsAbertura = String.Empty
               End If
               If Not dbDataReader.Item("No_Sequencial") Is DBNull.Value Then
                  .NoSequencial = CType(dbDataReader.Item("No_Sequencial"), String)
               Else
                  .NoSequencial = String.Empty
               End If
               If Not dbDataReader.Item("Ds_Autorizacao") Is DBNull.Value Then
                  .DsAutorizacao = CType(dbDataReader.Item("Ds_Autorizacao"), String)
               Else
                  .DsAutorizacao = String.Empty
               End If
               If Not dbDataReader.Item("Cd_BandeiraCartao") Is DBNull.Value Then
                  .CdBandeiraCartao = CType(dbDataReader.Item("Cd_BandeiraCartao"), Integer)
               Else
                  .CdBandeiraCartao = 0
               End If
               If Not dbDataReader.Item("Qt_Parcelas") Is DBNull.Value Then
                  .QtParcelas = CType(dbDataReader.Item("Qt_Parcelas"), Integer)
               Else
                  .QtParcelas = 0
               End If
               If Not dbDataReader.Item("Qt_PrazoRecebimento") Is DBNull.Value Then
                  .QtPrazoRecebimento = CType(dbDataReader.Item("Qt_PrazoRecebimento"), Integer)
               Else
                  .QtPrazoRecebimento = 0
               End If
               If Not dbDataReader.Item("Cd_CaixaOrigem") Is DBNull.Value Then
                  .CdCaixaOrigem = CType(dbDataReader.Item("Cd_CaixaOrigem"), Integer)
               Else
                  .CdCaixaOrigem = 0
               End If
               If Not dbDataReader.Item("Vl_Tarifa") Is DBNull.Value Then
                  .VlTarifa = CType(dbDataReader.Item("Vl_Tarifa"), Decimal)
               Else
                  .VlTarifa = 0
               End If
               If Not dbDataReader.Item("No_CheckSum") Is DBNull.Value Then
                  .NoCheckSum = CType(dbDataReader.Item("No_CheckSum"), Integer)
               Else
                  .NoCheckSum = 0
               End If
            End With
            _listRecebimentoBO.Add(_RecebimentoBO)
         End While
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
         If dbDataReader IsNot Nothing Then dbDataReader.Close()
      End Try

      Return _listRecebimentoBO
   End Function

   ''' <summary>
   ''' Método responsável por retornar uma lista de todos os recebimentos da Conta ou Parcela referente a Conta à Receber passa como paramtro.
   ''' </summary>
   Public Function ConsultarRecebimentoDaContaAReceber(ByVal CdPessoaUsuaria As Integer, ByVal CdContaAReceber As Integer) As List(Of RecebimentoBO)
      ' Each BO carries only eight fields: keys, account, type, date, amount, and the
      ' Cd_Haver/Ds_Haver pair, which no other query in this class maps. Callers that need the
      ' full row must load the receipt through Obter.
      Dim RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL
      Dim dbDataReader As DbDataReader = Nothing
      Dim _listRecebimentoBO As New List(Of RecebimentoBO)

      Try
         BDados.AbrirConexao()
         ' Checked after the connection is open, as in Consultar. A failing check still passes
         ' through Finally, which closes the connection.
         If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

         dbDataReader = RecebimentoDAL._consultarRecebimentoDaContaAReceber(BDados, CdPessoaUsuaria, CdContaAReceber)
         While dbDataReader.Read
            Dim _RecebimentoBO = New RecebimentoBO(BDados)
            With _RecebimentoBO
               If Not dbDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                  .CdPessoaUsuaria = CType(dbDataReader.Item("Cd_PessoaUsuaria"), Integer)
               Else
                  .CdPessoaUsuaria = 0
               End If
               If Not dbDataReader.Item("No_Recebimento") Is DBNull.Value Then
                  .NoRecebimento = CType(dbDataReader.Item("No_Recebimento"), Integer)
               Else
                  .NoRecebimento = 0
               End If
               If Not dbDataReader.Item("Cd_ContaAReceber") Is DBNull.Value Then
                  .CdContaAReceber = CType(dbDataReader.Item("Cd_ContaAReceber"), Integer)
               Else
                  .CdContaAReceber = 0
               End If
               If Not dbDataReader.Item("Cd_TipoRecebimento") Is DBNull.Value Then
                  .CdTipoRecebimento = CType(dbDataReader.Item("Cd_TipoRecebimento"), Integer)
               Else
                  .CdTipoRecebimento = 0
               End If
               If Not dbDataReader.Item("Dt_Recebimento") Is DBNull.Value Then
                  .DtRecebimento = CType(dbDataReader.Item("Dt_Recebimento"), Date)
               Else
                  .DtRecebimento = Nothing
               End If
               If Not dbDataReader.Item("Vl_Recebimento") Is DBNull.Value Then
                  .VlRecebimento = CType(dbDataReader.Item("Vl_Recebimento"), Decimal)
               Else
                  .VlRecebimento = 0.0
               End If
               If Not dbDataReader.Item("Cd_Haver") Is DBNull.Value Then
                  .CdHaver = CType(dbDataReader.Item("Cd_Haver"), Integer)
               Else
                  .CdHaver = 0
               End If
               If Not dbDataReader.Item("Ds_Haver") Is DBNull.Value Then
                  .DsHaver = CType(dbDataReader.Item("Ds_Haver"), String)
               Else
                  .DsHaver = String.Empty
               End If

            End With
            _listRecebimentoBO.Add(_RecebimentoBO)
         End While
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
         If dbDataReader IsNot Nothing Then dbDataReader.Close()
      End Try

      Return _listRecebimentoBO
   End Function
   ''' <summary>
   ''' Summarises a caixa's receipts into VendaPorGrupoCaixaVO objects, one per data-layer row, each
   ''' with a group name and a total taken from SomaDeVl_Recebimento. No permission check is made.
   ''' </summary>
   Public Function RecebimentosPorGrupo(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As List(Of Comum.VendaPorGrupoCaixaVO)
      Dim RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL
      Dim dbDataReader As DbDataReader = Nothing
      Dim _listVendaAnaliticoCaixaVO As New List(Of Comum.VendaPorGrupoCaixaVO)

      Try
         BDados.AbrirConexao()

         dbDataReader = RecebimentoDAL._recebimentosPorGrupo(BDados, CdPessoaUsuaria, CdCaixa)

         While dbDataReader.Read
            Dim _VendaPorGrupoCaixaVO As New Comum.VendaPorGrupoCaixaVO
            With _VendaPorGrupoCaixaVO
               If Not dbDataReader.Item("Nm_GrupoRecebimento") Is DBNull.Value Then
                  .NmGrupoRecebimento = CType(dbDataReader.Item("Nm_GrupoRecebimento"), String)
               Else
                  .NmGrupoRecebimento = String.Empty
               End If
               If Not dbDataReader.Item("SomaDeVl_Recebimento") Is DBNull.Value Then
                  .VlTotalRecebimento = CType(dbDataReader.Item("SomaDeVl_Recebimento"), Decimal)
               Else
                  .VlTotalRecebimento = Nothing
               End If
            End With
            _listVendaAnaliticoCaixaVO.Add(_VendaPorGrupoCaixaVO)
         End While
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
         If dbDataReader IsNot Nothing Then dbDataReader.Close()
      End Try

      Return _listVendaAnaliticoCaixaVO
   End Function

   ''' <summary>
   ''' Returns one VendaPorGrupoCaixaVO per row of the data layer's summary for a caixa. Each
   ''' carries group and type names, a receipt count from ContarDeNo_Recebimento, a total from
   ''' SomaDeVl_Recebimento and the two cheque troco flags. The calculation mode and the
   ''' group-by-sangria flag go to the data layer unchanged, and it decides how they shape the rows.
   ''' </summary>
   Public Function RecebimentosSintetico(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer, ByVal IcAgruparPorSangria As Boolean) As List(Of Comum.VendaPorGrupoCaixaVO)
      Dim RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL
      Dim dbDataReader As DbDataReader = Nothing
      Dim _listVendaAnaliticoCaixaVO As New List(Of Comum.VendaPorGrupoCaixaVO)

      Try
         BDados.AbrirConexao()

         dbDataReader = RecebimentoDAL._recebimentosSintetico(BDados, CdPessoaUsuaria, CdCaixa, NoModoCalculoDinheiroNoCaixaVendasRecebimentos, IcAgruparPorSangria)

         While dbDataReader.Read
            Dim _VendaPorGrupoCaixaVO As New Comum.VendaPorGrupoCaixaVO
            With _VendaPorGrupoCaixaVO
               If Not dbDataReader.Item("Nm_GrupoRecebimento") Is DBNull.Value Then
                  .NmGrupoRecebimento = CType(dbDataReader.Item("Nm_GrupoRecebimento"), String)
               Else
                  .NmGrupoRecebimento = String.Empty
               End If
               If Not dbDataReader.Item("Cd_TipoRecebimento") Is DBNull.Value Then
                  .CdTipoRecebimento = CType(dbDataReader.Item("Cd_TipoRecebimento"), Decimal)
               Else
                  .CdTipoRecebimento = 0
               End If
               If Not dbDataReader.Item("Nm_TipoRecebimento") Is DBNull.Value Then
                  .NmTipoRecebimento = CType(dbDataReader.Item("Nm_TipoRecebimento"), String)
               Else
                  .NmTipoRecebimento = String.Empty
               End If
               If Not dbDataReader.Item("Fl_eChequeTroco") Is DBNull.Value Then
                  .FleChequeTroco = CType(dbDataReader.Item("Fl_eChequeTroco"), Boolean)
               Else
                  .FleChequeTroco = Nothing
               End If
               ' The count column is read as Integer and the total as Decimal. A group with no
               ' receipts therefore reads a count of 0 and a total of 0.
               If Not dbDataReader.Item("ContarDeNo_Recebimento") Is DBNull.Value Then
                  .ContarDeNoRecebimento = CType(dbDataReader.Item("ContarDeNo_Recebimento"), Integer)
               Else
                  .ContarDeNoRecebimento = 0
               End If
               If Not dbDataReader.Item("SomaDeVl_Recebimento") Is DBNull.Value Then
                  .VlTotalRecebimento = CType(dbDataReader.Item("SomaDeVl_Recebimento"), Decimal)
               Else
                  .VlTotalRecebimento = 0
               End If
               If Not dbDataReader.Item("Cd_Caixa") Is DBNull.Value Then
                  .CdCaixa = CType(dbDataReader.Item("Cd_Caixa"), Integer)
               Else
                  .CdCaixa = 0
               End If
               If Not dbDataReader.Item("Fl_eChequeTrocoRetornado") Is DBNull.Value Then
                  .FleChequeTrocoRetornado = CType(dbDataReader.Item("Fl_eChequeTrocoRetornado"), Boolean)
               Else
                  .FleChequeTrocoRetornado = Nothing
               End If
            End With
            _listVendaAnaliticoCaixaVO.Add(_VendaPorGrupoCaixaVO)
         End While
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
         If dbDataReader IsNot Nothing Then dbDataReader.Close()
      End Try

      Return _listVendaAnaliticoCaixaVO
   End Function

   ''' <summary>
   ''' Fills one VendaPorGrupoCaixaVO per row of _recebimentoAnalitico for a user and caixa. The
   ''' VO's fields are reused: NmGrupoRecebimento receives the document id (Nm_IdDocumentoRec) and
   ''' CdTipoRecebimento receives the amount (Vl_Recebimento). Anything that consumes this list has
   ''' to read those two fields that way.
   ''' </summary>
   Public Function RecebimentoAnalitico(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer, ByVal IcAgruparPorSangria As Boolean) As List(Of Comum.VendaPorGrupoCaixaVO)
      Dim RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL
      Dim dbDataReader As DbDataReader = Nothing
      Dim _listVendaAnaliticoCaixaVO As New List(Of Comum.VendaPorGrupoCaixaVO)

      Try
         BDados.AbrirConexao()

         dbDataReader = RecebimentoDAL._recebimentoAnalitico(BDados, CdPessoaUsuaria, CdCaixa)

         While dbDataReader.Read
            Dim _VendaPorGrupoCaixaVO As New Comum.VendaPorGrupoCaixaVO
            With _VendaPorGrupoCaixaVO
               If Not dbDataReader.Item("Nm_IdDocumentoRec") Is DBNull.Value Then
                  .NmGrupoRecebimento = CType(dbDataReader.Item("Nm_IdDocumentoRec"), String)
               Else
                  .NmGrupoRecebimento = String.Empty
               End If
               If Not dbDataReader.Item("Vl_Recebimento") Is DBNull.Value Then
                  .CdTipoRecebimento = CType(dbDataReader.Item("Vl_Recebimento"), Decimal)
               Else
                  .CdTipoRecebimento = 0
               End If
            End With
            _listVendaAnaliticoCaixaVO.Add(_VendaPorGrupoCaixaVO)
         End While
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
         If dbDataReader IsNot Nothing Then dbDataReader.Close()
      End Try

      Return _listVendaAnaliticoCaixaVO
   End Function

   ''' <summary>
   ''' Uses the same field reuse as RecebimentoAnalitico: each row's Ds_Valor label goes to
   ''' NmGrupoRecebimento and its Vl_Soma amount to CdTipoRecebimento. A null amount becomes 0 and a
   ''' null label becomes empty.
   ''' </summary>
   Public Function ResumoDinheiro(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As List(Of Comum.VendaPorGrupoCaixaVO)
      Dim RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL
      Dim dbDataReader As DbDataReader = Nothing
      Dim _listVendaAnaliticoCaixaVO As New List(Of Comum.VendaPorGrupoCaixaVO)

      Try
         BDados.AbrirConexao()

         dbDataReader = RecebimentoDAL._resumoDinheiro(BDados, CdPessoaUsuaria, CdCaixa)

         While dbDataReader.Read
            Dim _VendaPorGrupoCaixaVO As New Comum.VendaPorGrupoCaixaVO
            With _VendaPorGrupoCaixaVO
               If Not dbDataReader.Item("Ds_Valor") Is DBNull.Value Then
                  .NmGrupoRecebimento = CType(dbDataReader.Item("Ds_Valor"), String)
               Else
                  .NmGrupoRecebimento = String.Empty
               End If
               If Not dbDataReader.Item("Vl_Soma") Is DBNull.Value Then
                  .CdTipoRecebimento = CType(dbDataReader.Item("Vl_Soma"), Decimal)
               Else
                  .CdTipoRecebimento = 0
               End If
            End With
            _listVendaAnaliticoCaixaVO.Add(_VendaPorGrupoCaixaVO)
         End While
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
         If dbDataReader IsNot Nothing Then dbDataReader.Close()
      End Try

      Return _listVendaAnaliticoCaixaVO
   End Function


   ''' <summary>
   ''' Opens the connection, runs the Friend _corrigirTipoRecebimento for one user, and closes it.
   ''' The correction itself is done entirely by the data layer, with no permission check or
   ''' TransactionScope here.
   ''' </summary>
   Public Sub CorrigirTipoRecebimento(ByVal CdPessoaUsuaria As Integer)
      Try
         BDados.AbrirConexao()
         _corrigirTipoRecebimento(CdPessoaUsuaria)
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Sub

   ''' <summary>
   ''' Looks up the receipt that the data layer ties to a CdAbastecimento. It returns a BO with
   ''' eight fields, including both NoTransacao and NoTransacaoTEF, or Nothing when no row comes
   ''' back. Only the first row is used.
   ''' </summary>
   Public Function ObterRecebimentoPeloCodigoAbastecimento(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer) As RecebimentoBO
      Dim _recebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL
      Dim dbDataReader As DbDataReader
      Dim _recebimento As RecebimentoBO = Nothing

      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

         dbDataReader = _recebimentoDAL._obterRecebimentoPeloCodigoAbastecimento(BDados, CdPessoaUsuaria, CdAbastecimento)
         If dbDataReader.Read Then
            Dim _recebimentoBO = New RecebimentoBO(BDados)
            With _recebimentoBO
               If Not dbDataReader.Item("Cd_TipoRecebimento") Is DBNull.Value Then
                  .CdTipoRecebimento = CType(dbDataReader.Item("Cd_TipoRecebimento"), Integer)
               Else
                  .CdTipoRecebimento = 0
               End If
               If Not dbDataReader.Item("Nm_TipoRecebimento") Is DBNull.Value Then
                  .NmTipoRecebimento = CType(dbDataReader.Item("Nm_TipoRecebimento"), String)
               Else
                  .NmTipoRecebimento = String.Empty
               End If
               If Not dbDataReader.Item("No_Recebimento") Is DBNull.Value Then
                  .NoRecebimento = CType(dbDataReader.Item("No_Recebimento"), Integer)
               Else
                  .NoRecebimento = 0
               End If
               If Not dbDataReader.Item("Dt_Recebimento") Is DBNull.Value Then
                  .DtRecebimento = CType(dbDataReader.Item("Dt_Recebimento"), Date)
               Else
                  .DtRecebimento = Nothing
               End If
               If Not dbDataReader.Item("Vl_Recebimento") Is DBNull.Value Then
                  .VlRecebimento = CType(dbDataReader.Item("Vl_Recebimento"), Decimal)
               Else
                  .VlRecebimento = 0
               End If
               If Not dbDataReader.Item("No_Transacao") Is DBNull.Value Then
                  .NoTransacao = CType(dbDataReader.Item("No_Transacao"), Long)
               Else
                  .NoTransacao = 0
               End If
               If Not dbDataReader.Item("No_TransacaoTEF") Is DBNull.Value Then
                  ' NoTransacaoTEF is read as Integer, while NoTransacao above is read as Long.
                  .NoTransacaoTEF = CType(dbDataReader.Item("No_TransacaoTEF"), Integer)
               Else
                  .NoTransacaoTEF = 0
               End If
               If Not dbDataReader.Item("Nm_IdDocumentoRec") Is DBNull.Value Then
                  .NmIdDocumentoRec = CType(dbDataReader.Item("Nm_IdDocumentoRec"), String)
               Else
                  .NmIdDocumentoRec = String.Empty
               End If
            End With
            _recebimento = _recebimentoBO
         End If
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
         If dbDataReader IsNot Nothing Then dbDataReader.Close()
      End Try

      Return _recebimento
   End Function


   ''' <summary>
   ''' A lighter counterpart of ConsultarRecebimentoNotaSaida. It calls a different data-layer query
   ''' and maps eight fields per receipt, including the card brand name (Nm_BandeiraCartao), which
   ''' the fuller mapping does not have.
   ''' </summary>
   Public Function ObterRecebimentoDaNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As List(Of RecebimentoBO)
      Dim _recebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()
      Dim dbDataReader As DbDataReader = Nothing
      Dim _listaRecebimento As New List(Of RecebimentoBO)

      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

         dbDataReader = _recebimentoDAL._obterRecebimentoDaNotaSaida(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
         While dbDataReader.Read
            Dim _RecebimentoBO = New RecebimentoBO(BDados)

            With _RecebimentoBO
               If Not dbDataReader.Item("Cd_TipoRecebimento") Is DBNull.Value Then
                  .CdTipoRecebimento = CType(dbDataReader.Item("Cd_TipoRecebimento"), Integer)
               Else
                  .CdTipoRecebimento = 0
               End If
               If Not dbDataReader.Item("Nm_TipoRecebimento") Is DBNull.Value Then
                  .NmTipoRecebimento = CType(dbDataReader.Item("Nm_TipoRecebimento"), String)
               Else
                  .NmTipoRecebimento = String.Empty
               End If
               If Not dbDataReader.Item("No_Recebimento") Is DBNull.Value Then
                  .NoRecebimento = CType(dbDataReader.Item("No_Recebimento"), Integer)
               Else
                  .NoRecebimento = 0
               End If
               If Not dbDataReader.Item("Dt_Recebimento") Is DBNull.Value Then
                  .DtRecebimento = CType(dbDataReader.Item("Dt_Recebimento"), Date)
               Else
                  .DtRecebimento = Nothing
               End If
               If Not dbDataReader.Item("Vl_Recebimento") Is DBNull.Value Then
                  .VlRecebimento = CType(dbDataReader.Item("Vl_Recebimento"), Decimal)
               Else
                  .VlRecebimento = 0
               End If
               If Not dbDataReader.Item("No_TipoBandeiraCartao") Is DBNull.Value Then
                  .NoTipoBandeiraCartao = CType(dbDataReader.Item("No_TipoBandeiraCartao"), Integer)
               Else
                  .NoTipoBandeiraCartao = 0
               End If
               If Not dbDataReader.Item("Nm_BandeiraCartao") Is DBNull.Value Then
                  .NmBandeiraCartao = CType(dbDataReader.Item("Nm_BandeiraCartao"), String)
               Else
                  .NmBandeiraCartao = String.Empty
               End If
               If Not dbDataReader.Item("Cd_GrupoTipoRecebimento") Is DBNull.Value Then
                  .CdGrupoTipoRecebimento = CType(dbDataReader.Item("Cd_GrupoTipoRecebimento"), Integer)
               Else
                  .CdGrupoTipoRecebimento = 0
               End If
            End With
            _listaRecebimento.Add(_RecebimentoBO)
         End While

      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
         If Not dbDataReader Is Nothing Then dbDataReader.Close()
      End Try

      Return _listaRecebimento
   End Function


   ''' <summary>
   ''' Records payment of one receivable in a single RequiresNew transaction. It updates the
   ''' receivable's balance, saves the given carta frete records, inserts or reloads each receipt
   ''' from ListRecebimentoVO, then updates the haver, cheque troco and TEF records tied to each
   ''' receipt. If any step throws, Complete is skipped and the whole transaction is aborted. It
   ''' returns True on success; on failure it sets _retorno to False and rethrows, so callers see an
   ''' exception, not False.
   ''' </summary>
   Public Function ReceberContaAReceber(ByVal CdPessoaUsuaria As Integer,
                                        ByVal CdContaAReceber As Integer,
                                        ByVal CdCaixa As Integer,
                                        ByVal VlRecebimento As Decimal,
                                        ByVal VlJuros As Decimal,
                                        ByRef ListRecebimentoVO As List(Of Comum.RecebimentoVO),
                                        ByRef ListCartaFreteBO As List(Of CartaFreteBO)) As Boolean

      Dim _retorno As Boolean = True
      ' Built over BDados before the scope opens. It reaches the database only when _consultar
      ' runs inside the scope below.
      Dim _contaAReceberBO As New ContaAReceberBO(BDados)
      ' Holds the number returned by the last CartaFreteBO saved below. With an empty
      ' ListCartaFreteBO it stays 0, the Integer default.
      Dim _cdSequencialCartaFrete As Integer
      ' Number of the receipt handled in the current loop pass: either the Integer returned by
      ' _incluir or the number the VO already carried.
      Dim _noRecebimento As Integer

      Try
         Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
            ' The connection is opened only after the scope exists, so every write below runs
            ' within this one transaction.
            BDados.AbrirConexao()

            'atualiza conta a receber
            With _contaAReceberBO
               .CdPessoaUsuaria = CdPessoaUsuaria
               .CdContaAReceber = CdContaAReceber
               ' Called after the two keys are set and before any value changes, so the arithmetic
               ' below starts from the values it loads.
               ._consultar()
               .VlAcrPag = VlJuros
               ' VlComJuros is the amount plus interest: 100 received with 5 of interest gives
               ' 105. VlAcrPag and VlPagamentos are overwritten with this payment's interest and
               ' amount, not added to earlier values.
               .VlComJuros = VlRecebimento + VlJuros
               ' The balance falls by the amount without interest: a balance of 150 and a payment
               ' of 100 leave 50.
               .VlSaldo = .VlSaldo - VlRecebimento
               .VlPagamentos = VlRecebimento
               ' Only an exact zero marks the account fully paid. Any other result, including a
               ' negative one such as 150 - 200 = -50, marks it partially paid.
               If .VlSaldo = 0 Then
                  .NoSituacaoPagamento = Comum.Enumerador.TipoSituacaoPagamento.PagoTotalmente
               Else
                  .NoSituacaoPagamento = Comum.Enumerador.TipoSituacaoPagamento.PagoParcialmente
               End If
               ' The receivable is written before any receipt. A failure in a later receipt still
               ' rolls this change back, because it is in the same scope.
               ._alterar()
            End With
            ' Each carta frete gets today's date as billing, due and inclusion date and is set to
            ' Liberada before _salvar. All of them run over BDados after DefinirBDados.
            For Each _CartaFreteBO In ListCartaFreteBO
               With _CartaFreteBO
                  .DefinirBDados(BDados)
                  .DtFaturamento = Date.Parse(Now.Date)
                  .DtVencimento = Date.Parse(Now.Date)
                  .DtInclusao = Date.Parse(Now.Date)
                  .NoSituacaoCartaFrete = BriviLio.Valor.Comum.Enumerador.TipoSituacaoCartaFrete.Liberada
                  ' Each _salvar result overwrites the previous one. With two cartas, only the
                  ' second number reaches the receipts below.
                  _cdSequencialCartaFrete = ._salvar
               End With
            Next

            For Each _RecebimentoVO In ListRecebimentoVO
               ' A new BO is built for every VO, even one that names an existing receipt, because
               ' the field copy below happens before the insert-or-reload decision.
               Dim _RecebimentoBO = New RecebimentoBO(BDados)
               With _RecebimentoBO
                  .CdPessoaUsuaria = CdPessoaUsuaria
                  .NoRecebimento = _RecebimentoVO.NoRecebimento
                  .TpDocDebito = Comum.Enumerador.TipoDocumento.Recebimento
                  .CdTipoRecebimento = _RecebimentoVO.CdTipoRecebimento

                  ' For a cheque troco type, the NoLanCcBancaria is looked up from the cheque's
                  ' bank, agency, account and document id and stored on the receipt. Other types
                  ' leave that field as the new BO has it.
                  If _tipoRecebimentoBP._verificarSeTipoRecebimentoEChequeTroco(CdPessoaUsuaria, _RecebimentoVO.CdTipoRecebimento) Then
                     ' This ChequeTrocoBO is used only for the lookup. A second one is built
                     ' further down to mark the cheque as used.
                     Dim _ChequeTrocoBO = New ChequeTrocoBO(BDados)
                     .NoLanCcBancaria = _ChequeTrocoBO._obterNoLanCcBancariaDoChequeTroco(CdPessoaUsuaria, _RecebimentoVO.CdBanco, _RecebimentoVO.CdAgencia, _RecebimentoVO.CdConta, _RecebimentoVO.NmIdDocumentoRec)
                  End If

                  .CdBancoRec = _RecebimentoVO.CdBanco
                  .CdAgenciaRec = _RecebimentoVO.CdAgencia
                  .CdContaRec = _RecebimentoVO.CdConta
                  ' RetirarMarcadores is applied to the CMC7 line before it is stored, so the
                  ' saved value is the cleaned text, not the raw reading.
                  .CdCmc7Rec = BriviLio.Valor.Comum.ValidarCampo.RetirarMarcadores(_RecebimentoVO.CdCmc7)
                  .CdCgcCpf0 = _RecebimentoVO.CdCgcCpf0
                  .CdCgcCpf1 = _RecebimentoVO.CdCgcCpf1
                  .CdTipo0 = _RecebimentoVO.CdTipo0
                  .CdTipo1 = _RecebimentoVO.CdTipo1
                  .NmIdDocumentoRec = _RecebimentoVO.NmIdDocumentoRec
                  .DsAutorizacao = _RecebimentoVO.DsAutorizacao
                  .VlRecebimento = _RecebimentoVO.VlRecebimento
                  ' The amortized amount equals the amount received, and the launch date equals
                  ' the receipt date.
                  .VlAmortizacao = _RecebimentoVO.VlRecebimento
                  .DtRecebimento = _RecebimentoVO.DtRecebimento
                  .DtLancamento = _RecebimentoVO.DtRecebimento
                  .CdCaixa = CdCaixa
                  .CdContaAReceber = CdContaAReceber
                  ' The whole VlJuros argument is copied onto every receipt of the list: with two
                  ' receipts and 5 of interest, each row stores 5.
                  .VlJurosRec = VlJuros
                  ' Only types that TipoRecebimentoBP reports as carta frete get
                  ' _cdSequencialCartaFrete. All other types are set to 0.
                  If _tipoRecebimentoBP._verificarSeTipoRecebimentoECartaFrete(CdPessoaUsuaria, .CdTipoRecebimento) Then
                     .CdSequencialCartaFrete = _cdSequencialCartaFrete
                  Else
                     .CdSequencialCartaFrete = 0
                  End If

                  ' For an Integer, "= Nothing" tests for 0. A VO without a number is inserted,
                  ' while a VO with a number refers to an existing receipt.
                  If _RecebimentoVO.NoRecebimento = Nothing Then
                     .NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluindo
                     ' NoEdicaoObjeto is set to Incluindo just before _incluir, and the Integer it
                     ' returns is kept for the haver link here and the TEF link further down.
                     _noRecebimento = ._incluir
                     ' A haver recebido type consumes an existing haver. The haver is loaded by
                     ' the VO's CdHaver, marked liquidated, and given this receipt's number as
                     ' NoRecebimentoRecebido.
                     If _tipoRecebimentoBP._verificarSeTipoRecebimentoEHaverRecebido(CdPessoaUsuaria, _RecebimentoVO.CdTipoRecebimento) Then
                        Dim _HaverBP = New HaverBO(BDados)
                        With _HaverBP
                           .DefinirBDados(BDados)
                           ' The haver keys come from the VO's CdPessoaUsuaria, not from the
                           ' method's CdPessoaUsuaria argument.
                           .CdPessoaUsuaria = _RecebimentoVO.CdPessoaUsuaria
                           .CdHaver = _RecebimentoVO.CdHaver
                           ._consultar()
                           .NoRecebimentoRecebido = _noRecebimento

                           .IcHaverLiquidado = True
                           .DsHaver = "HAVER RECEBIDO NO PDV"
                           ._alterar()
                        End With
                     ElseIf _tipoRecebimentoBP._verificarSeTipoRecebimentoEHaverEmitido(CdPessoaUsuaria, _RecebimentoVO.CdTipoRecebimento) Then
                        Dim _HaverBP = New HaverBO(BDados)
                        With _HaverBP
                           .DefinirBDados(BDados)
                           .CdPessoaUsuaria = _RecebimentoVO.CdPessoaUsuaria
                           .CdHaver = Nothing
                           .VlHaver = _RecebimentoVO.VlRecebimento * -1
                           .DtHaver = _RecebimentoVO.DtRecebimento
                           .NoRecebimentoEmitido = _noRecebimento
                           .IcHaverLiquidado = False
                           .DsHaver = "HAVER EMITIDO NO PDV"
                           ._incluir()
                        End With
                     End If
                  Else
                     ' For an existing receipt, _consultar is called on the freshly filled BO and
                     ' no insert happens. Both haver branches are skipped as well.
                     _noRecebimento = _RecebimentoVO.NoRecebimento
                     ._consultar()
                  End If
               End With

               'Atualiza o estado do cheque para utilizado.
               If _tipoRecebimentoBP._verificarSeTipoRecebimentoEChequeTroco(_RecebimentoBO.CdPessoaUsuaria, _RecebimentoBO.CdTipoRecebimento) Then
                  Dim _ChequeTrocoBO = New ChequeTrocoBO(BDados)
                  With _ChequeTrocoBO
                     .CdPessoaUsuaria = CdPessoaUsuaria
                     .CdBanco = _RecebimentoVO.CdBanco
                     .CdAgencia = _RecebimentoVO.CdAgencia
                     .CdConta = _RecebimentoVO.CdConta
                     .IdLancamento = _RecebimentoVO.NmIdDocumentoRec
                     ' The cheque is found by bank, agency, account, and its document id used as
                     ' IdLancamento. It is then marked Utilizado and linked to the receipt.
                     ._consultar()
                     .NoRecebimentoTroco = _RecebimentoBO.NoRecebimento
                     .NoEstado = Comum.Enumerador.TipoEstadoChequeTroco.Utilizado
                     .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Consultando
                     ._alterar()
                  End With

                  'Salva o Estado do Histórico do Cheque Troco.
                  Dim _HistoricoChequeTrocoBO = New HistoricoChequeTrocoBO(BDados)
                  ' If the returned history record has NoSequenciaHistoricoChequeTroco equal to 3,
                  ' the new entry is written as 4, with state Utilizado and the current time.
                  _HistoricoChequeTrocoBO = _HistoricoChequeTrocoBO._consultar(_ChequeTrocoBO.CdPessoaUsuaria, _ChequeTrocoBO.NoLanCcBancaria)
                  With _HistoricoChequeTrocoBO
                     .NoSequenciaHistoricoChequeTroco += 1
                     .NoHistoricoChequeTroco = BriviLio.Valor.Comum.Enumerador.TipoEstadoChequeTroco.Utilizado
                     .DtHistoricoChequeTroco = Now
                     ' The text combines Contexto's current funcionário code, the caixa opening
                     ' date formatted as dd/MM/yyyy, and Contexto.NoSequencial.
                     .DsHistoricoChequeTroco = "TROCO CAIXA FUNCIONÁRIO:" & Contexto.UsuarioBO.CdFuncionario & ", ABERTO EM:" & Format(Contexto.DtCaixa, "dd/MM/yyyy") & ", SEQUENCIA:" & Contexto.NoSequencial
                     ._incluir()
                  End With
               End If
               ' Type codes 196 and 197 are matched by number here. For them, the TransacaoTEFBO
               ' named by the VO's NoTransacaoTEF is loaded and linked to this receipt and
               ' receivable; NoIdentificacao is also set to the receipt number.
               If (_RecebimentoVO.CdTipoRecebimento = 196 OrElse _RecebimentoVO.CdTipoRecebimento = 197) Then
                  Dim _TransacaoTEFBP = New TransacaoTEFBO(BDados)
                  With _TransacaoTEFBP
                     .CdPessoaUsuaria = _RecebimentoVO.CdPessoaUsuaria
                     .NoTransacaoTEF = _RecebimentoVO.NoTransacaoTEF
                     ._consultar()
                     .NoIdentificacao = _noRecebimento
                     .NoRecebimento = _noRecebimento
                     .CdContaAReceber = CdContaAReceber
                     ._alterar()
                  End With
               End If
            Next
            ' Reached only after every VO has been processed. Otherwise disposing the scope at End
            ' Using aborts the transaction, receivable update included.
            ts.Complete()
         End Using
      Catch ex As Exception
         _retorno = False
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try

      Return _retorno
   End Function

   ''' <summary>
   ''' Opens the connection, has the data layer change one receipt's type by user and receipt
   ''' number, and closes it. Unlike the AlterarRecebimento methods, it makes no type checks, writes
   ''' no ajuste receipt and uses no TransactionScope.
   ''' </summary>
   Public Sub MudarTipoRecebimento(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoRecebimento As Integer, ByVal NoRecebimento As Integer)
      Try
         BDados.AbrirConexao()
         _mudarTipoRecebimento(CdPessoaUsuaria, CdTipoRecebimento, NoRecebimento)
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Sub


   ''' <summary>
   ''' Método responsável por retornar uma lista de Recebimentos ainda não Sangrados do caixa referente ao Grupo do Tipo de Recebimento passado como parametro.
   ''' </summary>
   Public Function ConsultarRecebimentosNaoSangradosDoCaixa(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal CdTipoRecebimento As Integer) As List(Of RecebimentoBO)
      ' Filters by user, caixa and receipt type. Rows are mapped like Consultar's core columns up
      ' to No_Transacao, plus Ds_Autorizacao, Cd_CaixaOrigem and Vl_Tarifa. Name, card, note,
      ' group, checksum and Ic_Sincronizado fields are left unset.
      Dim RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL
      Dim dbDataReader As DbDataReader = Nothing
      Dim _listRecebimentoBO As New List(Of RecebimentoBO)

      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

         dbDataReader = RecebimentoDAL._consultarRecebimentosNaoSangradosDoCaixa(BDados, CdPessoaUsuaria, CdCaixa, CdTipoRecebimento)
         While dbDataReader.Read
            Dim _RecebimentoBO = New RecebimentoBO(BDados)
            With _RecebimentoBO
               If Not dbDataReader.Item("Cd_AgenciaRec") Is DBNull.Value Then
                  .CdAgenciaRec = CType(dbDataReader.Item("Cd_AgenciaRec"), Integer)
               Else
                  .CdAgenciaRec = 0
               End If
               If Not dbDataReader.Item("Cd_BancoRec") Is DBNull.Value Then
                  .CdBancoRec = CType(dbDataReader.Item("Cd_BancoRec"), Integer)
               Else
                  .CdBancoRec = 0
               End If
               If Not dbDataReader.Item("Cd_Caixa") Is DBNull.Value Then
                  .CdCaixa = CType(dbDataReader.Item("Cd_Caixa"), Integer)
               Else
                  .CdCaixa = 0
               End If
               If Not dbDataReader.Item("Cd_CgcCpf0") Is DBNull.Value Then
                  .CdCgcCpf0 = CType(dbDataReader.Item("Cd_CgcCpf0"), String)
               Else
                  .CdCgcCpf0 = String.Empty
               End If
               If Not dbDataReader.Item("Cd_CgcCpf1") Is DBNull.Value Then
                  .CdCgcCpf1 = CType(dbDataReader.Item("Cd_CgcCpf1"), String)
               Else
                  .CdCgcCpf1 = String.Empty
               End If
               If Not dbDataReader.Item("Cd_Cmc7Rec") Is DBNull.Value Then
                  .CdCmc7Rec = CType(dbDataReader.Item("Cd_Cmc7Rec"), String)
               Else
                  .CdCmc7Rec = String.Empty
               End If
               If Not dbDataReader.Item("Cd_ContaAReceber") Is DBNull.Value Then
                  .CdContaAReceber = CType(dbDataReader.Item("Cd_ContaAReceber"), Integer)
               Else
                  .CdContaAReceber = 0
               End If
               If Not dbDataReader.Item("Cd_ContaRec") Is DBNull.Value Then
                  .CdContaRec = CType(dbDataReader.Item("Cd_ContaRec"), String)
               Else
                  .CdContaRec = String.Empty
               End If
               If Not dbDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                  .CdPessoaUsuaria = CType(dbDataReader.Item("Cd_PessoaUsuaria"), Integer)
               Else
                  .CdPessoaUsuaria = 0
               End If
               If Not dbDataReader.Item("Cd_SequencialCartaFrete") Is DBNull.Value Then
                  .CdSequencialCartaFrete = CType(dbDataReader.Item("Cd_SequencialCartaFrete"), Integer)
               Else
                  .CdSequencialCartaFrete = 0
               End If
               If Not dbDataReader.Item("Cd_Tipo0") Is DBNull.Value Then
                  .CdTipo0 = CType(dbDataReader.Item("Cd_Tipo0"), Integer)
               Else
                  .CdTipo0 = 0
               End If
               If Not dbDataReader.Item("Cd_Tipo1") Is DBNull.Value Then
                  .CdTipo1 = CType(dbDataReader.Item("Cd_Tipo1"), Integer)
               Else
                  .CdTipo1 = 0
               End If
               If Not dbDataReader.Item("Cd_TipoRecebimento") Is DBNull.Value Then
                  .CdTipoRecebimento = CType(dbDataReader.Item("Cd_TipoRecebimento"), Integer)
               Else
                  .CdTipoRecebimento = 0
               End If
               If Not dbDataReader.Item("Dt_Lancamento") Is DBNull.Value Then
                  .DtLancamento = CType(dbDataReader.Item("Dt_Lancamento"), Date)
               Else
                  .DtLancamento = Nothing
               End If
               If Not dbDataReader.Item("Dt_Recebimento") Is DBNull.Value Then
                  .DtRecebimento = CType(dbDataReader.Item("Dt_Recebimento"), Date)
               Else
                  .DtRecebimento = Nothing
               End If
               If Not dbDataReader.Item("Ic_AjusteTipoRecebimento") Is DBNull.Value Then
                  .IcAjusteTipoRecebimento = CType(dbDataReader.Item("Ic_AjusteTipoRecebimento"), Boolean)
               Else
                  .IcAjusteTipoRecebimento = False
               End If
               If Not dbDataReader.Item("Ic_Depositado") Is DBNull.Value Then
                  .IcDepositado = CType(dbDataReader.Item("Ic_Depositado"), Boolean)
               Else
                  .IcDepositado = False
               End If
               If Not dbDataReader.Item("Ic_Recebido") Is DBNull.Value Then
                  .IcRecebido = CType(dbDataReader.Item("Ic_Recebido"), Boolean)
               Else
                  .IcRecebido = False
               End If
               If Not dbDataReader.Item("Ic_Suprimento") Is DBNull.Value Then
                  .IcSuprimento = CType(dbDataReader.Item("Ic_Suprimento"), Boolean)
               Else
                  .IcSuprimento = False
               End If
               If Not dbDataReader.Item("Nm_IdDocumentoRec") Is DBNull.Value Then
                  .NmIdDocumentoRec = CType(dbDataReader.Item("Nm_IdDocumentoRec"), String)
               Else
                  .NmIdDocumentoRec = String.Empty
               End If
               If Not dbDataReader.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                  .NoLancamentoCaixaGeral = CType(dbDataReader.Item("No_LancamentoCaixaGeral"), Integer)
               Else
                  .NoLancamentoCaixaGeral = 0
               End If
               If Not dbDataReader.Item("No_LanCcBancaria") Is DBNull.Value Then
                  .NoLanCcBancaria = CType(dbDataReader.Item("No_LanCcBancaria"), Integer)
               Else
                  .NoLanCcBancaria = 0
               End If
               If Not dbDataReader.Item("No_Recebimento") Is DBNull.Value Then
                  .NoRecebimento = CType(dbDataReader.Item("No_Recebimento"), Integer)
               Else
                  .NoRecebimento = 0
               End If
               ' NoSangria is still mapped here, so a caller can confirm the value the data layer
               ' returned for each row.
               If Not dbDataReader.Item("No_Sangria") Is DBNull.Value Then
                  .NoSangria = CType(dbDataReader.Item("No_Sangria"), Integer)
               Else
                  .NoSangria = 0
               End If
               If Not dbDataReader.Item("Qt_DiasAtraso") Is DBNull.Value Then
                  .QtDiasAtraso = CType(dbDataReader.Item("Qt_DiasAtraso"), Integer)
               Else
                  .QtDiasAtraso = 0
               End If
               If Not dbDataReader.Item("Tp_DocDebito") Is DBNull.Value Then
                  .TpDocDebito = CType(dbDataReader.Item("Tp_DocDebito"), Byte)
               Else
                  .TpDocDebito = 0
               End If
               If Not dbDataReader.Item("Tp_Operacao") Is DBNull.Value Then
                  .TpOperacao = CType(dbDataReader.Item("Tp_Operacao"), Byte)
               Else
                  .TpOperacao = 0
               End If
               If Not dbDataReader.Item("Tx_MoraRec") Is DBNull.Value Then
                  .TxMoraRec = CType(dbDataReader.Item("Tx_MoraRec"), Decimal)
               Else
                  .TxMoraRec = 0.0
               End If
               If Not dbDataReader.Item("Vl_Amortizacao") Is DBNull.Value Then
                  .VlAmortizacao = CType(dbDataReader.Item("Vl_Amortizacao"), Decimal)
               Else
                  .VlAmortizacao = 0.0
               End If
               If Not dbDataReader.Item("Vl_JurosRec") Is DBNull.Value Then
                  .VlJurosRec = CType(dbDataReader.Item("Vl_JurosRec"), Decimal)
               Else
                  .VlJurosRec = 0.0
               End If
               If Not dbDataReader.Item("Vl_Recebimento") Is DBNull.Value Then
                  .VlRecebimento = CType(dbDataReader.Item("Vl_Recebimento"), Decimal)
               Else
                  .VlRecebimento = 0.0
               End If
               If Not dbDataReader.Item("Ds_Autorizacao") Is DBNull.Value Then
                  .DsAutorizacao = CType(dbDataReader.Item("Ds_Autorizacao"), String)
               Else
                  .DsAutorizacao = String.Empty
               End If
               If Not dbDataReader.Item("Cd_CaixaOrigem") Is DBNull.Value Then
                  .CdCaixaOrigem = CType(dbDataReader.Item("Cd_CaixaOrigem"), Integer)
               Else
                  .CdCaixaOrigem = 0
               End If
               If Not dbDataReader.Item("Vl_Tarifa") Is DBNull.Value Then
                  .VlTarifa = CType(dbDataReader.Item("Vl_Tarifa"), Decimal)
               Else
                  .VlTarifa = 0
               End If
               If Not dbDataReader.Item("No_Transacao") Is DBNull.Value Then
                  .NoTransacao = CType(dbDataReader.Item("No_Transacao"), Long)
               Else
                  .NoTransacao = 0
               End If

            End With
            _listRecebimentoBO.Add(_RecebimentoBO)
         End While
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
         If dbDataReader IsNot Nothing Then dbDataReader.Close()
      End Try

      Return _listRecebimentoBO
   End Function


   ''' <summary>
   ''' Inserts one receipt with type code 197 and an amount and amortization of 0.1, using today's
   ''' date as receipt and launch date, document type NotaFiscal, and DsDescricao stored in
   ''' DsAutorizacao. Returns the Integer from _incluir. There is no permission check and no
   ''' TransactionScope, so the insert stands alone unless the caller already has an ambient
   ''' transaction.
   ''' </summary>
   Public Function InluirRecebimentoDoPreAbastecimento(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal DsDescricao As String) As Integer
      Dim _NoRecebimentoGerado As Integer = 0

      Try
         BDados.AbrirConexao()

         Dim _RecebimentoBO = New RecebimentoBO(BDados)
         With _RecebimentoBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            ' Assigning Nothing gives 0, the same value that ReceberContaAReceber tests to choose
            ' the insert path.
            .NoRecebimento = Nothing
            .TpDocDebito = Comum.Enumerador.TipoDocumento.NotaFiscal
            .CdTipoRecebimento = 197
            .DsAutorizacao = DsDescricao
            .VlRecebimento = 0.1D
            .VlAmortizacao = 0.1D
            .DtRecebimento = Now.Date
            .DtLancamento = Now.Date
            .CdCaixa = CdCaixa
            .NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluindo
            _NoRecebimentoGerado = ._incluir()
         End With

      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try

      Return _NoRecebimentoGerado
   End Function

   ''' <summary>
   ''' Opens the connection around the Friend check and returns the data layer's Integer exactly as
   ''' received.
   ''' </summary>
   Public Function VerificarSeJaHouveSangriaDoRecebimentoDaNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Integer

      Try
         BDados.AbrirConexao()

         Return _verificarSeJaHouveSangriaDoRecebimentoDaNotaSaida(CdPessoaUsuaria, CdTipoNF, NoNota)

      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Function

   ''' <summary>
   ''' The DAL object is created before Try, so a factory failure throws before any connection is
   ''' opened. The Boolean comes straight from the data layer.
   ''' </summary>
   Public Function VerificarSeRecebimentoETransacaoTEF(ByVal CdPessoaUsuaria As Integer, ByVal NoRecebimento As Integer) As Boolean
      Dim _RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()
      Try
         BDados.AbrirConexao()

         Return _RecebimentoDAL._verificarSeRecebimentoETransacaoTEF(BDados, CdPessoaUsuaria, NoRecebimento)
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Function

   ''' <summary>
   ''' Replaces the payment data of a receipt linked to a note. It first checks the requested type
   ''' against a list of refused kinds on a plain connection. Then, inside one RequiresNew
   ''' transaction, it saves the carta frete when the new type uses one, inserts a Dinheiro ajuste
   ''' receipt for any change in amount, rewrites the old receipt with the new values, and marks the
   ''' carta frete Liberada.
   ''' </summary>
   Public Sub AlterarRecebimentoOrigemVendaNfce(ByVal RecebimentoBO As RecebimentoBO, ByVal CartaFreteBO As CartaFreteBO)
      Dim _RecebimentoBOAntigo As New RecebimentoBO(BDados)
      Dim _RecebimentoBONovo As New RecebimentoBO(BDados)
      Dim _RecebimentoNotaSaidaBO As New RecebimentoNotaSaidaBO(BDados)
      Dim _TipoRecebimentoBO As New TipoRecebimentoBO(BDados)
      Dim _VlDiferenca As Decimal

      Try
         BDados.AbrirConexao()
         With _RecebimentoBOAntigo
            .CdPessoaUsuaria = RecebimentoBO.CdPessoaUsuaria
            .NoRecebimento = RecebimentoBO.NoRecebimento
            ' The stored receipt is loaded by the caller's keys, so _RecebimentoBOAntigo still
            ' holds the old amount that _VlDiferenca uses below.
            ._consultar()
         End With
         With _RecebimentoNotaSaidaBO
            .CdPessoaUsuaria = RecebimentoBO.CdPessoaUsuaria
            .NoRecebimento = RecebimentoBO.NoRecebimento
            ' The note link of the old receipt supplies the CdTipoNF and NoNota that the ajuste
            ' receipt is attached to.
            ._consultar()
         End With
         ' The checks that follow test the requested type, not the receipt's current type. A
         ' failing check throws a plain Exception, Finally closes the connection, and nothing has
         ' been written yet.
         _TipoRecebimentoBO = _tipoRecebimentoBP.Obter(RecebimentoBO.CdPessoaUsuaria, RecebimentoBO.CdTipoRecebimento)
         With _TipoRecebimentoBO
            If .FleChequeTroco Then
               Throw New Exception("Não é permitido alterar recebimento para 'Cheque Troco'")
            End If
            ' Any authorization mode other than Nao is refused, and the message names that type.
            If .CdModoAutorizacaoRecebimento <> Comum.Enumerador.TipoModoAutorizacaoRecebimento.Nao Then
               Throw New Exception("Não é permitido alterar recebimento para " & .NmTipoRecebimento.ToString)
            End If
            If .FleValeTrocoCartaFrete Then
               Throw New Exception("Não é permitido alterar recebimento para 'Vale Troco'")
            End If
            If .IceGeradoDeTefOuTecban Then
               Throw New Exception("Não é permitido alterar recebimento para TEF ou TECBAN")
            End If
            If .IcEHaverEmitido Then
               Throw New Exception("Não é permitido alterar recebimento para 'Haver Emitido'")
            End If
            If .IcEHaverRecebido Then
               Throw New Exception("Não é permitido alterar recebimento para 'Haver Recebido'")
            End If
         End With
         ' Closed between the checks and the writes so it can be opened again inside the
         ' TransactionScope below.
         BDados.FecharConexao()
         ' Positive when the amount goes down: old 100 and new 80 give 20; old 80 and new 100 give
         ' -20. A difference of zero inserts no ajuste receipt.
         _VlDiferenca = _RecebimentoBOAntigo.VlRecebimento - RecebimentoBO.VlRecebimento
         Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
            BDados.AbrirConexao()
            ' The carta frete is written before the receipt so its CdSequencialCartaFrete can be
            ' copied into the receipt. A sequence equal to Nothing leads to _incluir, any other
            ' value to _alterar.
            If _TipoRecebimentoBO.FleCartaFrete Then
               With CartaFreteBO
                  .CdCaixa = RecebimentoBO.CdCaixa
                  .VerificarFaturamentoEVencimento(Now.Date)
                  If .CdSequencialCartaFrete = Nothing Then
                     ._incluir()
                  Else
                     ._alterar()
                  End If
               End With
            End If
            If _VlDiferenca <> 0 Then
               With _RecebimentoBONovo
                  ' The ajuste uses the Dinheiro internal type, document id AJUSTE, a Credito
                  ' operation, today's dates, zero interest and IcAjusteTipoRecebimento True, on
                  ' the same caixa and note as the edited receipt. A receipt changed from 100 to
                  ' 80 therefore gets an ajuste of 20.
                  .CdPessoaUsuaria = RecebimentoBO.CdPessoaUsuaria
                  .TpDocDebito = Comum.Enumerador.TipoDocumento.NotaFiscal
                  ' Coupon, printer and sangria are cleared, so the ajuste is not attached to any
                  ' of them.
                  .NoCupomFiscal = Nothing
                  .NoImpressora = Nothing
                  .CdTipoNF = _RecebimentoNotaSaidaBO.CdTipoNF
                  .NoNota = _RecebimentoNotaSaidaBO.NoNota
                  .CdTipoRecebimento = BriviLio.Valor.Comum.Enumerador.TipoInterno.Dinheiro
                  .NmIdDocumentoRec = "AJUSTE"
                  .TpOperacao = Comum.Enumerador.TipoDebitoCredito.Credito
                  .DtRecebimento = Now.Date
                  .VlRecebimento = _VlDiferenca
                  .QtDiasAtraso = 0
                  .VlAmortizacao = _VlDiferenca
                  .VlJurosRec = 0.0
                  .TxMoraRec = 0.0
                  .DtLancamento = Now.Date
                  .CdCaixa = RecebimentoBO.CdCaixa
                  .NoSangria = Nothing
                  .IcAjusteTipoRecebimento = True
                  ._incluir()
               End With
            End If
            With _RecebimentoBOAntigo
               ' Amount and amortization take the new value and interest is zeroed, so the edited
               ' receipt keeps no interest share even if it had one before.
               .VlRecebimento = RecebimentoBO.VlRecebimento
               .VlAmortizacao = RecebimentoBO.VlRecebimento
               .VlJurosRec = 0.0

               ' CdTipoRecebimento is replaced before _obterTipoRecebimento is called, so that
               ' call runs on the new type when deciding whether to copy the carta frete sequence.
               .CdTipoRecebimento = RecebimentoBO.CdTipoRecebimento
               If _RecebimentoBOAntigo._obterTipoRecebimento.FleCartaFrete Then
                  .CdSequencialCartaFrete = CartaFreteBO.CdSequencialCartaFrete
               End If
               .CdCmc7Rec = RecebimentoBO.CdCmc7Rec
               .CdBancoRec = RecebimentoBO.CdBancoRec
               .CdAgenciaRec = RecebimentoBO.CdAgenciaRec
               .CdContaRec = RecebimentoBO.CdContaRec
               .NmIdDocumentoRec = RecebimentoBO.NmIdDocumentoRec
               .DsAutorizacao = RecebimentoBO.DsAutorizacao
               .NoTransacao = RecebimentoBO.NoTransacao
               .DtRecebimento = RecebimentoBO.DtRecebimento
               .VlRecebimento = RecebimentoBO.VlRecebimento
               .TpOperacao = RecebimentoBO.TpOperacao
               .DtLancamento = RecebimentoBO.DtLancamento
               .CdTipo0 = RecebimentoBO.CdTipo0
               .CdCgcCpf0 = RecebimentoBO.CdCgcCpf0
               .CdTipo1 = RecebimentoBO.CdTipo1
               .CdCgcCpf1 = RecebimentoBO.CdCgcCpf1
               ' For a type without carta frete, any carta frete link still on the old receipt is
               ' cleared before the update.
               If Not _TipoRecebimentoBO.FleCartaFrete Then
                  .CdSequencialCartaFrete = Nothing
               End If
               ._alterar()
            End With
            ' Once the receipt points at the carta frete, the carta frete's situation is set to
            ' Liberada and saved again inside the same transaction.
            If _TipoRecebimentoBO.FleCartaFrete Then
               With CartaFreteBO
                  .NoSituacaoCartaFrete = BriviLio.Valor.Comum.Enumerador.TipoSituacaoCartaFrete.Liberada
                  ._salvar()
               End With
            End If
            ts.Complete()
         End Using
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Sub
   ''' <summary>
   ''' Edits a receipt that settles a receivable. Unlike the note variant, it checks the receipt's
   ''' current type and deposit state rather than the requested type, writes no ajuste receipt, and
   ''' ends by loading and saving the receivable inside the same transaction. Checks and the type
   ''' lookup run in a first Try that only closes the connection; the writes run in a second Try
   ''' inside a RequiresNew scope.
   ''' </summary>
   Public Sub AlterarRecebimentoOrigemContaAReceber(ByVal RecebimentoBO As RecebimentoBO, ByVal CartaFreteBO As CartaFreteBO)
      Dim _RecebimentoBOAntigo As New RecebimentoBO(BDados)
      Dim _ContaAReceberBO As New ContaAReceberBO(BDados)
      Dim _TipoRecebimentoBO As New TipoRecebimentoBO(BDados)
      Dim _LanCcBancariaBO As New LanCcBancariaBO(BDados)
      Dim _LanCaixaGeralBO As New LanCaixaGeralBO(BDados)

      Try
      BDados.AbrirConexao()
      With _RecebimentoBOAntigo
         .CdPessoaUsuaria = RecebimentoBO.CdPessoaUsuaria
         .NoRecebimento = RecebimentoBO.NoRecebimento
         ' After the load, _obterTipoRecebimento is called again for each check. Every refusal
         ' throws a plain Exception before any write.
         ._consultar()
         If ._obterTipoRecebimento.FleChequeTroco Then
            Throw New Exception("Não é permitido alterar recebimento em 'Cheque Troco'")
         End If
         If ._obterTipoRecebimento.CdModoAutorizacaoRecebimento <> Comum.Enumerador.TipoModoAutorizacaoRecebimento.Nao Then
            Throw New Exception("Não é permitido alterar recebimento " & ._obterTipoRecebimento.NmTipoRecebimento.ToString)
         End If
         If ._obterTipoRecebimento.FleValeTrocoCartaFrete Then
            Throw New Exception("Não é permitido alterar recebimento Vale Troco")
         End If
         If ._obterTipoRecebimento.IcEHaverEmitido Then
            Throw New Exception("Não é permitido alterar recebimento Haver")
         End If
         If ._obterTipoRecebimento.IcEHaverRecebido Then
            Throw New Exception("Não é permitido alterar recebimento Haver")
         End If
         If ._obterTipoRecebimento.IceGeradoDeTefOuTecban Then
            Throw New Exception("Não é permitido alterar recebimento TEF ou TECBAN")
         End If
         ' A cheque receipt is refused only when IcDepositado is True. An undeposited cheque
         ' receipt can still be changed.
         If ._obterTipoRecebimento.FleCheque Then
            If .IcDepositado Then
               Throw New Exception("Não é permitido alterar recebimento de cheque depositado")
            End If
         End If
      End With
      ' Called while BDados is still open from the start of this first Try, and before Finally
      ' closes it.
      _TipoRecebimentoBO = _tipoRecebimentoBP._obter(RecebimentoBO.CdPessoaUsuaria, RecebimentoBO.CdTipoRecebimento)
      Finally
         ' This first Try has no Catch. A refusal propagates right after the connection closes,
         ' and the second Try never starts.
         BDados.FecharConexao()
      End Try
      Try
         Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
            BDados.AbrirConexao()
            If _TipoRecebimentoBO.FleCartaFrete Then
               With CartaFreteBO
                  .CdCaixa = RecebimentoBO.CdCaixa
                  ' Saved once before the receipt update, so its sequence exists to be copied, and
                  ' saved again after the update once its situation is Liberada.
                  ._salvar()
               End With
            End If
            ' Same field copy as the note variant, except that VlJurosRec keeps its stored value
            ' here instead of being zeroed.
            With _RecebimentoBOAntigo
               .VlRecebimento = RecebimentoBO.VlRecebimento
               .VlAmortizacao = RecebimentoBO.VlRecebimento
               .CdTipoRecebimento = RecebimentoBO.CdTipoRecebimento
               If ._obterTipoRecebimento.FleCartaFrete Then
                  .CdSequencialCartaFrete = CartaFreteBO.CdSequencialCartaFrete
               End If
               .CdCmc7Rec = RecebimentoBO.CdCmc7Rec
               .CdBancoRec = RecebimentoBO.CdBancoRec
               .CdAgenciaRec = RecebimentoBO.CdAgenciaRec
               .CdContaRec = RecebimentoBO.CdContaRec
               .NmIdDocumentoRec = RecebimentoBO.NmIdDocumentoRec
               .NoTransacao = RecebimentoBO.NoTransacao
               .DtRecebimento = RecebimentoBO.DtRecebimento
               .VlRecebimento = RecebimentoBO.VlRecebimento
               .TpOperacao = RecebimentoBO.TpOperacao
               .DtLancamento = RecebimentoBO.DtLancamento
               .CdTipo0 = RecebimentoBO.CdTipo0
               .CdCgcCpf0 = RecebimentoBO.CdCgcCpf0
               .CdTipo1 = RecebimentoBO.CdTipo1
               .CdCgcCpf1 = RecebimentoBO.CdCgcCpf1
               .DsAutorizacao = RecebimentoBO.DsAutorizacao

               If Not _TipoRecebimentoBO.FleCartaFrete Then
                  .CdSequencialCartaFrete = Nothing
               End If
               ._alterar()
            End With
            If _TipoRecebimentoBO.FleCartaFrete Then
               With CartaFreteBO
                  .NoSituacaoCartaFrete = BriviLio.Valor.Comum.Enumerador.TipoSituacaoCartaFrete.Liberada
                  ._salvar()
               End With
            End If

            With _ContaAReceberBO
               .CdPessoaUsuaria = RecebimentoBO.CdPessoaUsuaria
               .CdContaAReceber = RecebimentoBO.CdContaAReceber
               ' The receivable is found through the caller's RecebimentoBO.CdContaAReceber and
               ' saved last. If its _salvar throws, the receipt and carta frete changes are
               ' aborted with it.
               ._consultar()
               ._salvar()
            End With
            ts.Complete()
         End Using
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Sub
   ''' <summary>
   ''' Removes the haver created by a receipt and turns that receipt into a Dinheiro receipt, all in
   ''' one RequiresNew transaction. A haver whose NoRecebimentoRecebido is above 0 has already been
   ''' consumed by another receipt, and the method then throws before deleting anything.
   ''' </summary>
   Public Sub ExcluirHaverEmitido(ByVal RecebimentoBO As RecebimentoBO)
      Try
         Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
            BDados.AbrirConexao()
            Dim _HaverBO As New HaverBO(BDados)
            With _HaverBO
               .CdPessoaUsuaria = RecebimentoBO.CdPessoaUsuaria
               .NoRecebimentoEmitido = RecebimentoBO.NoRecebimento
               ._consultar()
            End With
            ' Runs inside the scope but before any write, so throwing here leaves nothing to undo.
            If _HaverBO.NoRecebimentoRecebido > 0 Then
               Throw New Exception("Exclusão não permitida, esse Haver já foi utilizado")
            End If
            With _HaverBO
               .CdPessoaUsuaria = RecebimentoBO.CdPessoaUsuaria
               .NoRecebimentoEmitido = RecebimentoBO.NoRecebimento
               ' The delete uses the same user and emitting-receipt keys as the load above.
               ._excluir()
            End With
            With RecebimentoBO
               ' The caller's RecebimentoBO is changed in memory as well as in the database. If
               ' the scope later fails, the in-memory type still reads Dinheiro.
               .CdTipoRecebimento = Comum.Enumerador.TipoInterno.Dinheiro
               ._alterar()
            End With
            ts.Complete()
         End Using
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Sub
   ''' <summary>
   ''' Opens the connection, returns the data layer's Integer for one receipt, and closes it. No
   ''' permission check is made.
   ''' </summary>
   Public Function VerificarSeChequeJaFoiDepositado(ByVal CdPessoaUsuaria As Integer, ByVal NoRecebimento As Integer) As Integer
      Dim _RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()

      Try
         BDados.AbrirConexao()

         Return _RecebimentoDAL._verificarSeChequeJaFoiDepositado(BDados, CdPessoaUsuaria, NoRecebimento)
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Function
   ''' <summary>
   ''' Lists the cheque receipts the data layer ties to a CdDeposito, with bank, CMC7, CPF/CNPJ,
   ''' dates and amounts mapped. No permission check is made.
   ''' </summary>
   Public Function ConsultarChequeNoDeposito(ByVal CdPessoaUsuaria As Integer, ByVal CdDeposito As Integer) As List(Of RecebimentoBO)
      Dim RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL
      Dim dbDataReader As DbDataReader = Nothing
      Dim _listRecebimentoBO As New List(Of RecebimentoBO)

      Try
         BDados.AbrirConexao()

         dbDataReader = RecebimentoDAL._consultarChequeNoDeposito(BDados, CdPessoaUsuaria, CdDeposito)
         While dbDataReader.Read
            Dim _RecebimentoBO = New RecebimentoBO(BDados)
            With _RecebimentoBO
               If Not dbDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                  .CdPessoaUsuaria = CType(dbDataReader.Item("Cd_PessoaUsuaria"), Integer)
               Else
                  .CdPessoaUsuaria = 0
               End If
               If Not dbDataReader.Item("Nm_TipoRecebimento") Is DBNull.Value Then
                  .NmTipoRecebimento = CType(dbDataReader.Item("Nm_TipoRecebimento"), String)
               Else
                  .NmTipoRecebimento = String.Empty
               End If
               If Not dbDataReader.Item("No_Recebimento") Is DBNull.Value Then
                  .NoRecebimento = CType(dbDataReader.Item("No_Recebimento"), Integer)
               Else
                  .NoRecebimento = 0
               End If
               If Not dbDataReader.Item("Tp_DocDebito") Is DBNull.Value Then
                  .TpDocDebito = CType(dbDataReader.Item("Tp_DocDebito"), Byte)
               Else
                  .TpDocDebito = 0
               End If
               If Not dbDataReader.Item("Cd_TipoRecebimento") Is DBNull.Value Then
                  .CdTipoRecebimento = CType(dbDataReader.Item("Cd_TipoRecebimento"), Integer)
               Else
                  .CdTipoRecebimento = 0
               End If
               If Not dbDataReader.Item("Cd_Cmc7Rec") Is DBNull.Value Then
                  .CdCmc7Rec = CType(dbDataReader.Item("Cd_Cmc7Rec"), String)
               Else
                  .CdCmc7Rec = String.Empty
               End If
               If Not dbDataReader.Item("Cd_BancoRec") Is DBNull.Value Then
                  .CdBancoRec = CType(dbDataReader.Item("Cd_BancoRec"), Integer)
               Else
                  .CdBancoRec = 0
               End If
               If Not dbDataReader.Item("Cd_AgenciaRec") Is DBNull.Value Then
                  .CdAgenciaRec = CType(dbDataReader.Item("Cd_AgenciaRec"), Integer)
               Else
                  .CdAgenciaRec = 0
               End If
               If Not dbDataReader.Item("Cd_ContaRec") Is DBNull.Value Then
                  .CdContaRec = CType(dbDataReader.Item("Cd_ContaRec"), String)
               Else
                  .CdContaRec() = 0
               End If
               If Not dbDataReader.Item("Nm_IdDocumentoRec") Is DBNull.Value Then
                  .NmIdDocumentoRec = CType(dbDataReader.Item("Nm_IdDocumentoRec"), String)
               Else
                  .NmIdDocumentoRec = String.Empty
               End If
               If Not dbDataReader.Item("Tp_Operacao") Is DBNull.Value Then
                  .TpOperacao = CType(dbDataReader.Item("Tp_Operacao"), Byte)
               Else
                  .TpOperacao = 0
               End If
               If Not dbDataReader.Item("Cd_Tipo0") Is DBNull.Value Then
                  .CdTipo0 = CType(dbDataReader.Item("Cd_Tipo0"), Integer)
               Else
                  .CdTipo0 = 0
               End If
               If Not dbDataReader.Item("Cd_Tipo1") Is DBNull.Value Then
                  .CdTipo1 = CType(dbDataReader.Item("Cd_Tipo1"), Integer)
               Else
                  .CdTipo1 = 0
               End If
               If Not dbDataReader.Item("Cd_CgcCpf0") Is DBNull.Value Then
                  .CdCgcCpf0 = CType(dbDataReader.Item("Cd_CgcCpf0"), String)
               Else
                  .CdCgcCpf0 = String.Empty
               End If
               If Not dbDataReader.Item("Cd_CgcCpf1") Is DBNull.Value Then
                  .CdCgcCpf1 = CType(dbDataReader.Item("Cd_CgcCpf1"), String)
               Else
                  .CdCgcCpf1 = String.Empty
               End If
               If Not dbDataReader.Item("Dt_Recebimento") Is DBNull.Value Then
                  .DtRecebimento = CType(dbDataReader.Item("Dt_Recebimento"), Date)
               Else
                  .DtRecebimento = Nothing
               End If
               If Not dbDataReader.Item("Vl_Recebimento") Is DBNull.Value Then
                  .VlRecebimento = CType(dbDataReader.Item("Vl_Recebimento"), Decimal)
               Else
                  .VlRecebimento = 0
               End If
               If Not dbDataReader.Item("Vl_Amortizacao") Is DBNull.Value Then
                  .VlAmortizacao = CType(dbDataReader.Item("Vl_Amortizacao"), Decimal)
               Else
                  .VlAmortizacao = 0.0
               End If
               If Not dbDataReader.Item("Dt_Lancamento") Is DBNull.Value Then
                  .DtLancamento = CType(dbDataReader.Item("Dt_Lancamento"), Date)
               Else
                  .DtLancamento = Nothing
               End If
               If Not dbDataReader.Item("Cd_Caixa") Is DBNull.Value Then
                  .CdCaixa = CType(dbDataReader.Item("Cd_Caixa"), Integer)
               Else
                  .CdCaixa = 0
               End If
               If Not dbDataReader.Item("Ic_Depositado") Is DBNull.Value Then
                  .IcDepositado = CType(dbDataReader.Item("Ic_Depositado"), Boolean)
               Else
                  ' A null Ic_Depositado is read as True in this query, while every other mapping
                  ' in this class reads it as False.
                  .IcDepositado = True
               End If
               If Not dbDataReader.Item("Cd_CaixaOrigem") Is DBNull.Value Then
                  .CdCaixaOrigem = CType(dbDataReader.Item("Cd_CaixaOrigem"), Integer)
               Else
                  .CdCaixaOrigem = 0
               End If
            End With
            _listRecebimentoBO.Add(_RecebimentoBO)
         End While
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
         If dbDataReader IsNot Nothing Then dbDataReader.Close()
      End Try

      Return _listRecebimentoBO
   End Function

   ''' <summary>
   ''' Returns the cheque receipts that _consultarChequeEmcarteira matches by receipt number,
   ''' amount, cheque number and date range. The mapping equals ConsultarChequeNoDeposito's, except
   ''' that a null Ic_Depositado becomes False.
   ''' </summary>
   Public Function ConsultarChequeEmCarteira(ByVal CdPessoaUsuaria As Integer, ByVal NoRecebimento As Integer, ByVal VlRecebimento As Decimal, ByVal NoCheque As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date) As List(Of RecebimentoBO)
      Dim RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL
      Dim dbDataReader As DbDataReader = Nothing
      Dim _listRecebimentoBO As New List(Of RecebimentoBO)

      Try
         BDados.AbrirConexao()

         dbDataReader = RecebimentoDAL._consultarChequeEmcarteira(BDados, CdPessoaUsuaria, NoRecebimento, VlRecebimento, NoCheque, DtInicial, DtFinal)
         While dbDataReader.Read
            Dim _RecebimentoBO = New RecebimentoBO(BDados)
            With _RecebimentoBO
               If Not dbDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                  .CdPessoaUsuaria = CType(dbDataReader.Item("Cd_PessoaUsuaria"), Integer)
               Else
                  .CdPessoaUsuaria = 0
               End If
               If Not dbDataReader.Item("Nm_TipoRecebimento") Is DBNull.Value Then
                  .NmTipoRecebimento = CType(dbDataReader.Item("Nm_TipoRecebimento"), String)
               Else
                  .NmTipoRecebimento = String.Empty
               End If
               If Not dbDataReader.Item("No_Recebimento") Is DBNull.Value Then
                  .NoRecebimento = CType(dbDataReader.Item("No_Recebimento"), Integer)
               Else
                  .NoRecebimento = 0
               End If
               If Not dbDataReader.Item("Tp_DocDebito") Is DBNull.Value Then
                  .TpDocDebito = CType(dbDataReader.Item("Tp_DocDebito"), Byte)
               Else
                  .TpDocDebito = 0
               End If
               If Not dbDataReader.Item("Cd_TipoRecebimento") Is DBNull.Value Then
                  .CdTipoRecebimento = CType(dbDataReader.Item("Cd_TipoRecebimento"), Integer)
               Else
                  .CdTipoRecebimento = 0
               End If
               If Not dbDataReader.Item("Cd_Cmc7Rec") Is DBNull.Value Then
                  .CdCmc7Rec = CType(dbDataReader.Item("Cd_Cmc7Rec"), String)
               Else
                  .CdCmc7Rec = String.Empty
               End If
               If Not dbDataReader.Item("Cd_BancoRec") Is DBNull.Value Then
                  .CdBancoRec = CType(dbDataReader.Item("Cd_BancoRec"), Integer)
               Else
                  .CdBancoRec = 0
               End If
               If Not dbDataReader.Item("Cd_AgenciaRec") Is DBNull.Value Then
                  .CdAgenciaRec = CType(dbDataReader.Item("Cd_AgenciaRec"), Integer)
               Else
                  .CdAgenciaRec = 0
               End If
               If Not dbDataReader.Item("Cd_ContaRec") Is DBNull.Value Then
                  .CdContaRec = CType(dbDataReader.Item("Cd_ContaRec"), String)
               Else
                  .CdContaRec() = 0
               End If
               If Not dbDataReader.Item("Nm_IdDocumentoRec") Is DBNull.Value Then
                  .NmIdDocumentoRec = CType(dbDataReader.Item("Nm_IdDocumentoRec"), String)
               Else
                  .NmIdDocumentoRec = String.Empty
               End If
               If Not dbDataReader.Item("Tp_Operacao") Is DBNull.Value Then
                  .TpOperacao = CType(dbDataReader.Item("Tp_Operacao"), Byte)
               Else
                  .TpOperacao = 0
               End If
               If Not dbDataReader.Item("Cd_Tipo0") Is DBNull.Value Then
                  .CdTipo0 = CType(dbDataReader.Item("Cd_Tipo0"), Integer)
               Else
                  .CdTipo0 = 0
               End If
               If Not dbDataReader.Item("Cd_Tipo1") Is DBNull.Value Then
                  .CdTipo1 = CType(dbDataReader.Item("Cd_Tipo1"), Integer)
               Else
                  .CdTipo1 = 0
               End If
               If Not dbDataReader.Item("Cd_CgcCpf0") Is DBNull.Value Then
                  .CdCgcCpf0 = CType(dbDataReader.Item("Cd_CgcCpf0"), String)
               Else
                  .CdCgcCpf0 = String.Empty
               End If
               If Not dbDataReader.Item("Cd_CgcCpf1") Is DBNull.Value Then
                  .CdCgcCpf1 = CType(dbDataReader.Item("Cd_CgcCpf1"), String)
               Else
                  .CdCgcCpf1 = String.Empty
               End If
               If Not dbDataReader.Item("Dt_Recebimento") Is DBNull.Value Then
                  .DtRecebimento = CType(dbDataReader.Item("Dt_Recebimento"), Date)
               Else
                  .DtRecebimento = Nothing
               End If
               If Not dbDataReader.Item("Vl_Recebimento") Is DBNull.Value Then
                  .VlRecebimento = CType(dbDataReader.Item("Vl_Recebimento"), Decimal)
               Else
                  .VlRecebimento = 0
               End If
               If Not dbDataReader.Item("Vl_Amortizacao") Is DBNull.Value Then
                  .VlAmortizacao = CType(dbDataReader.Item("Vl_Amortizacao"), Decimal)
               Else
                  .VlAmortizacao = 0.0
               End If
               If Not dbDataReader.Item("Dt_Lancamento") Is DBNull.Value Then
                  .DtLancamento = CType(dbDataReader.Item("Dt_Lancamento"), Date)
               Else
                  .DtLancamento = Nothing
               End If
               If Not dbDataReader.Item("Cd_Caixa") Is DBNull.Value Then
                  .CdCaixa = CType(dbDataReader.Item("Cd_Caixa"), Integer)
               Else
                  .CdCaixa = 0
               End If
               If Not dbDataReader.Item("Ic_Depositado") Is DBNull.Value Then
                  .IcDepositado = CType(dbDataReader.Item("Ic_Depositado"), Boolean)
               Else
                  .IcDepositado = False
               End If
               If Not dbDataReader.Item("Cd_CaixaOrigem") Is DBNull.Value Then
                  .CdCaixaOrigem = CType(dbDataReader.Item("Cd_CaixaOrigem"), Integer)
               Else
                  .CdCaixaOrigem = 0
               End If
            End With
            _listRecebimentoBO.Add(_RecebimentoBO)
         End While
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
         If dbDataReader IsNot Nothing Then dbDataReader.Close()
      End Try

      Return _listRecebimentoBO
   End Function

   ''' <summary>
   ''' Opens the connection, sets one receipt's deposited state through the data layer, and closes
   ''' it. There is no transaction or permission check.
   ''' </summary>
   Public Sub AtualizarSituacaoRecebimentoCheque(ByVal CdPessoaUsuaria As Integer, ByVal NoRecebimento As Integer, ByVal IcDepositado As Boolean)
      Try
         BDados.AbrirConexao()
         _atualizarSituacaoRecebimentoCheque(CdPessoaUsuaria, NoRecebimento, IcDepositado)
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Sub


#End Region

#Region " Metodos Internos "
   ''' <summary>
   ''' Like every method in this region, it uses BDados as the caller left it and never opens or
   ''' closes the connection, so it can run inside a caller's transaction.
   ''' </summary>
   Friend Sub _corrigirTipoRecebimento(ByVal CdPessoaUsuaria As Integer)
      Dim _RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()
      _RecebimentoDAL._corrigirTipoRecebimento(BDados, CdPessoaUsuaria)
   End Sub

   ''' <summary>
   ''' Returns the data layer's Integer for the receipt linked to a receivable. The connection has
   ''' to be open already.
   ''' </summary>
   Friend Function _obterRecebimentoPeloCdContaAReceber(ByVal CdPessoaUsuaria As Integer, ByVal CdContaAReceber As Integer) As Integer
      Dim _RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()
      Return _RecebimentoDAL._obterRecebimentoPeloCdContaAReceber(BDados, CdPessoaUsuaria, CdContaAReceber)
   End Function

   ''' <summary>
   ''' Same connection rule as the method above; the data layer's result for the receivable is
   ''' returned as an Integer.
   ''' </summary>
   Friend Function _obterValorDoRecebimentoPeloCdContaAReceber(ByVal CdPessoaUsuaria As Integer, ByVal CdContaAReceber As Integer) As Integer
      Dim _RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()
      Return _RecebimentoDAL._obterValorDoRecebimentoPeloCdContaAReceber(BDados, CdPessoaUsuaria, CdContaAReceber)
   End Function

   ''' <summary>
   ''' Returns the rows the data layer's _recebimentoTransferenciaBanco gives for a user and caixa;
   ''' the flag goes to the data layer unchanged. The mapping adds Nm_Pessoa, which no other method
   ''' here reads, and only the reader is closed.
   ''' </summary>
   Friend Function _recebimentoTransferenciaBanco(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal IcRecebimentoTransferenciaBancoNaoGerado As Boolean) As List(Of RecebimentoBO)
      Dim _RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()
      Dim dbDataReader As DbDataReader = Nothing
      Dim _listRecebimentoBO As New List(Of RecebimentoBO)

      Try
         dbDataReader = _RecebimentoDAL._recebimentoTransferenciaBanco(BDados, CdPessoaUsuaria, CdCaixa, IcRecebimentoTransferenciaBancoNaoGerado)
         While dbDataReader.Read
            Dim _RecebimentoBO = New RecebimentoBO(BDados)
            With _RecebimentoBO
               If Not dbDataReader.Item("Cd_AgenciaRec") Is DBNull.Value Then
                  .CdAgenciaRec = CType(dbDataReader.Item("Cd_AgenciaRec"), Integer)
               Else
                  .CdAgenciaRec = 0
               End If
               If Not dbDataReader.Item("Cd_BancoRec") Is DBNull.Value Then
                  .CdBancoRec = CType(dbDataReader.Item("Cd_BancoRec"), Integer)
               Else
                  .CdBancoRec = 0
               End If
               If Not dbDataReader.Item("Cd_Caixa") Is DBNull.Value Then
                  .CdCaixa = CType(dbDataReader.Item("Cd_Caixa"), Integer)
               Else
                  .CdCaixa = 0
               End If
               If Not dbDataReader.Item("Cd_CgcCpf0") Is DBNull.Value Then
                  .CdCgcCpf0 = CType(dbDataReader.Item("Cd_CgcCpf0"), String)
               Else
                  .CdCgcCpf0 = String.Empty
               End If
               If Not dbDataReader.Item("Cd_CgcCpf1") Is DBNull.Value Then
                  .CdCgcCpf1 = CType(dbDataReader.Item("Cd_CgcCpf1"), String)
               Else
                  .CdCgcCpf1 = String.Empty
               End If
               If Not dbDataReader.Item("Cd_Cmc7Rec") Is DBNull.Value Then
                  .CdCmc7Rec = CType(dbDataReader.Item("Cd_Cmc7Rec"), String)
               Else
                  .CdCmc7Rec = String.Empty
               End If
               If Not dbDataReader.Item("Cd_ContaAReceber") Is DBNull.Value Then
                  .CdContaAReceber = CType(dbDataReader.Item("Cd_ContaAReceber"), Integer)
               Else
                  .CdContaAReceber = 0
               End If
               If Not dbDataReader.Item("Cd_ContaRec") Is DBNull.Value Then
                  .CdContaRec = CType(dbDataReader.Item("Cd_ContaRec"), String)
               Else
                  .CdContaRec = String.Empty
               End If
               If Not dbDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                  .CdPessoaUsuaria = CType(dbDataReader.Item("Cd_PessoaUsuaria"), Integer)
               Else
                  .CdPessoaUsuaria = 0
               End If
               If Not dbDataReader.Item("Cd_SequencialCartaFrete") Is DBNull.Value Then
                  .CdSequencialCartaFrete = CType(dbDataReader.Item("Cd_SequencialCartaFrete"), Integer)
               Else
                  .CdSequencialCartaFrete = 0
               End If
               If Not dbDataReader.Item("Cd_Tipo0") Is DBNull.Value Then
                  .CdTipo0 = CType(dbDataReader.Item("Cd_Tipo0"), Integer)
               Else
                  .CdTipo0 = 0
               End If
               If Not dbDataReader.Item("Cd_Tipo1") Is DBNull.Value Then
                  .CdTipo1 = CType(dbDataReader.Item("Cd_Tipo1"), Integer)
               Else
                  .CdTipo1 = 0
               End If
               If Not dbDataReader.Item("Cd_TipoRecebimento") Is DBNull.Value Then
                  .CdTipoRecebimento = CType(dbDataReader.Item("Cd_TipoRecebimento"), Integer)
               Else
                  .CdTipoRecebimento = 0
               End If
               If Not dbDataReader.Item("Dt_Lancamento") Is DBNull.Value Then
                  .DtLancamento = CType(dbDataReader.Item("Dt_Lancamento"), Date)
               Else
                  .DtLancamento = Nothing
               End If
               If Not dbDataReader.Item("Dt_Recebimento") Is DBNull.Value Then
                  .DtRecebimento = CType(dbDataReader.Item("Dt_Recebimento"), Date)
               Else
                  .DtRecebimento = Nothing
               End If
               If Not dbDataReader.Item("Ic_AjusteTipoRecebimento") Is DBNull.Value Then
                  .IcAjusteTipoRecebimento = CType(dbDataReader.Item("Ic_AjusteTipoRecebimento"), Boolean)
               Else
                  .IcAjusteTipoRecebimento = False
               End If
               If Not dbDataReader.Item("Ic_Depositado") Is DBNull.Value Then
                  .IcDepositado = CType(dbDataReader.Item("Ic_Depositado"), Boolean)
               Else
                  .IcDepositado = False
               End If
               If Not dbDataReader.Item("Ic_Recebido") Is DBNull.Value Then
                  .IcRecebido = CType(dbDataReader.Item("Ic_Recebido"), Boolean)
               Else
                  .IcRecebido = False
               End If
               If Not dbDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
                  .IcSincronizado = CType(dbDataReader.Item("Ic_Sincronizado"), Boolean)
               Else
                  .IcSincronizado = False
               End If
               If Not dbDataReader.Item("Ic_Suprimento") Is DBNull.Value Then
                  .IcSuprimento = CType(dbDataReader.Item("Ic_Suprimento"), Boolean)
               Else
                  .IcSuprimento = False
               End If
               If Not dbDataReader.Item("Nm_IdDocumentoRec") Is DBNull.Value Then
                  .NmIdDocumentoRec = CType(dbDataReader.Item("Nm_IdDocumentoRec"), String)
               Else
                  .NmIdDocumentoRec = String.Empty
               End If
               If Not dbDataReader.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                  .NoLancamentoCaixaGeral = CType(dbDataReader.Item("No_LancamentoCaixaGeral"), Integer)
               Else
                  .NoLancamentoCaixaGeral = 0
               End If
               If Not dbDataReader.Item("No_LanCcBancaria") Is DBNull.Value Then
                  .NoLanCcBancaria = CType(dbDataReader.Item("No_LanCcBancaria"), Integer)
               Else
                  .NoLanCcBancaria = 0
               End If
               If Not dbDataReader.Item("No_Recebimento") Is DBNull.Value Then
                  .NoRecebimento = CType(dbDataReader.Item("No_Recebimento"), Integer)
               Else
                  .NoRecebimento = 0
               End If
               If Not dbDataReader.Item("No_Sangria") Is DBNull.Value Then
                  .NoSangria = CType(dbDataReader.Item("No_Sangria"), Integer)
               Else
                  .NoSangria = 0
               End If
               If Not dbDataReader.Item("Qt_DiasAtraso") Is DBNull.Value Then
                  .QtDiasAtraso = CType(dbDataReader.Item("Qt_DiasAtraso"), Integer)
               Else
                  .QtDiasAtraso = 0
               End If
               If Not dbDataReader.Item("Tp_DocDebito") Is DBNull.Value Then
                  .TpDocDebito = CType(dbDataReader.Item("Tp_DocDebito"), Byte)
               Else
                  .TpDocDebito = 0
               End If
               If Not dbDataReader.Item("Tp_Operacao") Is DBNull.Value Then
                  .TpOperacao = CType(dbDataReader.Item("Tp_Operacao"), Byte)
               Else
                  .TpOperacao = 0
               End If
               If Not dbDataReader.Item("Tx_MoraRec") Is DBNull.Value Then
                  .TxMoraRec = CType(dbDataReader.Item("Tx_MoraRec"), Decimal)
               Else
                  .TxMoraRec = 0.0
               End If
               If Not dbDataReader.Item("Vl_Amortizacao") Is DBNull.Value Then
                  .VlAmortizacao = CType(dbDataReader.Item("Vl_Amortizacao"), Decimal)
               Else
                  .VlAmortizacao = 0.0
               End If
               If Not dbDataReader.Item("Vl_JurosRec") Is DBNull.Value Then
                  .VlJurosRec = CType(dbDataReader.Item("Vl_JurosRec"), Decimal)
               Else
                  .VlJurosRec = 0.0
               End If
               If Not dbDataReader.Item("Vl_Recebimento") Is DBNull.Value Then
                  .VlRecebimento = CType(dbDataReader.Item("Vl_Recebimento"), Decimal)
               Else
                  .VlRecebimento = 0.0
               End If
               If Not dbDataReader.Item("No_LanCcBancaria") Is DBNull.Value Then
                  .NoLanCcBancaria = CType(dbDataReader.Item("No_LanCcBancaria"), Integer)
               Else
                  .NoLanCcBancaria = 0
               End If
               If Not dbDataReader.Item("Nm_Pessoa") Is DBNull.Value Then
                  .NmPessoa = CType(dbDataReader.Item("Nm_Pessoa"), String)
               Else
                  .NmPessoa = String.Empty
               End If
            End With
            _listRecebimentoBO.Add(_RecebimentoBO)
         End While
      Catch ex As Exception
         Throw ex
      Finally
         If dbDataReader IsNot Nothing Then dbDataReader.Close()
      End Try

      Return _listRecebimentoBO
   End Function

   ''' <summary>
   ''' Each BO gets only the user plus the bank, agency and account of its row. All other fields
   ''' keep what the constructor leaves.
   ''' </summary>
   Friend Function _conBanEmRecebimentoTransferenciaBanco(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As List(Of RecebimentoBO)
      Dim RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL
      Dim dbDataReader As DbDataReader = Nothing
      Dim _listRecebimentoBO As New List(Of RecebimentoBO)

      Try
         dbDataReader = RecebimentoDAL._conBanEmRecebimentoTransferenciaBanco(BDados, CdPessoaUsuaria, CdCaixa)
         While dbDataReader.Read
            Dim _RecebimentoBO = New RecebimentoBO(BDados)
            With _RecebimentoBO
               If Not dbDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                  .CdPessoaUsuaria = CType(dbDataReader.Item("Cd_PessoaUsuaria"), Integer)
               Else
                  .CdPessoaUsuaria = 0
               End If
               If Not dbDataReader.Item("Cd_AgenciaRec") Is DBNull.Value Then
                  .CdAgenciaRec = CType(dbDataReader.Item("Cd_AgenciaRec"), Integer)
               Else
                  .CdAgenciaRec = 0
               End If
               If Not dbDataReader.Item("Cd_BancoRec") Is DBNull.Value Then
                  .CdBancoRec = CType(dbDataReader.Item("Cd_BancoRec"), Integer)
               Else
                  .CdBancoRec = 0
               End If
               If Not dbDataReader.Item("Cd_ContaRec") Is DBNull.Value Then
                  .CdContaRec = CType(dbDataReader.Item("Cd_ContaRec"), String)
               Else
                  .CdContaRec = String.Empty
               End If
            End With
            _listRecebimentoBO.Add(_RecebimentoBO)
         End While
      Catch ex As Exception
         Throw ex
      Finally
         If dbDataReader IsNot Nothing Then dbDataReader.Close()
      End Try

      Return _listRecebimentoBO
   End Function

   ''' <summary>
   ''' Friend core of ObterAcumulosRecebimentoEmCheque. It passes the emitter and third-party
   ''' CPF/CNPJ and a date to the data layer and returns its Decimal without touching the
   ''' connection.
   ''' </summary>
   Friend Function _obterAcumulosRecebimentoEmCheque(ByVal CdCgcCpfEmitente As String, ByVal CdCgcCpfTerceiro As String, ByVal DtRecebimento As Date) As Decimal
      Dim _RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()
      Return _RecebimentoDAL._obterAcumulosRecebimentoEmCheque(BDados, CdCgcCpfEmitente, CdCgcCpfTerceiro, DtRecebimento)
   End Function

   ''' <summary>
   ''' Friend core of MudarTipoRecebimento. It does not manage the connection, so it can run inside
   ''' a caller's transaction.
   ''' </summary>
   Friend Sub _mudarTipoRecebimento(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoRecebimento As Integer, ByVal NoRecebimento As Integer)
      Dim _RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()
      _RecebimentoDAL._mudarTipoRecebimento(BDados, CdPessoaUsuaria, CdTipoRecebimento, NoRecebimento)
   End Sub

   ''' <summary>
   ''' Writes CdSangria onto one receipt, identified by user and number, over the connection the
   ''' caller has opened.
   ''' </summary>
   Friend Sub _atualizarRecebimentoComCdSangria(ByVal CdPessoaUsuaria As Integer, ByVal NoRecebimento As Integer, ByVal CdSangria As Integer)
      Dim _RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()
      _RecebimentoDAL._atualizarRecebimentoComCdSangria(BDados, CdPessoaUsuaria, NoRecebimento, CdSangria)
   End Sub

   ''' <summary>
   ''' Friend core of VerificarSeJaHouveSangriaDoRecebimentoDaNotaSaida; it returns the data layer's
   ''' Integer unchanged.
   ''' </summary>
   Friend Function _verificarSeJaHouveSangriaDoRecebimentoDaNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Integer
      Dim _RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()

      Return _RecebimentoDAL._verificarSeJaHouveSangriaDoRecebimentoDaNotaSaida(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
   End Function

   ''' <summary>
   ''' Friend core of AtualizarSituacaoRecebimentoCheque. The given True or False is passed to the
   ''' data layer for that one receipt.
   ''' </summary>
   Friend Sub _atualizarSituacaoRecebimentoCheque(ByVal CdPessoaUsuaria As Integer, ByVal NoRecebimento As Integer, ByVal IcDepositado As Boolean)
      Dim _RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()

      _RecebimentoDAL._atualizarSituacaoRecebimentoCheque(BDados, CdPessoaUsuaria, NoRecebimento, IcDepositado)
   End Sub

   ''' <summary>
   ''' Passes CdDescontoFidelidadeAdministradora and the user to the data layer, which picks and
   ''' changes the receipts. Nothing is read back into this class.
   ''' </summary>
   Friend Sub _transformarRecebimentoDaTransacaoParaDinheiro(ByVal CdPessoaUsuaria As Integer, ByVal CdDescontoFidelidadeAdministradora As Integer)
      Dim _RecebimentoDAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()

      _RecebimentoDAL._transformarRecebimentoDaTransacaoParaDinheiro(BDados, CdPessoaUsuaria, CdDescontoFidelidadeAdministradora)
   End Sub


#End Region

End Class
