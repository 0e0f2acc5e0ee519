' Holds one card electronic statement EDI record in memory and moves it to and from the database
' through a data access object obtained from FabricaDeDados on each call. The record is keyed by
' three values: CdPessoaUsuaria, IdLancamentoEDI and IdResumoEletronicoCartaoEDI. Property setters
' raise a shared dirty flag that _consultar clears after loading. _salvar picks insert or update
' from NoEdicaoObjeto or, failing that, from whether the key already exists. An update first
' passes a checksum check in _validar and is written only if a clone reloaded from the database
' differs from the current values.
Imports System.Collections.Generic
Imports System.Data.Common
Imports BriviLio.Valor.Comum

''' <summary>
''' Construction is Friend, so instances are created inside this assembly with a BancoDeDados
''' context that every data access call receives.
''' </summary>
Public Class ExtratoEletronicoCartaoEDIBO

#Region " Atributos "

	Private _conexao As DbConnection
	''' <summary>
	''' First part of the composite key; _consultar, _excluir, _existe and _obterNoCheckSum all take
	''' it together with _idLancamentoEDI and _idResumoEletronicoCartaoEDI.
	''' </summary>
	Private _cdPessoaUsuaria As Int32
	Private _dsAutorizacao As String
	Private _noTransacao As String
	Private _dsMotivoRejeicao As String
	Private _dsNumeroCartao As String
	Private _dsTerminal As String
	Private _dsTipoCaptura As String
	Private _dtCapturaTransacao As DateTime
	Private _dtComprovanteVenda As DateTime
	Private _dtEmissaoArquivo As DateTime
	Private _dtResumoVenda As DateTime
	Private _icSincronizado As Boolean
	Private _idLancamentoEDI As Int32
	Private _idResumoEletronicoCartaoEDI As Int32
	Private _vlComprovanteVenda As Decimal
	Private _vlDesconto As Decimal
	Private _vlLiquido As Decimal
	''' <summary>
	''' Concurrency token read from the database; _validar compares it with the stored value before
	''' an update, and it is never part of the equality check or the clone.
	''' </summary>
	Private _noCheckSum As Int32
	Private _icDuplicado As Boolean
	''' <summary>
	''' Chooses the path in _salvar, and only the Alterar value turns on the checksum check in
	''' _validar.
	''' </summary>
	Private _noEdicaoObjeto As Enumerador.TipoEdicao
	''' <summary>
	''' While True, _validar returns at once, so no checksum comparison is made.
	''' </summary>
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
	''' <summary>
	''' Dirty flag: any setter that stores a different value sets it, and only _consultar sets it
	''' back to False.
	''' </summary>
	Private _icFoiAtualizado As Boolean = False

#End Region

#Region " Construtores "

	''' <summary>
	''' BDados is ByRef, but only the reference is kept; DefinirBDados can swap it later.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

#End Region

#Region " Propriedades "

	''' <summary>
	''' Obtém ou define o valor CodidoPessoaUsuaria do objeto
       ''' </summary>
       ''' 
	Public Property CdPessoaUsuaria() As Int32
		Get
			Return _cdPessoaUsuaria
		End Get
		Set(ByVal value As Int32)
			' The flag is raised only on a real change, so assigning the same value leaves
			' FoiAtualizado unchanged.
			If _cdPessoaUsuaria <> value Then
				_cdPessoaUsuaria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	''' <summary>
	''' Obtém ou define o valor DsAutorizacao do objeto
       ''' </summary>
       ''' 
	Public Property DsAutorizacao() As String
		Get
			Return _dsAutorizacao
		End Get
		Set(ByVal value As String)
			' The VB string <> operator treats Nothing and an empty string as equal, so moving
			' from Nothing to "" does not mark the object as changed.
			If _dsAutorizacao <> value Then
				_dsAutorizacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	''' <summary>
	''' Obtém ou define o valor NoTransacao do objeto
       ''' </summary>
       ''' 
	Public Property NoTransacao() As String
		Get
			Return _noTransacao
		End Get
		Set(ByVal value As String)
			If _noTransacao <> value Then
				_noTransacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	''' <summary>
	''' Obtém ou define o valor DsMotivoRejeicao do objeto
       ''' </summary>
       ''' 
	Public Property DsMotivoRejeicao() As String
		Get
			Return _dsMotivoRejeicao
		End Get
		Set(ByVal value As String)
			If _dsMotivoRejeicao <> value Then
				_dsMotivoRejeicao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	''' <summary>
	''' Obtém ou define o valor DsNumeroCartao do objeto
       ''' </summary>
       ''' 
	Public Property DsNumeroCartao() As String
		Get
			Return _dsNumeroCartao
		End Get
		Set(ByVal value As String)
			If _dsNumeroCartao <> value Then
				_dsNumeroCartao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	''' <summary>
	''' Obtém ou define o valor DsTerminal do objeto
       ''' </summary>
       ''' 
	Public Property DsTerminal() As String
		Get
			Return _dsTerminal
		End Get
		Set(ByVal value As String)
			If _dsTerminal <> value Then
				_dsTerminal = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	''' <summary>
	''' Obtém ou define o valor DsTipoCaptura do objeto
       ''' </summary>
       ''' 
	Public Property DsTipoCaptura() As String
		Get
			Return _dsTipoCaptura
		End Get
		Set(ByVal value As String)
			If _dsTipoCaptura <> value Then
				_dsTipoCaptura = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	''' <summary>
	''' Obtém ou define o valor DtCapturaTransacao do objeto
       ''' </summary>
       ''' 
	Public Property DtCapturaTransacao() As DateTime
		Get
			Return _dtCapturaTransacao
		End Get
		Set(ByVal value As DateTime)
			' DateTime values are compared by ticks; DateTime.MinValue is the value used for a
			' missing date.
			If _dtCapturaTransacao <> value Then
				_dtCapturaTransacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	''' <summary>
	''' Obtém ou define o valor DtComprovanteVenda do objeto
       ''' </summary>
       ''' 
	Public Property DtComprovanteVenda() As DateTime
		Get
			Return _dtComprovanteVenda
		End Get
		Set(ByVal value As DateTime)
			If _dtComprovanteVenda <> value Then
				_dtComprovanteVenda = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	''' <summary>
	''' Obtém ou define o valor DtEmissaoArquivo do objeto
       ''' </summary>
       ''' 
	Public Property DtEmissaoArquivo() As DateTime
		Get
			Return _dtEmissaoArquivo
		End Get
		Set(ByVal value As DateTime)
			If _dtEmissaoArquivo <> value Then
				_dtEmissaoArquivo = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	''' <summary>
	''' Obtém ou define o valor DtResumoVenda do objeto
       ''' </summary>
       ''' 
	Public Property DtResumoVenda() As DateTime
		Get
			Return _dtResumoVenda
		End Get
		Set(ByVal value As DateTime)
			If _dtResumoVenda <> value Then
				_dtResumoVenda = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	''' <summary>
	''' Obtém ou define o valor IcSincronizado do objeto
       ''' </summary>
       ''' 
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
	''' Obtém ou define o valor IdLancamentoEDI do objeto
       ''' </summary>
       ''' 
	Public Property IdLancamentoEDI() As Int32
		Get
			Return _idLancamentoEDI
		End Get
		Set(ByVal value As Int32)
			If _idLancamentoEDI <> value Then
				_idLancamentoEDI = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	''' <summary>
	''' Obtém ou define o valor IdResumoEletronicoCartaoEDI do objeto
       ''' </summary>
       ''' 
	Public Property IdResumoEletronicoCartaoEDI() As Int32
		Get
			Return _idResumoEletronicoCartaoEDI
		End Get
		Set(ByVal value As Int32)
			If _idResumoEletronicoCartaoEDI <> value Then
				_idResumoEletronicoCartaoEDI = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	''' <summary>
	''' Obtém ou define o valor VlComprovanteVenda do objeto
       ''' </summary>
       ''' 
	Public Property VlComprovanteVenda() As Decimal
		Get
			Return _vlComprovanteVenda
		End Get
		Set(ByVal value As Decimal)
			If _vlComprovanteVenda <> value Then
				_vlComprovanteVenda = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	''' <summary>
	''' Obtém ou define o valor VlDesconto do objeto
       ''' </summary>
       ''' 
	Public Property VlDesconto() As Decimal
		Get
			Return _vlDesconto
		End Get
		Set(ByVal value As Decimal)
			If _vlDesconto <> value Then
				_vlDesconto = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	''' <summary>
	''' Obtém ou define o valor VlLiquido do objeto
       ''' </summary>
       ''' 
	Public Property VlLiquido() As Decimal
		Get
			Return _vlLiquido
		End Get
		Set(ByVal value As Decimal)
			If _vlLiquido <> value Then
				_vlLiquido = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	''' <summary>
	''' Obtém ou define o valor NoCheckSum do objeto
       ''' </summary>
       ''' 
	Public Property NoCheckSum() As Int32
		Get
			Return _noCheckSum
		End Get
		Set(ByVal value As Int32)
			' Unlike the other setters, this one never raises the dirty flag, because the checksum
			' is concurrency metadata rather than record data.
			_noCheckSum = value				
		End Set
	End Property
	
	''' <summary>
	''' Obtém ou define o valor IcDuplicado do objeto
       ''' </summary>
       ''' 
	Public Property IcDuplicado() As Boolean
		Get
			Return _icDuplicado
		End Get
		Set(ByVal value As Boolean)
			If _icDuplicado <> value Then
				_icDuplicado = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	''' <summary>
	''' Obtém ou define o tipo de edição vigente do objeto
       ''' </summary>
       ''' 
	Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
			' Changing the edit mode does not count as a data change.
			_noEdicaoObjeto = value
		End Set
	End Property
	
	''' <summary>
	''' Informa se o objeto está sendo sincronizado com o sistema do cliente
       ''' </summary>
       ''' 
	Public Property IcSincronizando() As Boolean
		Get
			Return _icSincronizando
		End Get
		Set(ByVal value As Boolean)
			' Set by callers during synchronization to skip validation; it has no effect on the
			' dirty flag.
			_icSincronizando = value
		End Set
	End Property

	Public ReadOnly Property BDados As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

#End Region

#Region " Métodos "

	''' <summary>
	''' Fields are written directly rather than through the properties, so the dirty flag keeps its
	''' value. The edit mode, the synchronizing flag and BDados are also left as they are.
	''' </summary>
	Public Sub Limpar()
		_cdPessoaUsuaria = 0
		_dsAutorizacao = String.Empty
		_noTransacao = String.Empty
		_dsMotivoRejeicao = String.Empty
		_dsNumeroCartao = String.Empty
		_dsTerminal = String.Empty
		_dsTipoCaptura = String.Empty
		_dtCapturaTransacao = DateTime.MinValue
		_dtComprovanteVenda = DateTime.MinValue
		_dtEmissaoArquivo = DateTime.MinValue
		_dtResumoVenda = DateTime.MinValue
		_icSincronizado = false
		_idLancamentoEDI = 0
		_idResumoEletronicoCartaoEDI = 0
		_vlComprovanteVenda = 0.00
		_vlDesconto = 0.00
		_vlLiquido = 0.00
		_icDuplicado = false
		_noCheckSum = 0
	End Sub

	''' <summary>
	''' Returns True once any tracked property has changed value since the last _consultar, or since
	''' construction if none has run.
	''' </summary>
	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function

	''' <summary>
	''' Replaces the database context used by every later load, save or delete on this instance.
	''' </summary>
	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	''' <summary>
	''' Loads the row for the current composite key into this instance. All three key values must
	''' already be set. Missing columns map to 0, empty string, False or DateTime.MinValue. The
	''' reader is always closed.
	''' </summary>
	Friend Sub _consultar()
		Dim DAL As IExtratoEletronicoCartaoEDIDAL = Nothing
		Dim dr As DbDataReader = Nothing

		' Any zero key part stops the call before the database is touched; for example,
		' CdPessoaUsuaria = 5 with IdLancamentoEDI = 0 throws here.
		If CdPessoaUsuaria = 0 OrElse IdLancamentoEDI = 0 OrElse IdResumoEletronicoCartaoEDI = 0 Then Throw New Exception("Erro na consulta da ExtratoEletronicoCartaoEDI, não foi informado o código para pesquisa")

		DAL = FabricaDeDados.FabricarExtratoEletronicoCartaoEDIDAL
		Try

			dr = DAL._consultar(BDados, CdPessoaUsuaria, IdLancamentoEDI, IdResumoEletronicoCartaoEDI)

			' Only the first row is read; if none comes back, the fields keep their current
			' values.
			If dr.Read Then
		        If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                       ' Values are assigned through the properties, so the dirty flag rises here
                       ' and must be cleared after the loop.
                       CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
		        Else
			        CdPessoaUsuaria = 0
		        End If
		        If dr("Ds_Autorizacao") IsNot DBNull.Value Then
                       DsAutorizacao = dr("Ds_Autorizacao")
		        Else
			        DsAutorizacao = String.Empty
		        End If
		        If dr("No_Transacao") IsNot DBNull.Value Then
                       NoTransacao = dr("No_Transacao")
		        Else
			        NoTransacao = String.Empty
		        End If
		        If dr("Ds_MotivoRejeicao") IsNot DBNull.Value Then
                       DsMotivoRejeicao = dr("Ds_MotivoRejeicao")
		        Else
			        DsMotivoRejeicao = String.Empty
		        End If
		        If dr("Ds_NumeroCartao") IsNot DBNull.Value Then
                       DsNumeroCartao = dr("Ds_NumeroCartao")
		        Else
			        DsNumeroCartao = String.Empty
		        End If
		        If dr("Ds_Terminal") IsNot DBNull.Value Then
                       DsTerminal = dr("Ds_Terminal")
		        Else
			        DsTerminal = String.Empty
		        End If
		        If dr("Ds_TipoCaptura") IsNot DBNull.Value Then
                       DsTipoCaptura = dr("Ds_TipoCaptura")
		        Else
			        DsTipoCaptura = String.Empty
		        End If
		        If dr("Dt_CapturaTransacao") IsNot DBNull.Value Then
                       DtCapturaTransacao = dr("Dt_CapturaTransacao")
		        Else
			        DtCapturaTransacao = DateTime.MinValue
		        End If
		        If dr("Dt_ComprovanteVenda") IsNot DBNull.Value Then
                       DtComprovanteVenda = dr("Dt_ComprovanteVenda")
		        Else
			        DtComprovanteVenda = DateTime.MinValue
		        End If
		        If dr("Dt_EmissaoArquivo") IsNot DBNull.Value Then
                       DtEmissaoArquivo = dr("Dt_EmissaoArquivo")
		        Else
			        DtEmissaoArquivo = DateTime.MinValue
		        End If
		        If dr("Dt_ResumoVenda") IsNot DBNull.Value Then
                       DtResumoVenda = dr("Dt_ResumoVenda")
		        Else
			        DtResumoVenda = DateTime.MinValue
		        End If
		        If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                       IcSincronizado = dr("Ic_Sincronizado")
		        Else
			        IcSincronizado = false
		        End If
		        If dr("Id_LancamentoEDI") IsNot DBNull.Value Then
                       IdLancamentoEDI = dr("Id_LancamentoEDI")
		        Else
			        IdLancamentoEDI = 0
		        End If
		        If dr("Id_ResumoEletronicoCartaoEDI") IsNot DBNull.Value Then
                       IdResumoEletronicoCartaoEDI = dr("Id_ResumoEletronicoCartaoEDI")
		        Else
			        IdResumoEletronicoCartaoEDI = 0
		        End If
		        If dr("Vl_ComprovanteVenda") IsNot DBNull.Value Then
                       VlComprovanteVenda = dr("Vl_ComprovanteVenda")
		        Else
			        VlComprovanteVenda = 0.00
		        End If
		        If dr("Vl_Desconto") IsNot DBNull.Value Then
                       VlDesconto = dr("Vl_Desconto")
		        Else
			        VlDesconto = 0.00
		        End If
		        If dr("Vl_Liquido") IsNot DBNull.Value Then
                       VlLiquido = dr("Vl_Liquido")
		        Else
			        VlLiquido = 0.00
		        End If
		        If dr("Ic_Duplicado") IsNot DBNull.Value Then
                       IcDuplicado = dr("Ic_Duplicado")
		        Else
			        IcDuplicado = false
		        End If
		        If dr("No_CheckSum") IsNot DBNull.Value Then
                       NoCheckSum = dr("No_CheckSum")
		        Else
			        NoCheckSum = 0
		        End If
		    End If

			' Cleared after loading so that loaded values are not treated as user edits; this also
			' runs when no row was found.
			_icFoiAtualizado = false
	
		Catch ex As Exception
			Throw ex
		Finally
			' Runs on both success and failure so the reader never stays open.
			If dr IsNot Nothing Then dr.Close()
		End Try
	End Sub

	Friend Sub _salvar()

		Try
			' An explicit edit mode wins; any other value falls through to an existence query on
			' the key.
			If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
				_incluir()
			Elseif NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
				_alterar()
			Else
				'Verificar o tipo de edição que deve ser executado
				If FabricaDeDados.FabricarExtratoEletronicoCartaoEDIDAL()._existe(BDados, CdPessoaUsuaria, IdLancamentoEDI, IdResumoEletronicoCartaoEDI) Then
					_alterar()
				Else
					_incluir()
				End If
			End if
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Validates and then hands the whole object to the DAL for insertion; the checksum check in
	''' _validar only runs in Alterar mode.
	''' </summary>
	Friend Function _incluir() As Int32
		Try
			Dim DAL As IExtratoEletronicoCartaoEDIDAL = FabricaDeDados.FabricarExtratoEletronicoCartaoEDIDAL()

			_validar()
			DAL._incluir(BDados, Me)

		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Validates first, then issues the update only when the stored row differs from this object,
	''' which avoids writes for unchanged records.
	''' </summary>
	Friend Function _alterar()
		Try

			_validar()
			Dim DAL As IExtratoEletronicoCartaoEDIDAL = FabricaDeDados.FabricarExtratoEletronicoCartaoEDIDAL
			' This comparison costs one extra query, because it reloads the row into a clone.
			If _registroFoiAlterado() Then
				DAL._alterar(BDados, Me)
			End If

		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' Deletes by composite key alone, without validation or a checksum check.
	''' </summary>
	Friend Sub _excluir()
		Try
			Dim DAL As IExtratoEletronicoCartaoEDIDAL = FabricaDeDados.FabricarExtratoEletronicoCartaoEDIDAL()
			DAL._excluir(BDados, CdPessoaUsuaria, IdLancamentoEDI, IdResumoEletronicoCartaoEDI)

		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Copies this object, reloads the copy from the database by the same key, and reports True
	''' when any compared field differs. If no row is found, the copy keeps the copied values and
	''' the result is False.
	''' </summary>
	Friend Function _registroFoiAlterado() As Boolean
		Dim ExtratoEletronicoCartaoEDICompara As ExtratoEletronicoCartaoEDIBO = Me._clonarObjeto
		ExtratoEletronicoCartaoEDICompara._consultar()
		Return Not _objetoEIgual(ExtratoEletronicoCartaoEDICompara)
	End Function

	''' <summary>
	''' Copies the 18 data fields through the setters into a new instance that shares BDados.
	''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied, so the clone starts with a
	''' checksum of 0 and the default edit mode.
	''' </summary>
	Friend Function _clonarObjeto() As ExtratoEletronicoCartaoEDIBO
		Dim ExtratoEletronicoCartaoEDI As new ExtratoEletronicoCartaoEDIBO(BDados)
		With ExtratoEletronicoCartaoEDI				
			.CdPessoaUsuaria = CdPessoaUsuaria
			.DsAutorizacao = DsAutorizacao
			.NoTransacao = NoTransacao
			.DsMotivoRejeicao = DsMotivoRejeicao
			.DsNumeroCartao = DsNumeroCartao
			.DsTerminal = DsTerminal
			.DsTipoCaptura = DsTipoCaptura
			.DtCapturaTransacao = DtCapturaTransacao
			.DtComprovanteVenda = DtComprovanteVenda
			.DtEmissaoArquivo = DtEmissaoArquivo
			.DtResumoVenda = DtResumoVenda
			.IcSincronizado = IcSincronizado
			.IdLancamentoEDI = IdLancamentoEDI
			.IdResumoEletronicoCartaoEDI = IdResumoEletronicoCartaoEDI
			.VlComprovanteVenda = VlComprovanteVenda
			.VlDesconto = VlDesconto
			.VlLiquido = VlLiquido
			.IcDuplicado = IcDuplicado
		End With
		Return ExtratoEletronicoCartaoEDI
	End Function

	''' <summary>
	''' Compares the same 18 fields that _clonarObjeto copies, stopping at the first difference.
	''' NoCheckSum and the state flags do not affect the result.
	''' </summary>
	Friend Function _objetoEIgual(ByVal ExtratoEletronicoCartaoEDIBO As ExtratoEletronicoCartaoEDIBO) As Boolean
		With ExtratoEletronicoCartaoEDIBO			
			' For example, if only VlLiquido differs (10.00 against 9.50), every earlier test
			' passes and the function returns False at the VlLiquido test.
			If .CdPessoaUsuaria <> CdPessoaUsuaria Then
				Return false
			ElseIf .DsAutorizacao <> DsAutorizacao Then
				Return false
			ElseIf .NoTransacao <> NoTransacao Then
				Return false
			ElseIf .DsMotivoRejeicao <> DsMotivoRejeicao Then
				Return false
			ElseIf .DsNumeroCartao <> DsNumeroCartao Then
				Return false
			ElseIf .DsTerminal <> DsTerminal Then
				Return false
			ElseIf .DsTipoCaptura <> DsTipoCaptura Then
				Return false
			ElseIf .DtCapturaTransacao <> DtCapturaTransacao Then
				Return false
			ElseIf .DtComprovanteVenda <> DtComprovanteVenda Then
				Return false
			ElseIf .DtEmissaoArquivo <> DtEmissaoArquivo Then
				Return false
			ElseIf .DtResumoVenda <> DtResumoVenda Then
				Return false
			ElseIf .IcSincronizado <> IcSincronizado Then
				Return false
			ElseIf .IdLancamentoEDI <> IdLancamentoEDI Then
				Return false
			ElseIf .IdResumoEletronicoCartaoEDI <> IdResumoEletronicoCartaoEDI Then
				Return false
			ElseIf .VlComprovanteVenda <> VlComprovanteVenda Then
				Return false
			ElseIf .VlDesconto <> VlDesconto Then
				Return false
			ElseIf .VlLiquido <> VlLiquido Then
				Return false
			ElseIf .IcDuplicado <> IcDuplicado Then
				Return false
			Else
				Return True
			End if
		End With
	End Function

	Private Function _consultarIdentificadorExtratoEletronicoCartaoEDI(ByRef dal As IExtratoEletronicoCartaoEDIDAL) As Int32
		Return dal._consultarIdentificador(BDados)
	End Function

	''' <summary>
	''' Collects validation errors in a list and throws them together. At present the only rule is
	''' the Alterar-mode checksum comparison, and synchronization skips even that.
	''' </summary>
	Private Sub _validar()
		Dim DAL As IExtratoEletronicoCartaoEDIDAL = FabricaDeDados.FabricarExtratoEletronicoCartaoEDIDAL()
		Dim NoCheckSumAtual As Int32
		Dim ExceptionsValidacao As New System.Collections.Generic.List(Of ExceptionValidacaoVO)
		Dim icHaErros As Boolean = False
		
		If IcSincronizando Then
			Return
		Else
			' Inclusion, or an update reached through the existence query in _salvar, has no
			' checksum to compare, so only explicit Alterar mode checks it.
			If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
				'Verificar se no checksum é igual do BD
				NoCheckSumAtual = DAL._obterNoCheckSum(BDados, CdPessoaUsuaria, IdLancamentoEDI, IdResumoEletronicoCartaoEDI)
				' Example: the object was loaded with checksum 7, but another process has since
				' changed the row and the database now returns 8, so the update is refused until
				' the record is queried again.
				If NoCheckSumAtual <> NoCheckSum Then
					ExceptionsValidacao.Add(New ExceptionValidacaoVO("CdExtratoEletronicoCartaoEDIBO", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
					icHaErros = True
				End If
			End If
		End If

		'Lançar a exceção, se houver
		If icHaErros Then
			' The message identifies the record only by IdLancamentoEDI; the details travel in the
			' ExceptionValidacaoVO list.
			Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", IdLancamentoEDI.ToString), Nothing, ExceptionsValidacao)
		End If
	End Sub

#End Region

End Class
