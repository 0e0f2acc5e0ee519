Imports BriviLio.Valor.Comum
''' <summary>
''' Business object for one invoice series row, keyed by CdPessoaUsuaria and CdSerie. Setters
''' raise a change flag, and an update is refused when the stored checksum no longer matches the
''' one read with the record.
''' </summary>
Public Class SerieNFBO

	#Region " Atributos "
	Private _cdPessoaUsuaria As Integer
	Private _cdSerie As Byte
	Private _icObrigatorioDigPessoa As Boolean
	Private _icPermitirCompra As Boolean
	Private _icPermitirDevolucoes As Boolean
	Private _icPermitirOutrasSaidas As Boolean
	Private _icPermitirVenda As Boolean
	Private _icSincronizado As Boolean
	Private _icUtilizado As Boolean
	Private _nmSerie As String
	Private _tpEmissao As Byte
	Private _tpNumeracao As Byte
	Private _noCheckSum As Integer
	Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
	Private _icSincronizando As Boolean
	Private _idConexaoCarregada As Integer

	#End Region

	#Region " Propriedades Públicas "
	''' <summary>
	''' Identificador 
	''' </summary>
	Public Property CdPessoaUsuaria As Integer
		Get
			Return _cdPessoaUsuaria
		End Get
		Set( valor As Integer )
			' Assigning an equal value leaves the change flag untouched, so only a real edit
			' marks the object as changed.
			If _cdPessoaUsuaria <> valor Then
				_cdPessoaUsuaria = valor
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	''' <summary>
	''' Identificador 
	''' </summary>
	Public Property CdSerie As Byte
		Get
			Return _cdSerie
		End Get
		Set( valor As Byte )
			If _cdSerie <> valor Then
				_cdSerie = valor
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property IcObrigatorioDigPessoa As Boolean
		Get
			Return _icObrigatorioDigPessoa
		End Get
		Set( valor As Boolean )
			If _icObrigatorioDigPessoa <> valor Then
				_icObrigatorioDigPessoa = valor
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property IcPermitirCompra As Boolean
		Get
			Return _icPermitirCompra
		End Get
		Set( valor As Boolean )
			If _icPermitirCompra <> valor Then
				_icPermitirCompra = valor
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property IcPermitirDevolucoes As Boolean
		Get
			Return _icPermitirDevolucoes
		End Get
		Set( valor As Boolean )
			If _icPermitirDevolucoes <> valor Then
				_icPermitirDevolucoes = valor
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property IcPermitirOutrasSaidas As Boolean
		Get
			Return _icPermitirOutrasSaidas
		End Get
		Set( valor As Boolean )
			If _icPermitirOutrasSaidas <> valor Then
				_icPermitirOutrasSaidas = valor
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property IcPermitirVenda As Boolean
		Get
			Return _icPermitirVenda
		End Get
		Set( valor As Boolean )
			If _icPermitirVenda <> valor Then
				_icPermitirVenda = valor
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property IcSincronizado As Boolean
		Get
			Return _icSincronizado
		End Get
		Set( valor As Boolean )
			If _icSincronizado <> valor Then
				_icSincronizado = valor
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property IcUtilizado As Boolean
		Get
			Return _icUtilizado
		End Get
		Set( valor As Boolean )
			If _icUtilizado <> valor Then
				_icUtilizado = valor
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property NmSerie As String
		Get
			Return _nmSerie
		End Get
		Set( valor As String )
			' VB string comparison treats Nothing and an empty string as equal, so switching
			' between them does not mark a change.
			If _nmSerie <> valor Then
				_nmSerie = valor
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property TpEmissao As Byte
		Get
			Return _tpEmissao
		End Get
		Set( valor As Byte )
			If _tpEmissao <> valor Then
				_tpEmissao = valor
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property TpNumeracao As Byte
		Get
			Return _tpNumeracao
		End Get
		Set( valor As Byte )
			If _tpNumeracao <> valor Then
				_tpNumeracao = valor
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	''' <summary>
	''' This setter does not raise the change flag, because it holds the version read from the
	''' database rather than user data; _validar compares it on update.
	''' </summary>
	Public Property NoCheckSum As Integer
		Get
			Return _noCheckSum
		End Get
		Set( value As Integer )
			_noCheckSum = value
		End Set
	End Property
	#End Region

	#Region " Construtores "
	Friend Sub New( ByRef BDados As BancoDeDados )
		' Obtém o banco de dados ao ser instanciado
		_BDados = BDados
	End Sub
	#End Region

	#Region " Propriedades de Controle "
	''' <summary>
	''' Chooses the path in _salvar: Inclusao inserts, Alteracao updates, and any other value
	''' checks whether the keys exist first.
	''' </summary>
	Public Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set( value As BriviLio.Valor.Comum.Enumerador.TipoEdicao )
			_noEdicaoObjeto = value
		End Set
	End Property
	''' <summary>
	''' When True, _validar returns at once, skipping both the required-key check and the
	''' checksum check.
	''' </summary>
	Public Property IcSincronizando As Boolean
		Get
			Return _icSincronizando
		End Get
		Set( value As Boolean )
			_icSincronizando = value
		End Set
	End Property
	#End Region

	#Region " Propriedades de Banco de Dados "
	Public ReadOnly Property BDados As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property
	Private _BDados As BancoDeDados
	#End Region

	#Region " Métodos Públicos "
	''' <summary>
	''' Inicializa as propriedades com valores padrões 
	''' </summary>
	Public Sub Limpar()
		' Limpa todas as propriedades (Inicializa)
		_cdPessoaUsuaria = Nothing
		_cdSerie = Nothing
		_icObrigatorioDigPessoa = Nothing
		_icPermitirCompra = Nothing
		_icPermitirDevolucoes = Nothing
		_icPermitirOutrasSaidas = Nothing
		_icPermitirVenda = Nothing
		_icSincronizado = Nothing
		_icUtilizado = Nothing
		' Fields are reset directly rather than through the setters, so clearing does not
		' touch the change flag. NmSerie goes to an empty string and the rest to their type
		' defaults. Edit mode, sync flag and BDados are kept.
		_nmSerie = String.Empty
		_tpEmissao = Nothing
		_tpNumeracao = Nothing
		_noCheckSum = Nothing
	End Sub
	''' <summary>
	''' Raised by every data setter and cleared at the end of _consultar. NoCheckSum,
	''' NoEdicaoObjeto and IcSincronizando never touch it.
	''' </summary>
	Private _icFoiAtualizado As Boolean = False
	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function
	Public Sub DefinirBDados( ByRef BDados As BancoDeDados )
		_BDados = BDados
	End Sub
	#End Region

	#Region " Métodos Friend "
	''' <summary>
	''' Loads the row matching the current keys into this object. For numeric keys Nothing means
	''' zero, so a CdSerie of 0 counts as not given and throws before any query.
	''' </summary>
	Friend Sub _consultar()
		' Verifica as chaves de pesquisa na classe
		If _
			(CdPessoaUsuaria = Nothing OrElse
			CdSerie = Nothing) Then
			Throw New Exception( "Erro na consulta da SerieNF, não foi informado o código para pesquisa" )
		End If
		Dim dao As ISerieNFDAL = FabricaDeDados.FabricarSerieNFDAL()
		Dim reader As System.Data.Common.DbDataReader = Nothing
		Try
			reader = dao._consultar( _
									BDados,
									CdPessoaUsuaria,
									CdSerie)
			' Verifica se o cursor da consulta possui registros  
			If reader.Read Then
				If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
					' Loading goes through the setters, which raise the change flag. The reset
					' after this block clears it again.
					CdPessoaUsuaria = reader( "Cd_PessoaUsuaria" )
				Else 
					CdPessoaUsuaria = Nothing
				End If
				If reader("Cd_Serie") IsNot DBNull.Value Then
					CdSerie = reader( "Cd_Serie" )
				Else 
					CdSerie = Nothing
				End If
				If reader("Ic_ObrigatorioDigPessoa") IsNot DBNull.Value Then
					IcObrigatorioDigPessoa = reader( "Ic_ObrigatorioDigPessoa" )
				Else 
					IcObrigatorioDigPessoa = Nothing
				End If
				If reader("Ic_PermitirCompra") IsNot DBNull.Value Then
					IcPermitirCompra = reader( "Ic_PermitirCompra" )
				Else 
					IcPermitirCompra = Nothing
				End If
				If reader("Ic_PermitirDevolucoes") IsNot DBNull.Value Then
					IcPermitirDevolucoes = reader( "Ic_PermitirDevolucoes" )
				Else 
					IcPermitirDevolucoes = Nothing
				End If
				If reader("Ic_PermitirOutrasSaidas") IsNot DBNull.Value Then
					IcPermitirOutrasSaidas = reader( "Ic_PermitirOutrasSaidas" )
				Else 
					IcPermitirOutrasSaidas = Nothing
				End If
				If reader("Ic_PermitirVenda") IsNot DBNull.Value Then
					IcPermitirVenda = reader( "Ic_PermitirVenda" )
				Else 
					IcPermitirVenda = Nothing
				End If
				If reader("Ic_Sincronizado") IsNot DBNull.Value Then
					IcSincronizado = reader( "Ic_Sincronizado" )
				Else 
					IcSincronizado = Nothing
				End If
				If reader("Ic_Utilizado") IsNot DBNull.Value Then
					IcUtilizado = reader( "Ic_Utilizado" )
				Else 
					IcUtilizado = Nothing
				End If
				If reader("Nm_Serie") IsNot DBNull.Value Then
					NmSerie = reader( "Nm_Serie" )
				Else 
					NmSerie = String.Empty
				End If
				If reader("Tp_Emissao") IsNot DBNull.Value Then
					TpEmissao = reader( "Tp_Emissao" )
				Else 
					TpEmissao = Nothing
				End If
				If reader("Tp_Numeracao") IsNot DBNull.Value Then
					TpNumeracao = reader( "Tp_Numeracao" )
				Else 
					TpNumeracao = Nothing
				End If
				If reader("No_CheckSum") IsNot DBNull.Value Then
					NoCheckSum = reader( "No_CheckSum" )
				Else 
					NoCheckSum = Nothing
				End If
			End If
			' Must stay after the assignments above, or a fresh load would report the object
			' as changed. It also runs when no row matched, in which case every property keeps
			' its previous value and no error is raised.
			_icFoiAtualizado = False
		Catch ex As Exception
			Throw ex
		Finally
			' The reader stays Nothing if the DAL call threw, so it is closed only when it was
			' opened.
			If reader IsNot Nothing Then
				reader.Close()
			End If
		End Try
	End Sub
	''' <summary>
	''' Any edit mode other than Inclusao or Alteracao asks the database whether the keys exist
	''' and then updates or inserts.
	''' </summary>
	Friend Sub _salvar()
		' Salva o estado do objeto no banco de dados
		Try
			Select Case _
				NoEdicaoObjeto
			Case Enumerador.TipoEdicao.Inclusao
				' Atribuição simples de inclusão
				_incluir()
			Case Enumerador.TipoEdicao.Alteracao
				' Atribuição simples de alteração 
				_alterar()
			Case Else
				' Atribuição sensível de inclusão/alteração
				Dim dao As ISerieNFDAL = FabricaDeDados.FabricarSerieNFDAL()
				If _
					dao._existe( _
								BDados,
								CdPessoaUsuaria,
								CdSerie) Then
					_alterar()
				Else
					_incluir()
				End If
			End Select
		Catch ex As Exception
			' Uma exceção foi identificada ao executar o comando
			Throw ex
		End Try
	End Sub
	Friend Function _incluir() As Integer
		' Insere um novo registro (objeto) no banco de dados
		Try
			' Obtém o DAL para executar a inclusão
			Dim dao As ISerieNFDAL = FabricaDeDados.FabricarSerieNFDAL()
			' Valida os dados para inclusão 
			_validar()
			' Inclui os dados no banco de dados
			dao._incluir( _
						BDados,
						Me )
		Catch ex As Exception
			' Uma exceção foi identificada ao executar o comando
			Throw ex
		End Try
	End Function
	''' <summary>
	''' Validation runs before the comparison, so a stale checksum rejects the update even when
	''' no field differs.
	''' </summary>
	Friend Function _alterar()
		' Altera o objeto no banco de dados
		Try
			' Valida os dados para inclusão 
			_validar()
			' The update is sent only when the current values differ from the stored row. If
			' they all match, nothing is written and no error is raised.
			Dim dao As ISerieNFDAL = FabricaDeDados.FabricarSerieNFDAL()
			' Verifica se o objeto foi alterado desde que foi consultado
			If _registroFoiAlterado() Then
				' Altera os dados no banco de dados
				dao._alterar( _
							BDados,
							Me )
			End If
		Catch ex As Exception
			' Uma exceção foi identificada ao executar o comando
			Throw ex
		End Try
	End Function
	''' <summary>
	''' Deletes by keys alone, with no validation or checksum comparison.
	''' </summary>
	Friend Sub _excluir()
		Try
			Dim dao As ISerieNFDAL = FabricaDeDados.FabricarSerieNFDAL()
			dao._excluir(
						BDados,
						CdPessoaUsuaria,
						CdSerie)
		Catch ex As Exception
			' Uma exceção foi identificada ao executar o comando
			Throw ex
		End Try
	End Sub
	''' <summary>
	''' Returns True when the stored row differs from the in-memory values. If no row exists,
	''' the clone keeps the current values and the result is False.
	''' </summary>
	Friend Function _registroFoiAlterado() As Boolean
		' Clona o objeto e consulta novamente o banco de dados 
		Dim outroObjeto As SerieNFBO = _clonarObjeto()
		' Executa uma nova consulta no objeto atual
		' para verificar se foi alterado
		outroObjeto._consultar()
		' Se foi alterado 'True'
		Return Not _objetoEIgual( outroObjeto )
	End Function
	''' <summary>
	''' Uses the same BDados. NoCheckSum is not copied because _consultar fills it from the row.
	''' </summary>
	Friend Function _clonarObjeto() As SerieNFBO
		' Clona o objeto atual sem vincular os objetos
		' Isto é necessário para executar uma nova consulta
		' no banco de dados sem perder o valor atual não salvado
		Dim objeto As New SerieNFBO( BDados )
		With objeto
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdSerie = CdSerie
			.IcObrigatorioDigPessoa = IcObrigatorioDigPessoa
			.IcPermitirCompra = IcPermitirCompra
			.IcPermitirDevolucoes = IcPermitirDevolucoes
			.IcPermitirOutrasSaidas = IcPermitirOutrasSaidas
			.IcPermitirVenda = IcPermitirVenda
			.IcSincronizado = IcSincronizado
			.IcUtilizado = IcUtilizado
			.NmSerie = NmSerie
			.TpEmissao = TpEmissao
			.TpNumeracao = TpNumeracao
		End With
		Return objeto
	End Function
	''' <summary>
	''' Compares the data fields only. NoCheckSum, edit mode and sync flag are left out.
	''' </summary>
	Friend Function _objetoEIgual( ByVal SerieNFBO As SerieNFBO ) As Boolean
		' Retorna se o objeto passado é igual ao atual
		' Usada apenas para verificar se houve alteração no objeto
		' Não verifica se o estado de edição é diferente.
		With SerieNFBO
			If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
			If .CdSerie <> CdSerie Then Return False
			If .IcObrigatorioDigPessoa <> IcObrigatorioDigPessoa Then Return False
			If .IcPermitirCompra <> IcPermitirCompra Then Return False
			If .IcPermitirDevolucoes <> IcPermitirDevolucoes Then Return False
			If .IcPermitirOutrasSaidas <> IcPermitirOutrasSaidas Then Return False
			If .IcPermitirVenda <> IcPermitirVenda Then Return False
			If .IcSincronizado <> IcSincronizado Then Return False
			If .IcUtilizado <> IcUtilizado Then Return False
			If .NmSerie <> NmSerie Then Return False
			If .TpEmissao <> TpEmissao Then Return False
			If .TpNumeracao <> TpNumeracao Then Return False
		End With
		Return True
	End Function
	#End Region

	#Region " Métodos Private "
	Private Function _consultarIdentificadorSerieNF( ByRef dal As ISerieNFDAL ) As Integer
		' Verifica se as chaves estrangeiras que são usadas na consulta foram carregadas 
		Return _
			dal._consultarIdentificador( _
										BDados)
	End Function
	''' <summary>
	''' Collects every failing field before throwing, so a single ErroValidacaoException lists
	''' all problems.
	''' </summary>
	Private Sub _validar()
		Dim dalSerieNF As ISerieNFDAL = FabricaDeDados.FabricarSerieNFDAL()
		' Array de campos inválidos
		Dim camposInvalidos As New List(Of ExceptionValidacaoVO)
		' Flag que determina se algum campo está inválido
		Dim algumErro As Boolean = False
		' Verifica se a classe foi marcada para ignorar validação
		' (Classe está sendo editada por um processo de sincronização)
		If IcSincronizando Then
			Return
		End If

		' Verifica se foi solicitado uma atualização do objeto e se esta atualização
		' esta compatível com o estado do objeto.
		If _
			NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
			' This local shadows the field, so NoCheckSum on the next line is the property,
			' holding the value read with the record.
			Dim _noCheckSum As Integer = dalSerieNF._obterNoCheckSum( _
																	BDados,
																	CdPessoaUsuaria,
																	CdSerie)
			' A different checksum means the row was saved again after this object read it.
			' This check runs only in Alteracao mode, not on the existence-based path in
			' _salvar.
			If _noCheckSum <> NoCheckSum Then
				camposInvalidos.Add( _
									New ExceptionValidacaoVO( _
															"CdSerie",
															"Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				algumErro = True
			End If
		End If
		' Zero counts as missing, so a key of 0 fails validation.
		If CdPessoaUsuaria = Nothing Then
			camposInvalidos.Add( _
								New ExceptionValidacaoVO( _
														"CdPessoaUsuaria",
														"Obrigatório"))
			algumErro = True
		End If
		If CdSerie = Nothing Then
			camposInvalidos.Add( _
								New ExceptionValidacaoVO( _
														"CdSerie",
														"Obrigatório"))
			algumErro = True
		End If
		' 'Se algum erro foi encontrado, lança a exceção de validação 
		If algumErro Then
			Throw New Valor.ErroValidacaoException( _
												String.Format( _
															   "Erro na validação da Serie {0}",
															   CdSerie.ToString()),
												Nothing,
												camposInvalidos)
		End If
	End Sub
	#End Region

End Class
