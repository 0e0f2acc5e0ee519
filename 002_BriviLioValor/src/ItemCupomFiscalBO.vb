' Holds one fiscal receipt item row and loads, inserts, updates and deletes it through a DAL
' obtained from FabricaDeDados, passing the shared BancoDeDados handle on every call. Property
' setters raise an internal changed flag only when the new value differs, and _consultar clears
' that flag after a load. The five-part key used by every lookup is CdPessoaUsuaria, DtEmissao,
' NoCupomFiscal, NoImpressora and NoItem. _salvar picks insert or update from NoEdicaoObjeto or
' from an existence check. Both paths run _validar first, and an update is written only when a
' fresh read of the stored row differs from this object.
Imports BriviLio.Valor.Comum

Public Class ItemCupomFiscalBO

#Region " Atributos "
    Private _cdAbastecimento As Integer
	Private _cdBico As Byte
	Private _cdCFOP As String
	Private _cdCompCFOP As String
	Private _CdKardex As Integer
	Private _cdPessoaUsuaria As Integer
	Private _cdPonVen As Integer
	Private _cdProduto As Integer
	Private _cdSisTubulacao As Byte
	Private _cdUnidade As String
	Private _dtEmissao As Date
	Private _icExcluido As Boolean
	Private _icSincronizado As Boolean
	Private _noChecksumPAF As Integer
	Private _noCstPisCofins As Integer
	Private _noCupomFiscal As Integer
	Private _noImpressora As Byte
	Private _noItem As Byte
	Private _noNaturezaReceita As Integer
	Private _noSitTributaria As String
	Private _noTribIcms As String
	Private _qtKmPorLitro As Decimal
	''' <summary>
	''' Unlike the other quantities this one is a Double, so the change check in its setter and the
	''' comparison in _objetoEIgual are exact binary comparisons, with no decimal rounding.
	''' </summary>
	Private _qtUnidade As Double
	Private _qtUnidadeECF As Decimal
	Private _txAliquotaEstadual As Decimal
	Private _txAliquotaFederal As Decimal
	Private _txAliquotaMunicipal As Decimal
	Private _txBaseCalculo As Decimal
	Private _txIcms As Decimal
	Private _txIss As Decimal
	Private _vlAltAut As Decimal
	Private _vlAltDig As Decimal
	Private _vlAltFinalCupom As Decimal
	Private _vlBCCofins As Decimal
	Private _vlBCPis As Decimal
	Private _vlComissaoVendedor As Decimal
	Private _vlUnitTabela As Decimal
	Private _vlUnitVenda As Decimal
	Private _nmProduto As String
    ''' <summary>
    ''' Concurrency token filled by _consultar and compared by _validar with the stored value before
    ''' an update. Its setter never raises the changed flag, and _clonarObjeto does not copy it.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Decides which branch _salvar takes. It also decides whether _validar runs the checksum
    ''' check, which happens only when this is Alterando.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar skips every check, so key, date and checksum rules are not enforced
    ''' during synchronisation.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Nothing on a Boolean is False, so a new instance starts as unchanged. Any setter that
    ''' receives a different value sets this to True, and _consultar resets it. Limpar writes the
    ''' fields directly and leaves it as it was.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer
#End Region

#Region " Construtores "
    ''' <summary>
    ''' Friend, so instances are created only inside this assembly. ByRef only lets the argument be
    ''' read here; the constructor stores the reference, and _clonarObjeto passes it on so clones
    ''' share it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region " Propriedades "
    Property CdAbastecimento As Integer
        Get
            Return _cdAbastecimento
        End Get
        Set(vlParam As Integer)
            ' The value is compared before it is assigned, so assigning the current value again
            ' leaves the changed flag alone. The same pattern is repeated in every property down
            ' to NmProduto.
            If _cdAbastecimento <> vlParam Then
                _cdAbastecimento = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property CdBico As Byte
        Get
            Return _cdBico
        End Get
        Set(vlParam As Byte)
            If _cdBico <> vlParam Then
                _cdBico = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property CdCFOP As String
        Get
            Return _cdCFOP
        End Get
        Set(vlParam As String)
            ' VB's string <> treats Nothing and String.Empty as equal. Moving this field from
            ' Nothing to "" therefore neither assigns nor flags a change, and the field keeps
            ' Nothing.
            If _cdCFOP <> vlParam Then
                _cdCFOP = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property CdCompCFOP As String
        Get
            Return _cdCompCFOP
        End Get
        Set(vlParam As String)
            If _cdCompCFOP <> vlParam Then
                _cdCompCFOP = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property CdKardex As Integer
        Get
            Return _CdKardex
        End Get
        Set(vlParam As Integer)
            If _CdKardex <> vlParam Then
                _CdKardex = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(vlParam As Integer)
            If _cdPessoaUsuaria <> vlParam Then
                _cdPessoaUsuaria = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property CdPonVen As Integer
        Get
            Return _cdPonVen
        End Get
        Set(vlParam As Integer)
            If _cdPonVen <> vlParam Then
                _cdPonVen = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property CdProduto As Integer
        Get
            Return _cdProduto
        End Get
        Set(vlParam As Integer)
            If _cdProduto <> vlParam Then
                _cdProduto = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property CdSisTubulacao As Byte
        Get
            Return _cdSisTubulacao
        End Get
        Set(vlParam As Byte)
            If _cdSisTubulacao <> vlParam Then
                _cdSisTubulacao = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property CdUnidade As String
        Get
            Return _cdUnidade
        End Get
        Set(vlParam As String)
            If _cdUnidade <> vlParam Then
                _cdUnidade = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property DtEmissao As Date
        Get
            Return _dtEmissao
        End Get
        Set(vlParam As Date)
            ' Compares the full Date value including the time part, so a different time on the
            ' same day counts as a change.
            If _dtEmissao <> vlParam Then
                _dtEmissao = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property IcExcluido As Boolean
        Get
            Return _icExcluido
        End Get
        Set(vlParam As Boolean)
            If _icExcluido <> vlParam Then
                _icExcluido = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(vlParam As Boolean)
            If _icSincronizado <> vlParam Then
                _icSincronizado = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property NoChecksumPAF As Integer
        Get
            Return _noChecksumPAF
        End Get
        Set(vlParam As Integer)
            If _noChecksumPAF <> vlParam Then
                _noChecksumPAF = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property NoCstPisCofins As Integer
        Get
            Return _noCstPisCofins
        End Get
        Set(vlParam As Integer)
            If _noCstPisCofins <> vlParam Then
                _noCstPisCofins = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property NoCupomFiscal As Integer
        Get
            Return _noCupomFiscal
        End Get
        Set(vlParam As Integer)
            If _noCupomFiscal <> vlParam Then
                _noCupomFiscal = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property NoImpressora As Byte
        Get
            Return _noImpressora
        End Get
        Set(vlParam As Byte)
            If _noImpressora <> vlParam Then
                _noImpressora = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property NoItem As Byte
        Get
            Return _noItem
        End Get
        Set(vlParam As Byte)
            If _noItem <> vlParam Then
                _noItem = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property NoNaturezaReceita As Integer
        Get
            Return _noNaturezaReceita
        End Get
        Set(vlParam As Integer)
            If _noNaturezaReceita <> vlParam Then
                _noNaturezaReceita = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property NoSitTributaria As String
        Get
            Return _noSitTributaria
        End Get
        Set(vlParam As String)
            If _noSitTributaria <> vlParam Then
                _noSitTributaria = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property NoTribIcms As String
        Get
            Return _noTribIcms
        End Get
        Set(vlParam As String)
            If _noTribIcms <> vlParam Then
                _noTribIcms = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property QtKmPorLitro As Decimal
        Get
            Return _qtKmPorLitro
        End Get
        Set(vlParam As Decimal)
            If _qtKmPorLitro <> vlParam Then
                _qtKmPorLitro = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property QtUnidade As Double
        Get
            Return _qtUnidade
        End Get
        Set(vlParam As Double)
            If _qtUnidade <> vlParam Then
                _qtUnidade = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property QtUnidadeECF As Decimal
        Get
            Return _qtUnidadeECF
        End Get
        Set(vlParam As Decimal)
            If _qtUnidadeECF <> vlParam Then
                _qtUnidadeECF = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property TxAliquotaEstadual As Decimal
        Get
            Return _txAliquotaEstadual
        End Get
        Set(vlParam As Decimal)
            If _txAliquotaEstadual <> vlParam Then
                _txAliquotaEstadual = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property TxAliquotaFederal As Decimal
        Get
            Return _txAliquotaFederal
        End Get
        Set(vlParam As Decimal)
            If _txAliquotaFederal <> vlParam Then
                _txAliquotaFederal = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property TxAliquotaMunicipal As Decimal
        Get
            Return _txAliquotaMunicipal
        End Get
        Set(vlParam As Decimal)
            If _txAliquotaMunicipal <> vlParam Then
                _txAliquotaMunicipal = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property TxBaseCalculo As Decimal
        Get
            Return _txBaseCalculo
        End Get
        Set(vlParam As Decimal)
            If _txBaseCalculo <> vlParam Then
                _txBaseCalculo = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property TxIcms As Decimal
        Get
            Return _txIcms
        End Get
        Set(vlParam As Decimal)
            If _txIcms <> vlParam Then
                _txIcms = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property TxIss As Decimal
        Get
            Return _txIss
        End Get
        Set(vlParam As Decimal)
            If _txIss <> vlParam Then
                _txIss = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property VlAltAut As Decimal
        Get
            Return _vlAltAut
        End Get
        Set(vlParam As Decimal)
            If _vlAltAut <> vlParam Then
                _vlAltAut = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property VlAltDig As Decimal
        Get
            Return _vlAltDig
        End Get
        Set(vlParam As Decimal)
            If _vlAltDig <> vlParam Then
                _vlAltDig = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property VlAltFinalCupom As Decimal
        Get
            Return _vlAltFinalCupom
        End Get
        Set(vlParam As Decimal)
            If _vlAltFinalCupom <> vlParam Then
                _vlAltFinalCupom = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property VlBCCofins As Decimal
        Get
            Return _vlBCCofins
        End Get
        Set(vlParam As Decimal)
            If _vlBCCofins <> vlParam Then
                _vlBCCofins = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property VlBCPis As Decimal
        Get
            Return _vlBCPis
        End Get
        Set(vlParam As Decimal)
            If _vlBCPis <> vlParam Then
                _vlBCPis = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property VlComissaoVendedor As Decimal
        Get
            Return _vlComissaoVendedor
        End Get
        Set(vlParam As Decimal)
            If _vlComissaoVendedor <> vlParam Then
                _vlComissaoVendedor = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property VlUnitTabela As Decimal
        Get
            Return _vlUnitTabela
        End Get
        Set(vlParam As Decimal)
            If _vlUnitTabela <> vlParam Then
                _vlUnitTabela = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property VlUnitVenda As Decimal
        Get
            Return _vlUnitVenda
        End Get
        Set(vlParam As Decimal)
            If _vlUnitVenda <> vlParam Then
                _vlUnitVenda = vlParam
                _icFoiAtualizado = True
            End If
        End Set
    End Property

	Property NmProduto As String
		Get
			Return _nmProduto
		End Get
		Set(vlParam As String)
			If _nmProduto <> vlParam Then
				_nmProduto = vlParam
                _icFoiAtualizado = True
            End If
		End Set
    End Property


    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal vlParam As Integer)
            ' Assigns without comparing and without touching the changed flag, so loading or
            ' restoring the checksum never makes the item look edited.
            _noCheckSum = vlParam
        End Set
    End Property

    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal vlParam As Enumerador.TipoEdicao)
            _noEdicaoObjeto = vlParam
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only here; DefinirBDados is the only way to replace the handle after construction.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

#Region " Métodos "
    ''' <summary>
    ''' Resets the data fields straight through the backing fields, bypassing the setters, so
    ''' FoiAtualizado keeps its previous answer. Nothing on numeric and Boolean fields gives 0 or
    ''' False, and strings become String.Empty. NoEdicaoObjeto, IcSincronizando and the database
    ''' handle are kept.
    ''' </summary>
    Public Sub Limpar()
        _cdAbastecimento = Nothing
        _cdBico = Nothing
        _cdCFOP = String.Empty
        _cdCompCFOP = String.Empty
        _CdKardex = Nothing
        _cdPessoaUsuaria = Nothing
        _cdPonVen = Nothing
        _cdProduto = Nothing
        _cdSisTubulacao = Nothing
        _cdUnidade = String.Empty
        ' New Date equals Date.MinValue, the same value Nothing gives. _consultar and _validar
        ' treat that value as a missing emission date.
        _dtEmissao = New Date
        _icExcluido = Nothing
        _icSincronizado = Nothing
        _noChecksumPAF = Nothing
        _noCstPisCofins = Nothing
        _noCupomFiscal = Nothing
        _noImpressora = Nothing
        _noItem = Nothing
        _noNaturezaReceita = Nothing
        _noSitTributaria = String.Empty
        _noTribIcms = String.Empty
        _qtKmPorLitro = Nothing
        _qtUnidade = Nothing
        _qtUnidadeECF = Nothing
        _txAliquotaEstadual = Nothing
        _txAliquotaFederal = Nothing
        _txAliquotaMunicipal = Nothing
        _txBaseCalculo = Nothing
        _txIcms = Nothing
        _txIss = Nothing
        _vlAltAut = Nothing
        _vlAltDig = Nothing
        _vlAltFinalCupom = Nothing
        _vlBCCofins = Nothing
        _vlBCPis = Nothing
        _vlComissaoVendedor = Nothing
        _vlUnitTabela = Nothing
        _vlUnitVenda = Nothing
        _nmProduto = String.Empty
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' True after any setter changed a value since construction or since the last _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Swaps the database handle used by later DAL calls. Clones made after this call inherit the
    ''' new handle through the constructor.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' Any key part left at its default (0, or Date.MinValue for the date) stops the query
        ' before the DAL is reached. For example, NoItem = 0 throws here even when the other four
        ' are filled.
        If CdPessoaUsuaria = Nothing OrElse DtEmissao = Nothing OrElse NoCupomFiscal = Nothing OrElse NoImpressora = Nothing OrElse NoItem = Nothing Then
			Throw New Exception("Erro na consulta da ItemCupomFiscal, não foi informado o código para pesquisa")
		End If
		Dim dal As IItemCupomFiscalDAL = FabricaDeDados.FabricarItemCupomFiscalDAL()
        Dim dr As Common.DbDataReader = Nothing

		Try
          ' Queries by the five key parts. If this call throws, dr stays Nothing and the Finally
          ' block skips Close.
          dr = dal._consultar(BDados, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, NoItem)
			' Only the first row is read. When no row matches, every property keeps the value it
			' had before the call, and no error is raised.
			If dr.Read Then
				' Each column follows the same rule: DBNull maps to 0 or False for numbers and
				' flags, String.Empty for text and New Date for the date. Any other value goes
				' through VB's implicit conversion, which throws if it does not fit the property
				' type, for example a Byte column value above 255.
				If Not dr("Cd_Abastecimento") Is DBNull.Value Then
					CdAbastecimento = dr("Cd_Abastecimento")
				Else
					CdAbastecimento = Nothing
				End If

				If Not dr("Cd_Bico") Is DBNull.Value Then
					CdBico = dr("Cd_Bico")
				Else
					CdBico = Nothing
				End If

				If Not dr("Cd_CFOP") Is DBNull.Value Then
					CdCFOP = dr("Cd_CFOP")
				Else
					CdCFOP = String.Empty
				End If

				If Not dr("Cd_CompCFOP") Is DBNull.Value Then
					CdCompCFOP = dr("Cd_CompCFOP")
				Else
					CdCompCFOP = String.Empty
				End If

				If Not dr("Cd_Kardex") Is DBNull.Value Then
					CdKardex = dr("Cd_Kardex")
				Else
					CdKardex = Nothing
				End If

				' Key columns are also copied back from the row; they match the values already
				' used as query parameters.
				If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
					CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
				Else
					CdPessoaUsuaria = Nothing
				End If

				If Not dr("Cd_PonVen") Is DBNull.Value Then
					CdPonVen = dr("Cd_PonVen")
				Else
					CdPonVen = Nothing
				End If

				If Not dr("Cd_Produto") Is DBNull.Value Then
					CdProduto = dr("Cd_Produto")
				Else
					CdProduto = Nothing
				End If

				If Not dr("Cd_SisTubulacao") Is DBNull.Value Then
					CdSisTubulacao = dr("Cd_SisTubulacao")
				Else
					CdSisTubulacao = Nothing
				End If

				If Not dr("Cd_Unidade") Is DBNull.Value Then
					CdUnidade = dr("Cd_Unidade")
				Else
					CdUnidade = String.Empty
				End If

				If Not dr("Dt_Emissao") Is DBNull.Value Then
					DtEmissao = dr("Dt_Emissao")
				Else
					DtEmissao = New Date
				End If

				If Not dr("Ic_Excluido") Is DBNull.Value Then
					IcExcluido = dr("Ic_Excluido")
				Else
					IcExcluido = Nothing
				End If

				If Not dr("Ic_Sincronizado") Is DBNull.Value Then
					IcSincronizado = dr("Ic_Sincronizado")
				Else
					IcSincronizado = Nothing
				End If

				If Not dr("No_ChecksumPAF") Is DBNull.Value Then
					NoChecksumPAF = dr("No_ChecksumPAF")
				Else
					NoChecksumPAF = Nothing
				End If

				If Not dr("No_CstPisCofins") Is DBNull.Value Then
					NoCstPisCofins = dr("No_CstPisCofins")
				Else
					NoCstPisCofins = Nothing
				End If

				If Not dr("No_CupomFiscal") Is DBNull.Value Then
					NoCupomFiscal = dr("No_CupomFiscal")
				Else
					NoCupomFiscal = Nothing
				End If

				If Not dr("No_Impressora") Is DBNull.Value Then
					NoImpressora = dr("No_Impressora")
				Else
					NoImpressora = Nothing
				End If

				If Not dr("No_Item") Is DBNull.Value Then
					NoItem = dr("No_Item")
				Else
					NoItem = Nothing
				End If

				If Not dr("No_NaturezaReceita") Is DBNull.Value Then
					NoNaturezaReceita = dr("No_NaturezaReceita")
				Else
					NoNaturezaReceita = Nothing
				End If

				If Not dr("No_SitTributaria") Is DBNull.Value Then
					NoSitTributaria = dr("No_SitTributaria")
				Else
					NoSitTributaria = String.Empty
				End If

				If Not dr("No_TribIcms") Is DBNull.Value Then
					NoTribIcms = dr("No_TribIcms")
				Else
					NoTribIcms = String.Empty
				End If

				If Not dr("Qt_KmPorLitro") Is DBNull.Value Then
					QtKmPorLitro = dr("Qt_KmPorLitro")
				Else
					QtKmPorLitro = Nothing
				End If

				If Not dr("Qt_Unidade") Is DBNull.Value Then
					QtUnidade = dr("Qt_Unidade")
				Else
					QtUnidade = Nothing
				End If

				If Not dr("Qt_UnidadeECF") Is DBNull.Value Then
					QtUnidadeECF = dr("Qt_UnidadeECF")
				Else
					QtUnidadeECF = Nothing
				End If

				If Not dr("Tx_AliquotaEstadual") Is DBNull.Value Then
					TxAliquotaEstadual = dr("Tx_AliquotaEstadual")
				Else
					TxAliquotaEstadual = Nothing
				End If

				If Not dr("Tx_AliquotaFederal") Is DBNull.Value Then
					TxAliquotaFederal = dr("Tx_AliquotaFederal")
				Else
					TxAliquotaFederal = Nothing
				End If

				If Not dr("Tx_AliquotaMunicipal") Is DBNull.Value Then
					TxAliquotaMunicipal = dr("Tx_AliquotaMunicipal")
				Else
					TxAliquotaMunicipal = Nothing
				End If

				If Not dr("Tx_BaseCalculo") Is DBNull.Value Then
					TxBaseCalculo = dr("Tx_BaseCalculo")
				Else
					TxBaseCalculo = Nothing
				End If

				If Not dr("Tx_Icms") Is DBNull.Value Then
					TxIcms = dr("Tx_Icms")
				Else
					TxIcms = Nothing
				End If

				If Not dr("Tx_Iss") Is DBNull.Value Then
					TxIss = dr("Tx_Iss")
				Else
					TxIss = Nothing
				End If

				If Not dr("Vl_AltAut") Is DBNull.Value Then
					VlAltAut = dr("Vl_AltAut")
				Else
					VlAltAut = Nothing
				End If

				If Not dr("Vl_AltDig") Is DBNull.Value Then
					VlAltDig = dr("Vl_AltDig")
				Else
					VlAltDig = Nothing
				End If

				If Not dr("Vl_AltFinalCupom") Is DBNull.Value Then
					VlAltFinalCupom = dr("Vl_AltFinalCupom")
				Else
					VlAltFinalCupom = Nothing
				End If

				If Not dr("Vl_BCCofins") Is DBNull.Value Then
					VlBCCofins = dr("Vl_BCCofins")
				Else
					VlBCCofins = Nothing
				End If

				If Not dr("Vl_BCPis") Is DBNull.Value Then
					VlBCPis = dr("Vl_BCPis")
				Else
					VlBCPis = Nothing
				End If

				If Not dr("Vl_ComissaoVendedor") Is DBNull.Value Then
					VlComissaoVendedor = dr("Vl_ComissaoVendedor")
				Else
					VlComissaoVendedor = Nothing
				End If

				If Not dr("Vl_UnitTabela") Is DBNull.Value Then
					VlUnitTabela = dr("Vl_UnitTabela")
				Else
					VlUnitTabela = Nothing
				End If

				If Not dr("Vl_UnitVenda") Is DBNull.Value Then
					VlUnitVenda = dr("Vl_UnitVenda")
				Else
					VlUnitVenda = Nothing
				End If

				If Not dr("Nm_Produto") Is DBNull.Value Then
					NmProduto = dr("Nm_Produto")
				Else
					NmProduto = String.Empty
				End If

                ' This is the token _validar later compares with the stored checksum, so it must
                ' be loaded for an update to pass validation.
                If Not dr("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = dr("No_CheckSum")
                Else
                    NoCheckSum = Nothing
                End If


            End If
            ' The setters above usually flag changes while loading, so the flag is cleared here to
            ' mark the object as matching storage. This also runs when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
			' Rethrows the same exception object to the caller; the Finally block below still runs
			' first.
			Throw ex
        Finally
            ' Closes the reader on every path, including failures while reading columns.
            If dr IsNot Nothing Then
                dr.Close()
            End If
		End Try

	End Sub

    ''' <summary>
    ''' When IcImportadoDeVendaECF is True, existing rows are never updated and only missing ones
    ''' are inserted. An item re-imported from an ECF sale therefore keeps its stored values.
    ''' </summary>
    Friend Sub _salvar(Optional ByVal IcImportadoDeVendaECF As Boolean = False)
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
                If Not IcImportadoDeVendaECF Then
                    _alterar()
                End If
            Else
                ' Neither Incluindo nor Alterando: existence in storage decides between update and
                ' insert.
                Dim dal As IItemCupomFiscalDAL = FabricaDeDados.FabricarItemCupomFiscalDAL()
                ' On this branch NoEdicaoObjeto is not Alterando, so the _alterar call below runs
                ' _validar without the checksum comparison.
                If dal._existe(BDados, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, NoItem) Then
                    If Not IcImportadoDeVendaECF Then
                        _alterar()
                    End If
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

	''' <summary>
	''' Validates, then asks the DAL to insert this object. A validation failure throws before
	''' anything is written.
	''' </summary>
	Friend Function _incluir() As Integer
		Try
			Dim dal As IItemCupomFiscalDAL = FabricaDeDados.FabricarItemCupomFiscalDAL()

            ' When called for Incluindo, _validar checks only the required key fields, because its
            ' checksum check applies only to Alterando.
            _validar()
            dal._incluir(BDados, Me)
            
        Catch ex As Exception
            Throw ex
        End Try
    End Function


   ''' <summary>
   ''' Validates first, so a checksum mismatch or a missing key throws before any read or write. The
   ''' DAL update then runs only when the stored row differs.
   ''' </summary>
   Friend Function _alterar()
        Try
            _validar()

            Dim dal As IItemCupomFiscalDAL = FabricaDeDados.FabricarItemCupomFiscalDAL()
            ' Costs an extra database read. If nothing compared differs, no update is sent even
            ' when setters flagged changes.
            If _registroFoiAlterado Then
                dal._alterar(BDados, Me)
            End If


        Catch ex As Exception
            Throw ex
        End Try
    End Function

	''' <summary>
	''' Deletes by the five key parts with no validation and no existence check. Whether a missing
	''' row is an error depends on the DAL.
	''' </summary>
	Friend Sub _excluir()
		Try
			Dim dal As IItemCupomFiscalDAL = FabricaDeDados.FabricarItemCupomFiscalDAL()

			dal._excluir(BDados, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, NoItem)

		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Clones this object, lets the clone reload itself from storage and compares the two. If no
	''' row exists, the clone keeps the copied values, the comparison says equal and this returns
	''' False. Missing key parts make the clone's _consultar throw.
	''' </summary>
	Friend Function _registroFoiAlterado() As Boolean
		Dim oItemCupomFiscalAux As ItemCupomFiscalBO = Me._clonarObjeto()
		oItemCupomFiscalAux._consultar()
        Return Not _objetoEIgual(oItemCupomFiscalAux)
    End Function

    ''' <summary>
    ''' Copies the data fields through the setters into a new instance sharing BDados. NmProduto,
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied. Because the setters run from
    ''' defaults, the clone's changed flag ends True whenever any copied value is non-default.
    ''' </summary>
    Friend Function _clonarObjeto() As ItemCupomFiscalBO
        'Clonando o objeto Pai
        Dim oItemCupomFiscal As New ItemCupomFiscalBO(BDados)
		With oItemCupomFiscal
			.CdAbastecimento = Me.CdAbastecimento
			.CdBico = Me.CdBico
			.CdCFOP = Me.CdCFOP
			.CdCompCFOP = Me.CdCompCFOP
			.CdKardex = Me.CdKardex
			.CdPessoaUsuaria = Me.CdPessoaUsuaria
			.CdPonVen = Me.CdPonVen
			.CdProduto = Me.CdProduto
			.CdSisTubulacao = Me.CdSisTubulacao
			.CdUnidade = Me.CdUnidade
			.DtEmissao = Me.DtEmissao
			.IcExcluido = Me.IcExcluido
			.IcSincronizado = Me.IcSincronizado
			.NoChecksumPAF = Me.NoChecksumPAF
			.NoCstPisCofins = Me.NoCstPisCofins
			.NoCupomFiscal = Me.NoCupomFiscal
			.NoImpressora = Me.NoImpressora
			.NoItem = Me.NoItem
			.NoNaturezaReceita = Me.NoNaturezaReceita
			.NoSitTributaria = Me.NoSitTributaria
			.NoTribIcms = Me.NoTribIcms
			.QtKmPorLitro = Me.QtKmPorLitro
			.QtUnidade = Me.QtUnidade
			.QtUnidadeECF = Me.QtUnidadeECF
			.TxAliquotaEstadual = Me.TxAliquotaEstadual
			.TxAliquotaFederal = Me.TxAliquotaFederal
			.TxAliquotaMunicipal = Me.TxAliquotaMunicipal
			.TxBaseCalculo = Me.TxBaseCalculo
			.TxIcms = Me.TxIcms
			.TxIss = Me.TxIss
			.VlAltAut = Me.VlAltAut
			.VlAltDig = Me.VlAltDig
			.VlAltFinalCupom = Me.VlAltFinalCupom
			.VlBCCofins = Me.VlBCCofins
			.VlBCPis = Me.VlBCPis
			.VlComissaoVendedor = Me.VlComissaoVendedor
			.VlUnitTabela = Me.VlUnitTabela
			.VlUnitVenda = Me.VlUnitVenda
		End With

        Return oItemCupomFiscal
    End Function

    ''' <summary>
    ''' Field-by-field comparison that returns False at the first difference. It covers the same
    ''' fields _clonarObjeto copies, so NmProduto and NoCheckSum are ignored. A change only to
    ''' NmProduto therefore does not cause _alterar to write. Strings use VB's =, so Nothing and ""
    ''' compare equal.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ItemCupomFiscalBO As ItemCupomFiscalBO) As Boolean
		With ItemCupomFiscalBO
			If Not .CdAbastecimento = CdAbastecimento Then
				Return False
            End If
			If Not .CdBico = CdBico Then
				Return False
            End If
			If Not .CdCFOP = CdCFOP Then
				Return False
            End If
			If Not .CdCompCFOP = CdCompCFOP Then
				Return False
            End If
			If Not .CdKardex = CdKardex Then
				Return False
            End If
			If Not .CdPessoaUsuaria = CdPessoaUsuaria Then
				Return False
            End If
			If Not .CdPonVen = CdPonVen Then
				Return False
            End If
			If Not .CdProduto = CdProduto Then
				Return False
            End If
			If Not .CdSisTubulacao = CdSisTubulacao Then
				Return False
            End If
			If Not .CdUnidade = CdUnidade Then
				Return False
            End If
			If Not .DtEmissao = DtEmissao Then
				Return False
            End If
			If Not .IcExcluido = IcExcluido Then
				Return False
            End If
			If Not .IcSincronizado = IcSincronizado Then
				Return False
            End If
			If Not .NoChecksumPAF = NoChecksumPAF Then
				Return False
            End If
			If Not .NoCstPisCofins = NoCstPisCofins Then
				Return False
            End If
			If Not .NoCupomFiscal = NoCupomFiscal Then
				Return False
            End If
			If Not .NoImpressora = NoImpressora Then
				Return False
            End If
			If Not .NoItem = NoItem Then
				Return False
            End If
			If Not .NoNaturezaReceita = NoNaturezaReceita Then
				Return False
            End If
			If Not .NoSitTributaria = NoSitTributaria Then
				Return False
            End If
			If Not .NoTribIcms = NoTribIcms Then
				Return False
            End If
			If Not .QtKmPorLitro = QtKmPorLitro Then
				Return False
            End If
			If Not .QtUnidade = QtUnidade Then
				Return False
            End If
			If Not .QtUnidadeECF = QtUnidadeECF Then
				Return False
            End If
			If Not .TxAliquotaEstadual = TxAliquotaEstadual Then
				Return False
            End If
			If Not .TxAliquotaFederal = TxAliquotaFederal Then
				Return False
            End If
			If Not .TxAliquotaMunicipal = TxAliquotaMunicipal Then
				Return False
            End If
			If Not .TxBaseCalculo = TxBaseCalculo Then
				Return False
            End If
			If Not .TxIcms = TxIcms Then
				Return False
            End If
			If Not .TxIss = TxIss Then
				Return False
            End If
			If Not .VlAltAut = VlAltAut Then
				Return False
            End If
			If Not .VlAltDig = VlAltDig Then
				Return False
            End If
			If Not .VlAltFinalCupom = VlAltFinalCupom Then
				Return False
            End If
			If Not .VlBCCofins = VlBCCofins Then
				Return False
            End If
			If Not .VlBCPis = VlBCPis Then
				Return False
            End If
			If Not .VlComissaoVendedor = VlComissaoVendedor Then
				Return False
            End If
			If Not .VlUnitTabela = VlUnitTabela Then
				Return False
            End If
			If Not .VlUnitVenda = VlUnitVenda Then
				Return False
            End If
        End With

        Return True
    End Function

    ''' <summary>
    ''' Delegates to the DAL identifier query using this object's database handle and returns its
    ''' value unchanged.
    ''' </summary>
    Private Function _consultarIdentificadorItemCupomFiscal(ByRef dal As IItemCupomFiscalDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Collects every failed rule into one list and throws a single ErroValidacaoException at the
    ''' end. The caller sees all failing fields at once instead of only the first.
    ''' </summary>
    Private Sub _validar()
		Dim dal As IItemCupomFiscalDAL = FabricaDeDados.FabricarItemCupomFiscalDAL()
		Dim listaExcecoes As New List(Of ExceptionValidacaoVO)
		Dim achouErro As Boolean = False

        If Not IcSincronizando Then

            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
                ' Rejects an update when the checksum now in storage differs from the one this
                ' object holds. For example, an item loaded with NoCheckSum 10 fails if the table
                ' now holds 11, and it must be read again before it can be changed.
                If Not (dal._obterNoCheckSum(BDados, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, NoItem)) = NoCheckSum Then

                    listaExcecoes.Add(New ExceptionValidacaoVO("NoCupomFisca", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                    achouErro = True
                End If
            End If


            If CdPessoaUsuaria = 0 Then
                listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
                achouErro = True
            End If

            ' Nothing here compares against Date.MinValue, which is what New Date and a DBNull
            ' load both produce.
            If Me.DtEmissao = Nothing Then
                listaExcecoes.Add(New ExceptionValidacaoVO("DtEmissao", "Obrigatório"))
                achouErro = True
            End If

            If Me.NoCupomFiscal = 0 Then
                listaExcecoes.Add(New ExceptionValidacaoVO("NoCupomFiscal", "Obrigatório"))
                achouErro = True
            End If

            If Me.NoImpressora = 0 Then
                listaExcecoes.Add(New ExceptionValidacaoVO("NoImpressora", "Obrigatório"))
                achouErro = True
            End If

            If Me.NoItem = 0 Then
                listaExcecoes.Add(New ExceptionValidacaoVO("NoItem", "Obrigatório"))
                achouErro = True
            End If


        End If

        If achouErro Then
			' The message carries NoCupomFiscal, and the inner exception is Nothing. The per-field
			' details travel in listaExcecoes.
			Throw New ErroValidacaoException(String.Format("Erro na validação da Item Cupom Fiscal {0}", Me.NoCupomFiscal.ToString), Nothing, listaExcecoes)
		End If


    End Sub

#End Region

End Class
