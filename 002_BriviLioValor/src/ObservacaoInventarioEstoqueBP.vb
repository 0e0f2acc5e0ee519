' Implements the business rules for inventory-stock observation records. Reads go through a DAL
' taken from FabricaDeDados, and each reader row is mapped into an ObservacaoInventarioEstoqueBO
' bound to this class's BancoDeDados. Writes are passed to the BO's own _salvar, _incluir,
' _alterar or _excluir after DefinirBDados hands it that same connection. Every public method
' opens the connection, calls _acessoPermitido, and closes the connection in Finally. The Friend
' underscore methods skip opening and closing, so a caller that already holds the connection open
' can reuse them.
Imports System.Data.Common
Imports System.Transactions
Imports System.Collections.Generic

''' <summary>
'''Classe de regras de negócio de Observação de Inventário de Estoque (Bloco H - NF3e)
''' </summary>
Public Class ObservacaoInventarioEstoqueBP

#Region "Atributos"
	''' <summary>
	''' Connection wrapper shared by every method of this BP and handed to each BO it creates or
	''' saves. It is set only by a constructor and never replaced afterwards.
	''' </summary>
	Private _BDados As BancoDeDados
	''' <summary>
	''' User passed to Contexto._obterUsuario on every permission check.
	''' </summary>
	Private _usuarioVO As Comum.UsuarioVO
#End Region

#Region "Construtores"
	''' <exclude/>
	Public Sub New()
		' Always throws, so an instance can only be built by giving a module or an existing
		' BancoDeDados.
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ObservacaoInventarioEstoqueBP sem informar o módulo do Sistema")
	End Sub

	''' <summary>
	''' Construtor para a classe de BP do Observação de Inventário de Estoque (Bloco H - NF3e)
	''' </summary>
	''' <param name="NoModuloSistema"></param>
	''' <param name="UsuarioVO">Usuário conectado</param>
	Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
		' Each listed module builds a BancoDeDados for that same module, with an empty string as
		' the second argument.
		Select Case NoModuloSistema
			Case Comum.Enumerador.ModuloSistema.Sebrae
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Sebrae, "")
			Case Comum.Enumerador.ModuloSistema.CRM
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CRM, "")
			Case Comum.Enumerador.ModuloSistema.ARP
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ARP, "")
			Case Comum.Enumerador.ModuloSistema.Contratos
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contratos, "")
			Case Comum.Enumerador.ModuloSistema.TMS
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.TMS, "")
			Case Comum.Enumerador.ModuloSistema.SAE
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SAE, "")
			Case Comum.Enumerador.ModuloSistema.VAN
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VAN, "")
			Case Comum.Enumerador.ModuloSistema.SAC
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SAC, "")
			Case Comum.Enumerador.ModuloSistema.Assistente
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Assistente, "")
			Case Comum.Enumerador.ModuloSistema.SiEmpresa
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SiEmpresa, "")
			Case Comum.Enumerador.ModuloSistema.ERP
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ERP, "")
		End Select
		_usuarioVO = UsuarioVO
	End Sub

	''' <exclude/>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
		' Reuses the caller's BancoDeDados instead of creating a new one, so this BP works on the
		' caller's connection and sees its open or closed state.
		_BDados = BDados
		_usuarioVO = UsuarioVO
	End Sub
#End Region
#Region "Propriedades"
	''' <summary>Conexão com o Banco de Dados</summary>
	Public ReadOnly Property BDados As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property
	''' <summary>Usuário conectado</summary>
	Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
		Get
			Return _usuarioVO
		End Get
	End Property
#End Region

	''' <summary>
	''' Evento gerado qundo ocorre o andamento deste BP.
	''' </summary>
	''' <param name="DsAndamento"> Mensagem de andamento.</param>
	Public Event AndamentoObservacaoInventarioEstoque(ByVal DsAndamento As String)

#Region "Métodos Públicos"

	''' <summary>Pesquisar as ObservacaoInventarioEstoques conforme os parametros informados</summary>
	''' <param name="CdProduto"> Código Descrição da ObservacaoInventarioEstoque</param>
	''' <param name="CdPessoaUsuaria"> Código Descrição da ObservacaoInventarioEstoque</param>
	''' <returns>Lista de objetos de negócio de ObservacaoInventarioEstoque preenchidos de acordo com o resultado da pesquisa realizada ou uma lista vazia caso a pesquisa não retorne nenhum registro</returns>
	Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal DtReferencia As Date = Nothing) As List(Of ObservacaoInventarioEstoqueBO)
		Dim ObservacaoInventarioEstoqueDAL As IObservacaoInventarioEstoqueDAL = FabricaDeDados.FabricarObservacaoInventarioEstoqueDAL()
		Dim rd As DbDataReader = Nothing
		Dim retorno As New List(Of ObservacaoInventarioEstoqueBO)

		Try
			' The connection is opened before the permission check because _acessoPermitido loads
			' the user through BDados.
			BDados.AbrirConexao()
			If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

			' Zero and Nothing arguments are passed to the DAL unchanged, and the DAL decides how
			' they filter.
			rd = ObservacaoInventarioEstoqueDAL._consultar(BDados, CdPessoaUsuaria, CdProduto, DtReferencia)

			' Each row becomes a new BO bound to BDados. When no row matches, the loop never runs
			' and an empty list is returned, not Nothing.
			Do While rd.Read()
				Dim ObservacaoInventarioEstoqueBOTemp As New ObservacaoInventarioEstoqueBO(BDados)

				With ObservacaoInventarioEstoqueBOTemp
					' Each database null is replaced by a default: 0 for codes and checksum,
					' String.Empty for text, Nothing for the date (Date.MinValue), and False for
					' the flag. After this mapping, a stored null cannot be told apart from a
					' stored zero or empty value.
					If Not rd("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = rd("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = 0
					End If

					If Not rd("Cd_Produto") Is DBNull.Value Then
						.CdProduto = rd("Cd_Produto")
					Else
						.CdProduto = 0
					End If

					If Not rd("Ds_Observacao") Is DBNull.Value Then
						.DsObservacao = rd("Ds_Observacao")
					Else
						.DsObservacao = String.Empty
					End If

					If Not rd("Dt_Referencia") Is DBNull.Value Then
						.DtReferencia = rd("Dt_Referencia")
					Else
						.DtReferencia = Nothing
					End If

					If Not rd("Ic_Sincronizado") Is DBNull.Value Then
						.IcSincronizado = rd("Ic_Sincronizado")
					Else
						.IcSincronizado = False
					End If

					If Not rd("Vl_IcmsARecuperar") Is DBNull.Value Then
						.VlIcmsARecuperar = rd("Vl_IcmsARecuperar")
					Else
						' Nothing here gives the default value of the property's type.
						.VlIcmsARecuperar = Nothing
					End If

					If Not rd("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = rd("No_CheckSum")
					Else
						.NoCheckSum = 0
					End If

				End With
				retorno.Add(ObservacaoInventarioEstoqueBOTemp)
			Loop
		Catch ex As Exception
			Throw ex
		Finally
			' Runs on success and on error, including a failed permission check, so the connection
			' opened above is always closed.
			BDados.FecharConexao()
			If Not rd Is Nothing Then rd.Close()
		End Try

		Return retorno
	End Function

	''' <summary>
	''' Retorna um objeto ObservacaoInventarioEstoque preenchido conforme encontrado no banco de dados
	''' </summary>
	''' <param name="CdPessoaUsuaria">-Código do Usuário</param>
	''' <param name="CdProduto">Código do Produto - Bien/Serviço</param>
	''' <returns>ObservacaoInventarioEstoque</returns>
	Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtReferencia As Date) As ObservacaoInventarioEstoqueBO
		' The call is rejected only when all three keys are empty. For example, CdPessoaUsuaria =
		' 0, CdProduto = 5 and DtReferencia = Date.MinValue passes, because CdProduto is set. A
		' Date left as Nothing equals Date.MinValue, so an omitted date counts as empty.
		If CdPessoaUsuaria = 0 And CdProduto = 0 And DtReferencia = Date.MinValue Then
			Throw New Exception("Erro na consulta da ObservacaoInventarioEstoque, não foi informado o código para pesquisa")
		End If
		Dim ObservacaoInventarioEstoqueDAL As IObservacaoInventarioEstoqueDAL = FabricaDeDados.FabricarObservacaoInventarioEstoqueDAL()
		Dim rd As DbDataReader = Nothing
		Dim retorno As ObservacaoInventarioEstoqueBO = Nothing

		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			' The parameters are ByRef, so the caller's variables are passed on to the DAL.
			rd = ObservacaoInventarioEstoqueDAL._obter(BDados, CdPessoaUsuaria, CdProduto, DtReferencia)

			' Only the first row is read. When there is no row, retorno stays Nothing and Nothing
			' is returned.
			If rd.Read() Then
				Dim ObservacaoInventarioEstoqueBOTemp As New ObservacaoInventarioEstoqueBO(BDados)

				With ObservacaoInventarioEstoqueBOTemp
					If Not rd("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = rd("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = 0
					End If

					If Not rd("Cd_Produto") Is DBNull.Value Then
						.CdProduto = rd("Cd_Produto")
					Else
						.CdProduto = 0
					End If

					If Not rd("Ds_Observacao") Is DBNull.Value Then
						.DsObservacao = rd("Ds_Observacao")
					Else
						.DsObservacao = String.Empty
					End If

					If Not rd("Dt_Referencia") Is DBNull.Value Then
						.DtReferencia = rd("Dt_Referencia")
					Else
						.DtReferencia = Nothing
					End If

					If Not rd("Ic_Sincronizado") Is DBNull.Value Then
						.IcSincronizado = rd("Ic_Sincronizado")
					Else
						.IcSincronizado = False
					End If

					If Not rd("Vl_IcmsARecuperar") Is DBNull.Value Then
						.VlIcmsARecuperar = rd("Vl_IcmsARecuperar")
					Else
						.VlIcmsARecuperar = Nothing
					End If

					If Not rd("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = rd("No_CheckSum")
					Else
						.NoCheckSum = 0
					End If
				End With
				retorno = ObservacaoInventarioEstoqueBOTemp
			End If

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If Not rd Is Nothing Then rd.Close()
		End Try

		Return retorno
	End Function

#End Region

#Region "Métodos que Não Abrem ou Fecham Conexao e que não Pesquisam nem Atualizam a  dataHora Alteração"
	''' <exclude/>
	Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal DtReferencia As Date = Nothing) As List(Of ObservacaoInventarioEstoqueBO)
		' Same mapping as Consultar, but the connection is neither opened nor closed here. BDados
		' must already be open, because both the permission check and the DAL use it.
		Dim ObservacaoInventarioEstoqueDAL As IObservacaoInventarioEstoqueDAL = FabricaDeDados.FabricarObservacaoInventarioEstoqueDAL()
		Dim rd As DbDataReader = Nothing
		Dim retorno As New List(Of ObservacaoInventarioEstoqueBO)

		Try
			If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			rd = ObservacaoInventarioEstoqueDAL._consultar(BDados, CdPessoaUsuaria, CdProduto, DtReferencia)

			Do While rd.Read()
				Dim ObservacaoInventarioEstoqueBOTemp As New ObservacaoInventarioEstoqueBO(BDados)

				With ObservacaoInventarioEstoqueBOTemp
					If Not rd("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = rd("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = 0
					End If

					If Not rd("Cd_Produto") Is DBNull.Value Then
						.CdProduto = rd("Cd_Produto")
					Else
						.CdProduto = 0
					End If

					If Not rd("Ds_Observacao") Is DBNull.Value Then
						.DsObservacao = rd("Ds_Observacao")
					Else
						.DsObservacao = String.Empty
					End If

					If Not rd("Dt_Referencia") Is DBNull.Value Then
						.DtReferencia = rd("Dt_Referencia")
					Else
						.DtReferencia = Nothing
					End If

					If Not rd("Ic_Sincronizado") Is DBNull.Value Then
						.IcSincronizado = rd("Ic_Sincronizado")
					Else
						.IcSincronizado = False
					End If

					If Not rd("Vl_IcmsARecuperar") Is DBNull.Value Then
						.VlIcmsARecuperar = rd("Vl_IcmsARecuperar")
					Else
						.VlIcmsARecuperar = Nothing
					End If

					If Not rd("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = rd("No_CheckSum")
					Else
						.NoCheckSum = 0
					End If

				End With
				retorno.Add(ObservacaoInventarioEstoqueBOTemp)
			Loop
		Catch ex As Exception
			Throw ex
		Finally
			' Only the reader is closed. The connection stays open for the caller that opened it.
			If Not rd Is Nothing Then rd.Close()
		End Try

		Return retorno
	End Function

	''' <summary>
	''' Retorna um objeto ObservacaoInventarioEstoque preenchido conforme encontrado no banco de dados
	''' </summary>
	''' <returns>ObservacaoInventarioEstoque</returns>
	''' <exclude/>
	Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtReferencia As Date) As ObservacaoInventarioEstoqueBO
		' Same all-keys-empty rule as Obter. With CdPessoaUsuaria = 3 and the other two empty, the
		' check passes.
		If CdPessoaUsuaria = 0 And CdProduto = 0 And DtReferencia = Date.MinValue Then
			Throw New Exception("Erro na consulta da ObservacaoInventarioEstoque, não foi informado o código para pesquisa")
		End If
		Dim ObservacaoInventarioEstoqueDAL As IObservacaoInventarioEstoqueDAL = FabricaDeDados.FabricarObservacaoInventarioEstoqueDAL()
		Dim rd As DbDataReader = Nothing
		Dim retorno As ObservacaoInventarioEstoqueBO = Nothing

		Try
			If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			' Runs on whatever connection state the caller set up. No AbrirConexao is called here.
			rd = ObservacaoInventarioEstoqueDAL._obter(BDados, CdPessoaUsuaria, CdProduto, DtReferencia)

			If rd.Read() Then
				Dim ObservacaoInventarioEstoqueBOTemp As New ObservacaoInventarioEstoqueBO(BDados)

				With ObservacaoInventarioEstoqueBOTemp
					If Not rd("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = rd("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = 0
					End If

					If Not rd("Cd_Produto") Is DBNull.Value Then
						.CdProduto = rd("Cd_Produto")
					Else
						.CdProduto = 0
					End If

					If Not rd("Ds_Observacao") Is DBNull.Value Then
						.DsObservacao = rd("Ds_Observacao")
					Else
						.DsObservacao = String.Empty
					End If

					If Not rd("Dt_Referencia") Is DBNull.Value Then
						.DtReferencia = rd("Dt_Referencia")
					Else
						.DtReferencia = Nothing
					End If

					If Not rd("Ic_Sincronizado") Is DBNull.Value Then
						.IcSincronizado = rd("Ic_Sincronizado")
					Else
						.IcSincronizado = False
					End If

					If Not rd("Vl_IcmsARecuperar") Is DBNull.Value Then
						.VlIcmsARecuperar = rd("Vl_IcmsARecuperar")
					Else
						.VlIcmsARecuperar = Nothing
					End If


					If Not rd("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = rd("No_CheckSum")
					Else
						.NoCheckSum = 0
					End If

				End With
				' Stays Nothing when no row was read.
				retorno = ObservacaoInventarioEstoqueBOTemp
			End If

		Catch ex As Exception
			Throw ex
		Finally
			If Not rd Is Nothing Then rd.Close()
		End Try

		Return retorno
	End Function


#End Region


	''' <summary>
	''' decide qual operação de salvar será executada conforme retorno do método deObjeto.ObterTipoOperacao
	''' </summary>
	''' <param name="ObservacaoInventarioEstoqueBO"></param>
	Public Sub Salvar(ByRef ObservacaoInventarioEstoqueBO As List(Of ObservacaoInventarioEstoqueBO))
		Try
			BDados.AbrirConexao()
			' Permission is checked on a plain connection, which is then closed. The connection is
			' reopened inside the TransactionScope below, so the writes are made on a connection
			' opened within the scope.
			If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			BDados.FecharConexao()

			Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()

				' Only items with FoiAtualizado set are written. The rest of the list is skipped
				' without touching the database.
				For Each obWk As ObservacaoInventarioEstoqueBO In ObservacaoInventarioEstoqueBO
					If obWk.FoiAtualizado Then
						' Binds the item to the connection opened inside the scope before it saves
						' itself.
						obWk.DefinirBDados(BDados)
						obWk._salvar()
					End If
				Next

				' Reached only after every item has saved. An exception from any _salvar leaves
				' the scope incomplete, and disposing it at End Using ends the transaction without
				' committing.
				ts.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			' Runs after the scope is disposed, closing the connection opened inside it.
			BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' decide qual operação de salvar será executada conforme retorno do método deObjeto.ObterTipoOperacao
	''' </summary>
	''' <param name="ObservacaoInventarioEstoqueBO"></param>
	Public Sub Salvar(ByRef ObservacaoInventarioEstoqueBO As ObservacaoInventarioEstoqueBO)
		' Unlike the list overload, this one does not check FoiAtualizado, so the object is always
		' passed to _salvar.
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			BDados.FecharConexao()

			Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()

				ObservacaoInventarioEstoqueBO.DefinirBDados(BDados)
				ObservacaoInventarioEstoqueBO._salvar()

				ts.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Retorna um objeto ObservacaoInventarioEstoque novo. Utilizado quando será criado uma nova ObservacaoInventarioEstoque no banco de dados.
	''' </summary>
	''' <returns>ObservacaoInventarioEstoqueBO</returns>
	Public Function Novo() As ObservacaoInventarioEstoqueBO
		Try
			BDados.AbrirConexao()
			' Checks the "Alterar" permission, not "Incluir".
			If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

			' The Finally block still runs after this Return, so the BO is handed back bound to a
			' BDados whose connection is already closed.
			Return New ObservacaoInventarioEstoqueBO(BDados)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function


	''' <summary>
	''' Método responsável pela inclusão de um ObservacaoInventarioEstoque no banco de dados
	''' </summary>
	''' <param name="ObservacaoInventarioEstoque"></param>
	Public Function Incluir(ByRef ObservacaoInventarioEstoque As ObservacaoInventarioEstoqueBO) As Integer
		Try
			BDados.AbrirConexao()
			' No TransactionScope is used here. The insert runs on the connection opened just
			' above.
			If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

			ObservacaoInventarioEstoque.DefinirBDados(BDados)

			' Returns whatever integer the BO's _incluir produces.
			Return ObservacaoInventarioEstoque._incluir()
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Método responsável pela alteração de um ObservacaoInventarioEstoque no banco de dados
	''' </summary>
	''' <param name="ObservacaoInventarioEstoque"></param>
	Public Sub Alterar(ByRef ObservacaoInventarioEstoque As ObservacaoInventarioEstoqueBO)
		Try
			BDados.AbrirConexao()
			' As in Incluir, the update runs without a TransactionScope, on the connection opened
			' here.
			If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

			ObservacaoInventarioEstoque.DefinirBDados(BDados)
			ObservacaoInventarioEstoque._alterar()

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Método responsável pela exclusão de uma lista de ObservacaoInventarioEstoque no banco de dados
	''' </summary>
	''' <param name="ObservacaoInventarioEstoqueBO"></param>
	''' <param name="IcSincronizando">Identifica se a exclusão está sendo feita via sincronização do Recovery[Uso interno]</param>
	''' <remarks></remarks>
	''' <exclude/>
	Public Sub Excluir(ByRef ObservacaoInventarioEstoqueBO As List(Of ObservacaoInventarioEstoqueBO), Optional ByVal IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()

			' Checked on its own connection, which is closed before the scope so the reopened
			' connection is opened inside it.
			If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			BDados.FecharConexao()

			Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()

				' Every item in the list is deleted, with no FoiAtualizado filter. An empty list
				' opens and completes the scope without deleting anything.
				For Each obWk As ObservacaoInventarioEstoqueBO In ObservacaoInventarioEstoqueBO
					obWk.DefinirBDados(BDados)
					obWk._excluir()
				Next

				' Completes only if every _excluir returned without throwing. Otherwise disposal
				' ends the scope without committing.
				ts.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Método responsável pela exclusão de um objeto ObservacaoInventarioEstoque no banco de dados
	''' </summary>
	''' <param name="ObservacaoInventarioEstoqueBO"></param>
	''' <param name="IcSincronizando">Identifica se a exclusão está sendo feita via sincronização do Recovery[Uso interno]</param>
	''' <remarks></remarks>
	''' <exclude/>
	Public Sub Excluir(ByRef ObservacaoInventarioEstoqueBO As ObservacaoInventarioEstoqueBO, Optional ByVal IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			BDados.FecharConexao()

			' Uses a transaction scope for a single delete, the same way the single-object Salvar
			' does.
			Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				ObservacaoInventarioEstoqueBO.DefinirBDados(BDados)
				ObservacaoInventarioEstoqueBO._excluir()
				ts.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Verifica se o usuário tem permissão para acessar o método chamador
	''' </summary>
	''' <param name="dsMetodo">Nome do Método Chamador</param>
	''' <returns>Boolean</returns>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
		Dim retorno As Boolean = False
		' Loads the user through BDados, so the connection must already be open. Public methods
		' open it first, and the Friend methods rely on their caller.
		Dim Usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
		' Each name listed here yields True, so for these names the callers' If Not branches are
		' never taken. The method name is matched exactly, including the spelling "Impremir".
		Select Case dsMetodo

			Case "Consultar"
				retorno = True

			Case "Incluir"
				retorno = True

			Case "Alterar"
				retorno = True

			Case "Excluir"
				retorno = True

			Case "Impremir"
				retorno = True

			Case Else
				' Any other name throws instead of returning False. For example, "Imprimir" raises
				' ErroGenericoException with that name in the message.
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
		End Select

		Return retorno
	End Function
End Class
