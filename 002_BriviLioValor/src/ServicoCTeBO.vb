Imports BriviLio.Valor.Comum
''' <summary>
''' Business object for one transport-document service entry, keyed by five fields:
''' CdPessoaEmitente, CdPessoaUsuaria, CdServicoTransporte, CdTipoCTe and NoCTe.
''' </summary>
Public Class ServicoCTeBO

	#Region " Atributos "
	Private _conexao As System.Data.Common.DbConnection
	Private _cdPessoaEmitente As Integer
	Private _cdPessoaUsuaria As Integer
	Private _cdServicoTransporte As Integer
	Private _cdTipoCTe As Integer
	Private _icSincronizado As Boolean
	Private _noCTe As Integer
	Private _vlServico As Decimal
	Private _dsServicoTransporte As String
	Private _noCheckSum As Integer
	Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
	Private _icSincronizando As Boolean

	#End Region

	#Region " Propriedades Públicas "
	''' <summary>
	''' Identificador da pessoa emitente
	''' </summary>
	Public Property CdPessoaEmitente As Integer
		Get
			Return _cdPessoaEmitente
		End Get
		Set( valor As Integer )
			' Assigning an equal value leaves the change flag untouched, so only a real edit
			' marks the object as changed.
			If _cdPessoaEmitente <> valor Then
				_cdPessoaEmitente = valor
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	''' <summary>
	''' Identificador da pessoa usuária do sistema
	''' </summary>
	Public Property CdPessoaUsuaria As Integer
		Get
			Return _cdPessoaUsuaria
		End Get
		Set( valor As Integer )
			If _cdPessoaUsuaria <> valor Then
				_cdPessoaUsuaria = valor
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property CdServicoTransporte As Integer
		Get
			Return _cdServicoTransporte
		End Get
		Set( valor As Integer )
			If _cdServicoTransporte <> valor Then
				_cdServicoTransporte = valor
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property CdTipoCTe As Integer
		Get
			Return _cdTipoCTe
		End Get
		Set( valor As Integer )
			If _cdTipoCTe <> valor Then
				_cdTipoCTe = valor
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
	Public Property NoCTe As Integer
		Get
			Return _noCTe
		End Get
		Set( valor As Integer )
			If _noCTe <> valor Then
				_noCTe = valor
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property VlServico As Decimal
		Get
			Return _vlServico
		End Get
		Set( valor As Decimal )
			If _vlServico <> valor Then
				_vlServico = valor
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property DsServicoTransporte As String
		Get
			Return _dsServicoTransporte
		End Get
		Set( value As String )
			' VB string comparison treats Nothing and an empty string as equal, so switching
			' between them does not mark a change.
			If _dsServicoTransporte <> value Then
				_dsServicoTransporte = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	''' <summary>
	''' This setter does not raise the change flag. It holds the version read from the database,
	''' which _validar compares on update.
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
	''' checks whether the five keys exist first.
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
	''' When True, _validar returns at once and the checksum check is skipped.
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
		_cdPessoaEmitente = Nothing
		_cdPessoaUsuaria = Nothing
		_cdServicoTransporte = Nothing
		_cdTipoCTe = Nothing
		_icSincronizado = Nothing
		_noCTe = Nothing
		_vlServico = Nothing
		_dsServicoTransporte = String.Empty
		_noCheckSum = Nothing
	End Sub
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
	''' All five keys must be nonzero. For example, a NoCTe of 0 throws before any query.
	''' </summary>
	Friend Sub _consultar()
		' Verifica as chaves de pesquisa na classe
		If _
			(CdPessoaEmitente = Nothing OrElse
			CdPessoaUsuaria = Nothing OrElse
			CdServicoTransporte = Nothing OrElse
			CdTipoCTe = Nothing OrElse
			NoCTe = Nothing) Then
			Throw New Exception( "Erro na consulta da ServicoCTe, não foi informado o código para pesquisa" )
		End If
		Dim dao As IServicoCTeDAL = FabricaDeDados.FabricarServicoCTeDAL()
		Dim reader As System.Data.Common.DbDataReader = Nothing
		Try
			reader = dao._consultar( _
									BDados,
									CdPessoaEmitente,
									CdPessoaUsuaria,
									CdServicoTransporte,
									CdTipoCTe,
									NoCTe,
									Nothing)
			' Verifica se o cursor da consulta possui registros  
			If reader.Read Then
				' Loading goes through the setters, which raise the change flag. The reset
				' after this block clears it again.
				If reader("Cd_PessoaEmitente") IsNot DBNull.Value Then
					CdPessoaEmitente = reader( "Cd_PessoaEmitente" )
				Else 
					CdPessoaEmitente = Nothing
				End If
				If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
					CdPessoaUsuaria = reader( "Cd_PessoaUsuaria" )
				Else 
					CdPessoaUsuaria = Nothing
				End If
				If reader("Cd_ServicoTransporte") IsNot DBNull.Value Then
					CdServicoTransporte = reader( "Cd_ServicoTransporte" )
				Else 
					CdServicoTransporte = Nothing
				End If
				If reader("Cd_TipoCTe") IsNot DBNull.Value Then
					CdTipoCTe = reader( "Cd_TipoCTe" )
				Else 
					CdTipoCTe = Nothing
				End If
				If reader("Ic_Sincronizado") IsNot DBNull.Value Then
					IcSincronizado = reader( "Ic_Sincronizado" )
				Else 
					IcSincronizado = Nothing
				End If
				If reader("No_CTe") IsNot DBNull.Value Then
					NoCTe = reader( "No_CTe" )
				Else 
					NoCTe = Nothing
				End If
				If reader("Vl_Servico") IsNot DBNull.Value Then
					VlServico = reader( "Vl_Servico" )
				Else 
					VlServico = Nothing
				End If
				If reader("Ds_ServicoTransporte") IsNot DBNull.Value Then
					DsServicoTransporte = reader( "Ds_ServicoTransporte" )
				Else 
					DsServicoTransporte = String.Empty
				End If
				If reader("No_CheckSum") IsNot DBNull.Value Then
					NoCheckSum = reader( "No_CheckSum" )
				Else 
					NoCheckSum = Nothing
				End If
			End If
			' Must stay after the assignments above, or a fresh load would report the object
			' as changed. When no row matched, properties keep their previous values.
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
				Dim dao As IServicoCTeDAL = FabricaDeDados.FabricarServicoCTeDAL()
				If _
					dao._existe( _
								BDados,
								CdPessoaEmitente,
								CdPessoaUsuaria,
								CdServicoTransporte,
								CdTipoCTe,
								NoCTe) Then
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
			Dim dao As IServicoCTeDAL = FabricaDeDados.FabricarServicoCTeDAL()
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
			' The update is sent only when the compared values differ from the stored row. If
			' they match, nothing is written and no error is raised.
			Dim dao As IServicoCTeDAL = FabricaDeDados.FabricarServicoCTeDAL()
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
	''' Deletes by the five keys alone, with no validation or checksum comparison.
	''' </summary>
	Friend Sub _excluir()
		Try
			Dim dao As IServicoCTeDAL = FabricaDeDados.FabricarServicoCTeDAL()
			dao._excluir(
						BDados,
						CdPessoaEmitente,
						CdPessoaUsuaria,
						CdServicoTransporte,
						CdTipoCTe,
						NoCTe)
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
		Dim outroObjeto As ServicoCTeBO = _clonarObjeto()
		' Executa uma nova consulta no objeto atual
		' para verificar se foi alterado
		outroObjeto._consultar()
		' Se foi alterado 'True'
		Return Not _objetoEIgual( outroObjeto )
	End Function
	''' <summary>
	''' Uses the same BDados. NoCheckSum and DsServicoTransporte are not copied; _consultar
	''' fills them from the row.
	''' </summary>
	Friend Function _clonarObjeto() As ServicoCTeBO
		' Clona o objeto atual sem vincular os objetos
		' Isto é necessário para executar uma nova consulta
		' no banco de dados sem perder o valor atual não salvado
		Dim objeto As New ServicoCTeBO( BDados )
		With objeto
			.CdPessoaEmitente = CdPessoaEmitente
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdServicoTransporte = CdServicoTransporte
			.CdTipoCTe = CdTipoCTe
			.IcSincronizado = IcSincronizado
			.NoCTe = NoCTe
			.VlServico = VlServico
		End With
		Return objeto
	End Function
	''' <summary>
	''' Compares the seven fields listed below only. DsServicoTransporte, NoCheckSum, edit mode
	''' and sync flag are left out.
	''' </summary>
	Friend Function _objetoEIgual( ByVal ServicoCTeBO As ServicoCTeBO ) As Boolean
		' Retorna se o objeto passado é igual ao atual
		' Usada apenas para verificar se houve alteração no objeto
		' Não verifica se o estado de edição é diferente.
		With ServicoCTeBO
			If .CdPessoaEmitente <> CdPessoaEmitente Then Return False
			If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
			If .CdServicoTransporte <> CdServicoTransporte Then Return False
			If .CdTipoCTe <> CdTipoCTe Then Return False
			If .IcSincronizado <> IcSincronizado Then Return False
			If .NoCTe <> NoCTe Then Return False
			If .VlServico <> VlServico Then Return False
		End With
		Return True
	End Function
	#End Region

	#Region " Métodos Private "
	Private Function _consultarIdentificadorServicoCTe( ByRef dal As IServicoCTeDAL ) As Integer
		' Verifica se as chaves estrangeiras que são usadas na consulta foram carregadas 
		Return _
			dal._consultarIdentificador( _
										BDados)
	End Function
	''' <summary>
	''' Only the checksum is checked here. Key presence is enforced by _consultar, not by this
	''' method.
	''' </summary>
	Private Sub _validar()
		Dim dalServicoCTe As IServicoCTeDAL = FabricaDeDados.FabricarServicoCTeDAL()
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
			Dim _noCheckSum As Integer = dalServicoCTe._obterNoCheckSum( _
																		BDados,
																		CdPessoaEmitente,
																		CdPessoaUsuaria,
																		CdServicoTransporte,
																		CdTipoCTe,
																		NoCTe)
			' A different checksum means the row was saved again after this object read it.
			' This check runs only in Alteracao mode.
			If _noCheckSum <> NoCheckSum Then
				camposInvalidos.Add( _
									New ExceptionValidacaoVO( _
															"CdServicoCTe",
															"Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				algumErro = True
			End If
		End If
		' 'Se algum erro foi encontrado, lança a exceção de validação 
		If algumErro Then
			' The message identifies the record by CdPessoaEmitente alone.
			Throw New Valor.ErroValidacaoException( _
												String.Format( _
															   "Erro na validação da {0}",
															   CdPessoaEmitente.ToString()),
												Nothing,
												camposInvalidos)
		End If
	End Sub
	#End Region

End Class
