Imports System.Data.Common
Imports System.Transactions

Public Class LocalRelatorioMostradoBP
	Private _BDados As BancoDeDados
	Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

	Public Sub New()
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LocalRelatorioMostradoBP sem informar o módulo do Sistema")
	End Sub

	Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
		Select Case NoModuloSistema
			Case Comum.Enumerador.ModuloSistema.Atencao
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Atencao, "")
			Case Comum.Enumerador.ModuloSistema.Financeiro
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
			Case Comum.Enumerador.ModuloSistema.Comercial
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Comercial, "")
			Case Comum.Enumerador.ModuloSistema.CaixaPostal
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CaixaPostal, "")
			Case Comum.Enumerador.ModuloSistema.Droid
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Droid, "")
			Case Comum.Enumerador.ModuloSistema.NotaFiscaldeServico
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NotaFiscaldeServico, "")
			Case Comum.Enumerador.ModuloSistema.ValorConfere
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorConfere, "")
			Case Comum.Enumerador.ModuloSistema.EntradaNotaFiscal_Saude
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EntradaNotaFiscal_Saude, "")
			Case Comum.Enumerador.ModuloSistema.DCTe
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DCTe, "")
			Case Comum.Enumerador.ModuloSistema.UtilitarioConsultaSat
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.UtilitarioConsultaSat, "")
		End Select
		_usuarioVO = UsuarioVO
	End Sub

	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
		_BDados = BDados
		_usuarioVO = UsuarioVO
	End Sub

	''' <summary>
	''' 	Método para acesso ao banco de dados
	''' </summary>
	''' <returns>banco de dados</returns>
	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property


	Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
		Get
			Return _usuarioVO
		End Get
	End Property

	Public Event AndamentoLocalRelatorioMostrado(ByVal DsAndamento As String)

	''' <summary>
	''' Método para consultar LocalRelatorioMostrado no BD de Usuário
	''' </summary>
	''' <param name="CdPessoaUsuaria">Codigo da PessoaUsuaria com valor DbNull</param>
	''' <param name="CdRelatorio">Codigo da Relatorio com valor DbNull</param>
	''' <param name="DsLocalRelatorio">Codigo da LocalRelatorio com valor DbNull</param>
	''' <returns>Lista de Objetos do tipo LocalRelatorioMostrado</returns>
	Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, _
							  Optional ByVal CdRelatorio As Integer = 0, _
							  Optional ByVal DsLocalRelatorio As String = "") As List(Of LocalRelatorioMostradoBO)
		Dim DAO As ILocalRelatorioMostradoDAL = FabricaDeDados.FabricarLocalRelatorioMostradoDAL
		Dim Dr As DbDataReader = Nothing
		Dim LisLocalRelatorioMostrado As New List(Of LocalRelatorioMostradoBO)
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			Dr = DAO._consultar(BDados, CdPessoaUsuaria, CdRelatorio, DsLocalRelatorio)

			Do While Dr.Read
				Dim LocalRelatorioMostrado As New LocalRelatorioMostradoBO(BDados)
				With LocalRelatorioMostrado

					If Dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then _
						.CdPessoaUsuaria = Dr.Item("Cd_PessoaUsuaria") Else _
						.CdPessoaUsuaria = 0

					If Dr.Item("Cd_Relatorio") IsNot DBNull.Value Then _
						.CdRelatorio = Dr.Item("Cd_Relatorio") Else _
						.CdRelatorio = 0

					If Dr.Item("Ds_LocalRelatorio") IsNot DBNull.Value Then _
						.DsLocalRelatorio = Dr.Item("Ds_LocalRelatorio") Else _
						.DsLocalRelatorio = String.Empty

					If Dr.Item("Ds_Relatorio") IsNot DBNull.Value Then _
						.DsRelatorio = Dr.Item("Ds_Relatorio") Else _
						.DsRelatorio = String.Empty

					If Dr.Item("Ic_UtilizadoSistema01") IsNot DBNull.Value Then _
						.IcUtilizadoSistema01 = Dr.Item("Ic_UtilizadoSistema01") Else _
						.IcUtilizadoSistema01 = False

					If Dr.Item("Ic_UtilizadoSistema05") IsNot DBNull.Value Then _
						.IcUtilizadoSistema05 = Dr.Item("Ic_UtilizadoSistema05") Else _
						.IcUtilizadoSistema05 = False

					If Dr.Item("No_CheckSum") IsNot DBNull.Value Then _
						.NoCheckSum = Dr.Item("No_CheckSum") Else _
						.NoCheckSum = 0

				End With

				LisLocalRelatorioMostrado.Add(LocalRelatorioMostrado)
			Loop
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If Dr IsNot Nothing Then Dr.Close()
		End Try
		Return LisLocalRelatorioMostrado
	End Function


	''' <summary>
	''' 	Método para obter uma LocalRelatorioMostrado
	''' </summary>
	''' <param name="CdPessoaUsuaria">Codigo da PessoaUsuaria</param>
	''' <param name="CdRelatorio">Codigo da Relatorio</param>
	''' <param name="DsLocalRelatorio">Codigo da LocalRelatorio</param>
	''' <returns>Objeto do tipo LocalRelatorioMostrado</returns>
	''' <remarks>Utilize esse método quando precisar de uma parametrização mais especifica</remarks>
	Public Function Obter(ByRef CdPessoaUsuaria As Integer, _
						  ByRef CdRelatorio As Integer, _
						  ByRef DsLocalRelatorio As String) As LocalRelatorioMostradoBO
		If CdPessoaUsuaria = Nothing And _
		   CdRelatorio = Nothing And _
		   DsLocalRelatorio = Nothing Then
			Throw New Exception("Erro na consulta da LocalRelatorioMostrado, não foi informado o código para pesquisa")
		End If

		Dim DAO As ILocalRelatorioMostradoDAL = FabricaDeDados.FabricarLocalRelatorioMostradoDAL
		Dim Dr As DbDataReader
		Dim LocalRelatorioMostrado As LocalRelatorioMostradoBO = Nothing
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			Dr = DAO._obter(BDados, CdPessoaUsuaria, CdRelatorio, DsLocalRelatorio)

			If Dr.Read Then
				LocalRelatorioMostrado = New LocalRelatorioMostradoBO(BDados)
				With LocalRelatorioMostrado

					If Dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then _
						.CdPessoaUsuaria = Dr.Item("Cd_PessoaUsuaria") Else _
						.CdPessoaUsuaria = 0

					If Dr.Item("Cd_Relatorio") IsNot DBNull.Value Then _
						.CdRelatorio = Dr.Item("Cd_Relatorio") Else _
						.CdRelatorio = 0

					If Dr.Item("Ds_LocalRelatorio") IsNot DBNull.Value Then _
						.DsLocalRelatorio = Dr.Item("Ds_LocalRelatorio") Else _
						.DsLocalRelatorio = String.Empty

					If Dr.Item("Ds_Relatorio") IsNot DBNull.Value Then _
						.DsRelatorio = Dr.Item("Ds_Relatorio") Else _
						.DsRelatorio = String.Empty

					If Dr.Item("Ic_UtilizadoSistema01") IsNot DBNull.Value Then _
						.IcUtilizadoSistema01 = Dr.Item("Ic_UtilizadoSistema01") Else _
						.IcUtilizadoSistema01 = False

					If Dr.Item("Ic_UtilizadoSistema05") IsNot DBNull.Value Then _
						.IcUtilizadoSistema05 = Dr.Item("Ic_UtilizadoSistema05") Else _
						.IcUtilizadoSistema05 = False

					If Dr.Item("No_CheckSum") IsNot DBNull.Value Then _
						.NoCheckSum = Dr.Item("No_CheckSum") Else _
						.NoCheckSum = 0

				End With

			End If
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If Dr IsNot Nothing Then Dr.Close()
		End Try
		Return LocalRelatorioMostrado
	End Function

	''' <summary>
	''' Consulta LocalRelatorioMostrado sem abrir nem fechar a conexão
	''' </summary>
	''' <param name="CdPessoaUsuaria">Codigo da PessoaUsuaria com valor DbNull</param>
	''' <param name="CdRelatorio">Codigo da Relatorio com valor DbNull</param>
	''' <param name="DsLocalRelatorio">Codigo da LocalRelatorio com valor DbNull</param>
	''' <returns>Lista de Objetos do tipo LocalRelatorioMostrado</returns>
	Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, _
							   Optional ByVal CdRelatorio As Integer = 0, _
							   Optional ByVal DsLocalRelatorio As String = "") As List(Of LocalRelatorioMostradoBO)
		Dim DAO As ILocalRelatorioMostradoDAL = FabricaDeDados.FabricarLocalRelatorioMostradoDAL
		Dim Dr As DbDataReader = Nothing
		Dim LisLocalRelatorioMostrado As New List(Of LocalRelatorioMostradoBO)
		Try
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			Dr = DAO._consultar(BDados, CdPessoaUsuaria, CdRelatorio, DsLocalRelatorio)

			Do While Dr.Read
				Dim LocalRelatorioMostrado As New LocalRelatorioMostradoBO(BDados)
				With LocalRelatorioMostrado

					If Dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then _
						.CdPessoaUsuaria = Dr.Item("Cd_PessoaUsuaria") Else _
						.CdPessoaUsuaria = 0

					If Dr.Item("Cd_Relatorio") IsNot DBNull.Value Then _
						.CdRelatorio = Dr.Item("Cd_Relatorio") Else _
						.CdRelatorio = 0

					If Dr.Item("Ds_LocalRelatorio") IsNot DBNull.Value Then _
						.DsLocalRelatorio = Dr.Item("Ds_LocalRelatorio") Else _
						.DsLocalRelatorio = String.Empty

					If Dr.Item("Ds_Relatorio") IsNot DBNull.Value Then _
						.DsRelatorio = Dr.Item("Ds_Relatorio") Else _
						.DsRelatorio = String.Empty

					If Dr.Item("Ic_UtilizadoSistema01") IsNot DBNull.Value Then _
						.IcUtilizadoSistema01 = Dr.Item("Ic_UtilizadoSistema01") Else _
						.IcUtilizadoSistema01 = False

					If Dr.Item("Ic_UtilizadoSistema05") IsNot DBNull.Value Then _
						.IcUtilizadoSistema05 = Dr.Item("Ic_UtilizadoSistema05") Else _
						.IcUtilizadoSistema05 = False

					If Dr.Item("No_CheckSum") IsNot DBNull.Value Then _
						.NoCheckSum = Dr.Item("No_CheckSum") Else _
						.NoCheckSum = 0

				End With

				LisLocalRelatorioMostrado.Add(LocalRelatorioMostrado)
			Loop
		Catch ex As Exception
			Throw ex
		Finally
			If Dr IsNot Nothing Then Dr.Close()
		End Try
		Return LisLocalRelatorioMostrado
	End Function

	''' <summary>
	''' Obtem uma LocalRelatorioMostrado sem abrir nem fechar a conexão
	''' </summary>
	''' <param name="CdPessoaUsuaria">Codigo da PessoaUsuaria</param>
	''' <param name="CdRelatorio">Codigo da Relatorio</param>
	''' <param name="DsLocalRelatorio">Codigo da LocalRelatorio</param>
	Friend Function _obter(ByRef CdPessoaUsuaria As Integer, _
						   ByRef CdRelatorio As Integer, _
						   ByRef DsLocalRelatorio As String) As LocalRelatorioMostradoBO
		If CdPessoaUsuaria = Nothing And _
		   CdRelatorio = Nothing And _
		   DsLocalRelatorio = Nothing Then
			Throw New Exception("Erro na consulta da LocalRelatorioMostrado, não foi informado o código para pesquisa")
		End If

		Dim DAO As ILocalRelatorioMostradoDAL = FabricaDeDados.FabricarLocalRelatorioMostradoDAL
		Dim Dr As DbDataReader
		Dim LocalRelatorioMostrado As LocalRelatorioMostradoBO = Nothing
		Try
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			Dr = DAO._obter(BDados, CdPessoaUsuaria, CdRelatorio, DsLocalRelatorio)

			If Dr.Read Then
				LocalRelatorioMostrado = New LocalRelatorioMostradoBO(BDados)
				With LocalRelatorioMostrado

					If Dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then _
						.CdPessoaUsuaria = Dr.Item("Cd_PessoaUsuaria") Else _
						.CdPessoaUsuaria = 0

					If Dr.Item("Cd_Relatorio") IsNot DBNull.Value Then _
						.CdRelatorio = Dr.Item("Cd_Relatorio") Else _
						.CdRelatorio = 0

					If Dr.Item("Ds_LocalRelatorio") IsNot DBNull.Value Then _
						.DsLocalRelatorio = Dr.Item("Ds_LocalRelatorio") Else _
						.DsLocalRelatorio = String.Empty

					If Dr.Item("Ds_Relatorio") IsNot DBNull.Value Then _
						.DsRelatorio = Dr.Item("Ds_Relatorio") Else _
						.DsRelatorio = String.Empty

					If Dr.Item("Ic_UtilizadoSistema01") IsNot DBNull.Value Then _
						.IcUtilizadoSistema01 = Dr.Item("Ic_UtilizadoSistema01") Else _
						.IcUtilizadoSistema01 = False

					If Dr.Item("Ic_UtilizadoSistema05") IsNot DBNull.Value Then _
						.IcUtilizadoSistema05 = Dr.Item("Ic_UtilizadoSistema05") Else _
						.IcUtilizadoSistema05 = False

					If Dr.Item("No_CheckSum") IsNot DBNull.Value Then _
						.NoCheckSum = Dr.Item("No_CheckSum") Else _
						.NoCheckSum = 0

				End With

			End If
		Catch ex As Exception
			Throw ex
		Finally
			If Dr IsNot Nothing Then Dr.Close()
		End Try
		Return LocalRelatorioMostrado

	End Function

	''' <summary>
	'''					Complementa o método de incluir e alterar da classe LocalRelatorioMostrado
	''' </summary>
	''' <param name="LocalRelatorioMostradoBO">objeto LocalRelatorioMostrado que será persistido no Banco de dados</param>
	''' <remarks>Utilize esse método para persistencia de lista de Objeto</remarks>
	Public Sub Salvar(ByRef LocalRelatorioMostradoBO As List(Of LocalRelatorioMostradoBO))
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			BDados.FecharConexao()
			Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				For Each vLocalRelatorioMostrado As LocalRelatorioMostradoBO In LocalRelatorioMostradoBO

					If vLocalRelatorioMostrado.FoiAtualizado Then
						vLocalRelatorioMostrado.DefinirBDados(BDados)
						vLocalRelatorioMostrado._salvar()
					End If
				Next
				Transacao.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	'''					Complementa o método de incluir e alterar da classe LocalRelatorioMostrado
	''' </summary>
	''' <param name="LocalRelatorioMostradoBO">objeto LocalRelatorioMostrado que será persistido no Banco de dados</param>
	''' <remarks>Utilize esse método para persistencia individualizada de Objetos</remarks>
	Public Sub Salvar(ByRef LocalRelatorioMostradoBO As LocalRelatorioMostradoBO)
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			BDados.FecharConexao()
			Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				LocalRelatorioMostradoBO.DefinirBDados(BDados)
				LocalRelatorioMostradoBO._salvar()
				Transacao.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	'''                    Método fabrica para LocalRelatorioMostrado
	''' </summary>
	''' <returns>Objeto do tipo LocalRelatorioMostrado</returns>
	''' <remarks>Utilize esse método para a instanciação de Objetos LocalRelatorioMostradoVO</remarks>
	Public Function Novo() As LocalRelatorioMostradoBO
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If


			Return New LocalRelatorioMostradoBO(BDados)

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	'''					Complementa o método de Incluir da classe LocalRelatorioMostrad
	''' </summary>
	''' <param name="LocalRelatorioMostrado">objeto LocalRelatorioMostradoVO que será persistido no Banco de dados</param>
	''' <returns>Retorna o código do objeto incluido</returns>
	''' <remarks>Utilize esse método quando desejar incluir de forma individual</remarks>
	Public Function Incluir(ByRef LocalRelatorioMostrado As LocalRelatorioMostradoBO) As System.Int32
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Incluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			End If

			LocalRelatorioMostrado.DefinirBDados(BDados)
			Return LocalRelatorioMostrado._incluir()

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	'''					Complementa o método de Alterar da classe LocalRelatorioMostrado
	''' </summary>
	''' <param name="LocalRelatorioMostrado">objeto LocalRelatorioMostradoVO com as informações que serão alteradas no banco de dados</param>
	''' <remarks>Utilize esse método quando desejar alterar o objeto individualmente</remarks>
	Public Sub Alterar(ByRef LocalRelatorioMostrado As LocalRelatorioMostradoBO)
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If

			LocalRelatorioMostrado.DefinirBDados(BDados)
			LocalRelatorioMostrado._alterar()

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	'''					Complementa o método de Excluir da classe LocalRelatorioMostrado
	''' </summary>
	''' <param name="LocalRelatorioMostradoBO">objeto LocalRelatorioMostrado que será removido da base de dados</param>
	''' <remarks>Utilize esse método para excluir uma lista de objeto LocalRelatorioMostrado</remarks>
	Public Sub Excluir(ByRef LocalRelatorioMostradoBO As List(Of LocalRelatorioMostradoBO), Optional IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If
			BDados.FecharConexao()

			Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				For Each vLocalRelatorioMostrado As LocalRelatorioMostradoBO In LocalRelatorioMostradoBO
					vLocalRelatorioMostrado.DefinirBDados(BDados)
					vLocalRelatorioMostrado._excluir()

				Next
				Transacao.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	'''					Complementa o método de Excluir da classe LocalRelatorioMostrado
	''' </summary>
	''' <param name="LocalRelatorioMostradoBO">objeto LocalRelatorioMostrado que será removido do Banco de dados</param>
	''' <remarks>Utilize esse método para excluir individualmente um objeto</remarks>
	Public Sub Excluir(ByRef LocalRelatorioMostradoBO As LocalRelatorioMostradoBO, Optional IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If
			BDados.FecharConexao()

			Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				LocalRelatorioMostradoBO.DefinirBDados(BDados)
				LocalRelatorioMostradoBO._excluir()
				Transacao.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub


	''' <summary>
	''' Metodo de controle de acesso por permissão
	''' </summary>
	''' <param name="dsMetodo">Metodo ou ação que será verificada a conta pela qual está sendo executado a rotina</param>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
		Dim auxAcessoPermitido As Boolean = False
		Dim Usuario As UsuarioBO

		Usuario = Contexto._obterUsuario(usuarioVO, BDados)


		Select Case dsMetodo
			Case "Consultar"
				auxAcessoPermitido = True

			Case "Incluir"
				auxAcessoPermitido = True

			Case "Alterar"
				auxAcessoPermitido = True

			Case "Excluir"
				auxAcessoPermitido = True

			Case "Imprimir"
				auxAcessoPermitido = True

			Case Else
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

		End Select

		Return auxAcessoPermitido

	End Function


End Class
