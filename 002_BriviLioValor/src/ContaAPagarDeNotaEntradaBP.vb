' Coordinates reading and writing of accounts-payable records tied to entry notes, using an
' IContaAPagarDeNotaEntradaDAL from FabricaDeDados and one BancoDeDados connection object per
' instance. Public methods open the connection, run _acessoPermitido, do their work and close the
' connection in Finally. The Friend _consultar and _obter skip the open and close so they can run
' on a connection a caller already holds. Reads turn each DbDataReader row into a
' ContaAPagarDeNotaEntradaBO bound to the same BancoDeDados. Writes give that BancoDeDados to each
' BO through DefinirBDados before calling the BO's own _salvar, _incluir, _alterar or _excluir,
' and batch saves and deletes run inside a new TransactionScope.
Imports BriviLio.Valor.Comum
Imports System.Transactions

''' <summary>
''' An instance keeps one BancoDeDados and one UsuarioVO for its whole life. Each public method
''' opens and closes that same connection object, so calls that overlap on one instance share its
''' open or closed state.
''' </summary>
Public Class ContaAPagarDeNotaEntradaBP
   ''' <summary>
   ''' Set only by a constructor and never reassigned. It stays Nothing when the module constructor
   ''' gets a module that its Select Case does not list.
   ''' </summary>
   Private _BDados As BancoDeDados
   ''' <summary>
   ''' The user supplied by the caller; _acessoPermitido passes it to Contexto._obterUsuario
   ''' together with the connection.
   ''' </summary>
   Private _usuarioVO As UsuarioVO

#Region "Construtores"

   ''' <summary>
   ''' The parameterless constructor always throws ContrutorBPSemModuloException, so an instance can
   ''' only be built from a module or from an existing BancoDeDados.
   ''' </summary>
   Sub New()
      Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ContaAPagarDeNotaEntradaBP sem informar o módulo do Sistema")
   End Sub
   ''' <summary>
   ''' Builds a fresh BancoDeDados for the given module, always passing an empty string as its
   ''' second argument. The ByRef parameters are only read here and are never written back to the
   ''' caller.
   ''' </summary>
   Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
      ' Each listed module maps to a BancoDeDados for that same module. There is no Case Else, so
      ' callers must pass one of these values; with any other value _BDados stays Nothing and the
      ' first method that touches BDados fails.
      Select Case NoModuloSistema
         Case Enumerador.ModuloSistema.Desenvolvimento
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.Desenvolvimento, "")

         Case Enumerador.ModuloSistema.ValorDFeTeste
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorDFeTeste, "")

         Case Enumerador.ModuloSistema.Demonstracao
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.Demonstracao, "")

         Case Enumerador.ModuloSistema.ValorDFe
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorDFe, "")

         Case Enumerador.ModuloSistema.ValorDFeLimitado
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorDFeLimitado, "")

         Case Enumerador.ModuloSistema.ValorLocalhost
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorLocalhost, "")

         Case Enumerador.ModuloSistema.ValorDFeSul
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorDFeSul, "")

         Case Enumerador.ModuloSistema.ValorDFeSudeste
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorDFeSudeste, "")

         Case Enumerador.ModuloSistema.ValorDFeTesteSudeste
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorDFeTesteSudeste, "")

         Case Enumerador.ModuloSistema.ValorDFeSincronizador
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorDFeSincronizador, "")

         Case Enumerador.ModuloSistema.ValorDFeSincronizadorBeta
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorDFeSincronizadorBeta, "")

      End Select
      ' The user is stored whichever Case ran, including when no Case matched.
      _usuarioVO = UsuarioVO
   End Sub

   ''' <summary>
   ''' Friend constructor that reuses a BancoDeDados from another component in this assembly, so
   ''' this instance shares that caller's connection state. It pairs with _consultar and _obter,
   ''' which neither open nor close the connection.
   ''' </summary>
   Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
      _BDados = BDados
      _usuarioVO = UsuarioVO
   End Sub
#End Region

#Region "Propriedades Globais"
   ''' <summary>
   ''' Exposes the connection object; this same instance is passed into every BO this class creates
   ''' or saves.
   ''' </summary>
   ReadOnly Property BDados() As BancoDeDados
      Get
         Return _BDados
      End Get

   End Property

   ''' <summary>
   ''' Read-only access to the user given at construction, used only by the permission lookup.
   ''' </summary>
   ReadOnly Property usuarioVO() As UsuarioVO
      Get
         Return _usuarioVO
      End Get
   End Property
#End Region

#Region "Eventos"
   ''' <summary>
   ''' Declares a progress notification whose only argument is a text description.
   ''' </summary>
   Public Event AndamentoContaAPagarDeNotaEntrada(ByVal DsAndamento As String)
#End Region

#Region "Metodos Públicos"

   ''' <summary>
   ''' Returns one BO per row the DAL list query yields, in reader order; an empty result gives an
   ''' empty list, never Nothing. Zero defaults for the five filters are forwarded as they are. For
   ''' example, Consultar(CdFornecedor:=12) sends 12, 0, 0, 0, 0 and then an empty string as the
   ''' DAL's last argument.
   ''' </summary>
   Public Function Consultar(Optional ByVal CdFornecedor As Integer = 0,
                             Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal NoContasAPagar As Integer = 0, Optional ByVal NoNota As Integer = 0) As List(Of ContaAPagarDeNotaEntradaBO)
      ' The DAL is obtained from FabricaDeDados on each call rather than held in a field.
      Dim _ContaAPagarDeNotaEntradaDAL As IContaAPagarDeNotaEntradaDAL = FabricaDeDados.FabricarContaAPagarDeNotaEntradaDAL
      ' Starts as Nothing so the Finally block can tell whether the query ever handed back a
      ' reader.
      Dim dataReaderContaAPagarDeNotaEntradaDALI As Data.Common.DbDataReader = Nothing
      Dim _ContaAPagarDeNotaEntrada As List(Of ContaAPagarDeNotaEntradaBO) = New List(Of ContaAPagarDeNotaEntradaBO)

      Try

         ' The connection is opened before the permission check because _acessoPermitido loads the
         ' user through Contexto._obterUsuario on BDados.
         BDados.AbrirConexao()
         ' For "Consultar", _acessoPermitido returns True. A name it does not recognise makes it
         ' throw its own ErroGenericoException before this line is reached.
         If Not _acessoPermitido("Consultar") Then
            Throw New ErroGenericoException("Usuário não tem permissão para consultar")
         End If

         ' Runs the list query on the open connection; the reader stays tied to that connection
         ' until the Finally block closes it.
         dataReaderContaAPagarDeNotaEntradaDALI = _ContaAPagarDeNotaEntradaDAL._consultar(BDados, CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoContasAPagar, NoNota, "")

         ' Each Read moves to the next row, and the loop ends when the reader reports that no rows
         ' remain.
         Do While dataReaderContaAPagarDeNotaEntradaDALI.Read
            ' Each BO is built with the same BancoDeDados, so any later work the BO does goes
            ' through this class's connection object.
            Dim _ContaAPagarDeNotaEntradaBO As New ContaAPagarDeNotaEntradaBO(BDados)
            With _ContaAPagarDeNotaEntradaBO

               ' Every column follows the same pattern. A DBNull value is replaced with Nothing,
               ' which on a value-type property becomes that type's default, such as 0 for
               ' numbers.
               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_Fornecedor") Is DBNull.Value Then
                  .CdFornecedor = dataReaderContaAPagarDeNotaEntradaDALI("Cd_Fornecedor")
               Else
                  .CdFornecedor = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_PessoaUsuaria") Is DBNull.Value Then
                  .CdPessoaUsuaria = dataReaderContaAPagarDeNotaEntradaDALI("Cd_PessoaUsuaria")
               Else
                  .CdPessoaUsuaria = Nothing
               End If

               ' If CdTipoNF is a Byte, a null column and a stored 0 both end up as 0 after
               ' mapping.
               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_TipoNF") Is DBNull.Value Then
                  .CdTipoNF = dataReaderContaAPagarDeNotaEntradaDALI("Cd_TipoNF")
               Else
                  .CdTipoNF = Nothing
               End If

               ' If IcSincronizado is a Boolean, Nothing gives False, so a null flag and a false
               ' flag look the same after mapping.
               If Not dataReaderContaAPagarDeNotaEntradaDALI("Ic_Sincronizado") Is DBNull.Value Then
                  .IcSincronizado = dataReaderContaAPagarDeNotaEntradaDALI("Ic_Sincronizado")
               Else
                  .IcSincronizado = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_Nota") Is DBNull.Value Then
                  .NoNota = dataReaderContaAPagarDeNotaEntradaDALI("No_Nota")
               Else
                  .NoNota = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_BancoContaAPagar") Is DBNull.Value Then
                  .CdBancoContaAPagar = dataReaderContaAPagarDeNotaEntradaDALI("Cd_BancoContaAPagar")
               Else
                  .CdBancoContaAPagar = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_FPag") Is DBNull.Value Then
                  .CdFPag = dataReaderContaAPagarDeNotaEntradaDALI("Cd_FPag")
               Else
                  .CdFPag = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_Pessoa") Is DBNull.Value Then
                  .CdPessoa = dataReaderContaAPagarDeNotaEntradaDALI("Cd_Pessoa")
               Else
                  .CdPessoa = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_TipoContaAPagar") Is DBNull.Value Then
                  .CdTipoContaAPagar = dataReaderContaAPagarDeNotaEntradaDALI("Cd_TipoContaAPagar")
               Else
                  .CdTipoContaAPagar = Nothing
               End If

               ' If DtLancamento is a Date, Nothing gives the minimum Date value rather than a
               ' null, so a missing date appears as that minimum value.
               If Not dataReaderContaAPagarDeNotaEntradaDALI("Dt_Lancamento") Is DBNull.Value Then
                  .DtLancamento = dataReaderContaAPagarDeNotaEntradaDALI("Dt_Lancamento")
               Else
                  .DtLancamento = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Dt_Vencimento") Is DBNull.Value Then
                  .DtVencimento = dataReaderContaAPagarDeNotaEntradaDALI("Dt_Vencimento")
               Else
                  .DtVencimento = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value Then
                  .IcLancamentoFeitoPeloSistema = dataReaderContaAPagarDeNotaEntradaDALI("Ic_LancamentoFeitoPeloSistema")
               Else
                  .IcLancamentoFeitoPeloSistema = Nothing
               End If

               ' Text columns fall back to String.Empty instead of Nothing, so these string
               ' properties do not hold Nothing after mapping a null column.
               If Not dataReaderContaAPagarDeNotaEntradaDALI("Id_DocumentoFornecedor") Is DBNull.Value Then
                  .IdDocumentoFornecedor = dataReaderContaAPagarDeNotaEntradaDALI("Id_DocumentoFornecedor")
               Else
                  .IdDocumentoFornecedor = String.Empty
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_CodigoBarras") Is DBNull.Value Then
                  .NoCodigoBarras = dataReaderContaAPagarDeNotaEntradaDALI("No_CodigoBarras")
               Else
                  .NoCodigoBarras = String.Empty
               End If

               ' No_ContasAPagar, one of the five key parts used by Obter, maps to Nothing (0 for
               ' an Integer) when null.
               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_ContasAPagar") Is DBNull.Value Then
                  .NoContasAPagar = dataReaderContaAPagarDeNotaEntradaDALI("No_ContasAPagar")
               Else
                  .NoContasAPagar = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_SeqDespesa") Is DBNull.Value Then
                  .NoSeqDespesa = dataReaderContaAPagarDeNotaEntradaDALI("No_SeqDespesa")
               Else
                  .NoSeqDespesa = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_Situacao") Is DBNull.Value Then
                  .NoSituacao = dataReaderContaAPagarDeNotaEntradaDALI("No_Situacao")
               Else
                  .NoSituacao = Nothing
               End If

               ' Counts and money columns such as Qt_DiasProtesto and the Vl_ values below are
               ' copied as read, with no rounding or arithmetic applied here.
               If Not dataReaderContaAPagarDeNotaEntradaDALI("Qt_DiasProtesto") Is DBNull.Value Then
                  .QtDiasProtesto = dataReaderContaAPagarDeNotaEntradaDALI("Qt_DiasProtesto")
               Else
                  .QtDiasProtesto = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_Acrescimo") Is DBNull.Value Then
                  .VlAcrescimo = dataReaderContaAPagarDeNotaEntradaDALI("Vl_Acrescimo")
               Else
                  .VlAcrescimo = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_Debito") Is DBNull.Value Then
                  .VlDebito = dataReaderContaAPagarDeNotaEntradaDALI("Vl_Debito")
               Else
                  .VlDebito = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_Descontos") Is DBNull.Value Then
                  .VlDescontos = dataReaderContaAPagarDeNotaEntradaDALI("Vl_Descontos")
               Else
                  .VlDescontos = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_MoraDiaria") Is DBNull.Value Then
                  .VlMoraDiaria = dataReaderContaAPagarDeNotaEntradaDALI("Vl_MoraDiaria")
               Else
                  .VlMoraDiaria = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_MoraMulta") Is DBNull.Value Then
                  .VlMoraMulta = dataReaderContaAPagarDeNotaEntradaDALI("Vl_MoraMulta")
               Else
                  .VlMoraMulta = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_Pagamentos") Is DBNull.Value Then
                  .VlPagamentos = dataReaderContaAPagarDeNotaEntradaDALI("Vl_Pagamentos")
               Else
                  .VlPagamentos = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_SaldoDebito") Is DBNull.Value Then
                  .VlSaldoDebito = dataReaderContaAPagarDeNotaEntradaDALI("Vl_SaldoDebito")
               Else
                  .VlSaldoDebito = Nothing
               End If

               ' The descriptive text columns from here on use the String.Empty fallback, like the
               ' other text columns.
               If Not dataReaderContaAPagarDeNotaEntradaDALI("Nm_Fornecedor") Is DBNull.Value Then
                  .NmFornecedor = dataReaderContaAPagarDeNotaEntradaDALI("Nm_Fornecedor")
               Else
                  .NmFornecedor = String.Empty
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Ds_ContaAPagar") Is DBNull.Value Then
                  .DsContaAPagar = dataReaderContaAPagarDeNotaEntradaDALI("Ds_ContaAPagar")
               Else
                  .DsContaAPagar = String.Empty
               End If

               ' This column is read as DsSituacao with no underscore, unlike the others. The
               ' query must return exactly that name, or the reader's indexer throws when the
               ' column is missing.
               If Not dataReaderContaAPagarDeNotaEntradaDALI("DsSituacao") Is DBNull.Value Then
                  .DsSituacao = dataReaderContaAPagarDeNotaEntradaDALI("DsSituacao")
               Else
                  .DsSituacao = String.Empty
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Ds_FPag") Is DBNull.Value Then
                  .DsFPag = dataReaderContaAPagarDeNotaEntradaDALI("Ds_FPag")
               Else
                  .DsFPag = String.Empty
               End If

               ' No_CheckSum is mapped like the numeric columns, to Nothing when null.
               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_CheckSum") Is DBNull.Value Then
                  .NoCheckSum = dataReaderContaAPagarDeNotaEntradaDALI("No_CheckSum")
               Else
                  .NoCheckSum = Nothing
               End If

            End With
            ' The BO is added only after all its columns are mapped. A failed conversion on any
            ' column therefore ends the call with an exception, and no partial list is returned.
            _ContaAPagarDeNotaEntrada.Add(_ContaAPagarDeNotaEntradaBO)

         Loop

      Catch ex As Exception
         ' Errors go back to the caller, and Finally still runs first to release the connection
         ' and the reader.
         Throw ex
      Finally
         ' The connection is closed even when the permission check or the query throws.
         BDados.FecharConexao()
         ' The reader can still be Nothing if the failure happened before the DAL returned it,
         ' which is why it is checked here.
         If Not dataReaderContaAPagarDeNotaEntradaDALI Is Nothing Then dataReaderContaAPagarDeNotaEntradaDALI.Close()
      End Try
      ' The list is returned after cleanup, so callers get BOs whose shared connection is already
      ' closed.
      Return _ContaAPagarDeNotaEntrada
   End Function

   ''' <summary>
   ''' Looks up one record by its five key parts and returns the BO for the first row read, or
   ''' Nothing when the query yields no row. For example, Obter(0, 0, 0, 0, 45) passes the guard
   ''' because NoNota is not zero.
   ''' </summary>
   Public Function Obter(ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoContasAPagar As Integer, ByRef NoNota As Integer) As ContaAPagarDeNotaEntradaBO
      ' Comparing an Integer or Byte with Nothing tests for zero, so this throws only when all
      ' five key parts are 0. And evaluates every operand, which has no side effects here because
      ' they are plain comparisons.
      If CdFornecedor = Nothing And CdPessoaUsuaria = Nothing And CdTipoNF = Nothing And NoContasAPagar = Nothing And NoNota = Nothing Then
         Throw New Exception("Erro na consulta da ContaAPagarDeNotaEntrada, não foi informado o código para pesquisa")
      End If

      ' Same factory call as Consultar; the DAL's single-record query is used below instead of the
      ' list query.
      Dim _ContaAPagarDeNotaEntradaDAL As IContaAPagarDeNotaEntradaDAL = FabricaDeDados.FabricarContaAPagarDeNotaEntradaDAL
      Dim dataReaderContaAPagarDeNotaEntradaDALI As Data.Common.DbDataReader = Nothing
      Dim _ContaAPagarDeNotaEntrada As ContaAPagarDeNotaEntradaBO = Nothing

      Try

         ' Opened before the permission check for the same reason as in Consultar: the user lookup
         ' runs on this connection.
         BDados.AbrirConexao()
         If Not _acessoPermitido("Consultar") Then
            Throw New ErroGenericoException("Usuário não tem permissão para consultar")
         End If

         ' The single-record DAL query takes only the five key parts, with no trailing string
         ' argument.
         dataReaderContaAPagarDeNotaEntradaDALI = _ContaAPagarDeNotaEntradaDAL._obter(BDados, CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoContasAPagar, NoNota)

         ' Only the first row is read; any further rows the query returns are ignored.
         If dataReaderContaAPagarDeNotaEntradaDALI.Read Then
            Dim _ContaAPagarDeNotaEntradaBO As New ContaAPagarDeNotaEntradaBO(BDados)
            With _ContaAPagarDeNotaEntradaBO

               ' Column mapping matches Consultar one for one, so a column added there must also
               ' be added here and in the two Friend readers.
               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_Fornecedor") Is DBNull.Value Then
                  .CdFornecedor = dataReaderContaAPagarDeNotaEntradaDALI("Cd_Fornecedor")
               Else
                  .CdFornecedor = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_PessoaUsuaria") Is DBNull.Value Then
                  .CdPessoaUsuaria = dataReaderContaAPagarDeNotaEntradaDALI("Cd_PessoaUsuaria")
               Else
                  .CdPessoaUsuaria = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_TipoNF") Is DBNull.Value Then
                  .CdTipoNF = dataReaderContaAPagarDeNotaEntradaDALI("Cd_TipoNF")
               Else
                  .CdTipoNF = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Ic_Sincronizado") Is DBNull.Value Then
                  .IcSincronizado = dataReaderContaAPagarDeNotaEntradaDALI("Ic_Sincronizado")
               Else
                  .IcSincronizado = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_Nota") Is DBNull.Value Then
                  .NoNota = dataReaderContaAPagarDeNotaEntradaDALI("No_Nota")
               Else
                  .NoNota = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_BancoContaAPagar") Is DBNull.Value Then
                  .CdBancoContaAPagar = dataReaderContaAPagarDeNotaEntradaDALI("Cd_BancoContaAPagar")
               Else
                  .CdBancoContaAPagar = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_FPag") Is DBNull.Value Then
                  .CdFPag = dataReaderContaAPagarDeNotaEntradaDALI("Cd_FPag")
               Else
                  .CdFPag = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_Pessoa") Is DBNull.Value Then
                  .CdPessoa = dataReaderContaAPagarDeNotaEntradaDALI("Cd_Pessoa")
               Else
                  .CdPessoa = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_TipoContaAPagar") Is DBNull.Value Then
                  .CdTipoContaAPagar = dataReaderContaAPagarDeNotaEntradaDALI("Cd_TipoContaAPagar")
               Else
                  .CdTipoContaAPagar = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Dt_Lancamento") Is DBNull.Value Then
                  .DtLancamento = dataReaderContaAPagarDeNotaEntradaDALI("Dt_Lancamento")
               Else
                  .DtLancamento = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Dt_Vencimento") Is DBNull.Value Then
                  .DtVencimento = dataReaderContaAPagarDeNotaEntradaDALI("Dt_Vencimento")
               Else
                  .DtVencimento = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value Then
                  .IcLancamentoFeitoPeloSistema = dataReaderContaAPagarDeNotaEntradaDALI("Ic_LancamentoFeitoPeloSistema")
               Else
                  .IcLancamentoFeitoPeloSistema = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Id_DocumentoFornecedor") Is DBNull.Value Then
                  .IdDocumentoFornecedor = dataReaderContaAPagarDeNotaEntradaDALI("Id_DocumentoFornecedor")
               Else
                  .IdDocumentoFornecedor = String.Empty
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_CodigoBarras") Is DBNull.Value Then
                  .NoCodigoBarras = dataReaderContaAPagarDeNotaEntradaDALI("No_CodigoBarras")
               Else
                  .NoCodigoBarras = String.Empty
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_ContasAPagar") Is DBNull.Value Then
                  .NoContasAPagar = dataReaderContaAPagarDeNotaEntradaDALI("No_ContasAPagar")
               Else
                  .NoContasAPagar = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_SeqDespesa") Is DBNull.Value Then
                  .NoSeqDespesa = dataReaderContaAPagarDeNotaEntradaDALI("No_SeqDespesa")
               Else
                  .NoSeqDespesa = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_Situacao") Is DBNull.Value Then
                  .NoSituacao = dataReaderContaAPagarDeNotaEntradaDALI("No_Situacao")
               Else
                  .NoSituacao = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Qt_DiasProtesto") Is DBNull.Value Then
                  .QtDiasProtesto = dataReaderContaAPagarDeNotaEntradaDALI("Qt_DiasProtesto")
               Else
                  .QtDiasProtesto = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_Acrescimo") Is DBNull.Value Then
                  .VlAcrescimo = dataReaderContaAPagarDeNotaEntradaDALI("Vl_Acrescimo")
               Else
                  .VlAcrescimo = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_Debito") Is DBNull.Value Then
                  .VlDebito = dataReaderContaAPagarDeNotaEntradaDALI("Vl_Debito")
               Else
                  .VlDebito = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_Descontos") Is DBNull.Value Then
                  .VlDescontos = dataReaderContaAPagarDeNotaEntradaDALI("Vl_Descontos")
               Else
                  .VlDescontos = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_MoraDiaria") Is DBNull.Value Then
                  .VlMoraDiaria = dataReaderContaAPagarDeNotaEntradaDALI("Vl_MoraDiaria")
               Else
                  .VlMoraDiaria = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_MoraMulta") Is DBNull.Value Then
                  .VlMoraMulta = dataReaderContaAPagarDeNotaEntradaDALI("Vl_MoraMulta")
               Else
                  .VlMoraMulta = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_Pagamentos") Is DBNull.Value Then
                  .VlPagamentos = dataReaderContaAPagarDeNotaEntradaDALI("Vl_Pagamentos")
               Else
                  .VlPagamentos = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_SaldoDebito") Is DBNull.Value Then
                  .VlSaldoDebito = dataReaderContaAPagarDeNotaEntradaDALI("Vl_SaldoDebito")
               Else
                  .VlSaldoDebito = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Nm_Fornecedor") Is DBNull.Value Then
                  .NmFornecedor = dataReaderContaAPagarDeNotaEntradaDALI("Nm_Fornecedor")
               Else
                  .NmFornecedor = String.Empty
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Ds_ContaAPagar") Is DBNull.Value Then
                  .DsContaAPagar = dataReaderContaAPagarDeNotaEntradaDALI("Ds_ContaAPagar")
               Else
                  .DsContaAPagar = String.Empty
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("DsSituacao") Is DBNull.Value Then
                  .DsSituacao = dataReaderContaAPagarDeNotaEntradaDALI("DsSituacao")
               Else
                  .DsSituacao = String.Empty
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Ds_FPag") Is DBNull.Value Then
                  .DsFPag = dataReaderContaAPagarDeNotaEntradaDALI("Ds_FPag")
               Else
                  .DsFPag = String.Empty
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_CheckSum") Is DBNull.Value Then
                  .NoCheckSum = dataReaderContaAPagarDeNotaEntradaDALI("No_CheckSum")
               Else
                  .NoCheckSum = Nothing
               End If

            End With
            ' Assigned only after mapping finishes, so a conversion error leaves the result as
            ' Nothing while the exception propagates.
            _ContaAPagarDeNotaEntrada = _ContaAPagarDeNotaEntradaBO
         End If

      Catch ex As Exception
         Throw ex
      Finally
         ' Cleanup runs whether a row was found, none was found, or an error occurred.
         BDados.FecharConexao()
         If Not dataReaderContaAPagarDeNotaEntradaDALI Is Nothing Then dataReaderContaAPagarDeNotaEntradaDALI.Close()
      End Try
      ' Nothing here means no matching row. That is distinct from the exception thrown when every
      ' key part is 0.
      Return _ContaAPagarDeNotaEntrada
   End Function

   ''' <summary>
   ''' Same query and mapping as Consultar, but it neither opens nor closes BDados. The caller must
   ''' already have the connection open, for example one shared through the Friend constructor, and
   ''' is responsible for closing it.
   ''' </summary>
   Friend Function _consultar(Optional ByVal CdFornecedor As Integer = 0,
                             Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal NoContasAPagar As Integer = 0, Optional ByVal NoNota As Integer = 0) As List(Of ContaAPagarDeNotaEntradaBO)
      Dim _ContaAPagarDeNotaEntradaDAL As IContaAPagarDeNotaEntradaDAL = FabricaDeDados.FabricarContaAPagarDeNotaEntradaDAL
      Dim dataReaderContaAPagarDeNotaEntradaDALI As Data.Common.DbDataReader = Nothing
      Dim _ContaAPagarDeNotaEntrada As List(Of ContaAPagarDeNotaEntradaBO) = New List(Of ContaAPagarDeNotaEntradaBO)

      Try

         ' The permission lookup also runs on the caller's connection, so that connection must be
         ' open before this call.
         If Not _acessoPermitido("Consultar") Then
            Throw New ErroGenericoException("Usuário não tem permissão para consultar")
         End If

         ' Uses the same filters and the same empty last argument as the public Consultar.
         dataReaderContaAPagarDeNotaEntradaDALI = _ContaAPagarDeNotaEntradaDAL._consultar(BDados, CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoContasAPagar, NoNota, "")

         ' Rows are mapped exactly as in Consultar; only the connection lifetime differs.
         Do While dataReaderContaAPagarDeNotaEntradaDALI.Read
            Dim _ContaAPagarDeNotaEntradaBO As New ContaAPagarDeNotaEntradaBO(BDados)
            With _ContaAPagarDeNotaEntradaBO

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_Fornecedor") Is DBNull.Value Then
                  .CdFornecedor = dataReaderContaAPagarDeNotaEntradaDALI("Cd_Fornecedor")
               Else
                  .CdFornecedor = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_PessoaUsuaria") Is DBNull.Value Then
                  .CdPessoaUsuaria = dataReaderContaAPagarDeNotaEntradaDALI("Cd_PessoaUsuaria")
               Else
                  .CdPessoaUsuaria = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_TipoNF") Is DBNull.Value Then
                  .CdTipoNF = dataReaderContaAPagarDeNotaEntradaDALI("Cd_TipoNF")
               Else
                  .CdTipoNF = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Ic_Sincronizado") Is DBNull.Value Then
                  .IcSincronizado = dataReaderContaAPagarDeNotaEntradaDALI("Ic_Sincronizado")
               Else
                  .IcSincronizado = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_Nota") Is DBNull.Value Then
                  .NoNota = dataReaderContaAPagarDeNotaEntradaDALI("No_Nota")
               Else
                  .NoNota = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_BancoContaAPagar") Is DBNull.Value Then
                  .CdBancoContaAPagar = dataReaderContaAPagarDeNotaEntradaDALI("Cd_BancoContaAPagar")
               Else
                  .CdBancoContaAPagar = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_FPag") Is DBNull.Value Then
                  .CdFPag = dataReaderContaAPagarDeNotaEntradaDALI("Cd_FPag")
               Else
                  .CdFPag = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_Pessoa") Is DBNull.Value Then
                  .CdPessoa = dataReaderContaAPagarDeNotaEntradaDALI("Cd_Pessoa")
               Else
                  .CdPessoa = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_TipoContaAPagar") Is DBNull.Value Then
                  .CdTipoContaAPagar = dataReaderContaAPagarDeNotaEntradaDALI("Cd_TipoContaAPagar")
               Else
                  .CdTipoContaAPagar = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Dt_Lancamento") Is DBNull.Value Then
                  .DtLancamento = dataReaderContaAPagarDeNotaEntradaDALI("Dt_Lancamento")
               Else
                  .DtLancamento = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Dt_Vencimento") Is DBNull.Value Then
                  .DtVencimento = dataReaderContaAPagarDeNotaEntradaDALI("Dt_Vencimento")
               Else
                  .DtVencimento = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value Then
                  .IcLancamentoFeitoPeloSistema = dataReaderContaAPagarDeNotaEntradaDALI("Ic_LancamentoFeitoPeloSistema")
               Else
                  .IcLancamentoFeitoPeloSistema = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Id_DocumentoFornecedor") Is DBNull.Value Then
                  .IdDocumentoFornecedor = dataReaderContaAPagarDeNotaEntradaDALI("Id_DocumentoFornecedor")
               Else
                  .IdDocumentoFornecedor = String.Empty
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_CodigoBarras") Is DBNull.Value Then
                  .NoCodigoBarras = dataReaderContaAPagarDeNotaEntradaDALI("No_CodigoBarras")
               Else
                  .NoCodigoBarras = String.Empty
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_ContasAPagar") Is DBNull.Value Then
                  .NoContasAPagar = dataReaderContaAPagarDeNotaEntradaDALI("No_ContasAPagar")
               Else
                  .NoContasAPagar = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_SeqDespesa") Is DBNull.Value Then
                  .NoSeqDespesa = dataReaderContaAPagarDeNotaEntradaDALI("No_SeqDespesa")
               Else
                  .NoSeqDespesa = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_Situacao") Is DBNull.Value Then
                  .NoSituacao = dataReaderContaAPagarDeNotaEntradaDALI("No_Situacao")
               Else
                  .NoSituacao = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Qt_DiasProtesto") Is DBNull.Value Then
                  .QtDiasProtesto = dataReaderContaAPagarDeNotaEntradaDALI("Qt_DiasProtesto")
               Else
                  .QtDiasProtesto = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_Acrescimo") Is DBNull.Value Then
                  .VlAcrescimo = dataReaderContaAPagarDeNotaEntradaDALI("Vl_Acrescimo")
               Else
                  .VlAcrescimo = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_Debito") Is DBNull.Value Then
                  .VlDebito = dataReaderContaAPagarDeNotaEntradaDALI("Vl_Debito")
               Else
                  .VlDebito = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_Descontos") Is DBNull.Value Then
                  .VlDescontos = dataReaderContaAPagarDeNotaEntradaDALI("Vl_Descontos")
               Else
                  .VlDescontos = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_MoraDiaria") Is DBNull.Value Then
                  .VlMoraDiaria = dataReaderContaAPagarDeNotaEntradaDALI("Vl_MoraDiaria")
               Else
                  .VlMoraDiaria = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_MoraMulta") Is DBNull.Value Then
                  .VlMoraMulta = dataReaderContaAPagarDeNotaEntradaDALI("Vl_MoraMulta")
               Else
                  .VlMoraMulta = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_Pagamentos") Is DBNull.Value Then
                  .VlPagamentos = dataReaderContaAPagarDeNotaEntradaDALI("Vl_Pagamentos")
               Else
                  .VlPagamentos = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_SaldoDebito") Is DBNull.Value Then
                  .VlSaldoDebito = dataReaderContaAPagarDeNotaEntradaDALI("Vl_SaldoDebito")
               Else
                  .VlSaldoDebito = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Nm_Fornecedor") Is DBNull.Value Then
                  .NmFornecedor = dataReaderContaAPagarDeNotaEntradaDALI("Nm_Fornecedor")
               Else
                  .NmFornecedor = String.Empty
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Ds_ContaAPagar") Is DBNull.Value Then
                  .DsContaAPagar = dataReaderContaAPagarDeNotaEntradaDALI("Ds_ContaAPagar")
               Else
                  .DsContaAPagar = String.Empty
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("DsSituacao") Is DBNull.Value Then
                  .DsSituacao = dataReaderContaAPagarDeNotaEntradaDALI("DsSituacao")
               Else
                  .DsSituacao = String.Empty
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Ds_FPag") Is DBNull.Value Then
                  .DsFPag = dataReaderContaAPagarDeNotaEntradaDALI("Ds_FPag")
               Else
                  .DsFPag = String.Empty
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_CheckSum") Is DBNull.Value Then
                  .NoCheckSum = dataReaderContaAPagarDeNotaEntradaDALI("No_CheckSum")
               Else
                  .NoCheckSum = Nothing
               End If

            End With
            _ContaAPagarDeNotaEntrada.Add(_ContaAPagarDeNotaEntradaBO)

         Loop

      Catch ex As Exception
         Throw ex
      Finally
         ' Only the reader is closed here; the connection is left as the caller had it so the
         ' caller can keep working on it.
         If Not dataReaderContaAPagarDeNotaEntradaDALI Is Nothing Then dataReaderContaAPagarDeNotaEntradaDALI.Close()
      End Try
      Return _ContaAPagarDeNotaEntrada
   End Function

   ''' <summary>
   ''' Single-record counterpart of _consultar. It has the same zero-key guard and first-row mapping
   ''' as Obter, and leaves the connection's lifetime to the caller.
   ''' </summary>
   Friend Function _obter(ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoContasAPagar As Integer, ByRef NoNota As Integer) As ContaAPagarDeNotaEntradaBO
      If CdFornecedor = Nothing And CdPessoaUsuaria = Nothing And CdTipoNF = Nothing And NoContasAPagar = Nothing And NoNota = Nothing Then
         Throw New Exception("Erro na consulta da ContaAPagarDeNotaEntrada, não foi informado o código para pesquisa")
      End If

      Dim _ContaAPagarDeNotaEntradaDAL As IContaAPagarDeNotaEntradaDAL = FabricaDeDados.FabricarContaAPagarDeNotaEntradaDAL
      Dim dataReaderContaAPagarDeNotaEntradaDALI As Data.Common.DbDataReader = Nothing
      Dim _ContaAPagarDeNotaEntrada As ContaAPagarDeNotaEntradaBO = Nothing

      Try

         If Not _acessoPermitido("Consultar") Then
            Throw New ErroGenericoException("Usuário não tem permissão para consultar")
         End If

         ' Runs on whatever state BDados is in; this method never calls AbrirConexao.
         dataReaderContaAPagarDeNotaEntradaDALI = _ContaAPagarDeNotaEntradaDAL._obter(BDados, CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoContasAPagar, NoNota)

         ' As in Obter, a second row from the query is never read.
         If dataReaderContaAPagarDeNotaEntradaDALI.Read Then
            Dim _ContaAPagarDeNotaEntradaBO As New ContaAPagarDeNotaEntradaBO(BDados)
            With _ContaAPagarDeNotaEntradaBO

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_Fornecedor") Is DBNull.Value Then
                  .CdFornecedor = dataReaderContaAPagarDeNotaEntradaDALI("Cd_Fornecedor")
               Else
                  .CdFornecedor = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_PessoaUsuaria") Is DBNull.Value Then
                  .CdPessoaUsuaria = dataReaderContaAPagarDeNotaEntradaDALI("Cd_PessoaUsuaria")
               Else
                  .CdPessoaUsuaria = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_TipoNF") Is DBNull.Value Then
                  .CdTipoNF = dataReaderContaAPagarDeNotaEntradaDALI("Cd_TipoNF")
               Else
                  .CdTipoNF = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Ic_Sincronizado") Is DBNull.Value Then
                  .IcSincronizado = dataReaderContaAPagarDeNotaEntradaDALI("Ic_Sincronizado")
               Else
                  .IcSincronizado = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_Nota") Is DBNull.Value Then
                  .NoNota = dataReaderContaAPagarDeNotaEntradaDALI("No_Nota")
               Else
                  .NoNota = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_BancoContaAPagar") Is DBNull.Value Then
                  .CdBancoContaAPagar = dataReaderContaAPagarDeNotaEntradaDALI("Cd_BancoContaAPagar")
               Else
                  .CdBancoContaAPagar = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_FPag") Is DBNull.Value Then
                  .CdFPag = dataReaderContaAPagarDeNotaEntradaDALI("Cd_FPag")
               Else
                  .CdFPag = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_Pessoa") Is DBNull.Value Then
                  .CdPessoa = dataReaderContaAPagarDeNotaEntradaDALI("Cd_Pessoa")
               Else
                  .CdPessoa = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Cd_TipoContaAPagar") Is DBNull.Value Then
                  .CdTipoContaAPagar = dataReaderContaAPagarDeNotaEntradaDALI("Cd_TipoContaAPagar")
               Else
                  .CdTipoContaAPagar = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Dt_Lancamento") Is DBNull.Value Then
                  .DtLancamento = dataReaderContaAPagarDeNotaEntradaDALI("Dt_Lancamento")
               Else
                  .DtLancamento = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Dt_Vencimento") Is DBNull.Value Then
                  .DtVencimento = dataReaderContaAPagarDeNotaEntradaDALI("Dt_Vencimento")
               Else
                  .DtVencimento = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value Then
                  .IcLancamentoFeitoPeloSistema = dataReaderContaAPagarDeNotaEntradaDALI("Ic_LancamentoFeitoPeloSistema")
               Else
                  .IcLancamentoFeitoPeloSistema = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Id_DocumentoFornecedor") Is DBNull.Value Then
                  .IdDocumentoFornecedor = dataReaderContaAPagarDeNotaEntradaDALI("Id_DocumentoFornecedor")
               Else
                  .IdDocumentoFornecedor = String.Empty
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_CodigoBarras") Is DBNull.Value Then
                  .NoCodigoBarras = dataReaderContaAPagarDeNotaEntradaDALI("No_CodigoBarras")
               Else
                  .NoCodigoBarras = String.Empty
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_ContasAPagar") Is DBNull.Value Then
                  .NoContasAPagar = dataReaderContaAPagarDeNotaEntradaDALI("No_ContasAPagar")
               Else
                  .NoContasAPagar = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_SeqDespesa") Is DBNull.Value Then
                  .NoSeqDespesa = dataReaderContaAPagarDeNotaEntradaDALI("No_SeqDespesa")
               Else
                  .NoSeqDespesa = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_Situacao") Is DBNull.Value Then
                  .NoSituacao = dataReaderContaAPagarDeNotaEntradaDALI("No_Situacao")
               Else
                  .NoSituacao = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Qt_DiasProtesto") Is DBNull.Value Then
                  .QtDiasProtesto = dataReaderContaAPagarDeNotaEntradaDALI("Qt_DiasProtesto")
               Else
                  .QtDiasProtesto = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_Acrescimo") Is DBNull.Value Then
                  .VlAcrescimo = dataReaderContaAPagarDeNotaEntradaDALI("Vl_Acrescimo")
               Else
                  .VlAcrescimo = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_Debito") Is DBNull.Value Then
                  .VlDebito = dataReaderContaAPagarDeNotaEntradaDALI("Vl_Debito")
               Else
                  .VlDebito = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_Descontos") Is DBNull.Value Then
                  .VlDescontos = dataReaderContaAPagarDeNotaEntradaDALI("Vl_Descontos")
               Else
                  .VlDescontos = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_MoraDiaria") Is DBNull.Value Then
                  .VlMoraDiaria = dataReaderContaAPagarDeNotaEntradaDALI("Vl_MoraDiaria")
               Else
                  .VlMoraDiaria = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_MoraMulta") Is DBNull.Value Then
                  .VlMoraMulta = dataReaderContaAPagarDeNotaEntradaDALI("Vl_MoraMulta")
               Else
                  .VlMoraMulta = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_Pagamentos") Is DBNull.Value Then
                  .VlPagamentos = dataReaderContaAPagarDeNotaEntradaDALI("Vl_Pagamentos")
               Else
                  .VlPagamentos = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Vl_SaldoDebito") Is DBNull.Value Then
                  .VlSaldoDebito = dataReaderContaAPagarDeNotaEntradaDALI("Vl_SaldoDebito")
               Else
                  .VlSaldoDebito = Nothing
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Nm_Fornecedor") Is DBNull.Value Then
                  .NmFornecedor = dataReaderContaAPagarDeNotaEntradaDALI("Nm_Fornecedor")
               Else
                  .NmFornecedor = String.Empty
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Ds_ContaAPagar") Is DBNull.Value Then
                  .DsContaAPagar = dataReaderContaAPagarDeNotaEntradaDALI("Ds_ContaAPagar")
               Else
                  .DsContaAPagar = String.Empty
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("DsSituacao") Is DBNull.Value Then
                  .DsSituacao = dataReaderContaAPagarDeNotaEntradaDALI("DsSituacao")
               Else
                  .DsSituacao = String.Empty
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("Ds_FPag") Is DBNull.Value Then
                  .DsFPag = dataReaderContaAPagarDeNotaEntradaDALI("Ds_FPag")
               Else
                  .DsFPag = String.Empty
               End If

               If Not dataReaderContaAPagarDeNotaEntradaDALI("No_CheckSum") Is DBNull.Value Then
                  .NoCheckSum = dataReaderContaAPagarDeNotaEntradaDALI("No_CheckSum")
               Else
                  .NoCheckSum = Nothing
               End If

            End With
            _ContaAPagarDeNotaEntrada = _ContaAPagarDeNotaEntradaBO
         End If

      Catch ex As Exception
         Throw ex
      Finally
         ' Closes the reader but not the connection, in line with the caller owning the
         ' connection's lifetime.
         If Not dataReaderContaAPagarDeNotaEntradaDALI Is Nothing Then dataReaderContaAPagarDeNotaEntradaDALI.Close()
      End Try
      Return _ContaAPagarDeNotaEntrada
   End Function

   ''' <summary>
   ''' Saves the changed BOs in the list in one transaction: either every _salvar call commits
   ''' together, or none does if any throws. BOs whose FoiAtualizado is False are skipped, so a list
   ''' with no changes opens and completes a scope without writing anything.
   ''' </summary>
   Public Sub Salvar(ByRef ContaAPagarDeNotaEntradaBO As List(Of ContaAPagarDeNotaEntradaBO))
      Try
         ' Permission is checked on a connection opened outside the transaction. That connection
         ' is closed right away so the writes can use one opened inside the scope.
         BDados.AbrirConexao()
         If Not _acessoPermitido("Alterar") Then
            Throw New ErroGenericoException("Usuário não tem permissão para salvar")
         End If
         BDados.FecharConexao()
         ' RequiresNew starts a fresh transaction even when the caller is already inside one, so
         ' these writes commit or roll back independently of any outer scope.
         Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

            ' Opening the connection inside the scope is what lets the provider enlist it in the
            ' ambient transaction; a connection left open from before would not take part.
            BDados.AbrirConexao()
            For Each _ContaAPagarDeNotaEntradaBOI As ContaAPagarDeNotaEntradaBO In ContaAPagarDeNotaEntradaBO
               ' FoiAtualizado decides which items are written; unchanged items are not sent to
               ' _salvar.
               If _ContaAPagarDeNotaEntradaBOI.FoiAtualizado Then
                  ' DefinirBDados binds the item to this class's connection so that its save runs
                  ' on the connection enlisted in this scope.
                  _ContaAPagarDeNotaEntradaBOI.DefinirBDados(BDados)
                  _ContaAPagarDeNotaEntradaBOI._salvar()
               End If
            Next
            ' Complete marks the scope for commit. If an exception skips this line, disposing the
            ' scope at End Using rolls every write back.
            transacao.Complete()
         End Using
      Catch ex As Exception
         Throw ex
      Finally
         ' Closes the connection after the scope has been disposed, on both success and failure.
         BDados.FecharConexao()
      End Try
   End Sub

   ''' <summary>
   ''' Single-item version. It saves the BO inside its own RequiresNew transaction and does not
   ''' check FoiAtualizado, so it writes even an unchanged item.
   ''' </summary>
   Public Sub Salvar(ByRef ContaAPagarDeNotaEntradaBO As ContaAPagarDeNotaEntradaBO)
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Alterar") Then
            Throw New ErroGenericoException("Usuário não tem permissão para salvar")
         End If
         ' Closed before the scope starts, for the same enlistment reason as the list version.
         BDados.FecharConexao()

         Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

            ' Reopened inside the scope so that _salvar runs within the new transaction.
            BDados.AbrirConexao()
            ContaAPagarDeNotaEntradaBO.DefinirBDados(BDados)
            ContaAPagarDeNotaEntradaBO._salvar()
            ' Without this call, End Using would roll back the single save.
            transacao.Complete()
         End Using

      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try

   End Sub

   ''' <summary>
   ''' Returns an empty BO bound to BDados after the "Incluir" permission check. The connection is
   ''' opened only for that check and is closed in Finally before the caller uses the BO.
   ''' </summary>
   Public Function Novo() As ContaAPagarDeNotaEntradaBO
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Incluir") Then
            Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
         End If
         ' The BO gets this class's BancoDeDados, so a later Incluir or Salvar on this instance
         ' rebinds it to that same object.
         Return New ContaAPagarDeNotaEntradaBO(BDados)
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Function

   ''' <summary>
   ''' Inserts one BO and returns the Integer produced by its _incluir. Unlike Salvar, no
   ''' TransactionScope is created here, so the insert runs on the plain connection within whatever
   ''' ambient transaction the caller already has.
   ''' </summary>
   Public Function Incluir(ByRef ContaAPagarDeNotaEntrada As ContaAPagarDeNotaEntradaBO) As Integer
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Incluir") Then
            Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
         End If
         ' Binding must happen before _incluir, so that the insert uses the connection opened on
         ' the line above.
         ContaAPagarDeNotaEntrada.DefinirBDados(BDados)
         ' The return value is computed before Finally runs, so the connection is closed only
         ' after _incluir finishes.
         Return ContaAPagarDeNotaEntrada._incluir()
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Function

   ''' <summary>
   ''' Updates one BO directly, with no transaction scope and without checking FoiAtualizado. It
   ''' uses the same open, check, bind, call, close sequence as Incluir.
   ''' </summary>
   Public Sub Alterar(ByRef ContaAPagarDeNotaEntrada As ContaAPagarDeNotaEntradaBO)
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Alterar") Then
            Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
         End If
         ' Rebinds the BO even if it was loaded through another BancoDeDados, so the update runs
         ' on this class's connection.
         ContaAPagarDeNotaEntrada.DefinirBDados(BDados)
         ContaAPagarDeNotaEntrada._alterar()
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Sub

   ''' <summary>
   ''' Deletes every BO in the list inside one RequiresNew transaction; unlike the list Salvar, it
   ''' does not filter on FoiAtualizado. An empty list still opens and completes a scope, with no
   ''' deletes.
   ''' </summary>
   Public Sub Excluir(ByRef ContaAPagarDeNotaEntradaBO As List(Of ContaAPagarDeNotaEntradaBO), Optional ByVal IcSincronizando As Boolean = False)
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Excluir") Then
            Throw New ErroGenericoException("Usuário não tem permissão para excluir")
         End If
         ' Closed before the scope begins so the reopened connection enlists in the new
         ' transaction.
         BDados.FecharConexao()
         Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

            BDados.AbrirConexao()
            ' If any _excluir throws, the loop stops, Complete is never reached, and the deletes
            ' already made in this call roll back.
            For Each _ContaAPagarDeNotaEntradaBOI As ContaAPagarDeNotaEntradaBO In ContaAPagarDeNotaEntradaBO
               _ContaAPagarDeNotaEntradaBOI.DefinirBDados(BDados)
               _ContaAPagarDeNotaEntradaBOI._excluir()
            Next
            ' Commits all deletes in the list together.
            transacao.Complete()
         End Using

      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Sub

   ''' <summary>
   ''' Deletes one BO under its own RequiresNew scope, using the same close-then-reopen connection
   ''' sequence as the list version.
   ''' </summary>
   Public Sub Excluir(ByRef ContaAPagarDeNotaEntradaBO As ContaAPagarDeNotaEntradaBO, Optional ByVal IcSincronizando As Boolean = False)
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Excluir") Then
            Throw New ErroGenericoException("Usuário não tem permissão para excluir")
         End If
         BDados.FecharConexao()
         Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

            ' Reopened inside the scope so the single delete belongs to the new transaction.
            BDados.AbrirConexao()
            ContaAPagarDeNotaEntradaBO.DefinirBDados(BDados)
            ContaAPagarDeNotaEntradaBO._excluir()
            transacao.Complete()
         End Using

      Catch ex As Exception
         Throw ex
      Finally
         ' The connection is closed whether or not the delete committed.
         BDados.FecharConexao()
      End Try
   End Sub

   ''' <summary>
   ''' Maps an operation name to a permission answer. "Consultar", "Incluir", "Alterar", "Excluir"
   ''' and "Impremir" (spelled as in the code) return True, and any other name throws rather than
   ''' returning False. Callers must pass one of these exact strings.
   ''' </summary>
   Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

      ' Starts as False, but every path through the Select Case either sets it to True or throws.
      Dim _retorno As Boolean = False

      ' Contexto._obterUsuario runs on BDados, so callers open the connection before this call;
      ' the Friend readers rely on their caller having done so. A failed lookup surfaces from
      ' here.
      Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

      Select Case dsMetodo
         Case "Consultar"
            _retorno = True
         Case "Incluir"
            _retorno = True
         Case "Alterar"
            _retorno = True
         Case "Excluir"
            _retorno = True
         Case "Impremir"
            _retorno = True
         Case Else
            ' The operation name and the support notice are joined and placed into the message's
            ' single format placeholder.
            Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
      End Select

      Return _retorno
   End Function

   ''' <summary>
   ''' Tells whether any record matching the filters has a No_Situacao other than
   ''' SituacaoPagamento.Pendente. It returns True at the first such row. If no row differs, or no
   ''' row matches, execution reaches End Function and the Boolean default, False, is returned.
   ''' CdTipoNF is an Integer here, not a Byte as in the other readers.
   ''' </summary>
   Public Function ConsultarSituacaoDiferenteDePendente(ByVal CdPessoaUsuaria As Integer, CdFornecedor As Integer, CdTipoNF As Integer, NoContasAPagar As Integer, NoNota As Integer) As Boolean
      Dim _ContaAPagarDeNotaEntradaDAL As IContaAPagarDeNotaEntradaDAL = FabricaDeDados.FabricarContaAPagarDeNotaEntradaDAL
      Dim dataReaderContaAPagarDeNotaEntradaDALI As Data.Common.DbDataReader = Nothing
      Dim _ContaAPagarDeNotaEntrada As List(Of ContaAPagarDeNotaEntradaBO) = New List(Of ContaAPagarDeNotaEntradaBO)
      Try

         ' Opened first because the permission lookup and the query both need the connection.
         BDados.AbrirConexao()
         If Not _acessoPermitido("Consultar") Then
            Throw New ErroGenericoException("Usuário não tem permissão para consultar")
         End If

         ' Same list query as Consultar, with an empty string as the last argument.
         dataReaderContaAPagarDeNotaEntradaDALI = _ContaAPagarDeNotaEntradaDAL._consultar(BDados, CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoContasAPagar, NoNota, "")

         ' Rows are scanned in reader order, and scanning stops at the first one whose situation
         ' differs from Pendente.
         Do While dataReaderContaAPagarDeNotaEntradaDALI.Read
            Dim _ContaAPagarDeNotaEntradaBO As New ContaAPagarDeNotaEntradaBO(BDados)
            With _ContaAPagarDeNotaEntradaBO
               ' Only No_Situacao is inspected, and the BO built for the row is never populated.
               ' For example, rows with situations Pendente, Pendente and then any other value
               ' return True while reading the third row.
               If dataReaderContaAPagarDeNotaEntradaDALI("No_Situacao") <> Comum.Enumerador.SituacaoPagamento.Pendente Then
                  ' Returning from inside Try still runs Finally, so this early exit also closes
                  ' the connection and the reader.
                  Return True
               End If
            End With
         Loop
      Catch ex As Exception
         Throw ex
      Finally
         ' Cleanup follows Consultar: the connection is closed first, then the reader if one was
         ' returned.
         BDados.FecharConexao()
         If Not dataReaderContaAPagarDeNotaEntradaDALI Is Nothing Then dataReaderContaAPagarDeNotaEntradaDALI.Close()
      End Try
   End Function

#End Region
End Class
