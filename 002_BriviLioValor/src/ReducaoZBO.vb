''' <summary>
''' Holds one Z-reduction row keyed by CdPessoaUsuaria, DtMovimento and NoImpressora. Changes are
''' tracked through _icFoiAtualizado, and NoCheckSum is used to reject edits to a copy that no
''' longer matches the database.
''' </summary>
Public Class ReducaoZBO

#Region "Atributos"
   ''' <summary>
   ''' AlT01 to AlT20 are plain Decimal slots that _consultar loads from columns Al_T01 to Al_T20,
   ''' turning a DBNull column into Decimal.Zero. Limpar clears them with Nothing, which for Decimal
   ''' is also 0. _consultar, _clonarObjeto and _objetoEIgual each handle the twenty slots one line
   ''' per slot, in ascending order. A new slot therefore needs a line in each of those methods, and
   ''' in Limpar, before loads, copies and comparisons see it.
   ''' </summary>
   Private _alT01 As Decimal
   Private _alT02 As Decimal
   Private _alT03 As Decimal
   Private _alT04 As Decimal
   Private _alT05 As Decimal
   Private _alT06 As Decimal
   Private _alT07 As Decimal
   Private _alT08 As Decimal
   Private _alT09 As Decimal
   Private _alT10 As Decimal
   Private _alT11 As Decimal
   Private _alT12 As Decimal
   Private _alT13 As Decimal
   Private _alT14 As Decimal
   Private _alT15 As Decimal
   Private _alT16 As Decimal
   Private _alT17 As Decimal
   Private _alT18 As Decimal
   Private _alT19 As Decimal
   Private _alT20 As Decimal
   ''' <summary>
   ''' Text fields such as this one start as Nothing. Limpar sets them to String.Empty, and so does
   ''' _consultar when the column is DBNull. Nothing in this class trims them, checks their length
   ''' or checks their format. Whatever a caller assigns is what the object holds when it is handed
   ''' to the DAL for an insert or update.
   ''' </summary>
   Private _cdIEstadualEmpresaUsuariaECF As String
   ''' <summary>
   ''' First of the three key parts. A value of 0 cannot be told apart from an unset one: _consultar
   ''' throws for it and _validar reports it as Obrigatório. A person code of 0 therefore cannot be
   ''' loaded or validated through this class.
   ''' </summary>
   Private _cdPessoaUsuaria As Integer
   Private _dsContadorEspecificoOperacoesNaoFiscais As String
   Private _dsContadorEspecificoRelatoriosGerenciais As String
   Private _dsLetraIndicativaMemoriaAdicional As String
   Private _dsMarcaECF As String
   Private _dsModeloECF As String
   Private _dsTipoECF As String
   Private _dsTotalizadoresParciaisNaoSujeitosAoICMS As String
   Private _dsVersaoSoftwareBasicoECF As String
   ''' <summary>
   ''' Both dates hold a full date and time. The setters and _objetoEIgual compare them with VB's
   ''' Date operators, which compare to the tick. Two values on the same day that differ by one
   ''' second count as different and raise the change flag.
   ''' </summary>
   Private _dtEmissaoReducaoZ As Date
   Private _dtInstalacaoSoftwareECF As Date
   ''' <summary>
   ''' Second key part. The Date default, 01/01/0001 00:00, is what _consultar and _validar read as
   ''' missing, so a movement date must be set before any query or checked save.
   ''' </summary>
   Private _dtMovimento As Date
   ''' <summary>
   ''' Boolean columns map DBNull to False, written as Nothing in _consultar, which for Boolean is
   ''' the same value. Limpar writes False directly.
   ''' </summary>
   Private _icPermiteDescontoISS As Boolean
   ''' <summary>
   ''' Unlike _icSincronizando, this is row data. It is loaded from Ic_Sincronizado, copied by
   ''' _clonarObjeto and compared by _objetoEIgual, and its setter raises the change flag like any
   ''' other data setter.
   ''' </summary>
   Private _icSincronizado As Boolean
   Private _noCnpjEmpresaUsuariaECF As String
   ''' <summary>
   ''' Counter fields are Integer and accept any Integer, including negative values. Nothing in this
   ''' class checks that a counter only grows, or that counters agree with each other, between one
   ''' load and the next.
   ''' </summary>
   Private _noContadorComprovantesDebitoOuCredito As Integer
   Private _noContadorComprovantesDebitoOuCreditoCancelados As Integer
   Private _noContadorComprovantesDeDebitoOuCreditoNaoEmitidos As Integer
   Private _noContadorCupomFiscal As Integer
   Private _noContadorCupomFiscalCancelado As Integer
   Private _noContadorFitaDetalheEmitida As Integer
   Private _noContadorGeralOperacoesNaoFiscais As Integer
   Private _noContadorGeralRelatorioGerencial As Integer
   Private _noContadorOperacaoNaoFiscalCancelada As Integer
   Private _noContadorReducaoZ As Integer
   Private _noContadorReinicioDeOperacao As Integer
   ''' <summary>
   ''' Third key part, typed Byte, so its range is 0 to 255. Because the Byte default is 0, printer
   ''' number 0 is treated as missing by _consultar and by _validar, in the same way as an unset
   ''' value.
   ''' </summary>
   Private _noImpressora As Byte
   Private _noModoEmissaoReducaoZ As Integer
   Private _noOrdemUsuario As Integer
   Private _noSerie As String
   Private _qtContOperacoes As Integer
   Private _qtContReducoes As Integer
   ''' <summary>
   ''' TpT01 to TpT20 are Byte slots loaded from Tp_T01 to Tp_T20. A DBNull column and Limpar both
   ''' leave 0, and like every Byte field here they cannot hold a value above 255.
   ''' </summary>
   Private _tpT01 As Byte
   Private _tpT02 As Byte
   Private _tpT03 As Byte
   Private _tpT04 As Byte
   Private _tpT05 As Byte
   Private _tpT06 As Byte
   Private _tpT07 As Byte
   Private _tpT08 As Byte
   Private _tpT09 As Byte
   Private _tpT10 As Byte
   Private _tpT11 As Byte
   Private _tpT12 As Byte
   Private _tpT13 As Byte
   Private _tpT14 As Byte
   Private _tpT15 As Byte
   Private _tpT16 As Byte
   Private _tpT17 As Byte
   Private _tpT18 As Byte
   Private _tpT19 As Byte
   Private _tpT20 As Byte
   ''' <summary>
   ''' ICMS and ISS values come in pairs such as acréscimos, cancelamentos and descontos. Each
   ''' member of a pair is loaded, copied and compared on its own, so one can change while the other
   ''' keeps its value.
   ''' </summary>
   Private _vlAcrescimosICMS As Decimal
   Private _vlAcrescimosISS As Decimal
   Private _vlCancelamentosICMS As Decimal
   Private _vlCancelamentosISS As Decimal
   Private _vlDescontosICMS As Decimal
   Private _vlDescontosISS As Decimal
   ''' <summary>
   ''' _vlGTotalFinal is only stored, loaded, copied and compared. This class never derives it from
   ''' the partial values or checks it against them.
   ''' </summary>
   Private _vlGTotalFinal As Decimal
   Private _vlIsentasICMS As Decimal
   Private _vlIsentasISS As Decimal
   Private _vlNaoIncidenciaICMS As Decimal
   Private _vlNaoIncidenciaISS As Decimal
   Private _vlSubTribICMS As Decimal
   Private _vlSubTribISS As Decimal
   ''' <summary>
   ''' VlT01 to VlT20 are loaded from Vl_T01 to Vl_T20, with Decimal.Zero for DBNull. No sum or
   ''' cross-check against the AlT or TpT slots of the same number happens in this class.
   ''' </summary>
   Private _vlT01 As Decimal
   Private _vlT02 As Decimal
   Private _vlT03 As Decimal
   Private _vlT04 As Decimal
   Private _vlT05 As Decimal
   Private _vlT06 As Decimal
   Private _vlT07 As Decimal
   Private _vlT08 As Decimal
   Private _vlT09 As Decimal
   Private _vlT10 As Decimal
   Private _vlT11 As Decimal
   Private _vlT12 As Decimal
   Private _vlT13 As Decimal
   Private _vlT14 As Decimal
   Private _vlT15 As Decimal
   Private _vlT16 As Decimal
   Private _vlT17 As Decimal
   Private _vlT18 As Decimal
   Private _vlT19 As Decimal
   Private _vlT20 As Decimal
   ''' <summary>
   ''' The five non-fiscal totalizer values follow the same Decimal rules as the other value fields:
   ''' DBNull loads as Decimal.Zero, and Limpar resets them to 0.
   ''' </summary>
   Private _vlTotalizadorAcrescimosNaoFiscais As Decimal
   Private _vlTotalizadorCancelamentosNaoFiscais As Decimal
   Private _vlTotalizadorDescontosNaoFiscais As Decimal
   Private _vlTotalizadorSangria As Decimal
   Private _vlTotalizadorSuprimento As Decimal
   ''' <summary>
   ''' Text slots numbered 17 to 20, loaded from Ds_T17 to Ds_T20. Like the other text fields, they
   ''' become String.Empty in Limpar and when the column is DBNull.
   ''' </summary>
   Private _dsT17 As String
   Private _dsT18 As String
   Private _dsT19 As String
   Private _dsT20 As String
   ''' <summary>
   ''' Holds the stored row's checksum as of the last load. _validar compares it with the value the
   ''' DAL reads at save time in Alterar mode. _objetoEIgual also includes it, so a stored checksum
   ''' that has moved on makes the reloaded copy in _registroFoiAlterado differ from this object.
   ''' </summary>
   Private _noCheckSum As Integer
   ''' <summary>
   ''' Incluir and Alterar pick the save path directly; any other value makes _salvar test for an
   ''' existing row.
   ''' </summary>
   Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
   ''' <summary>
   ''' A caller-controlled switch rather than row data. _clonarObjeto does not copy it,
   ''' _objetoEIgual does not compare it, Limpar does not reset it, and its setter leaves the change
   ''' flag alone.
   ''' </summary>
   Private _icSincronizando As Boolean
   ''' <summary>
   ''' The single BancoDeDados reference that every DAL call made by this object receives: the
   ''' query, the existence test, the checksum read, the insert, the update and the delete.
   ''' </summary>
   Private _BDados As BancoDeDados
   ''' <summary>
   ''' Raised by the data setters and cleared only by _consultar.
   ''' </summary>
   Private _icFoiAtualizado As Boolean = False
   Private _idConexaoCarregada As Integer
#End Region

#Region "Construtores"
   ''' <summary>
   ''' Friend, so only code in this assembly can create the object, and it always comes with a
   ''' BancoDeDados.
   ''' </summary>
   Friend Sub New(ByRef BDados As BancoDeDados)
      ' The reference is kept as given, without a Nothing check. It stays in place until
      ' DefinirBDados replaces it.
      _BDados = BDados
   End Sub
#End Region

#Region "Get/Set"
   ''' <summary>
   ''' Every data setter below follows this pattern. It raises the change flag only when the new
   ''' value differs, so assigning the same value leaves FoiAtualizado unchanged.
   ''' </summary>
   Public Property AlT01() As Decimal
      Get
         Return _alT01
      End Get
      Set
         If _alT01 <> Value Then
            _alT01 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property AlT02() As Decimal
      Get
         Return _alT02
      End Get
      Set
         If _alT02 <> Value Then
            _alT02 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property AlT03() As Decimal
      Get
         Return _alT03
      End Get
      Set
         If _alT03 <> Value Then
            _alT03 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property AlT04() As Decimal
      Get
         Return _alT04
      End Get
      Set
         If _alT04 <> Value Then
            _alT04 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property AlT05() As Decimal
      Get
         Return _alT05
      End Get
      Set
         If _alT05 <> Value Then
            _alT05 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property AlT06() As Decimal
      Get
         Return _alT06
      End Get
      Set
         If _alT06 <> Value Then
            _alT06 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property AlT07() As Decimal
      Get
         Return _alT07
      End Get
      Set
         If _alT07 <> Value Then
            _alT07 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property AlT08() As Decimal
      Get
         Return _alT08
      End Get
      Set
         If _alT08 <> Value Then
            _alT08 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property AlT09() As Decimal
      Get
         Return _alT09
      End Get
      Set
         If _alT09 <> Value Then
            _alT09 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property AlT10() As Decimal
      Get
         Return _alT10
      End Get
      Set
         If _alT10 <> Value Then
            _alT10 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property AlT11() As Decimal
      Get
         Return _alT11
      End Get
      Set
         If _alT11 <> Value Then
            _alT11 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property AlT12() As Decimal
      Get
         Return _alT12
      End Get
      Set
         If _alT12 <> Value Then
            _alT12 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property AlT13() As Decimal
      Get
         Return _alT13
      End Get
      Set
         If _alT13 <> Value Then
            _alT13 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property AlT14() As Decimal
      Get
         Return _alT14
      End Get
      Set
         If _alT14 <> Value Then
            _alT14 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property AlT15() As Decimal
      Get
         Return _alT15
      End Get
      Set
         If _alT15 <> Value Then
            _alT15 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property AlT16() As Decimal
      Get
         Return _alT16
      End Get
      Set
         If _alT16 <> Value Then
            _alT16 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property AlT17() As Decimal
      Get
         Return _alT17
      End Get
      Set
         If _alT17 <> Value Then
            _alT17 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property AlT18() As Decimal
      Get
         Return _alT18
      End Get
      Set
         If _alT18 <> Value Then
            _alT18 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property AlT19() As Decimal
      Get
         Return _alT19
      End Get
      Set
         If _alT19 <> Value Then
            _alT19 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property AlT20() As Decimal
      Get
         Return _alT20
      End Get
      Set
         If _alT20 <> Value Then
            _alT20 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property CdIEstadualEmpresaUsuariaECF() As String
      Get
         Return _cdIEstadualEmpresaUsuariaECF
      End Get
      Set
         ' String setters use VB comparison, so replacing Nothing with String.Empty, or the
         ' reverse, is not counted as a change.
         If _cdIEstadualEmpresaUsuariaECF <> Value Then
            _cdIEstadualEmpresaUsuariaECF = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property CdPessoaUsuaria() As Integer
      Get
         Return _cdPessoaUsuaria
      End Get
      Set
         ' Changing a key part on a loaded object does not move the stored row. The next
         ' _consultar, _alterar or _excluir simply targets the row under the new key. In _salvar's
         ' default mode the existence test may then find no row and insert a new one.
         If _cdPessoaUsuaria <> Value Then
            _cdPessoaUsuaria = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property DsContadorEspecificoOperacoesNaoFiscais() As String
      Get
         Return _dsContadorEspecificoOperacoesNaoFiscais
      End Get
      Set
         If _dsContadorEspecificoOperacoesNaoFiscais <> Value Then
            _dsContadorEspecificoOperacoesNaoFiscais = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property DsContadorEspecificoRelatoriosGerenciais() As String
      Get
         Return _dsContadorEspecificoRelatoriosGerenciais
      End Get
      Set
         If _dsContadorEspecificoRelatoriosGerenciais <> Value Then
            _dsContadorEspecificoRelatoriosGerenciais = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property DsLetraIndicativaMemoriaAdicional() As String
      Get
         Return _dsLetraIndicativaMemoriaAdicional
      End Get
      Set
         If _dsLetraIndicativaMemoriaAdicional <> Value Then
            _dsLetraIndicativaMemoriaAdicional = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property DsMarcaECF() As String
      Get
         Return _dsMarcaECF
      End Get
      Set
         If _dsMarcaECF <> Value Then
            _dsMarcaECF = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property DsModeloECF() As String
      Get
         Return _dsModeloECF
      End Get
      Set
         If _dsModeloECF <> Value Then
            _dsModeloECF = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property DsTipoECF() As String
      Get
         Return _dsTipoECF
      End Get
      Set
         If _dsTipoECF <> Value Then
            _dsTipoECF = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property DsTotalizadoresParciaisNaoSujeitosAoICMS() As String
      Get
         Return _dsTotalizadoresParciaisNaoSujeitosAoICMS
      End Get
      Set
         If _dsTotalizadoresParciaisNaoSujeitosAoICMS <> Value Then
            _dsTotalizadoresParciaisNaoSujeitosAoICMS = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property DsVersaoSoftwareBasicoECF() As String
      Get
         Return _dsVersaoSoftwareBasicoECF
      End Get
      Set
         If _dsVersaoSoftwareBasicoECF <> Value Then
            _dsVersaoSoftwareBasicoECF = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property DtEmissaoReducaoZ() As Date
      Get
         Return _dtEmissaoReducaoZ
      End Get
      Set
         If _dtEmissaoReducaoZ <> Value Then
            _dtEmissaoReducaoZ = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property DtInstalacaoSoftwareECF() As Date
      Get
         Return _dtInstalacaoSoftwareECF
      End Get
      Set
         If _dtInstalacaoSoftwareECF <> Value Then
            _dtInstalacaoSoftwareECF = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property DtMovimento() As Date
      Get
         Return _dtMovimento
      End Get
      Set
         ' Equality here is to the tick, so moving DtMovimento from 00:00:00 to 00:00:01 on the
         ' same day raises the change flag. It also changes the key value sent to every later DAL
         ' call.
         If _dtMovimento <> Value Then
            _dtMovimento = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property IcPermiteDescontoISS() As Boolean
      Get
         Return _icPermiteDescontoISS
      End Get
      Set
         If _icPermiteDescontoISS <> Value Then
            _icPermiteDescontoISS = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property IcSincronizado() As Boolean
      Get
         Return _icSincronizado
      End Get
      Set
         ' Because this field is tracked like data, setting it to True after a load makes
         ' FoiAtualizado return True. If the stored value is still False, _registroFoiAlterado
         ' also sees a difference.
         If _icSincronizado <> Value Then
            _icSincronizado = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property NoCnpjEmpresaUsuariaECF() As String
      Get
         Return _noCnpjEmpresaUsuariaECF
      End Get
      Set
         If _noCnpjEmpresaUsuariaECF <> Value Then
            _noCnpjEmpresaUsuariaECF = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property NoContadorComprovantesDebitoOuCredito() As Integer
      Get
         Return _noContadorComprovantesDebitoOuCredito
      End Get
      Set
         If _noContadorComprovantesDebitoOuCredito <> Value Then
            _noContadorComprovantesDebitoOuCredito = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property NoContadorComprovantesDebitoOuCreditoCancelados() As Integer
      Get
         Return _noContadorComprovantesDebitoOuCreditoCancelados
      End Get
      Set
         If _noContadorComprovantesDebitoOuCreditoCancelados <> Value Then
            _noContadorComprovantesDebitoOuCreditoCancelados = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property NoContadorComprovantesDeDebitoOuCreditoNaoEmitidos() As Integer
      Get
         Return _noContadorComprovantesDeDebitoOuCreditoNaoEmitidos
      End Get
      Set
         If _noContadorComprovantesDeDebitoOuCreditoNaoEmitidos <> Value Then
            _noContadorComprovantesDeDebitoOuCreditoNaoEmitidos = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property NoContadorCupomFiscal() As Integer
      Get
         Return _noContadorCupomFiscal
      End Get
      Set
         If _noContadorCupomFiscal <> Value Then
            _noContadorCupomFiscal = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property NoContadorCupomFiscalCancelado() As Integer
      Get
         Return _noContadorCupomFiscalCancelado
      End Get
      Set
         If _noContadorCupomFiscalCancelado <> Value Then
            _noContadorCupomFiscalCancelado = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property NoContadorFitaDetalheEmitida() As Integer
      Get
         Return _noContadorFitaDetalheEmitida
      End Get
      Set
         If _noContadorFitaDetalheEmitida <> Value Then
            _noContadorFitaDetalheEmitida = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property NoContadorGeralOperacoesNaoFiscais() As Integer
      Get
         Return _noContadorGeralOperacoesNaoFiscais
      End Get
      Set
         If _noContadorGeralOperacoesNaoFiscais <> Value Then
            _noContadorGeralOperacoesNaoFiscais = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property NoContadorGeralRelatorioGerencial() As Integer
      Get
         Return _noContadorGeralRelatorioGerencial
      End Get
      Set
         If _noContadorGeralRelatorioGerencial <> Value Then
            _noContadorGeralRelatorioGerencial = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property NoContadorOperacaoNaoFiscalCancelada() As Integer
      Get
         Return _noContadorOperacaoNaoFiscalCancelada
      End Get
      Set
         If _noContadorOperacaoNaoFiscalCancelada <> Value Then
            _noContadorOperacaoNaoFiscalCancelada = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property NoContadorReducaoZ() As Integer
      Get
         Return _noContadorReducaoZ
      End Get
      Set
         ' Counter setters accept any Integer. A counter set lower than its loaded value is
         ' recorded like any other change, with no error.
         If _noContadorReducaoZ <> Value Then
            _noContadorReducaoZ = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property NoContadorReinicioDeOperacao() As Integer
      Get
         Return _noContadorReinicioDeOperacao
      End Get
      Set
         If _noContadorReinicioDeOperacao <> Value Then
            _noContadorReinicioDeOperacao = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property NoImpressora() As Byte
      Get
         Return _noImpressora
      End Get
      Set
         ' The Byte type of Value means a caller's Integer is converted before this setter runs,
         ' so 300 fails at the conversion and never reaches the comparison. Inside the setter, 0
         ' is a legal Byte even though the rest of the class treats it as missing.
         If _noImpressora <> Value Then
            _noImpressora = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property NoModoEmissaoReducaoZ() As Integer
      Get
         Return _noModoEmissaoReducaoZ
      End Get
      Set
         If _noModoEmissaoReducaoZ <> Value Then
            _noModoEmissaoReducaoZ = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property NoOrdemUsuario() As Integer
      Get
         Return _noOrdemUsuario
      End Get
      Set
         If _noOrdemUsuario <> Value Then
            _noOrdemUsuario = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property NoSerie() As String
      Get
         Return _noSerie
      End Get
      Set
         If _noSerie <> Value Then
            _noSerie = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property QtContOperacoes() As Integer
      Get
         Return _qtContOperacoes
      End Get
      Set
         If _qtContOperacoes <> Value Then
            _qtContOperacoes = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property QtContReducoes() As Integer
      Get
         Return _qtContReducoes
      End Get
      Set
         If _qtContReducoes <> Value Then
            _qtContReducoes = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property TpT01() As Byte
      Get
         Return _tpT01
      End Get
      Set
         If _tpT01 <> Value Then
            _tpT01 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property TpT02() As Byte
      Get
         Return _tpT02
      End Get
      Set
         If _tpT02 <> Value Then
            _tpT02 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property TpT03() As Byte
      Get
         Return _tpT03
      End Get
      Set
         If _tpT03 <> Value Then
            _tpT03 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property TpT04() As Byte
      Get
         Return _tpT04
      End Get
      Set
         If _tpT04 <> Value Then
            _tpT04 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property TpT05() As Byte
      Get
         Return _tpT05
      End Get
      Set
         If _tpT05 <> Value Then
            _tpT05 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property TpT06() As Byte
      Get
         Return _tpT06
      End Get
      Set
         If _tpT06 <> Value Then
            _tpT06 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property TpT07() As Byte
      Get
         Return _tpT07
      End Get
      Set
         If _tpT07 <> Value Then
            _tpT07 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property TpT08() As Byte
      Get
         Return _tpT08
      End Get
      Set
         If _tpT08 <> Value Then
            _tpT08 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property TpT09() As Byte
      Get
         Return _tpT09
      End Get
      Set
         If _tpT09 <> Value Then
            _tpT09 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property TpT10() As Byte
      Get
         Return _tpT10
      End Get
      Set
         If _tpT10 <> Value Then
            _tpT10 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property TpT11() As Byte
      Get
         Return _tpT11
      End Get
      Set
         If _tpT11 <> Value Then
            _tpT11 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property TpT12() As Byte
      Get
         Return _tpT12
      End Get
      Set
         If _tpT12 <> Value Then
            _tpT12 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property TpT13() As Byte
      Get
         Return _tpT13
      End Get
      Set
         If _tpT13 <> Value Then
            _tpT13 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property TpT14() As Byte
      Get
         Return _tpT14
      End Get
      Set
         If _tpT14 <> Value Then
            _tpT14 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property TpT15() As Byte
      Get
         Return _tpT15
      End Get
      Set
         If _tpT15 <> Value Then
            _tpT15 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property TpT16() As Byte
      Get
         Return _tpT16
      End Get
      Set
         If _tpT16 <> Value Then
            _tpT16 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property TpT17() As Byte
      Get
         Return _tpT17
      End Get
      Set
         If _tpT17 <> Value Then
            _tpT17 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property TpT18() As Byte
      Get
         Return _tpT18
      End Get
      Set
         If _tpT18 <> Value Then
            _tpT18 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property TpT19() As Byte
      Get
         Return _tpT19
      End Get
      Set
         If _tpT19 <> Value Then
            _tpT19 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property TpT20() As Byte
      Get
         Return _tpT20
      End Get
      Set
         If _tpT20 <> Value Then
            _tpT20 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlAcrescimosICMS() As Decimal
      Get
         Return _vlAcrescimosICMS
      End Get
      Set
         If _vlAcrescimosICMS <> Value Then
            _vlAcrescimosICMS = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlAcrescimosISS() As Decimal
      Get
         Return _vlAcrescimosISS
      End Get
      Set
         If _vlAcrescimosISS <> Value Then
            _vlAcrescimosISS = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlCancelamentosICMS() As Decimal
      Get
         Return _vlCancelamentosICMS
      End Get
      Set
         If _vlCancelamentosICMS <> Value Then
            _vlCancelamentosICMS = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlCancelamentosISS() As Decimal
      Get
         Return _vlCancelamentosISS
      End Get
      Set
         If _vlCancelamentosISS <> Value Then
            _vlCancelamentosISS = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlDescontosICMS() As Decimal
      Get
         Return _vlDescontosICMS
      End Get
      Set
         If _vlDescontosICMS <> Value Then
            _vlDescontosICMS = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlDescontosISS() As Decimal
      Get
         Return _vlDescontosISS
      End Get
      Set
         If _vlDescontosISS <> Value Then
            _vlDescontosISS = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlGTotalFinal() As Decimal
      Get
         Return _vlGTotalFinal
      End Get
      Set
         If _vlGTotalFinal <> Value Then
            _vlGTotalFinal = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlIsentasICMS() As Decimal
      Get
         Return _vlIsentasICMS
      End Get
      Set
         If _vlIsentasICMS <> Value Then
            _vlIsentasICMS = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlIsentasISS() As Decimal
      Get
         Return _vlIsentasISS
      End Get
      Set
         If _vlIsentasISS <> Value Then
            _vlIsentasISS = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlNaoIncidenciaICMS() As Decimal
      Get
         Return _vlNaoIncidenciaICMS
      End Get
      Set
         If _vlNaoIncidenciaICMS <> Value Then
            _vlNaoIncidenciaICMS = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlNaoIncidenciaISS() As Decimal
      Get
         Return _vlNaoIncidenciaISS
      End Get
      Set
         If _vlNaoIncidenciaISS <> Value Then
            _vlNaoIncidenciaISS = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlSubTribICMS() As Decimal
      Get
         Return _vlSubTribICMS
      End Get
      Set
         If _vlSubTribICMS <> Value Then
            _vlSubTribICMS = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlSubTribISS() As Decimal
      Get
         Return _vlSubTribISS
      End Get
      Set
         If _vlSubTribISS <> Value Then
            _vlSubTribISS = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlT01() As Decimal
      Get
         Return _vlT01
      End Get
      Set
         ' Decimal comparison ignores trailing zeros. With VlT01 at 12.5, assigning 12.50 compares
         ' equal, so neither the stored value nor the change flag changes. The same holds for
         ' every Decimal setter in this class.
         If _vlT01 <> Value Then
            _vlT01 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlT02() As Decimal
      Get
         Return _vlT02
      End Get
      Set
         If _vlT02 <> Value Then
            _vlT02 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlT03() As Decimal
      Get
         Return _vlT03
      End Get
      Set
         If _vlT03 <> Value Then
            _vlT03 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlT04() As Decimal
      Get
         Return _vlT04
      End Get
      Set
         If _vlT04 <> Value Then
            _vlT04 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlT05() As Decimal
      Get
         Return _vlT05
      End Get
      Set
         If _vlT05 <> Value Then
            _vlT05 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlT06() As Decimal
      Get
         Return _vlT06
      End Get
      Set
         If _vlT06 <> Value Then
            _vlT06 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlT07() As Decimal
      Get
         Return _vlT07
      End Get
      Set
         If _vlT07 <> Value Then
            _vlT07 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlT08() As Decimal
      Get
         Return _vlT08
      End Get
      Set
         If _vlT08 <> Value Then
            _vlT08 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlT09() As Decimal
      Get
         Return _vlT09
      End Get
      Set
         If _vlT09 <> Value Then
            _vlT09 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlT10() As Decimal
      Get
         Return _vlT10
      End Get
      Set
         If _vlT10 <> Value Then
            _vlT10 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlT11() As Decimal
      Get
         Return _vlT11
      End Get
      Set
         If _vlT11 <> Value Then
            _vlT11 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlT12() As Decimal
      Get
         Return _vlT12
      End Get
      Set
         If _vlT12 <> Value Then
            _vlT12 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlT13() As Decimal
      Get
         Return _vlT13
      End Get
      Set
         If _vlT13 <> Value Then
            _vlT13 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlT14() As Decimal
      Get
         Return _vlT14
      End Get
      Set
         If _vlT14 <> Value Then
            _vlT14 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlT15() As Decimal
      Get
         Return _vlT15
      End Get
      Set
         If _vlT15 <> Value Then
            _vlT15 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlT16() As Decimal
      Get
         Return _vlT16
      End Get
      Set
         If _vlT16 <> Value Then
            _vlT16 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlT17() As Decimal
      Get
         Return _vlT17
      End Get
      Set
         If _vlT17 <> Value Then
            _vlT17 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlT18() As Decimal
      Get
         Return _vlT18
      End Get
      Set
         If _vlT18 <> Value Then
            _vlT18 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlT19() As Decimal
      Get
         Return _vlT19
      End Get
      Set
         If _vlT19 <> Value Then
            _vlT19 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlT20() As Decimal
      Get
         Return _vlT20
      End Get
      Set
         If _vlT20 <> Value Then
            _vlT20 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlTotalizadorAcrescimosNaoFiscais() As Decimal
      Get
         Return _vlTotalizadorAcrescimosNaoFiscais
      End Get
      Set
         If _vlTotalizadorAcrescimosNaoFiscais <> Value Then
            _vlTotalizadorAcrescimosNaoFiscais = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlTotalizadorCancelamentosNaoFiscais() As Decimal
      Get
         Return _vlTotalizadorCancelamentosNaoFiscais
      End Get
      Set
         If _vlTotalizadorCancelamentosNaoFiscais <> Value Then
            _vlTotalizadorCancelamentosNaoFiscais = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlTotalizadorDescontosNaoFiscais() As Decimal
      Get
         Return _vlTotalizadorDescontosNaoFiscais
      End Get
      Set
         If _vlTotalizadorDescontosNaoFiscais <> Value Then
            _vlTotalizadorDescontosNaoFiscais = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlTotalizadorSangria() As Decimal
      Get
         Return _vlTotalizadorSangria
      End Get
      Set
         If _vlTotalizadorSangria <> Value Then
            _vlTotalizadorSangria = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property VlTotalizadorSuprimento() As Decimal
      Get
         Return _vlTotalizadorSuprimento
      End Get
      Set
         If _vlTotalizadorSuprimento <> Value Then
            _vlTotalizadorSuprimento = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property DsT17() As String
      Get
         Return _dsT17
      End Get
      Set
         If _dsT17 <> Value Then
            _dsT17 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property DsT18() As String
      Get
         Return _dsT18
      End Get
      Set
         If _dsT18 <> Value Then
            _dsT18 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property DsT19() As String
      Get
         Return _dsT19
      End Get
      Set
         If _dsT19 <> Value Then
            _dsT19 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property DsT20() As String
      Get
         Return _dsT20
      End Get
      Set
         If _dsT20 <> Value Then
            _dsT20 = Value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' This setter does not raise the change flag, since the value comes from the database and is
   ''' used only to detect an outdated copy.
   ''' </summary>
   Public Property NoCheckSum() As Integer
      Get
         Return _noCheckSum
      End Get
      Set
         _noCheckSum = Value
      End Set
   End Property

   ''' <summary>
   ''' The edit mode decides which path _salvar takes and whether _validar compares checksums.
   ''' Changing it does not count as an edit.
   ''' </summary>
   Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
      Get
         Return _noEdicaoObjeto
      End Get
      Set
         _noEdicaoObjeto = Value
      End Set
   End Property

   ''' <summary>
   ''' While True, _validar returns without checking anything.
   ''' </summary>
   Public Property IcSincronizando() As Boolean
      Get
         Return _icSincronizando
      End Get
      Set
         _icSincronizando = Value
      End Set
   End Property

   Public ReadOnly Property BDados() As BancoDeDados
      Get
         ' The handle cannot be set through this property. The only ways to change it are the
         ' Friend constructor and DefinirBDados.
         Return _BDados
      End Get
   End Property
#End Region

#Region "Métodos Publicos"
   ''' <summary>
   ''' Resets the data fields to their defaults by writing the backing fields directly, so the
   ''' change flag is not touched. NoEdicaoObjeto, IcSincronizando and BDados keep their values.
   ''' </summary>
   Public Sub Limpar()
      ' For Decimal, Integer, Byte and Date fields, VB turns Nothing into the type's default: 0
      ' for numbers and 01/01/0001 00:00 for dates. After Limpar all three key parts hold their
      ' missing values. A _consultar right after it throws, and a checked save reports all three
      ' keys, until they are set again.
      _alT01 = nothing
      _alT02 = nothing
      _alT03 = nothing
      _alT04 = nothing
      _alT05 = nothing
      _alT06 = nothing
      _alT07 = nothing
      _alT08 = nothing
      _alT09 = nothing
      _alT10 = nothing
      _alT11 = nothing
      _alT12 = nothing
      _alT13 = nothing
      _alT14 = nothing
      _alT15 = nothing
      _alT16 = nothing
      _alT17 = nothing
      _alT18 = nothing
      _alT19 = nothing
      _alT20 = nothing
      ' Text fields get String.Empty rather than Nothing. VB string comparison treats the two as
      ' equal, so this only changes what the getters return, not what the setters or _objetoEIgual
      ' consider a difference.
      _cdIEstadualEmpresaUsuariaECF = String.Empty
      _cdPessoaUsuaria = nothing
      _dsContadorEspecificoOperacoesNaoFiscais = String.Empty
      _dsContadorEspecificoRelatoriosGerenciais = String.Empty
      _dsLetraIndicativaMemoriaAdicional = String.Empty
      _dsMarcaECF = String.Empty
      _dsModeloECF = String.Empty
      _dsTipoECF = String.Empty
      _dsTotalizadoresParciaisNaoSujeitosAoICMS = String.Empty
      _dsVersaoSoftwareBasicoECF = String.Empty
      _dtEmissaoReducaoZ = nothing
      _dtInstalacaoSoftwareECF = nothing
      _dtMovimento = nothing
      ' False is written directly here. It is the same value that Nothing gives a Boolean in
      ' _consultar.
      _icPermiteDescontoISS = False
      _icSincronizado = False
      _noCheckSum = nothing
      _noCnpjEmpresaUsuariaECF = String.Empty
      _noContadorComprovantesDebitoOuCredito = nothing
      _noContadorComprovantesDebitoOuCreditoCancelados = nothing
      _noContadorComprovantesDeDebitoOuCreditoNaoEmitidos = nothing
      _noContadorCupomFiscal = nothing
      _noContadorCupomFiscalCancelado = nothing
      _noContadorFitaDetalheEmitida = nothing
      _noContadorGeralOperacoesNaoFiscais = nothing
      _noContadorGeralRelatorioGerencial = nothing
      _noContadorOperacaoNaoFiscalCancelada = nothing
      _noContadorReducaoZ = nothing
      _noContadorReinicioDeOperacao = nothing
      _noImpressora = nothing
      _noModoEmissaoReducaoZ = nothing
      _noOrdemUsuario = nothing
      _noSerie = String.Empty
      _qtContOperacoes = nothing
      _qtContReducoes = nothing
      _tpT01 = nothing
      _tpT02 = nothing
      _tpT03 = nothing
      _tpT04 = nothing
      _tpT05 = nothing
      _tpT06 = nothing
      _tpT07 = nothing
      _tpT08 = nothing
      _tpT09 = nothing
      _tpT10 = nothing
      _tpT11 = nothing
      _tpT12 = nothing
      _tpT13 = nothing
      _tpT14 = nothing
      _tpT15 = nothing
      _tpT16 = nothing
      _tpT17 = nothing
      _tpT18 = nothing
      _tpT19 = nothing
      _tpT20 = nothing
      _vlAcrescimosICMS = nothing
      _vlAcrescimosISS = nothing
      _vlCancelamentosICMS = nothing
      _vlCancelamentosISS = nothing
      _vlDescontosICMS = nothing
      _vlDescontosISS = nothing
      _vlGTotalFinal = nothing
      _vlIsentasICMS = nothing
      _vlIsentasISS = nothing
      _vlNaoIncidenciaICMS = nothing
      _vlNaoIncidenciaISS = nothing
      _vlSubTribICMS = nothing
      _vlSubTribISS = nothing
      _vlT01 = nothing
      _vlT02 = nothing
      _vlT03 = nothing
      _vlT04 = nothing
      _vlT05 = nothing
      _vlT06 = nothing
      _vlT07 = nothing
      _vlT08 = nothing
      _vlT09 = nothing
      _vlT10 = nothing
      _vlT11 = nothing
      _vlT12 = nothing
      _vlT13 = nothing
      _vlT14 = nothing
      _vlT15 = nothing
      _vlT16 = nothing
      _vlT17 = nothing
      _vlT18 = nothing
      _vlT19 = nothing
      _vlT20 = nothing
      _vlTotalizadorAcrescimosNaoFiscais = nothing
      _vlTotalizadorCancelamentosNaoFiscais = nothing
      _vlTotalizadorDescontosNaoFiscais = nothing
      _vlTotalizadorSangria = nothing
      _vlTotalizadorSuprimento = nothing
      _dsT17 = String.Empty
      _dsT18 = String.Empty
      _dsT19 = String.Empty
      _dsT20 = String.Empty
      ' With the checksum back at 0, a later save in Alterar mode passes _validar only if the
      ' checksum the DAL reads for the key is also 0. Otherwise a fresh _consultar is needed
      ' first.
      _noCheckSum = 0
   End Sub

   ''' <summary>
   ''' Returns True once any tracked setter has changed a value since construction or the last
   ''' _consultar. Saving does not clear it; only _consultar does.
   ''' </summary>
   Public Function FoiAtualizado() As Boolean
      ' No method of this class reads the flag before writing. _salvar chooses its path by edit
      ' mode and existence, and _alterar by comparing with the stored row, so this result is for
      ' callers only.
      Return _icFoiAtualizado
   End Function

   ''' <summary>
   ''' Replaces the BancoDeDados used by every later query, save and delete on this object. A copy
   ''' made earlier by _clonarObjeto keeps the old one.
   ''' </summary>
   Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
      ' Unlike the constructor, this is Public, so code outside the assembly can point the object
      ' at another BancoDeDados. Every loaded value is kept, including a NoCheckSum that was read
      ' through the previous handle.
      _BDados = BDados
   End Sub
#End Region

#Region "Métodos Friend"
   ''' <summary>
   ''' Loads the row for the current CdPessoaUsuaria, DtMovimento and NoImpressora into this object.
   ''' If no row is read, every property keeps its previous value, yet the change flag is still
   ''' cleared below.
   ''' </summary>
   Friend Sub _consultar()
      ' "= Nothing" compares against the type's default. That is 0 for the Integer and Byte keys
      ' and 01/01/0001 00:00 for the date, so a printer number of 0 or a default date counts as
      ' missing.
      If (Me.CdPessoaUsuaria = nothing OrElse _
          Me.DtMovimento = nothing OrElse _
          Me.NoImpressora = nothing) Then
         ' Any single missing key part is enough to throw. The check runs before a DAL object is
         ' made, so an incomplete key causes no database work.
         Throw New Exception("Erro na consulta da ReducaoZ, não foi informado o código para pesquisa")
      End If

      ' The DAL comes from the factory on every call. This class keeps no DAL instance between
      ' calls.
      Dim dal As IReducaoZDAL = FabricaDeDados.FabricarReducaoZDAL
      ' Declared outside the Try so that the Finally block can reach it. It stays Nothing if the
      ' DAL call itself throws, which is why the Finally tests it before closing.
      Dim datareader As Common.DbDataReader = Nothing
      Try
         ' The query uses the key properties as they stand at this moment, so edits made to them
         ' before the call decide which row is read.
         datareader = dal._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.DtMovimento, Me.NoImpressora)
         ' Only the first row is read. If the DAL returned more than one row for the key, the rest
         ' are ignored.
         If datareader.Read Then
            ' Every column is assigned in one branch or the other, so a DBNull column replaces the
            ' old value with zero, String.Empty or the type default instead of leaving it from an
            ' earlier load.
            If datareader("Al_T01") isnot DBNull.Value then Me.AlT01 = datareader("Al_T01") Else Me.AlT01 = Decimal.Zero
            If datareader("Al_T02") isnot DBNull.Value then Me.AlT02 = datareader("Al_T02") Else Me.AlT02 = Decimal.Zero
            If datareader("Al_T03") isnot DBNull.Value then Me.AlT03 = datareader("Al_T03") Else Me.AlT03 = Decimal.Zero
            If datareader("Al_T04") isnot DBNull.Value then Me.AlT04 = datareader("Al_T04") Else Me.AlT04 = Decimal.Zero
            If datareader("Al_T05") isnot DBNull.Value then Me.AlT05 = datareader("Al_T05") Else Me.AlT05 = Decimal.Zero
            If datareader("Al_T06") isnot DBNull.Value then Me.AlT06 = datareader("Al_T06") Else Me.AlT06 = Decimal.Zero
            If datareader("Al_T07") isnot DBNull.Value then Me.AlT07 = datareader("Al_T07") Else Me.AlT07 = Decimal.Zero
            If datareader("Al_T08") isnot DBNull.Value then Me.AlT08 = datareader("Al_T08") Else Me.AlT08 = Decimal.Zero
            If datareader("Al_T09") isnot DBNull.Value then Me.AlT09 = datareader("Al_T09") Else Me.AlT09 = Decimal.Zero
            If datareader("Al_T10") isnot DBNull.Value then Me.AlT10 = datareader("Al_T10") Else Me.AlT10 = Decimal.Zero
            If datareader("Al_T11") isnot DBNull.Value then Me.AlT11 = datareader("Al_T11") Else Me.AlT11 = Decimal.Zero
            If datareader("Al_T12") isnot DBNull.Value then Me.AlT12 = datareader("Al_T12") Else Me.AlT12 = Decimal.Zero
            If datareader("Al_T13") isnot DBNull.Value then Me.AlT13 = datareader("Al_T13") Else Me.AlT13 = Decimal.Zero
            If datareader("Al_T14") isnot DBNull.Value then Me.AlT14 = datareader("Al_T14") Else Me.AlT14 = Decimal.Zero
            If datareader("Al_T15") isnot DBNull.Value then Me.AlT15 = datareader("Al_T15") Else Me.AlT15 = Decimal.Zero
            If datareader("Al_T16") isnot DBNull.Value then Me.AlT16 = datareader("Al_T16") Else Me.AlT16 = Decimal.Zero
            If datareader("Al_T17") isnot DBNull.Value then Me.AlT17 = datareader("Al_T17") Else Me.AlT17 = Decimal.Zero
            If datareader("Al_T18") isnot DBNull.Value then Me.AlT18 = datareader("Al_T18") Else Me.AlT18 = Decimal.Zero
            If datareader("Al_T19") isnot DBNull.Value then Me.AlT19 = datareader("Al_T19") Else Me.AlT19 = Decimal.Zero
            If datareader("Al_T20") isnot DBNull.Value then Me.AlT20 = datareader("Al_T20") Else Me.AlT20 = Decimal.Zero
            If datareader("Cd_IEstadualEmpresaUsuariaECF") isnot DBNull.Value then Me.CdIEstadualEmpresaUsuariaECF = datareader("Cd_IEstadualEmpresaUsuariaECF") Else Me.CdIEstadualEmpresaUsuariaECF = String.Empty
            ' The key properties are overwritten from the row as well. A DBNull key would come
            ' back as 0 or an empty date and then fail the key checks on the next query or save.
            If datareader("Cd_PessoaUsuaria") isnot DBNull.Value then Me.CdPessoaUsuaria = datareader("Cd_PessoaUsuaria") Else Me.CdPessoaUsuaria = Nothing
            If datareader("Ds_ContadorEspecificoOperacoesNaoFiscais") isnot DBNull.Value then Me.DsContadorEspecificoOperacoesNaoFiscais = datareader("Ds_ContadorEspecificoOperacoesNaoFiscais") Else Me.DsContadorEspecificoOperacoesNaoFiscais = String.Empty
            If datareader("Ds_ContadorEspecificoRelatoriosGerenciais") isnot DBNull.Value then Me.DsContadorEspecificoRelatoriosGerenciais = datareader("Ds_ContadorEspecificoRelatoriosGerenciais") Else Me.DsContadorEspecificoRelatoriosGerenciais = String.Empty
            If datareader("Ds_LetraIndicativaMemoriaAdicional") isnot DBNull.Value then Me.DsLetraIndicativaMemoriaAdicional = datareader("Ds_LetraIndicativaMemoriaAdicional") Else Me.DsLetraIndicativaMemoriaAdicional = String.Empty
            If datareader("Ds_MarcaECF") isnot DBNull.Value then Me.DsMarcaECF = datareader("Ds_MarcaECF") Else Me.DsMarcaECF = String.Empty
            If datareader("Ds_ModeloECF") isnot DBNull.Value then Me.DsModeloECF = datareader("Ds_ModeloECF") Else Me.DsModeloECF = String.Empty
            If datareader("Ds_TipoECF") isnot DBNull.Value then Me.DsTipoECF = datareader("Ds_TipoECF") Else Me.DsTipoECF = String.Empty
            If datareader("Ds_TotalizadoresParciaisNaoSujeitosAoICMS") isnot DBNull.Value then Me.DsTotalizadoresParciaisNaoSujeitosAoICMS = datareader("Ds_TotalizadoresParciaisNaoSujeitosAoICMS") Else Me.DsTotalizadoresParciaisNaoSujeitosAoICMS = String.Empty
            If datareader("Ds_VersaoSoftwareBasicoECF") isnot DBNull.Value then Me.DsVersaoSoftwareBasicoECF = datareader("Ds_VersaoSoftwareBasicoECF") Else Me.DsVersaoSoftwareBasicoECF = String.Empty
            If datareader("Dt_EmissaoReducaoZ") isnot DBNull.Value then Me.DtEmissaoReducaoZ = datareader("Dt_EmissaoReducaoZ") Else Me.DtEmissaoReducaoZ = Nothing
            If datareader("Dt_InstalacaoSoftwareECF") isnot DBNull.Value then Me.DtInstalacaoSoftwareECF = datareader("Dt_InstalacaoSoftwareECF") Else Me.DtInstalacaoSoftwareECF = Nothing
            ' The row's own key values replace the caller's here. If the stored value differs in
            ' any way from the one passed to the DAL, the stored one is what the object holds
            ' afterwards.
            If datareader("Dt_Movimento") isnot DBNull.Value then Me.DtMovimento = datareader("Dt_Movimento") Else Me.DtMovimento = Nothing
            ' Values reach the properties through VB's conversion from the reader's Object value.
            ' For a Boolean target, a numeric column maps 0 to False and any other number to True.
            If datareader("Ic_PermiteDescontoISS") isnot DBNull.Value then Me.IcPermiteDescontoISS = datareader("Ic_PermiteDescontoISS") Else Me.IcPermiteDescontoISS = nothing
            If datareader("Ic_Sincronizado") isnot DBNull.Value then Me.IcSincronizado = datareader("Ic_Sincronizado") Else Me.IcSincronizado = nothing
            If datareader("No_Checksum") isnot DBNull.Value then Me.NoCheckSum = datareader("No_Checksum") Else Me.NoCheckSum = nothing
            If datareader("No_CnpjEmpresaUsuariaECF") isnot DBNull.Value then Me.NoCnpjEmpresaUsuariaECF = datareader("No_CnpjEmpresaUsuariaECF") Else Me.NoCnpjEmpresaUsuariaECF = String.Empty
            If datareader("No_ContadorComprovantesDebitoOuCredito") isnot DBNull.Value then Me.NoContadorComprovantesDebitoOuCredito = datareader("No_ContadorComprovantesDebitoOuCredito") Else Me.NoContadorComprovantesDebitoOuCredito = nothing
            If datareader("No_ContadorComprovantesDebitoOuCreditoCancelados") isnot DBNull.Value then Me.NoContadorComprovantesDebitoOuCreditoCancelados = datareader("No_ContadorComprovantesDebitoOuCreditoCancelados") Else Me.NoContadorComprovantesDebitoOuCreditoCancelados = nothing
            If datareader("No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos") isnot DBNull.Value then Me.NoContadorComprovantesDeDebitoOuCreditoNaoEmitidos = datareader("No_ContadorComprovantesDeDebitoOuCreditoNaoEmitidos") Else Me.NoContadorComprovantesDeDebitoOuCreditoNaoEmitidos = nothing
            If datareader("No_ContadorCupomFiscal") isnot DBNull.Value then Me.NoContadorCupomFiscal = datareader("No_ContadorCupomFiscal") Else Me.NoContadorCupomFiscal = nothing
            If datareader("No_ContadorCupomFiscalCancelado") isnot DBNull.Value then Me.NoContadorCupomFiscalCancelado = datareader("No_ContadorCupomFiscalCancelado") Else Me.NoContadorCupomFiscalCancelado = nothing
            If datareader("No_ContadorFitaDetalheEmitida") isnot DBNull.Value then Me.NoContadorFitaDetalheEmitida = datareader("No_ContadorFitaDetalheEmitida") Else Me.NoContadorFitaDetalheEmitida = nothing
            If datareader("No_ContadorGeralOperacoesNaoFiscais") isnot DBNull.Value then Me.NoContadorGeralOperacoesNaoFiscais = datareader("No_ContadorGeralOperacoesNaoFiscais") Else Me.NoContadorGeralOperacoesNaoFiscais = nothing
            If datareader("No_ContadorGeralRelatorioGerencial") isnot DBNull.Value then Me.NoContadorGeralRelatorioGerencial = datareader("No_ContadorGeralRelatorioGerencial") Else Me.NoContadorGeralRelatorioGerencial = nothing
            If datareader("No_ContadorOperacaoNaoFiscalCancelada") isnot DBNull.Value then Me.NoContadorOperacaoNaoFiscalCancelada = datareader("No_ContadorOperacaoNaoFiscalCancelada") Else Me.NoContadorOperacaoNaoFiscalCancelada = nothing
            If datareader("No_ContadorReducaoZ") isnot DBNull.Value then Me.NoContadorReducaoZ = datareader("No_ContadorReducaoZ") Else Me.NoContadorReducaoZ = nothing
            If datareader("No_ContadorReinicioDeOperacao") isnot DBNull.Value then Me.NoContadorReinicioDeOperacao = datareader("No_ContadorReinicioDeOperacao") Else Me.NoContadorReinicioDeOperacao = nothing
            ' A stored printer number outside 0 to 255 throws when converted to Byte. The
            ' exception passes through the Catch, the reader is still closed, and the properties
            ' assigned up to this point keep their new values.
            If datareader("No_Impressora") isnot DBNull.Value then Me.NoImpressora = datareader("No_Impressora") Else Me.NoImpressora = nothing
            If datareader("No_ModoEmissaoReducaoZ") isnot DBNull.Value then Me.NoModoEmissaoReducaoZ = datareader("No_ModoEmissaoReducaoZ") Else Me.NoModoEmissaoReducaoZ = nothing
            If datareader("No_OrdemUsuario") isnot DBNull.Value then Me.NoOrdemUsuario = datareader("No_OrdemUsuario") Else Me.NoOrdemUsuario = nothing
            If datareader("No_Serie") isnot DBNull.Value then Me.NoSerie = datareader("No_Serie") Else Me.NoSerie = String.Empty
            If datareader("Qt_ContOperacoes") isnot DBNull.Value then Me.QtContOperacoes = datareader("Qt_ContOperacoes") Else Me.QtContOperacoes = nothing
            If datareader("Qt_ContReducoes") isnot DBNull.Value then Me.QtContReducoes = datareader("Qt_ContReducoes") Else Me.QtContReducoes = nothing
            If datareader("Tp_T01") isnot DBNull.Value then Me.TpT01 = datareader("Tp_T01") Else Me.TpT01 = nothing
            If datareader("Tp_T02") isnot DBNull.Value then Me.TpT02 = datareader("Tp_T02") Else Me.TpT02 = nothing
            If datareader("Tp_T03") isnot DBNull.Value then Me.TpT03 = datareader("Tp_T03") Else Me.TpT03 = nothing
            If datareader("Tp_T04") isnot DBNull.Value then Me.TpT04 = datareader("Tp_T04") Else Me.TpT04 = nothing
            If datareader("Tp_T05") isnot DBNull.Value then Me.TpT05 = datareader("Tp_T05") Else Me.TpT05 = nothing
            If datareader("Tp_T06") isnot DBNull.Value then Me.TpT06 = datareader("Tp_T06") Else Me.TpT06 = nothing
            If datareader("Tp_T07") isnot DBNull.Value then Me.TpT07 = datareader("Tp_T07") Else Me.TpT07 = nothing
            If datareader("Tp_T08") isnot DBNull.Value then Me.TpT08 = datareader("Tp_T08") Else Me.TpT08 = nothing
            If datareader("Tp_T09") isnot DBNull.Value then Me.TpT09 = datareader("Tp_T09") Else Me.TpT09 = nothing
            If datareader("Tp_T10") isnot DBNull.Value then Me.TpT10 = datareader("Tp_T10") Else Me.TpT10 = nothing
            If datareader("Tp_T11") isnot DBNull.Value then Me.TpT11 = datareader("Tp_T11") Else Me.TpT11 = nothing
            If datareader("Tp_T12") isnot DBNull.Value then Me.TpT12 = datareader("Tp_T12") Else Me.TpT12 = nothing
            If datareader("Tp_T13") isnot DBNull.Value then Me.TpT13 = datareader("Tp_T13") Else Me.TpT13 = nothing
            If datareader("Tp_T14") isnot DBNull.Value then Me.TpT14 = datareader("Tp_T14") Else Me.TpT14 = nothing
            If datareader("Tp_T15") isnot DBNull.Value then Me.TpT15 = datareader("Tp_T15") Else Me.TpT15 = nothing
            If datareader("Tp_T16") isnot DBNull.Value then Me.TpT16 = datareader("Tp_T16") Else Me.TpT16 = nothing
            If datareader("Tp_T17") isnot DBNull.Value then Me.TpT17 = datareader("Tp_T17") Else Me.TpT17 = nothing
            If datareader("Tp_T18") isnot DBNull.Value then Me.TpT18 = datareader("Tp_T18") Else Me.TpT18 = nothing
            If datareader("Tp_T19") isnot DBNull.Value then Me.TpT19 = datareader("Tp_T19") Else Me.TpT19 = nothing
            If datareader("Tp_T20") isnot DBNull.Value then Me.TpT20 = datareader("Tp_T20") Else Me.TpT20 = nothing
            If datareader("Vl_AcrescimosICMS") isnot DBNull.Value then Me.VlAcrescimosICMS = datareader("Vl_AcrescimosICMS") Else Me.VlAcrescimosICMS = Decimal.Zero
            If datareader("Vl_AcrescimosISS") isnot DBNull.Value then Me.VlAcrescimosISS = datareader("Vl_AcrescimosISS") Else Me.VlAcrescimosISS = Decimal.Zero
            If datareader("Vl_CancelamentosICMS") isnot DBNull.Value then Me.VlCancelamentosICMS = datareader("Vl_CancelamentosICMS") Else Me.VlCancelamentosICMS = Decimal.Zero
            If datareader("Vl_CancelamentosISS") isnot DBNull.Value then Me.VlCancelamentosISS = datareader("Vl_CancelamentosISS") Else Me.VlCancelamentosISS = Decimal.Zero
            If datareader("Vl_DescontosICMS") isnot DBNull.Value then Me.VlDescontosICMS = datareader("Vl_DescontosICMS") Else Me.VlDescontosICMS = Decimal.Zero
            If datareader("Vl_DescontosISS") isnot DBNull.Value then Me.VlDescontosISS = datareader("Vl_DescontosISS") Else Me.VlDescontosISS = Decimal.Zero
            If datareader("Vl_GTotalFinal") isnot DBNull.Value then Me.VlGTotalFinal = datareader("Vl_GTotalFinal") Else Me.VlGTotalFinal = Decimal.Zero
            If datareader("Vl_IsentasICMS") isnot DBNull.Value then Me.VlIsentasICMS = datareader("Vl_IsentasICMS") Else Me.VlIsentasICMS = Decimal.Zero
            If datareader("Vl_IsentasISS") isnot DBNull.Value then Me.VlIsentasISS = datareader("Vl_IsentasISS") Else Me.VlIsentasISS = Decimal.Zero
            If datareader("Vl_NaoIncidenciaICMS") isnot DBNull.Value then Me.VlNaoIncidenciaICMS = datareader("Vl_NaoIncidenciaICMS") Else Me.VlNaoIncidenciaICMS = Decimal.Zero
            If datareader("Vl_NaoIncidenciaISS") isnot DBNull.Value then Me.VlNaoIncidenciaISS = datareader("Vl_NaoIncidenciaISS") Else Me.VlNaoIncidenciaISS = Decimal.Zero
            If datareader("Vl_SubTribICMS") isnot DBNull.Value then Me.VlSubTribICMS = datareader("Vl_SubTribICMS") Else Me.VlSubTribICMS = Decimal.Zero
            If datareader("Vl_SubTribISS") isnot DBNull.Value then Me.VlSubTribISS = datareader("Vl_SubTribISS") Else Me.VlSubTribISS = Decimal.Zero
            If datareader("Vl_T01") isnot DBNull.Value then Me.VlT01 = datareader("Vl_T01") Else Me.VlT01 = Decimal.Zero
            If datareader("Vl_T02") isnot DBNull.Value then Me.VlT02 = datareader("Vl_T02") Else Me.VlT02 = Decimal.Zero
            If datareader("Vl_T03") isnot DBNull.Value then Me.VlT03 = datareader("Vl_T03") Else Me.VlT03 = Decimal.Zero
            If datareader("Vl_T04") isnot DBNull.Value then Me.VlT04 = datareader("Vl_T04") Else Me.VlT04 = Decimal.Zero
            If datareader("Vl_T05") isnot DBNull.Value then Me.VlT05 = datareader("Vl_T05") Else Me.VlT05 = Decimal.Zero
            If datareader("Vl_T06") isnot DBNull.Value then Me.VlT06 = datareader("Vl_T06") Else Me.VlT06 = Decimal.Zero
            If datareader("Vl_T07") isnot DBNull.Value then Me.VlT07 = datareader("Vl_T07") Else Me.VlT07 = Decimal.Zero
            If datareader("Vl_T08") isnot DBNull.Value then Me.VlT08 = datareader("Vl_T08") Else Me.VlT08 = Decimal.Zero
            If datareader("Vl_T09") isnot DBNull.Value then Me.VlT09 = datareader("Vl_T09") Else Me.VlT09 = Decimal.Zero
            If datareader("Vl_T10") isnot DBNull.Value then Me.VlT10 = datareader("Vl_T10") Else Me.VlT10 = Decimal.Zero
            If datareader("Vl_T11") isnot DBNull.Value then Me.VlT11 = datareader("Vl_T11") Else Me.VlT11 = Decimal.Zero
            If datareader("Vl_T12") isnot DBNull.Value then Me.VlT12 = datareader("Vl_T12") Else Me.VlT12 = Decimal.Zero
            If datareader("Vl_T13") isnot DBNull.Value then Me.VlT13 = datareader("Vl_T13") Else Me.VlT13 = Decimal.Zero
            If datareader("Vl_T14") isnot DBNull.Value then Me.VlT14 = datareader("Vl_T14") Else Me.VlT14 = Decimal.Zero
            If datareader("Vl_T15") isnot DBNull.Value then Me.VlT15 = datareader("Vl_T15") Else Me.VlT15 = Decimal.Zero
            If datareader("Vl_T16") isnot DBNull.Value then Me.VlT16 = datareader("Vl_T16") Else Me.VlT16 = Decimal.Zero
            If datareader("Vl_T17") isnot DBNull.Value then Me.VlT17 = datareader("Vl_T17") Else Me.VlT17 = Decimal.Zero
            If datareader("Vl_T18") isnot DBNull.Value then Me.VlT18 = datareader("Vl_T18") Else Me.VlT18 = Decimal.Zero
            If datareader("Vl_T19") isnot DBNull.Value then Me.VlT19 = datareader("Vl_T19") Else Me.VlT19 = Decimal.Zero
            If datareader("Vl_T20") isnot DBNull.Value then Me.VlT20 = datareader("Vl_T20") Else Me.VlT20 = Decimal.Zero
            If datareader("Vl_TotalizadorAcrescimosNaoFiscais") isnot DBNull.Value then Me.VlTotalizadorAcrescimosNaoFiscais = datareader("Vl_TotalizadorAcrescimosNaoFiscais") Else Me.VlTotalizadorAcrescimosNaoFiscais = Decimal.Zero
            If datareader("Vl_TotalizadorCancelamentosNaoFiscais") isnot DBNull.Value then Me.VlTotalizadorCancelamentosNaoFiscais = datareader("Vl_TotalizadorCancelamentosNaoFiscais") Else Me.VlTotalizadorCancelamentosNaoFiscais = Decimal.Zero
            If datareader("Vl_TotalizadorDescontosNaoFiscais") isnot DBNull.Value then Me.VlTotalizadorDescontosNaoFiscais = datareader("Vl_TotalizadorDescontosNaoFiscais") Else Me.VlTotalizadorDescontosNaoFiscais = Decimal.Zero
            If datareader("Vl_TotalizadorSangria") isnot DBNull.Value then Me.VlTotalizadorSangria = datareader("Vl_TotalizadorSangria") Else Me.VlTotalizadorSangria = Decimal.Zero
            If datareader("Vl_TotalizadorSuprimento") isnot DBNull.Value then Me.VlTotalizadorSuprimento = datareader("Vl_TotalizadorSuprimento") Else Me.VlTotalizadorSuprimento = Decimal.Zero
            If datareader("Ds_T17") isnot DBNull.Value then Me.DsT17 = datareader("Ds_T17") Else Me.DsT17 = String.Empty
            If datareader("Ds_T18") isnot DBNull.Value then Me.DsT18 = datareader("Ds_T18") Else Me.DsT18 = String.Empty
            If datareader("Ds_T19") isnot DBNull.Value then Me.DsT19 = datareader("Ds_T19") Else Me.DsT19 = String.Empty
            If datareader("Ds_T20") isnot DBNull.Value then Me.DsT20 = datareader("Ds_T20") Else Me.DsT20 = String.Empty
            If datareader("No_CheckSum") isnot DBNull.Value then Me.NoCheckSum = datareader("No_CheckSum") Else Me.NoCheckSum = nothing
         End If
         ' The setters used during the load raise _icFoiAtualizado for every value that differs.
         ' The flag is cleared so that FoiAtualizado reports only edits made after the load.
         _icFoiAtualizado = False
      Catch ex As Exception
         ' The exception is rethrown unchanged. After a failed load, properties assigned before
         ' the failure keep their new values. The change flag is not cleared, because the line
         ' that clears it was never reached.
         Throw ex
      Finally
         ' The reader is closed even when a conversion above throws, so the connection in BDados
         ' is not left with an open reader.
         If datareader IsNot Nothing Then
            datareader.Close()
         End If
      End Try
   End Sub

   ''' <summary>
   ''' Dispatches on NoEdicaoObjeto. Incluir always inserts, and Alterar updates. Any other mode
   ''' asks the database whether the key exists and updates or inserts to match. With
   ''' IcImportadoDeVendaECF set, an existing record is never updated and only missing ones are
   ''' inserted.
   ''' </summary>
   Friend Sub _salvar(Optional IcImportadoDeVendaECF As Boolean = False)
      Try
         ' Incluir inserts without any existence test. Saving an Incluir object whose key is
         ' already stored leaves the outcome to the DAL's insert.
         If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
            Me._incluir()
         ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' An import from an ECF sale leaves an existing record untouched, and no error is
            ' raised.
            If Not IcImportadoDeVendaECF Then
               ' Example: with NoEdicaoObjeto at Alterar and IcImportadoDeVendaECF True, neither
               ' _validar nor the DAL runs. The call returns normally even when every key part is
               ' 0.
               Me._alterar()
            End If
         Else
            ' This branch decides insert or update from the database rather than from the edit
            ' mode, so the same call works for records that were never loaded.
            Dim dao As IReducaoZDAL = FabricaDeDados.FabricarReducaoZDAL
            ' The existence test runs before any validation, so a key part at 0 or at the Date
            ' default still reaches the DAL here. Validation only happens afterwards, inside
            ' _incluir or _alterar.
            If dao._existe(Me.BDados, Me.CdPessoaUsuaria, Me.DtMovimento, Me.NoImpressora) Then
               If Not IcImportadoDeVendaECF Then
                  Me._alterar()
               End If
            Else
               Me._incluir()
            End If
         End If
      Catch ex As Exception
         ' Rethrown unchanged, so an ErroValidacaoException from _validar reaches the caller with
         ' its problem list intact.
         Throw ex
      End Try
   End Sub

   ''' <summary>
   ''' Validation runs before the insert. In Incluir mode it checks only the three key fields,
   ''' because the checksum comparison applies to Alterar alone.
   ''' </summary>
   Friend Function _incluir() As Integer
      Try
         Dim dal As IReducaoZDAL = FabricaDeDados.FabricarReducaoZDAL
         ' Validation runs before any write, so a missing key stops the insert without touching
         ' the database. In _salvar's default mode the existence query has already run by this
         ' point.
         Me._validar()

         ' The whole object goes to the DAL, which reads the values it needs from the properties.
         ' After the insert, this class does not update NoCheckSum or the change flag.
         dal._incluir(Me.BDados, Me)
      Catch ex As Exception
         Throw ex
      End Try
   End Function

   ''' <summary>
   ''' Validation comes first, and the database row is then read again for comparison, so an update
   ''' costs two reads before the write.
   ''' </summary>
   Friend Function _alterar()
      Try
         ' With IcSincronizando True this call returns at once. The only database work before the
         ' update is then the reload of a copy inside _registroFoiAlterado.
         Me._validar()
         Dim dal As IReducaoZDAL = FabricaDeDados.FabricarReducaoZDAL
         ' _validar has already run above, so an outdated copy throws even when none of its values
         ' differ from the database. The write itself is skipped when every compared field matches
         ' the stored row.
         If Me._registroFoiAlterado() Then
            ' After the update, this class does not refresh NoCheckSum. If the stored checksum
            ' moves with the update, a second Alterar save on the same object is rejected by
            ' _validar until the record is queried again.
            dal._alterar(Me.BDados, Me)
         End If
      Catch ex As Exception
         Throw ex
      End Try
   End Function

   ''' <summary>
   ''' Deletes by the three key fields alone. No validation or checksum comparison runs before the
   ''' delete.
   ''' </summary>
   Friend Sub _excluir()
      Try
         Dim dal As IReducaoZDAL = FabricaDeDados.FabricarReducaoZDAL
         ' No check runs on this path, so key parts at 0 or at the Date default are passed to the
         ' DAL as they are. The object keeps all its values in memory after the delete.
         dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.DtMovimento, Me.NoImpressora)
      Catch ex As Exception
         Throw ex
      End Try
   End Sub

   ''' <summary>
   ''' Returns True when the in-memory values differ from the row now stored under the same
   ''' CdPessoaUsuaria, DtMovimento and NoImpressora. If no row is found, the copy keeps the values
   ''' it was cloned with, compares equal, and the result is False. _consultar throws when a key is
   ''' 0 or an empty date, so with IcSincronizando set a missing key fails here rather than in
   ''' _validar.
   ''' </summary>
   Friend Function _registroFoiAlterado() As Boolean
      ' The comparison runs on a copy because _consultar overwrites every loaded property.
      ' Reloading Me would replace the caller's unsaved edits with the stored row.
      Dim ReducaoZBO = Me._clonarObjeto
      ' The copy carries this object's key values, so edits to the key properties aim the
      ' comparison at the row under the new key. Example: with CdPessoaUsuaria changed from 5 to
      ' 6, the copy loads the row for 6.
      ReducaoZBO._consultar()

      ' _objetoEIgual returns True when every compared field matches. The result is negated here
      ' so that True means an update is needed.
      Return Not Me._objetoEIgual(ReducaoZBO)
   End Function

   ''' <summary>
   ''' Builds a new object through the public setters, so the copy's change flag is raised and its
   ''' edit mode is left at the default. The copy shares this object's BancoDeDados instance, so any
   ''' reload through it reads through the same connection object.
   ''' </summary>
   Friend Function _clonarObjeto() As ReducaoZBO
      ' IcSincronizando is not copied either, so it starts False on the copy. That does not matter
      ' here, because _consultar on the copy never reads it.
      Dim novoObjeto As New ReducaoZBO(Me.BDados)
      With novoObjeto
          ' Assignments follow the same field order that _objetoEIgual uses, so the two lists can
          ' be checked side by side when a field is added.
          .AlT01 = Me.AlT01
          .AlT02 = Me.AlT02
          .AlT03 = Me.AlT03
          .AlT04 = Me.AlT04
          .AlT05 = Me.AlT05
          .AlT06 = Me.AlT06
          .AlT07 = Me.AlT07
          .AlT08 = Me.AlT08
          .AlT09 = Me.AlT09
          .AlT10 = Me.AlT10
          .AlT11 = Me.AlT11
          .AlT12 = Me.AlT12
          .AlT13 = Me.AlT13
          .AlT14 = Me.AlT14
          .AlT15 = Me.AlT15
          .AlT16 = Me.AlT16
          .AlT17 = Me.AlT17
          .AlT18 = Me.AlT18
          .AlT19 = Me.AlT19
          .AlT20 = Me.AlT20
          .CdIEstadualEmpresaUsuariaECF = Me.CdIEstadualEmpresaUsuariaECF
          ' The key parts are copied so that _consultar on the copy queries the same row that this
          ' object would.
          .CdPessoaUsuaria = Me.CdPessoaUsuaria
          .DsContadorEspecificoOperacoesNaoFiscais = Me.DsContadorEspecificoOperacoesNaoFiscais
          .DsContadorEspecificoRelatoriosGerenciais = Me.DsContadorEspecificoRelatoriosGerenciais
          .DsLetraIndicativaMemoriaAdicional = Me.DsLetraIndicativaMemoriaAdicional
          .DsMarcaECF = Me.DsMarcaECF
          .DsModeloECF = Me.DsModeloECF
          .DsTipoECF = Me.DsTipoECF
          .DsTotalizadoresParciaisNaoSujeitosAoICMS = Me.DsTotalizadoresParciaisNaoSujeitosAoICMS
          .DsVersaoSoftwareBasicoECF = Me.DsVersaoSoftwareBasicoECF
          .DtEmissaoReducaoZ = Me.DtEmissaoReducaoZ
          .DtInstalacaoSoftwareECF = Me.DtInstalacaoSoftwareECF
          .DtMovimento = Me.DtMovimento
          .IcPermiteDescontoISS = Me.IcPermiteDescontoISS
          .IcSincronizado = Me.IcSincronizado
          ' When the reload finds a row, this copied checksum is overwritten with the stored one,
          ' and _objetoEIgual then compares that stored value with this object's.
          .NoCheckSum = Me.NoCheckSum
          .NoCnpjEmpresaUsuariaECF = Me.NoCnpjEmpresaUsuariaECF
          .NoContadorComprovantesDebitoOuCredito = Me.NoContadorComprovantesDebitoOuCredito
          .NoContadorComprovantesDebitoOuCreditoCancelados = Me.NoContadorComprovantesDebitoOuCreditoCancelados
          .NoContadorComprovantesDeDebitoOuCreditoNaoEmitidos = Me.NoContadorComprovantesDeDebitoOuCreditoNaoEmitidos
          .NoContadorCupomFiscal = Me.NoContadorCupomFiscal
          .NoContadorCupomFiscalCancelado = Me.NoContadorCupomFiscalCancelado
          .NoContadorFitaDetalheEmitida = Me.NoContadorFitaDetalheEmitida
          .NoContadorGeralOperacoesNaoFiscais = Me.NoContadorGeralOperacoesNaoFiscais
          .NoContadorGeralRelatorioGerencial = Me.NoContadorGeralRelatorioGerencial
          .NoContadorOperacaoNaoFiscalCancelada = Me.NoContadorOperacaoNaoFiscalCancelada
          .NoContadorReducaoZ = Me.NoContadorReducaoZ
          .NoContadorReinicioDeOperacao = Me.NoContadorReinicioDeOperacao
          .NoImpressora = Me.NoImpressora
          .NoModoEmissaoReducaoZ = Me.NoModoEmissaoReducaoZ
          .NoOrdemUsuario = Me.NoOrdemUsuario
          .NoSerie = Me.NoSerie
          .QtContOperacoes = Me.QtContOperacoes
          .QtContReducoes = Me.QtContReducoes
          .TpT01 = Me.TpT01
          .TpT02 = Me.TpT02
          .TpT03 = Me.TpT03
          .TpT04 = Me.TpT04
          .TpT05 = Me.TpT05
          .TpT06 = Me.TpT06
          .TpT07 = Me.TpT07
          .TpT08 = Me.TpT08
          .TpT09 = Me.TpT09
          .TpT10 = Me.TpT10
          .TpT11 = Me.TpT11
          .TpT12 = Me.TpT12
          .TpT13 = Me.TpT13
          .TpT14 = Me.TpT14
          .TpT15 = Me.TpT15
          .TpT16 = Me.TpT16
          .TpT17 = Me.TpT17
          .TpT18 = Me.TpT18
          .TpT19 = Me.TpT19
          .TpT20 = Me.TpT20
          .VlAcrescimosICMS = Me.VlAcrescimosICMS
          .VlAcrescimosISS = Me.VlAcrescimosISS
          .VlCancelamentosICMS = Me.VlCancelamentosICMS
          .VlCancelamentosISS = Me.VlCancelamentosISS
          .VlDescontosICMS = Me.VlDescontosICMS
          .VlDescontosISS = Me.VlDescontosISS
          .VlGTotalFinal = Me.VlGTotalFinal
          .VlIsentasICMS = Me.VlIsentasICMS
          .VlIsentasISS = Me.VlIsentasISS
          .VlNaoIncidenciaICMS = Me.VlNaoIncidenciaICMS
          .VlNaoIncidenciaISS = Me.VlNaoIncidenciaISS
          .VlSubTribICMS = Me.VlSubTribICMS
          .VlSubTribISS = Me.VlSubTribISS
          .VlT01 = Me.VlT01
          .VlT02 = Me.VlT02
          .VlT03 = Me.VlT03
          .VlT04 = Me.VlT04
          .VlT05 = Me.VlT05
          .VlT06 = Me.VlT06
          .VlT07 = Me.VlT07
          .VlT08 = Me.VlT08
          .VlT09 = Me.VlT09
          .VlT10 = Me.VlT10
          .VlT11 = Me.VlT11
          .VlT12 = Me.VlT12
          .VlT13 = Me.VlT13
          .VlT14 = Me.VlT14
          .VlT15 = Me.VlT15
          .VlT16 = Me.VlT16
          .VlT17 = Me.VlT17
          .VlT18 = Me.VlT18
          .VlT19 = Me.VlT19
          .VlT20 = Me.VlT20
          .VlTotalizadorAcrescimosNaoFiscais = Me.VlTotalizadorAcrescimosNaoFiscais
          .VlTotalizadorCancelamentosNaoFiscais = Me.VlTotalizadorCancelamentosNaoFiscais
          .VlTotalizadorDescontosNaoFiscais = Me.VlTotalizadorDescontosNaoFiscais
          .VlTotalizadorSangria = Me.VlTotalizadorSangria
          .VlTotalizadorSuprimento = Me.VlTotalizadorSuprimento
      End With
      ' The caller owns the copy. Nothing in this class keeps a reference to it.
      Return novoObjeto
   End Function

   ''' <summary>
   ''' Compares field by field and returns False at the first difference. VB string comparison
   ''' treats Nothing and String.Empty as equal, so a field loaded from DBNull as String.Empty
   ''' matches one that was never set.
   ''' </summary>
   Friend Function _objetoEIgual(ReducaoZBO As ReducaoZBO) As Boolean
      ' Inside the With block, a leading dot reads the argument and Me reads this object, so each
      ' line compares the other object's value with this one's. The parameter name hides the type
      ' name inside this method.
      With ReducaoZBO
          ' The order of checks only affects how soon a difference is found. The returned value is
          ' the same whichever field differs.
          If .AlT01 <> Me.AlT01 Then Return False
          If .AlT02 <> Me.AlT02 Then Return False
          If .AlT03 <> Me.AlT03 Then Return False
          If .AlT04 <> Me.AlT04 Then Return False
          If .AlT05 <> Me.AlT05 Then Return False
          If .AlT06 <> Me.AlT06 Then Return False
          If .AlT07 <> Me.AlT07 Then Return False
          If .AlT08 <> Me.AlT08 Then Return False
          If .AlT09 <> Me.AlT09 Then Return False
          If .AlT10 <> Me.AlT10 Then Return False
          If .AlT11 <> Me.AlT11 Then Return False
          If .AlT12 <> Me.AlT12 Then Return False
          If .AlT13 <> Me.AlT13 Then Return False
          If .AlT14 <> Me.AlT14 Then Return False
          If .AlT15 <> Me.AlT15 Then Return False
          If .AlT16 <> Me.AlT16 Then Return False
          If .AlT17 <> Me.AlT17 Then Return False
          If .AlT18 <> Me.AlT18 Then Return False
          If .AlT19 <> Me.AlT19 Then Return False
          If .AlT20 <> Me.AlT20 Then Return False
          If .CdIEstadualEmpresaUsuariaECF <> Me.CdIEstadualEmpresaUsuariaECF Then Return False
          ' Key parts are compared too. After the copy in _registroFoiAlterado has been loaded by
          ' these same keys, they differ only if the stored row's key values differ from the ones
          ' used to find it.
          If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
          If .DsContadorEspecificoOperacoesNaoFiscais <> Me.DsContadorEspecificoOperacoesNaoFiscais Then Return False
          If .DsContadorEspecificoRelatoriosGerenciais <> Me.DsContadorEspecificoRelatoriosGerenciais Then Return False
          If .DsLetraIndicativaMemoriaAdicional <> Me.DsLetraIndicativaMemoriaAdicional Then Return False
          If .DsMarcaECF <> Me.DsMarcaECF Then Return False
          If .DsModeloECF <> Me.DsModeloECF Then Return False
          If .DsTipoECF <> Me.DsTipoECF Then Return False
          If .DsTotalizadoresParciaisNaoSujeitosAoICMS <> Me.DsTotalizadoresParciaisNaoSujeitosAoICMS Then Return False
          If .DsVersaoSoftwareBasicoECF <> Me.DsVersaoSoftwareBasicoECF Then Return False
          If .DtEmissaoReducaoZ <> Me.DtEmissaoReducaoZ Then Return False
          If .DtInstalacaoSoftwareECF <> Me.DtInstalacaoSoftwareECF Then Return False
          If .DtMovimento <> Me.DtMovimento Then Return False
          If .IcPermiteDescontoISS <> Me.IcPermiteDescontoISS Then Return False
          ' IcSincronizado takes part in the comparison. IcSincronizando and NoEdicaoObjeto do
          ' not, so changing them never makes two objects unequal.
          If .IcSincronizado <> Me.IcSincronizado Then Return False
          ' A differing NoCheckSum alone makes the objects unequal. On the paths that skip the
          ' checksum test in _validar, an object with an older checksum therefore triggers an
          ' update even when every other field matches.
          If .NoCheckSum <> Me.NoCheckSum Then Return False
          If .NoCnpjEmpresaUsuariaECF <> Me.NoCnpjEmpresaUsuariaECF Then Return False
          If .NoContadorComprovantesDebitoOuCredito <> Me.NoContadorComprovantesDebitoOuCredito Then Return False
          If .NoContadorComprovantesDebitoOuCreditoCancelados <> Me.NoContadorComprovantesDebitoOuCreditoCancelados Then Return False
          If .NoContadorComprovantesDeDebitoOuCreditoNaoEmitidos <> Me.NoContadorComprovantesDeDebitoOuCreditoNaoEmitidos Then Return False
          If .NoContadorCupomFiscal <> Me.NoContadorCupomFiscal Then Return False
          If .NoContadorCupomFiscalCancelado <> Me.NoContadorCupomFiscalCancelado Then Return False
          If .NoContadorFitaDetalheEmitida <> Me.NoContadorFitaDetalheEmitida Then Return False
          If .NoContadorGeralOperacoesNaoFiscais <> Me.NoContadorGeralOperacoesNaoFiscais Then Return False
          If .NoContadorGeralRelatorioGerencial <> Me.NoContadorGeralRelatorioGerencial Then Return False
          If .NoContadorOperacaoNaoFiscalCancelada <> Me.NoContadorOperacaoNaoFiscalCancelada Then Return False
          If .NoContadorReducaoZ <> Me.NoContadorReducaoZ Then Return False
          If .NoContadorReinicioDeOperacao <> Me.NoContadorReinicioDeOperacao Then Return False
          If .NoImpressora <> Me.NoImpressora Then Return False
          If .NoModoEmissaoReducaoZ <> Me.NoModoEmissaoReducaoZ Then Return False
          If .NoOrdemUsuario <> Me.NoOrdemUsuario Then Return False
          If .NoSerie <> Me.NoSerie Then Return False
          If .QtContOperacoes <> Me.QtContOperacoes Then Return False
          If .QtContReducoes <> Me.QtContReducoes Then Return False
          If .TpT01 <> Me.TpT01 Then Return False
          If .TpT02 <> Me.TpT02 Then Return False
          If .TpT03 <> Me.TpT03 Then Return False
          If .TpT04 <> Me.TpT04 Then Return False
          If .TpT05 <> Me.TpT05 Then Return False
          If .TpT06 <> Me.TpT06 Then Return False
          If .TpT07 <> Me.TpT07 Then Return False
          If .TpT08 <> Me.TpT08 Then Return False
          If .TpT09 <> Me.TpT09 Then Return False
          If .TpT10 <> Me.TpT10 Then Return False
          If .TpT11 <> Me.TpT11 Then Return False
          If .TpT12 <> Me.TpT12 Then Return False
          If .TpT13 <> Me.TpT13 Then Return False
          If .TpT14 <> Me.TpT14 Then Return False
          If .TpT15 <> Me.TpT15 Then Return False
          If .TpT16 <> Me.TpT16 Then Return False
          If .TpT17 <> Me.TpT17 Then Return False
          If .TpT18 <> Me.TpT18 Then Return False
          If .TpT19 <> Me.TpT19 Then Return False
          If .TpT20 <> Me.TpT20 Then Return False
          If .VlAcrescimosICMS <> Me.VlAcrescimosICMS Then Return False
          If .VlAcrescimosISS <> Me.VlAcrescimosISS Then Return False
          If .VlCancelamentosICMS <> Me.VlCancelamentosICMS Then Return False
          If .VlCancelamentosISS <> Me.VlCancelamentosISS Then Return False
          If .VlDescontosICMS <> Me.VlDescontosICMS Then Return False
          If .VlDescontosISS <> Me.VlDescontosISS Then Return False
          If .VlGTotalFinal <> Me.VlGTotalFinal Then Return False
          If .VlIsentasICMS <> Me.VlIsentasICMS Then Return False
          If .VlIsentasISS <> Me.VlIsentasISS Then Return False
          If .VlNaoIncidenciaICMS <> Me.VlNaoIncidenciaICMS Then Return False
          If .VlNaoIncidenciaISS <> Me.VlNaoIncidenciaISS Then Return False
          If .VlSubTribICMS <> Me.VlSubTribICMS Then Return False
          If .VlSubTribISS <> Me.VlSubTribISS Then Return False
          If .VlT01 <> Me.VlT01 Then Return False
          If .VlT02 <> Me.VlT02 Then Return False
          If .VlT03 <> Me.VlT03 Then Return False
          If .VlT04 <> Me.VlT04 Then Return False
          If .VlT05 <> Me.VlT05 Then Return False
          If .VlT06 <> Me.VlT06 Then Return False
          If .VlT07 <> Me.VlT07 Then Return False
          If .VlT08 <> Me.VlT08 Then Return False
          If .VlT09 <> Me.VlT09 Then Return False
          If .VlT10 <> Me.VlT10 Then Return False
          If .VlT11 <> Me.VlT11 Then Return False
          If .VlT12 <> Me.VlT12 Then Return False
          If .VlT13 <> Me.VlT13 Then Return False
          If .VlT14 <> Me.VlT14 Then Return False
          If .VlT15 <> Me.VlT15 Then Return False
          If .VlT16 <> Me.VlT16 Then Return False
          If .VlT17 <> Me.VlT17 Then Return False
          If .VlT18 <> Me.VlT18 Then Return False
          If .VlT19 <> Me.VlT19 Then Return False
          If .VlT20 <> Me.VlT20 Then Return False
          If .VlTotalizadorAcrescimosNaoFiscais <> Me.VlTotalizadorAcrescimosNaoFiscais Then Return False
          If .VlTotalizadorCancelamentosNaoFiscais <> Me.VlTotalizadorCancelamentosNaoFiscais Then Return False
          If .VlTotalizadorDescontosNaoFiscais <> Me.VlTotalizadorDescontosNaoFiscais Then Return False
          If .VlTotalizadorSangria <> Me.VlTotalizadorSangria Then Return False
          If .VlTotalizadorSuprimento <> Me.VlTotalizadorSuprimento Then Return False
      End With

      ' Reaching this line means every field checked above matched the other object's value.
      Return True
   End Function
#End Region

#Region "Métodos Private"
   ''' <summary>
   ''' The caller supplies the DAL instance instead of this method making one through the factory.
   ''' Only the BancoDeDados is sent, no key values, and the DAL's result is returned unchanged.
   ''' </summary>
   Private Function _consultarIdentificadorReducaoZ(ByRef dal As IReducaoZDAL) As Integer
      Return dal._consultarIdentificador(Me.BDados)
   End Function

   ''' <summary>
   ''' Gathers every problem into one list and throws a single ErroValidacaoException, so callers
   ''' see all missing keys at once rather than only the first.
   ''' </summary>
   Private Sub _validar()
      ' The DAL is created before the synchronising check, so the factory is called even when
      ' validation is then skipped.
      Dim dal As IReducaoZDAL = FabricaDeDados.FabricarReducaoZDAL
      ' Problems collect here and are thrown together at the end. The list holds at most four
      ' entries: the checksum problem and one for each of the three key parts.
      Dim listaDeProblemas As New List(Of ExceptionValidacaoVO)
      ' Set to True together with every Add below, so it is True exactly when the list is not
      ' empty.
      Dim icExisteErro As Boolean = False

      ' While synchronising, every check is skipped, including the required keys and the
      ' stored-checksum comparison.
      If Me.IcSincronizando Then
         Exit Sub
      End If

      ' The outdated-copy check runs only when NoEdicaoObjeto is Alterar. A save that reaches
      ' _alterar through the existence test in _salvar does not get this check. Example: the copy
      ' was loaded with NoCheckSum 57, and another save has since left 58 in the database, so the
      ' edit is rejected until the record is queried again.
      If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
        ' NoCheckSum is set only from the database or by a caller, and its setter does not raise
        ' the change flag. It therefore holds the value from the last load, which is what this
        ' comparison needs.
        If Not dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.DtMovimento, Me.NoImpressora) = Me.NoCheckSum Then
            ' The checksum problem is filed under the field name NoImpressora, so a caller that
            ' maps problems to fields shows it against the printer number.
            listaDeProblemas.Add(new ExceptionValidacaoVO("NoImpressora", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
            icExisteErro = True
        End If
      End If

      ' Integer Nothing is 0, so a CdPessoaUsuaria of 0 is reported as missing.
      If Me.CdPessoaUsuaria = Nothing Then
          ' The checksum test runs first. When it fails and a key part is also missing, the
          ' checksum entry comes first in the list.
          listaDeProblemas.Add(new ExceptionValidacaoVO("CdPessoaUsuaria","Obrigatório"))
          icExisteErro = True
      End If

      ' Date Nothing is 01/01/0001 00:00, the value a Date field holds before it is ever set.
      If Me.DtMovimento = Nothing Then
          ' Callers matching on field names must use the exact strings given here, including the
          ' lowercase dtmovimento and its lowercase message.
          listaDeProblemas.Add(new ExceptionValidacaoVO("dtmovimento","obrigatório"))
          icExisteErro = True
      End If

      ' The checksum query above has already run with whatever key values were set, even a printer
      ' number of 0, before these checks can reject them.
      If Me.NoImpressora = Nothing Then
          listaDeProblemas.Add(new ExceptionValidacaoVO("NoImpressora","Obrigatório"))
          icExisteErro = True
      End If

      ' Example: CdPessoaUsuaria 0, DtMovimento set and NoImpressora 0 produce two list entries.
      ' The message then ends in 0, the ToString of the Byte.
      If icExisteErro Then
        ' The message names the printer number even when the failing field is a different one. The
        ' details are in listaDeProblemas.
        Throw New ErroValidacaoException(String.Format("Erro na validação da NoImpressora {0}", Me.NoImpressora.ToString), Nothing, listaDeProblemas)
      End If
   End Sub
#End Region

End Class
