Imports BriviLio.Valor.Comum

Public Class EstadoCivilBP
	Private _BDados As BancoDeDados
	Private _usuarioVO As UsuarioVO
	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return Me._BDados
		End Get
	End Property
	Public ReadOnly Property usuarioVO() As UsuarioVO
		Get
			Return Me._usuarioVO
		End Get
	End Property
#Region "Construtores"
	''' <summary>
	''' An instance cannot be built without a system module, because the module selects which
	''' database BDados points to.
	''' </summary>
	Public Sub New()
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe EstadoCivilBP sem informar o módulo do Sistema")
	End Sub
	Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
		' A module not listed here leaves _BDados as Nothing.
		Select Case NoModuloSistema
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro
				Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro,"")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Contabil
				Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Contabil,"")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Fiscal
				Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal,"")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Escritorio
				Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Escritorio,"")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Corretora
				Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Corretora,"")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PontoDeVenda
				Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.PontoDeVenda,"")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Estoque
				Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Estoque, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Servico
				Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Servico,"")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorXML
				Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorXML,"")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoEquipamentos
				Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.GestaoEquipamentos,"")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.APPValor
				Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.APPValor,"")
		End Select
		Me._usuarioVO = UsuarioVO
	End Sub
	''' <summary>
	''' Shares a BancoDeDados that already exists, so the Friend methods of this class run on the
	''' caller's connection instead of a new one.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
		Me._BDados = BDados
		Me._usuarioVO = UsuarioVO
	End Sub
	#End Region

	#Region "Eventos"
	Public Event AndamentoEstadoCivil(DsAndamento As String)
	#End Region

#Region "Consulta"
	''' <summary>
	''' Consulta estados civis
	''' </summary>
	''' <param name="CdEstadoCivil">Código do estado civil a ser consultado</param>
	''' <returns>Lista de objetos com estados civis consultados</returns>
	''' <remarks>Não é necessário fechar conexão, pois a função já garante que a conexão seja fechada</remarks>
	Public Function Consultar(Optional ByVal CdEstadoCivil As Byte = 0) As List(Of EstadoCivilBO)
		Dim objDAO As IEstadoCivilDAL = FabricaDeDados.FabricarEstadoCivilDAL
		Dim Reader As System.Data.Common.DbDataReader = Nothing
		Dim Lista As New List(Of EstadoCivilBO)
		Try
			Me.BDados.AbrirConexao()
			If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			' CdEstadoCivil defaults to 0 and is passed to the DAL as it is.
			Reader = objDAO._consultar(Me.BDados,CdEstadoCivil)
			Do While Reader.Read
				Dim NovoEstadoCivil As New EstadoCivilBO(Me.BDados)
				With NovoEstadoCivil
					' Null columns become defaults: 0 for the code and checksum, False for the
					' sync flag and an empty string for the name. An entry read this way never
					' holds DBNull.
					If Not Reader("Cd_EstadoCivil") Is DBNull.Value Then .CdEstadoCivil = Reader("Cd_EstadoCivil") Else .CdEstadoCivil = 0
					If Not Reader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Reader("Ic_Sincronizado") Else .IcSincronizado = False
					If Not Reader("Nm_EstadoCivil") Is DBNull.Value Then .NmEstadoCivil = Reader("Nm_EstadoCivil") Else .NmEstadoCivil = String.Empty
					If Not Reader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Reader("No_CheckSum") Else .NoCheckSum = 0
				End With
				Lista.Add(NovoEstadoCivil)
			Loop
		Catch ex As Exception
			Throw ex
		Finally
			' The connection is closed even when the permission check or the read throws, so the
			' caller never has to close it.
			Me.BDados.FecharConexao()
			If Reader IsNot Nothing Then Reader.Close()
		End Try
		Return Lista
	End Function
	''' <summary>
	''' Obtém estados civil, a partir do código informado
	''' </summary>
	''' <param name="CdEstadoCivil">Código do estado civil a ser obtido</param>
	''' <returns>Retorna um objeto com um estados civil em caso de sucesso, caso contrário NULL</returns>
	''' <remarks>Não é necessário fechar conexão, pois a função já garante que a conexão seja fechada</remarks>
	Public Function Obter(ByRef CdEstadoCivil As Byte) As EstadoCivilBO
		' Zero is rejected before any connection is opened, so Obter needs a real code from 1 to
		' 255.
		If CdEstadoCivil = 0 Then
			Throw New Exception("Erro na consulta da EstadoCivil, não foi informado o código para pesquisa")
		End If
		Dim objDAO As IEstadoCivilDAL = FabricaDeDados.FabricarEstadoCivilDAL
		Dim Reader As System.Data.Common.DbDataReader
		Dim NovoEstadoCivil As EstadoCivilBO = Nothing
		Try
			Me.BDados.AbrirConexao()
			If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			Reader = objDAO._obter(Me.BDados,CdEstadoCivil)
			' Only the first row is read. When no row matches, the method returns Nothing rather
			' than throwing.
			If Reader.Read Then
				NovoEstadoCivil = New EstadoCivilBO(Me.BDados)
				With NovoEstadoCivil
					If Not Reader("Cd_EstadoCivil") Is DBNull.Value Then .CdEstadoCivil = Reader("Cd_EstadoCivil") Else .CdEstadoCivil = 0
					If Not Reader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Reader("Ic_Sincronizado") Else .IcSincronizado = False
					If Not Reader("Nm_EstadoCivil") Is DBNull.Value Then .NmEstadoCivil = Reader("Nm_EstadoCivil") Else .NmEstadoCivil = String.Empty
					If Not Reader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Reader("No_CheckSum") Else .NoCheckSum = 0
				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
			If Reader IsNot Nothing Then Reader.Close()
		End Try
		Return NovoEstadoCivil
	End Function
	''' <summary>
	''' Consulta estados civis
	''' </summary>
	''' <param name="CdEstadoCivil">Código do estado civil a ser consultado</param>
	''' <returns>Lista de objetos com estados civis consultados</returns>
	''' <remarks>Não é necessário fechar conexão, pois a função já garante que a conexão seja fechada</remarks>
	Friend Function _consultar(Optional ByVal CdEstadoCivil As Byte = 0) As List(Of EstadoCivilBO)
		Dim objDAO As IEstadoCivilDAL = FabricaDeDados.FabricarEstadoCivilDAL
		Dim Reader As System.Data.Common.DbDataReader = Nothing
		Dim Lista As New List(Of EstadoCivilBO)
		Try
			If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			Reader = objDAO._consultar(Me.BDados,CdEstadoCivil)
			Do While Reader.Read
				Dim NovoEstadoCivil As New EstadoCivilBO(Me.BDados)
				With NovoEstadoCivil
					If Not Reader("Cd_EstadoCivil") Is DBNull.Value Then .CdEstadoCivil = Reader("Cd_EstadoCivil") Else .CdEstadoCivil = 0
					If Not Reader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Reader("Ic_Sincronizado") Else .IcSincronizado = False
					If Not Reader("Nm_EstadoCivil") Is DBNull.Value Then .NmEstadoCivil = Reader("Nm_EstadoCivil") Else .NmEstadoCivil = String.Empty
					If Not Reader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Reader("No_CheckSum") Else .NoCheckSum = 0
				End With
				Lista.Add(NovoEstadoCivil)
			Loop
		Catch ex As Exception
			Throw ex
		Finally
			If Reader IsNot Nothing Then Reader.Close()
		End Try
		Return Lista
	End Function
	''' <summary>
	''' Obtém estados civil, a partir do código informado
	''' </summary>
	''' <param name="CdEstadoCivil">Código do estado civil a ser obtido</param>
	''' <returns>Retorna um objeto com um estados civil em caso de sucesso, caso contrário NULL</returns>
	''' <remarks>Não é necessário fechar conexão, pois a função já garante que a conexão seja fechada</remarks>
	Friend Function _obter(ByRef CdEstadoCivil As Byte) As EstadoCivilBO
		If CdEstadoCivil = 0 Then
			Throw New Exception("Erro na consulta da EstadoCivil, não foi informado o código para pesquisa")
		End If
		Dim objDAO As IEstadoCivilDAL = FabricaDeDados.FabricarEstadoCivilDAL
		Dim Reader As System.Data.Common.DbDataReader
		Dim NovoEstadoCivil As EstadoCivilBO = Nothing
		Try
			If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			Reader = objDAO._obter(Me.BDados,CdEstadoCivil)
			If Reader.Read Then
				NovoEstadoCivil = New EstadoCivilBO(Me.BDados)
				With NovoEstadoCivil
					If Not Reader("Cd_EstadoCivil") Is DBNull.Value Then .CdEstadoCivil = Reader("Cd_EstadoCivil") Else .CdEstadoCivil = 0
					If Not Reader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Reader("Ic_Sincronizado") Else .IcSincronizado = False
					If Not Reader("Nm_EstadoCivil") Is DBNull.Value Then .NmEstadoCivil = Reader("Nm_EstadoCivil") Else .NmEstadoCivil = String.Empty
					If Not Reader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Reader("No_CheckSum") Else .NoCheckSum = 0
				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			If Reader IsNot Nothing Then Reader.Close()
		End Try
		Return NovoEstadoCivil
	End Function
#End Region
#Region "Salvar"
	''' <summary>
	''' Salvar lista de estados civis
	''' </summary>
	''' <param name="EstadoCivilBO">Estados civis a serem salvos</param>
	''' <remarks>Não é necessário fechar conexão, pois a função já garante que a conexão seja fechada</remarks>
	Public Sub Salvar(ByRef EstadoCivilBO As List(Of EstadoCivilBO))
		Try
			Me.BDados.AbrirConexao()
			If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			Me.BDados.FecharConexao()
			' RequiresNew starts a transaction of its own even when the caller already has one, so
			' a rollback in the caller does not undo these writes. The connection is opened again
			' inside the scope so that it enlists in this transaction; the permission check above
			' runs outside it.
			Using EscopoTransacao As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()
				For Each Item As EstadoCivilBO In EstadoCivilBO
					' Only items marked as changed are written and the rest are skipped. An empty
					' list, or one with no changed items, completes an empty transaction.
					If Item.FoiAtualizado Then
						' Each item is pointed at this instance's BancoDeDados, so it writes
						' through the connection enlisted above, whatever connection it was
						' created with.
						Item.DefinirBDados(Me.BDados)
						Item._salvar()
					End If
				Next
				' Complete is reached only after every item is written. If any item throws, the
				' scope is disposed without Complete and every write in the batch is rolled back.
				EscopoTransacao.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Salvar estado civil
	''' </summary>
	''' <param name="EstadoCivilBO">Estados civil a ser salvo</param>
	''' <remarks>Não é necessário fechar conexão, pois a função já garante que a conexão seja fechada</remarks>
	Public Sub Salvar(ByRef EstadoCivilBO As EstadoCivilBO)
		Try
			Me.BDados.AbrirConexao()
			If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			Me.BDados.FecharConexao()
			' The single item also gets its own RequiresNew scope, so it commits or rolls back
			' independently of any transaction in the caller.
			Using EscopoTransacao As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()
				EstadoCivilBO.DefinirBDados(Me.BDados)
				EstadoCivilBO._salvar()
				EscopoTransacao.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub
#End Region

#Region "Criar"
	''' <summary>
	''' Criar um novo estado civil
	''' </summary>
	''' <returns>Retorna um estado civil NOVO, em caso de sucesso, do contrário <b>NULL</b></returns>
	''' <remarks>Não é necessário fechar conexão, pois a função já garante que a conexão seja fechada</remarks>
	Public Function Novo() As EstadoCivilBO
		' The connection is opened only for the permission check and is closed again before the
		' caller receives the object, so the new entry holds BDados with the connection closed.
		Try
			Me.BDados.AbrirConexao()
			If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			Return New EstadoCivilBO(Me.BDados)
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Function
#End Region
#Region "Incluir"
	''' <summary>
	''' Incluir um novo estado civil
	''' </summary>
	''' <param name="EstadoCivil">Estado civil a ser incluído</param>
	''' <returns>Retorna <b>O código</b> do estado civil incluído, em caso de sucesso</returns>
	''' <remarks>Não é necessário fechar conexão, pois a função já garante que a conexão seja fechada</remarks>
	Public Function Incluir(ByRef EstadoCivil As EstadoCivilBO) As Integer
		Try
			Me.BDados.AbrirConexao()
			If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			' Incluir runs without a TransactionScope, so the insert joins any ambient transaction
			' the caller already has, or commits on its own when there is none.
			EstadoCivil.DefinirBDados(Me.BDados)
			' Returns the code produced by _incluir.
			Return EstadoCivil._incluir
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Function
#End Region
#Region "Alterar"
	''' <summary>
	''' Alterar estado civil
	''' </summary>
	''' <param name="EstadoCivil">Estado civil a ser alterado</param>
	''' <remarks>Não é necessário fechar conexão, pois a função já garante que a conexão seja fechada</remarks>
	Public Sub Alterar(ByRef EstadoCivil As EstadoCivilBO)
		Try
			Me.BDados.AbrirConexao()
			If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			' As in Incluir, no scope is created here; the update follows the caller's ambient
			' transaction, if there is one.
			EstadoCivil.DefinirBDados(Me.BDados)
			EstadoCivil._alterar()
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub
#End Region
#Region "Excluir"
	''' <summary>
	''' Excluir estados civis
	''' </summary>
	''' <param name="EstadoCivilBO">Estados civis a serem excluídos</param>
	''' <param name="IcSincronizando">Indica que o metodo esta sendo excluido no fluxo de sincronização: <b>TRUE</b> ou <b>FALSE</b></param>
	''' <remarks>Não é necessário fechar conexão, pois a função já garante que a conexão seja fechada</remarks>
	Public Sub Excluir(ByRef EstadoCivilBO As List(Of EstadoCivilBO), Optional ByVal IcSincronizando As Boolean = False)
		Try
			Me.BDados.AbrirConexao()
			If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			Me.BDados.FecharConexao()
			Using EscopoTransacao As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()
				' Unlike Salvar, every item is deleted, changed or not. One failure rolls back the
				' whole batch.
				For Each Item As EstadoCivilBO In EstadoCivilBO
					Item.DefinirBDados(Me.BDados)
					Item._excluir()
				Next
				EscopoTransacao.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Excluir estado civil
	''' </summary>
	''' <param name="EstadoCivilBO">Estado civil a ser excluído</param>
	''' <param name="IcSincronizando">Indica que o metodo esta sendo excluido no fluxo de sincronização: <b>TRUE</b> ou <b>FALSE</b></param>
	''' <remarks>Não é necessário fechar conexão, pois a função já garante que a conexão seja fechada</remarks>
	Public Sub Excluir(ByRef EstadoCivilBO As EstadoCivilBO, Optional ByVal IcSincronizando As Boolean = False)
		Try
			Me.BDados.AbrirConexao()
			If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			Me.BDados.FecharConexao()
			Using EscopoTransacao As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()
				EstadoCivilBO.DefinirBDados(Me.BDados)
				EstadoCivilBO._excluir()
				EscopoTransacao.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub
#End Region

#Region "Métodos Privados"
	''' <summary>
	''' The name must match one of the cases exactly, including the spelling "Impremir". Every
	''' listed name returns True, and any other name throws instead of returning False.
	''' </summary>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
		_acessoPermitido = False
		' The user is looked up through BDados, which is why every public method opens the
		' connection before checking permission.
		Dim objUsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO,Me.BDados)
		Select Case dsMetodo
			Case "Consultar"
				_acessoPermitido = True
			Case "Incluir"
				_acessoPermitido = True
			Case "Alterar"
				_acessoPermitido = True
			Case "Excluir"
				_acessoPermitido = True
			Case "Impremir"
				_acessoPermitido = True
			Case Else
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}",dsMetodo & " procure o suporte técnico"))
		End Select
	End Function
#End Region

End Class
