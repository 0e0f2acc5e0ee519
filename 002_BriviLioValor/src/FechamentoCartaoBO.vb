Imports System.ComponentModel
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Transacao
Imports System.Data.Common

''' <summary>
''' Business object for one card settlement row, keyed by CdFechamentoCartao plus CdPessoaUsuaria.
''' Property setters mark the object as changed, and NoCheckSum is compared with the stored value
''' before an update so that edits based on an old read are rejected.
''' </summary>
Public Class FechamentoCartaoBO

#Region "Atributos"

   Private _cdAdministradoraCartao As Integer
   Private _cdFechamentoCartao As Integer
   Private _cdPessoaUsuaria As Integer
   Private _dtFechamentoCartao As Date
   Private _nmAdministradoraCartao As String
   Private _icSincronizado As Boolean
   Private _dtCreditoBanco As Date
   Private _cdBandeiraCartao As Integer
   Private _noParcela As Integer
   Private _qtParcelas As Integer
   Private _cdBanco As Integer
   Private _cdAgencia As Integer
   Private _cdConta As String
   Private _cdTipoLanCCBancaria As Byte
   Private _dtLanPrevisto As Date
   Private _vlLancamento As Decimal
   Private _vlAdministracao As Decimal
   Private _vlVenda As Decimal
   Private _txAdministracao As Decimal
   Private _nmBandeiraCartao As String
   Private _dsHistorico As String
   Private _cdSeqDespesa As Integer
   Private _noItemDespesa As Integer
   Private _noLanCcBancaria As Integer
   Private _vlSomaFechamentoCartao As Decimal
   Private _vlSomaRecebimentoCartaoNosCaixa As Decimal
   Private _noCheckSum As Integer
   Private _noEdicaoObjeto As TipoEdicao
   Private _icSincronizando as Boolean
   Private _BDados As BancoDeDados
   Private _icFoiAtualizado As Boolean = False
   Private _idConexaoCarregada As Integer

#End Region

#Region "Construtores"

   ''' <summary>
   ''' Construtor padrão da classe FechamentoCartaoBO.
   ''' </summary>

Friend Sub New(ByRef BDados As BancoDeDados)

    _BDados = BDados

End Sub

#End Region

#Region "Propriedades"

   ''' <summary>
   ''' Obtem ou define valor da CdAdministradoraCartao.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: CDADMINISTRADORACARTAO.
   ''' "Usado para identificar a administradoras de cartões de crédito"</remarks>

   Public Property CdAdministradoraCartao() As Integer
      Get
         Return _cdAdministradoraCartao
      End Get
      Set(ByVal value As Integer)
         ' The flag is set only when the value actually changes, so assigning the current value
         ' again leaves FoiAtualizado unchanged. The other mapped setters follow the same rule.
         If _cdAdministradoraCartao <> value Then
            _cdAdministradoraCartao = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da CdFechamentoCartao.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: CDFECHAMENTOCARTAO.
   ''' "Contem o numero da venda"</remarks>

   Public Property CdFechamentoCartao() As Integer
      Get
         Return _cdFechamentoCartao
      End Get
      Set(ByVal value As Integer)
         If _cdFechamentoCartao <> value Then
            _cdFechamentoCartao = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da CdPessoaUsuaria.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: CDPESSOAUSUARIA.</remarks>

   Public Property CdPessoaUsuaria() As Integer
      Get
         Return _cdPessoaUsuaria
      End Get
      Set(ByVal value As Integer)
         If _cdPessoaUsuaria <> value Then
            _cdPessoaUsuaria = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da DtFechamentoCartao.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: DTFECHAMENTOCARTAO.
   ''' "Data do periodo do periodo"</remarks>

   Public Property DtFechamentoCartao() As Date
      Get
         Return _dtFechamentoCartao
      End Get
      Set(ByVal value As Date)
         If _dtFechamentoCartao <> value Then
            _dtFechamentoCartao = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da NmAdministradoraCartao.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: NMADMINISTRADORACARTAO.</remarks>

   Public Property NmAdministradoraCartao() As String
      Get
         Return _nmAdministradoraCartao
      End Get
      Set(ByVal value As String)
         ' VB string comparison treats Nothing and an empty string as equal, so switching between
         ' them does not mark the object as updated.
         If _nmAdministradoraCartao <> value Then
            _nmAdministradoraCartao = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da IcSincronizado.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: ICSINCRONIZADO.
   ''' "Este campo identifica se o registro foi sincronizado ou nao."</remarks>

   Public Property IcSincronizado() As Boolean
      Get
         Return _icSincronizado
      End Get
      Set(ByVal value As Boolean)
         If _icSincronizado <> value Then
            _icSincronizado = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da DtCreditoBanco.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: DTCREDITOBANCO.
   ''' "Informe a data de crédito no banco"</remarks>

   Public Property DtCreditoBanco() As Date
      Get
         Return _dtCreditoBanco
      End Get
      Set(ByVal value As Date)
         If _dtCreditoBanco <> value Then
            _dtCreditoBanco = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da CdBandeiraCartao.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: CDBANDEIRACARTAO.
   ''' "Bandeira do cartão"</remarks>

   Public Property CdBandeiraCartao() As Integer
      Get
         Return _cdBandeiraCartao
      End Get
      Set(ByVal value As Integer)
         If _cdBandeiraCartao <> value Then
            _cdBandeiraCartao = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da NoParcela.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: NOPARCELA.
   ''' "Contem o numero de partecelas do cartão."</remarks>

   Public Property NoParcela() As Integer
      Get
         Return _noParcela
      End Get
      Set(ByVal value As Integer)
         If _noParcela <> value Then
            _noParcela = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da QtParcelas.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: QTPARCELAS.
   ''' "Quantidade total parcela"</remarks>

   Public Property QtParcelas() As Integer
      Get
         Return _qtParcelas
      End Get
      Set(ByVal value As Integer)
         If _qtParcelas <> value Then
            _qtParcelas = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da CdBanco.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: CDBANCO.
   ''' "Banco que será feito a previsão"</remarks>

   Public Property CdBanco() As Integer
      Get
         Return _cdBanco
      End Get
      Set(ByVal value As Integer)
         If _cdBanco <> value Then
            _cdBanco = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da CdAgencia.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: CDAGENCIA.
   ''' "Agência de onde e para onde é enviado o valor"</remarks>

   Public Property CdAgencia() As Integer
      Get
         Return _cdAgencia
      End Get
      Set(ByVal value As Integer)
         If _cdAgencia <> value Then
            _cdAgencia = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da CdConta.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: CDCONTA.
   ''' "Na Conta é que o valor será creditado."</remarks>

   Public Property CdConta() As String
      Get
         Return _cdConta
      End Get
      Set(ByVal value As String)
         If _cdConta <> value Then
            _cdConta = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da CdTipoLanCCBancaria.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: CDTIPOLANCCBANCARIA.
   ''' "Identifica o tipo de lançamento (C - Credito / D - Debito)."</remarks>

   Public Property CdTipoLanCCBancaria() As Byte
      Get
         Return _cdTipoLanCCBancaria
      End Get
      Set(ByVal value As Byte)
         If _cdTipoLanCCBancaria <> value Then
            _cdTipoLanCCBancaria = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da DtLanPrevisto.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: DTLANPREVISTO.
   ''' "Caso nao tenha confirmacao, é a data de credito."</remarks>

   Public Property DtLanPrevisto() As Date
      Get
         Return _dtLanPrevisto
      End Get
      Set(ByVal value As Date)
         If _dtLanPrevisto <> value Then
            _dtLanPrevisto = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da VlLancamento.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: VLLANCAMENTO.
   ''' "Contem o valor a ser lançado"</remarks>

   Public Property VlLancamento() As Decimal
      Get
         Return _vlLancamento
      End Get
      Set(ByVal value As Decimal)
         If _vlLancamento <> value Then
            _vlLancamento = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da VlAdministracao.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: VLADMINISTRACAO.</remarks>

   Public Property VlAdministracao() As Decimal
      Get
         Return _vlAdministracao
      End Get
      Set(ByVal value As Decimal)
         If _vlAdministracao <> value Then
            _vlAdministracao = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da VlVenda.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: VLVENDA.</remarks>

   Public Property VlVenda() As Decimal
      Get
         Return _vlVenda
      End Get
      Set(ByVal value As Decimal)
         If _vlVenda <> value Then
            _vlVenda = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da TxAdministracao.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: TXADMINISTRACAO.</remarks>

   Public Property TxAdministracao() As Decimal
      Get
         Return _txAdministracao
      End Get
      Set(ByVal value As Decimal)
         If _txAdministracao <> value Then
            _txAdministracao = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da NmBandeiraCartao.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: NMBANDEIRACARTAO.</remarks>

   Public Property NmBandeiraCartao() As String
      Get
         Return _nmBandeiraCartao
      End Get
      Set(ByVal value As String)
         If _nmBandeiraCartao <> value Then
            _nmBandeiraCartao = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da DsHistorico.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: DSHISTORICO.</remarks>

   Public Property DsHistorico() As String
      Get
         Return _dsHistorico
      End Get
      Set(ByVal value As String)
         If _dsHistorico <> value Then
            _dsHistorico = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da CdSeqDespesa.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: CDSEQDESPESA.
   ''' "Contem o sequecial das despesas do cartão"</remarks>

   Public Property CdSeqDespesa() As Integer
      Get
         Return _cdSeqDespesa
      End Get
      Set(ByVal value As Integer)
         If _cdSeqDespesa <> value Then
            _cdSeqDespesa = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da NoItemDespesa.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: NOITEMDESPESA.
   ''' "Contem o número do item das despesas do cartão."</remarks>

   Public Property NoItemDespesa() As Integer
      Get
         Return _noItemDespesa
      End Get
      Set(ByVal value As Integer)
         If _noItemDespesa <> value Then
            _noItemDespesa = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da NoLanCcBancaria.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: NOLANCCBANCARIA.
   ''' "Contém o número do lançamento bancário"</remarks>

   Public Property NoLanCcBancaria() As Integer
      Get
         Return _noLanCcBancaria
      End Get
      Set(ByVal value As Integer)
         If _noLanCcBancaria <> value Then
            _noLanCcBancaria = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da VlSomaFechamentoCartao.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: VLSOMAFECHAMENTOCARTAO.
   ''' "Campo usa para gravar o valor de fechamento calculado pelo modulo de entrada de cartao."</remarks>

   Public Property VlSomaFechamentoCartao() As Decimal
      Get
         Return _vlSomaFechamentoCartao
      End Get
      Set(ByVal value As Decimal)
         If _vlSomaFechamentoCartao <> value Then
            _vlSomaFechamentoCartao = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da VlSomaRecebimentoCartaoNosCaixa.
   ''' </summary>
   ''' <remarks>Propriedade de mapeamento com o campo do banco de dados: VLSOMARECEBIMENTOCARTAONOSCAIXA.
   ''' "Campo usado para gravar o valor de recebimento de cartão nos caixas."</remarks>

   Public Property VlSomaRecebimentoCartaoNosCaixa() As Decimal
      Get
         Return _vlSomaRecebimentoCartaoNosCaixa
      End Get
      Set(ByVal value As Decimal)
         If _vlSomaRecebimentoCartaoNosCaixa <> value Then
            _vlSomaRecebimentoCartaoNosCaixa = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da NoCheckSum.
   ''' </summary>
   ''' <remarks>Propriedade a ser controlada pela aplicação.
   ''' "Informações da quantidade de alterações que este registro sofreu no bando de dados"</remarks>

   Public Property NoCheckSum() As Integer
      Get
         Return _noCheckSum
      End Get
      Set(ByVal value As Integer)
         ' No change flag is set here because this value is the concurrency token read from the
         ' database, not edited data.
         _noCheckSum = value
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor da NoEdicaoObjeto.
   ''' </summary>
   ''' <remarks>Importante para a informação do tipo de instrução que será realizada nos metodos de persistencia.
   ''' "Qual instrução está sendo executada atualmente."</remarks>

   Public Property NoEdicaoObjeto() As TipoEdicao
      Get
         Return _noEdicaoObjeto
      End Get
      Set(ByVal value As TipoEdicao)
         ' The edit mode only steers _salvar and _validar and does not mark the object as updated.
         _noEdicaoObjeto = value
      End Set
   End Property

   ''' <summary>
   ''' Obtem ou define valor do IcSincronizando.
   ''' </summary>
   Public Property IcSincronizando() As Boolean
      Get
         Return _icSincronizando
      End Get
      Set(ByVal value As Boolean)
         _icSincronizando = value
      End Set
   End Property

   ''' <summary>
   ''' Retorna o objeto de conexão com o banco de dados
   ''' </summary>
   Public ReadOnly Property BDados() As BancoDeDados
    Get
        Return _BDados
    End Get
   End Property

#End Region

#Region "Métodos"

   ''' <summary>
   ''' Limpa as propriedades e atributos da classe.
   ''' </summary>

   Public Sub Limpar()
      ' Fields are written directly, so the change flag, the edit mode, the synchronizing flag and
      ' the connection keep their current values.
      _cdAdministradoraCartao = 0
      _cdFechamentoCartao = 0
      _cdPessoaUsuaria = 0
      ' Nothing on a Date field stores Date.MinValue, which _validar reports as a missing date.
      _dtFechamentoCartao = Nothing
      _nmAdministradoraCartao = String.Empty
      _dtCreditoBanco = Nothing
      _cdBandeiraCartao = 0
      _noParcela = 0
      _cdBanco = 0
      _cdAgencia = 0
      _cdConta = 0
      _cdTipoLanCCBancaria = 0
      _dtLanPrevisto = Nothing
      _vlLancamento = 0
      _vlAdministracao = 0
      _txAdministracao = 0
      _nmBandeiraCartao = String.Empty
      _dsHistorico = String.Empty
      _qtParcelas = 0
      _vlVenda = 0
      _cdSeqDespesa = 0
      _noLanCcBancaria = 0
      _noItemDespesa = 0
      _icSincronizado = False
      _vlSomaFechamentoCartao = 0
      _vlSomaRecebimentoCartaoNosCaixa = 0
      _noCheckSum = 0

   End Sub

   ''' <summary>
   '''  Informa se a classe foi atualizada
   ''' </summary>
   ''' <returns>True ou False conforme o estado do objeto</returns>

   Public Function FoiAtualizado() As Boolean
      Return _icFoiAtualizado
   End Function

   ''' <summary>
   '''  Define uma nova conexão com o banco de dados
   ''' </summary>
   ''' <param name="BDados">Objeto com dados de conexao com o banco de dados</param>
   ''' <remarks>Define uma nova conexao com o banco de dados 
'''    Utilize esse metodo para trocar ou refazer a conexao com o banco de dados 
'''    Use-o com isolamento e com cuidado, quebrar o isolamento do objeto e ou no gereciamento da conexao 
'''    dentro ja realizada pode resultar em serios problemas para o dmento atual do objeto.</remarks>

   Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
    ' Every later query, clone and DAL call made by this object uses the connection given here.
    _BDados      = BDados

   End Sub

   ''' <summary>
   ''' Executa a consulta do objeto através da chave primaria, caso a chave não seja informada retorna exceção de erro, 
   ''' dados de consulta do objeto( SELECT )
   ''' </summary>

   Friend Sub _consultar()
      ' Both parts of the composite key are required. A zero in either one stops the method before
      ' any database access.
      If CdFechamentoCartao = 0 OrElse CdPessoaUsuaria = 0 Then
         Throw New Exception("Erro na consulta da FechamentoCartao, não foi informado o código para pesquisa")
      End If

      Dim _dal As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL()
      Dim DataReader As System.Data.Common.DbDataReader= Nothing

      Try
         DataReader = _dal._consultar(BDados, CdFechamentoCartao, CdPessoaUsuaria, "", Nothing, Nothing)
         ' When no row is found, the properties keep their previous values and no error is raised.
         If DataReader.Read() Then
            ' A DBNull column maps to the type default: zero, an empty string, False or
            ' Date.MinValue.
            If NOT DataReader.Item("Cd_AdministradoraCartao") Is System.DBNull.Value Then
                CdAdministradoraCartao = CType(DataReader.Item("Cd_AdministradoraCartao"), Integer)
            Else 
                CdAdministradoraCartao = 0
            End If

            If NOT DataReader.Item("Cd_FechamentoCartao") Is System.DBNull.Value Then
                ' Loading goes through the property setters, which raise the change flag. That is
                ' why the flag is cleared after the read.
                CdFechamentoCartao = CType(DataReader.Item("Cd_FechamentoCartao"), Integer)
            Else 
                CdFechamentoCartao = 0
            End If

            If NOT DataReader.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                CdPessoaUsuaria = CType(DataReader.Item("Cd_PessoaUsuaria"), Integer)
            Else 
                CdPessoaUsuaria = 0
            End If

            If NOT DataReader.Item("Dt_FechamentoCartao") Is System.DBNull.Value Then
                DtFechamentoCartao = CType(DataReader.Item("Dt_FechamentoCartao"), Date)
            Else 
                DtFechamentoCartao = Nothing
            End If

            If NOT DataReader.Item("Nm_AdministradoraCartao") Is System.DBNull.Value Then
                NmAdministradoraCartao = CType(DataReader.Item("Nm_AdministradoraCartao"), String)
            Else 
                NmAdministradoraCartao = String.Empty
            End If

            If NOT DataReader.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                IcSincronizado = CType(DataReader.Item("Ic_Sincronizado"), Boolean)
            Else 
                IcSincronizado = False
            End If

            ' The checksum loaded here is the value _validar later compares against the database
            ' before an update.
            If NOT DataReader.Item("No_CheckSum") Is System.DBNull.Value Then
                NoCheckSum = CType(DataReader.Item("No_CheckSum"), Integer)
            Else 
                NoCheckSum = 0
            End If

         End If
         ' A freshly loaded object reports FoiAtualizado as False. This also happens when no row
         ' was found.
         _icFoiAtualizado = False
      Catch ex As Exception
         Throw ex
      Finally
         ' The reader is closed on both the success path and the error path, so the connection is
         ' free for the next command.
         If Not DataReader Is Nothing Then DataReader.Close()
      End Try

   End Sub

   ''' <summary>
   ''' Executa a operação de persistência no banco de dados necessária (INSERT ou UPDATE).
   ''' </summary>
   ''' <returns>Código da informação salva.</returns>

   Friend Function _salvar() As Integer
      Try

         ' Incluindo always inserts and Alterando always updates. Any other edit mode asks the DAL
         ' whether the key already exists and picks the operation from the answer.
         If Me.NoEdicaoObjeto = TipoEdicao.Incluindo Then   ' for incluir
            Return Me._incluir()

         ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alterando Then ' for alterar
            ' The update path does not return here and reaches Return 0, so only an insert reports
            ' the saved code.
            _alterar()

         Else
            Dim _dal As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL()

            If (_dal._existe(BDados, Me.CdFechamentoCartao, Me.CdPessoaUsuaria))Then

               _alterar()
            Else
                Return _incluir()
            End If

         End If

      Catch ex As Exception
         Throw ex
      End Try
      ' Reached after an update, so callers receive 0 instead of the record code.
      Return 0
   End Function

   ''' <summary>
   ''' Executa a inclusão de uma nova informação no banco de dados.
   ''' </summary>

   Friend Function _incluir() As Integer
      Try
         Dim _dal As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL()

         ' A key is generated only when none is set, so a key supplied by the caller is kept. This
         ' must happen before _validar, which rejects a zero CdFechamentoCartao.
         If Me.CdFechamentoCartao = 0 Then
            Me.CdFechamentoCartao = Me._consultarIdentificadorFechamentoCartao(_dal)
         End If

         ' If validation throws, the generated key stays assigned to this object, and a later
         ' retry reuses it instead of asking for a new one.
         _validar()
         _dal._incluir(BDados, Me)
      Catch ex As Exception
         Throw ex
      End Try
      Return Me.CdFechamentoCartao
   End Function

   ''' <summary>
   ''' Executa a alteração do objeto no banco de dados.
   ''' </summary>

   Friend Function _alterar()
      Try
         _validar()
         Dim _dal As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL()

         ' Only the five fields compared in _objetoEIgual decide whether the DAL update runs. If
         ' the stored row already matches on those fields, nothing is written.
         If Me._registroFoiAlterado() Then
            _dal._alterar(BDados, Me)
         End If
      Catch ex As Exception
         Throw ex
      End Try
   End Function

   ''' <summary>
   ''' Executa a exclusão de um objeto no banco de dados.
   ''' </summary>

   Friend Sub _excluir()
      Try
         Dim _dal As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL()

         ' Deletion uses only the composite key. It runs no validation and no checksum comparison.
         _dal._excluir(BDados, Me.CdFechamentoCartao, Me.CdPessoaUsuaria)

      Catch ex As Exception
         Throw ex
      End Try
   End Sub

   ''' <summary>
   ''' Função da verificação do objeto, informa se o objeto foi alterado no banco de dados.
   ''' </summary>
   ''' <returns>True se foi alterado e False se nao.
   ''' </returns>

   Friend Function _registroFoiAlterado() As Boolean
      ' The clone carries the key, reloads the stored row over the same connection, and is then
      ' compared with this object's current values.
      Dim _clone As FechamentoCartaoBO = _clonarObjeto()
      ' If no row is found, the clone keeps the copied values, compares equal, and no update is
      ' issued.
      _clone._consultar()
      Return Not _objetoEIgual(_clone)
   End Function

   ''' <summary>
   ''' Clona o objeto para uma nova instancia.
   ''' </summary>

   Friend Function _clonarObjeto() As FechamentoCartaoBO

      ' The clone shares this object's BDados, so its query runs on the same connection and in the
      ' same transaction context.
      Dim ret As New FechamentoCartaoBO(me.BDados)

      With ret
          .CdAdministradoraCartao = Me.CdAdministradoraCartao
          .CdFechamentoCartao = Me.CdFechamentoCartao
          .CdPessoaUsuaria = Me.CdPessoaUsuaria
          .DtFechamentoCartao = Me.DtFechamentoCartao
          .IcSincronizado = Me.IcSincronizado
      End With


      Return ret

   End Function

   ''' <summary>
   '''  Função da Verificação da iqualidade do objeto com o enviado por parâmetro
   ''' </summary>
   ''' <param name="FechamentoCartaoBO">Objeto usado para comparação de igualdade</param>
   ''' <returns>True se igual e False se nao </returns>

   Friend Function _objetoEIgual(FechamentoCartaoBO As FechamentoCartaoBO) As Boolean
      ' Only these five fields take part in the comparison. Differences in amounts, bank data or
      ' history do not make the objects unequal.
      With FechamentoCartaoBO
          If NOT (.CdAdministradoraCartao = Me.CdAdministradoraCartao) Then Return False
          If NOT (.CdFechamentoCartao = Me.CdFechamentoCartao) Then Return False
          If NOT (.CdPessoaUsuaria = Me.CdPessoaUsuaria) Then Return False
          If NOT (.DtFechamentoCartao = Me.DtFechamentoCartao) Then Return False
          If NOT (.IcSincronizado = Me.IcSincronizado) Then Return False
      End With
      Return True
   End Function


   ''' <summary>
   ''' Consulta o código disponível para o identificador deste objeto.
   ''' </summary>

   Private Function _consultarIdentificadorFechamentoCartao(ByRef dal As IFechamentoCartaoDAL) As Integer
      ' The DAL supplies the next available identifier. This is called only when the object has no
      ' key yet.
      Return dal._consultarIdentificador(BDados)
   End Function

   ''' <summary>
   ''' Validação do objeto FechamentoCartaoBO para persistência no banco de dados.
   ''' Toda validação de persistencia no banco de dados deve ser feita aqui.
   ''' </summary>

   Private Sub _validar()

      Dim dalFechamentoCartao As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL()
      ' Errors accumulate here, each one tied to a property name, so the caller can show them
      ' field by field.
      Dim listaDeErros As New System.Collections.Generic.List(of ExceptionValidacaoVO)
      Dim erroValidacao As Boolean = False

         ' While synchronizing, every check is skipped, including the checksum comparison and the
         ' required fields, so the DAL receives the object exactly as it is.
         If IcSincronizando Then
            Exit Sub
         End If

         ' Optimistic concurrency check, done only when NoEdicaoObjeto is Alterando. For example,
         ' if this object was loaded with NoCheckSum 3 and the stored row now reports 4, the
         ' update is refused with a validation error instead of overwriting the other edit.
         If Me.NoEdicaoObjeto = TipoEdicao.Alterando Then
            Dim NovoCheckSum As Integer = dalFechamentoCartao._obterNoCheckSum(BDados, Me.CdFechamentoCartao, Me.CdPessoaUsuaria)
            If NovoCheckSum <> Me.NoCheckSum Then
               listaDeErros.Add(New ExceptionValidacaoVO("CdFechamentoCartao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
               erroValidacao = True
            End If
         End If

         ' Pessoa Usuária
         If Me.CdPessoaUsuaria = 0 Then
            listaDeErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            erroValidacao = True
         End If

         ' Cd_Fechamento Cartão
         If Me.CdFechamentoCartao = 0 Then
            listaDeErros.Add(New ExceptionValidacaoVO("CdFechamentoCartao", "Obrigatório"))
            erroValidacao = True
         End If

         ' CD Dministradora CARTÃO
         If Me.CdAdministradoraCartao = 0 Then
            listaDeErros.Add(New ExceptionValidacaoVO("CdAdministradoraCartao", "Obrigatório"))
            erroValidacao = True
         End If

         ' Data Fechamento do Cartão
         If Me.DtFechamentoCartao = Nothing Then
            listaDeErros.Add(New ExceptionValidacaoVO("DtFechamentoCartao", "Obrigatório"))
            erroValidacao = True
         End If

         ' Every failed rule is collected first and then thrown together in a single exception, so
         ' the caller sees all missing fields at once rather than only the first.
         If erroValidacao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}",Me.CdFechamentoCartao.ToString), Nothing, listaDeErros)
         End If

   End Sub

#End Region

End Class
