' Business layer for discharge (Descarga) records. Each public method opens the shared
' BancoDeDados connection, runs the permission check in _acessoPermitido, calls the IDescargaDAL
' built by FabricaDeDados, maps DbDataReader rows into DescargaBO objects and closes the
' connection in Finally. The Friend methods with a leading underscore read the same way but never
' open or close the connection, so a caller that already holds an open BancoDeDados (for example
' one passed to the Friend constructor) can use them inside its own work. Writes are done by the
' DescargaBO itself (_salvar, _incluir, _alterar, _excluir) after DefinirBDados hands it this
' class's connection, and batch saves and deletes run inside a TransactionScope.
Imports System.Data.Common
Imports System.Transactions

Public Class DescargaBP
#Region "Camada de Acesso a Dados"
	''' <summary>
	''' Connection wrapper used by every method here and handed to each DescargaBO that is created,
	''' read or written, so all of them work on the same connection.
	''' </summary>
	Private _BDados As BancoDeDados
	''' <summary>
	''' User whose rights are looked up by _acessoPermitido.
	''' </summary>
	Private _usuarioVO As Comum.UsuarioVO
	''' <summary>
	''' Always throws, so an instance can only be built with a module and a user.
	''' </summary>
	Public Sub New()
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe DescargaBP sem informar o módulo do Sistema")
	End Sub
	''' <summary>
	''' Maps each listed module to a BancoDeDados of that same module with an empty second argument;
	''' a module value not listed in the Select leaves _BDados as Nothing.
	''' </summary>
	Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
		Select Case NoModuloSistema
			Case Comum.Enumerador.ModuloSistema.Bombona
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Bombona, "")
			Case Comum.Enumerador.ModuloSistema.Comercial
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Comercial, "")
			Case Comum.Enumerador.ModuloSistema.Frota
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Frota, "")
			Case Comum.Enumerador.ModuloSistema.Fiscal
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal, "")
			Case Comum.Enumerador.ModuloSistema.OrdemDeCompra
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.OrdemDeCompra, "")
			Case Comum.Enumerador.ModuloSistema.Pessoa
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Pessoa, "")
			Case Comum.Enumerador.ModuloSistema.Veiculo
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Veiculo, "")
			Case Comum.Enumerador.ModuloSistema.WebServer
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.WebServer, "")
			Case Comum.Enumerador.ModuloSistema.LMC
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.LMC, "")
			Case Comum.Enumerador.ModuloSistema.OFX
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.OFX, "")
			Case Comum.Enumerador.ModuloSistema.Locacao
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Locacao, "")
		End Select
		_usuarioVO = UsuarioVO
	End Sub
	''' <summary>
	''' Reuses a BancoDeDados the caller already owns, so code elsewhere in the assembly can share
	''' one connection with this class and call the Friend methods on it.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
		_BDados = BDados
		_usuarioVO = UsuarioVO
	End Sub
	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property
	Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
		Get
			Return _usuarioVO
		End Get
	End Property
#End Region
#Region "Declarações de Eventos da Classe"
	Public Event AndamentoDescarga(ByVal DsAndamento As String)
#End Region
#Region "Metodos Públicos"
	''' <summary>
	''' Returns every row the DAL yields as a DescargaBO, or an empty list when there are none. The
	''' connection is opened before the permission check because that check looks up the user
	''' through the same BDados. Each nullable column falls back to 0, False or String.Empty.
	''' </summary>
	Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdFornecedor As Integer = 0, _
							  Optional ByVal NoEntrada As Integer = 0, Optional ByVal NoTanque As Byte = 0, _
							  Optional ByVal NoNota As Integer = 0) As List(Of DescargaBO)
		' A new DAL instance is taken from the factory on each call; no DAL state is kept between
		' calls.
		Dim DAO As IDescargaDAL = FabricaDeDados.FabricarDescargaDAL()
		Dim IDR As DbDataReader = Nothing
		Dim Descarga As List(Of DescargaBO) = New List(Of DescargaBO)
		Try
			Me.BDados.AbrirConexao()
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			IDR = DAO._consultar(BDados, CdPessoaUsuaria, CdFornecedor, NoEntrada, NoTanque, NoNota)
			While IDR.Read()
				Dim DescargaDO As New DescargaBO(BDados)
				With DescargaDO
					If Not IDR("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(IDR("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
					If Not IDR("Cd_ProdutoDescarga") Is DBNull.Value Then .CdProdutoDescarga = CInt(IDR("Cd_ProdutoDescarga")) Else .CdProdutoDescarga = 0
					' CByte throws OverflowException for a stored value above 255, for example
					' 300, which aborts the whole query rather than skipping the row.
					If Not IDR("Cd_SisTubulacao") Is DBNull.Value Then .CdSisTubulacao = CByte(IDR("Cd_SisTubulacao")) Else .CdSisTubulacao = 0
					If Not IDR("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(IDR("Ic_Sincronizado")) Else .IcSincronizado = False
					If Not IDR("No_Entrada") Is DBNull.Value Then .NoEntrada = CInt(IDR("No_Entrada")) Else .NoEntrada = 0
					If Not IDR("No_Tanque") Is DBNull.Value Then .NoTanque = CByte(IDR("No_Tanque")) Else .NoTanque = 0
					If Not IDR("Qt_UnidadeDescarga") Is DBNull.Value Then .QtUnidadeDescarga = CDec(IDR("Qt_UnidadeDescarga")) Else .QtUnidadeDescarga = 0D
					If Not IDR("Nm_ProdutoDescarga") Is DBNull.Value Then .NmProdutoDescarga = CStr(IDR("Nm_ProdutoDescarga")) Else .NmProdutoDescarga = String.Empty
					If Not IDR("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(IDR("No_CheckSum")) Else .NoCheckSum = 0
				End With
				Descarga.Add(DescargaDO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			' Runs on success and on error, so the connection is closed even when the permission
			' check throws.
			Me.BDados.FecharConexao()
			If IDR IsNot Nothing Then
				IDR.Close()
			End If
		End Try
		Return Descarga
	End Function
	''' <summary>
	''' Returns the first row for the key, or Nothing when no row matches; any further rows are
	''' ignored.
	''' </summary>
	Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoEntrada As Integer, ByRef NoTanque As Byte) As DescargaBO
		' The guard uses And, so it throws only when all three keys are zero; for example (0, 5,
		' 0) passes and goes on to the DAL.
		If CdPessoaUsuaria = 0 And NoEntrada = 0 And NoTanque = 0 Then
			Throw New Exception("Erro na consulta da Descarga, não foi informado o código para pesquisa")
		End If
		Dim DAO As IDescargaDAL = FabricaDeDados.FabricarDescargaDAL()
		Dim IDR As DbDataReader
		Dim Descarga As DescargaBO = Nothing
		Try
			Me.BDados.AbrirConexao()
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			IDR = DAO._obter(BDados, CdPessoaUsuaria, NoEntrada, NoTanque)
			If IDR.Read() Then
				Dim DescargaDO As New DescargaBO(BDados)
				With DescargaDO
					If Not IDR("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(IDR("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
					If Not IDR("Cd_ProdutoDescarga") Is DBNull.Value Then .CdProdutoDescarga = CInt(IDR("Cd_ProdutoDescarga")) Else .CdProdutoDescarga = 0
					If Not IDR("Cd_SisTubulacao") Is DBNull.Value Then .CdSisTubulacao = CByte(IDR("Cd_SisTubulacao")) Else .CdSisTubulacao = 0
					If Not IDR("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(IDR("Ic_Sincronizado")) Else .IcSincronizado = False
					If Not IDR("No_Entrada") Is DBNull.Value Then .NoEntrada = CInt(IDR("No_Entrada")) Else .NoEntrada = 0
					If Not IDR("No_Tanque") Is DBNull.Value Then .NoTanque = CByte(IDR("No_Tanque")) Else .NoTanque = 0
					If Not IDR("Qt_UnidadeDescarga") Is DBNull.Value Then .QtUnidadeDescarga = CDec(IDR("Qt_UnidadeDescarga")) Else .QtUnidadeDescarga = 0D
					If Not IDR("Nm_ProdutoDescarga") Is DBNull.Value Then .NmProdutoDescarga = CStr(IDR("Nm_ProdutoDescarga")) Else .NmProdutoDescarga = String.Empty
					If Not IDR("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(IDR("No_CheckSum")) Else .NoCheckSum = 0
				End With
				Descarga = DescargaDO
			End If
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
			If IDR IsNot Nothing Then
				IDR.Close()
			End If
		End Try
		Return Descarga
	End Function
	''' <summary>
	''' Same mapping as Consultar but leaves the connection alone: the caller must have opened
	''' BDados before the call (the permission check needs it) and closes it afterwards; only the
	''' reader is closed here.
	''' </summary>
	Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdFornecedor As Integer = 0, _
							  Optional ByVal NoEntrada As Integer = 0, Optional ByVal NoTanque As Byte = 0, _
							  Optional ByVal NoNota As Integer = 0) As List(Of DescargaBO)
		Dim DAO As IDescargaDAL = FabricaDeDados.FabricarDescargaDAL()
		Dim IDR As DbDataReader = Nothing
		Dim Descarga As List(Of DescargaBO) = New List(Of DescargaBO)

		Try
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			IDR = DAO._consultar(BDados, CdPessoaUsuaria, CdFornecedor, NoEntrada, NoTanque, NoNota)
			While IDR.Read()
				Dim DescargaDO As New DescargaBO(BDados)
				With DescargaDO
					If Not IDR("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(IDR("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
					If Not IDR("Cd_ProdutoDescarga") Is DBNull.Value Then .CdProdutoDescarga = CInt(IDR("Cd_ProdutoDescarga")) Else .CdProdutoDescarga = 0
					If Not IDR("Cd_SisTubulacao") Is DBNull.Value Then .CdSisTubulacao = CByte(IDR("Cd_SisTubulacao")) Else .CdSisTubulacao = 0
					If Not IDR("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(IDR("Ic_Sincronizado")) Else .IcSincronizado = False
					If Not IDR("No_Entrada") Is DBNull.Value Then .NoEntrada = CInt(IDR("No_Entrada")) Else .NoEntrada = 0
					If Not IDR("No_Tanque") Is DBNull.Value Then .NoTanque = CByte(IDR("No_Tanque")) Else .NoTanque = 0
					If Not IDR("Qt_UnidadeDescarga") Is DBNull.Value Then .QtUnidadeDescarga = CDec(IDR("Qt_UnidadeDescarga")) Else .QtUnidadeDescarga = 0D
					If Not IDR("Nm_ProdutoDescarga") Is DBNull.Value Then .NmProdutoDescarga = CStr(IDR("Nm_ProdutoDescarga")) Else .NmProdutoDescarga = String.Empty
					If Not IDR("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(IDR("No_CheckSum")) Else .NoCheckSum = 0
				End With
				Descarga.Add(DescargaDO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			If IDR IsNot Nothing Then
				IDR.Close()
			End If
		End Try
		Return Descarga
	End Function
	''' <summary>
	''' Same as Obter without opening or closing the connection, which must already be open.
	''' </summary>
	Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoEntrada As Integer, ByRef NoTanque As Byte) As DescargaBO
		If CdPessoaUsuaria = 0 And NoEntrada = 0 And NoTanque = 0 Then
			Throw New Exception("Erro na consulta da Descarga, não foi informado o código para pesquisa")
		End If
		Dim DAO As IDescargaDAL = FabricaDeDados.FabricarDescargaDAL()
		Dim IDR As DbDataReader
		Dim Descarga As DescargaBO = Nothing
		Try
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			IDR = DAO._obter(BDados, CdPessoaUsuaria, NoEntrada, NoTanque)
			If IDR.Read() Then
				Dim DescargaDO As New DescargaBO(BDados)
				With DescargaDO
					If Not IDR("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(IDR("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
					If Not IDR("Cd_ProdutoDescarga") Is DBNull.Value Then .CdProdutoDescarga = CInt(IDR("Cd_ProdutoDescarga")) Else .CdProdutoDescarga = 0
					If Not IDR("Cd_SisTubulacao") Is DBNull.Value Then .CdSisTubulacao = CByte(IDR("Cd_SisTubulacao")) Else .CdSisTubulacao = 0
					If Not IDR("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(IDR("Ic_Sincronizado")) Else .IcSincronizado = False
					If Not IDR("No_Entrada") Is DBNull.Value Then .NoEntrada = CInt(IDR("No_Entrada")) Else .NoEntrada = 0
					If Not IDR("No_Tanque") Is DBNull.Value Then .NoTanque = CByte(IDR("No_Tanque")) Else .NoTanque = 0
					If Not IDR("Qt_UnidadeDescarga") Is DBNull.Value Then .QtUnidadeDescarga = CDec(IDR("Qt_UnidadeDescarga")) Else .QtUnidadeDescarga = 0D
					If Not IDR("Nm_ProdutoDescarga") Is DBNull.Value Then .NmProdutoDescarga = CStr(IDR("Nm_ProdutoDescarga")) Else .NmProdutoDescarga = String.Empty
					If Not IDR("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(IDR("No_CheckSum")) Else .NoCheckSum = 0
				End With
				Descarga = DescargaDO
			End If
		Catch ex As Exception
			Throw ex
		Finally
			If IDR IsNot Nothing Then
				IDR.Close()
			End If
		End Try
		Return Descarga
	End Function
	''' <summary>
	''' Saves only the items whose FoiAtualizado is True; unchanged items are skipped, and an empty
	''' list commits a transaction that wrote nothing.
	''' </summary>
	Public Sub Salvar(ByRef DescargaBO As List(Of DescargaBO))
		Try
			Me.BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			' The connection used for the permission check is closed here so that it is reopened
			' inside the scope below, where it can enlist in the new transaction.
			Me.BDados.FecharConexao()

			' RequiresNew starts a transaction of its own even when the caller is already inside
			' one. If any _salvar throws, Complete is never reached and disposing the scope rolls
			' back every item saved so far.
			Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()

				For Each Descarga In DescargaBO
					If Descarga.FoiAtualizado Then
						' Points the item at this class's connection so its write joins the
						' transaction.
						Descarga.DefinirBDados(BDados)
						Descarga._salvar()
					End If
				Next

				' Complete only marks the scope for commit; the commit happens when End Using
				' disposes it.
				Transacao.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			' Closes the connection whether the transaction committed or rolled back.
			Me.BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Single-item form: saves the object regardless of FoiAtualizado, in a transaction of its own.
	''' </summary>
	Public Sub Salvar(ByRef DescargaBO As DescargaBO)
		Try
			Me.BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			Me.BDados.FecharConexao()

			Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()

				DescargaBO.DefinirBDados(BDados)
				DescargaBO._salvar()

				Transacao.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Opens the connection only to run the Incluir permission check; the returned object is bound
	''' to BDados, which the Finally has already closed by the time the caller receives it.
	''' </summary>
	Public Function Novo() As DescargaBO
		Try
			Me.BDados.AbrirConexao()
			If Not _acessoPermitido("Incluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If
			Return New DescargaBO(BDados)
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Function
	''' <summary>
	''' Inserts without a TransactionScope and passes back whatever integer _incluir returns.
	''' </summary>
	Public Function Incluir(ByRef Descarga As DescargaBO) As Integer
		Try
			Me.BDados.AbrirConexao()
			If Not _acessoPermitido("Incluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			End If
			Descarga.DefinirBDados(BDados)
			Return Descarga._incluir()
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Function
	''' <summary>
	''' Updates one item through _alterar on this connection, without a TransactionScope.
	''' </summary>
	Public Sub Alterar(ByRef Descarga As DescargaBO)
		Try
			Me.BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If
			Descarga.DefinirBDados(BDados)
			Descarga._alterar()
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Deletes every item in the list, with no FoiAtualizado filter, all in one new transaction, so
	''' the first failure rolls back the deletes already made.
	''' </summary>
	Public Sub Excluir(ByRef DescargaBO As List(Of DescargaBO), _
					   Optional ByVal IcSincronizando As Boolean = False)
		Try
			Me.BDados.AbrirConexao()
			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If

			Me.BDados.FecharConexao()

			Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

				Me.BDados.AbrirConexao()
				For Each Descarga In DescargaBO

					Descarga.DefinirBDados(BDados)
					Descarga._excluir()
				Next
				Transacao.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Single-item delete, run in a transaction of its own after the permission check.
	''' </summary>
	Public Sub Excluir(ByRef DescargaBO As DescargaBO, _
					   Optional ByVal IcSincronizando As Boolean = False)
		Try
			Me.BDados.AbrirConexao()
			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If

			Me.BDados.FecharConexao()

			Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

				Me.BDados.AbrirConexao()
				DescargaBO.DefinirBDados(BDados)
				DescargaBO._excluir()
				Transacao.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub
#End Region
#Region "Metodos Privados"
	''' <summary>
	''' Returns True for exactly five names (Consultar, Incluir, Alterar, Excluir, Impremir) and
	''' throws ErroGenericoException for any other string, so a misspelled method name surfaces as
	''' an error. The user is fetched through Contexto._obterUsuario with BDados, which is why the
	''' public callers open the connection before calling this.
	''' </summary>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
		_acessoPermitido = False
		Dim _Usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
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
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
		End Select
	End Function
#End Region

	''' <summary>
	''' Wraps _somaDescargaDeUmProduto with opening and closing the connection; no permission check
	''' is made.
	''' </summary>
	Public Function SomaDescargaDeUmProduto(ByVal CdPessoaUsuaria As Integer, _
							   ByVal NoEntrada As Integer, ByVal CdProduto As Integer) As List(Of DescargaBO)
		Try
			Me.BDados.AbrirConexao()
			Return _somaDescargaDeUmProduto(CdPessoaUsuaria, NoEntrada, CdProduto)
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Function
	''' <summary>
	''' Opens the connection and delegates to _somaDescargaDeUmProduto with the same three
	''' arguments, so it returns the same per-product sums as SomaDescargaDeUmProduto.
	''' </summary>
	Public Function Compras(ByVal CdPessoaUsuaria As Integer, _
							ByVal NoEntrada As Integer, ByVal CdProduto As Integer) As List(Of DescargaBO)
		Try
			Me.BDados.AbrirConexao()
			Return _somaDescargaDeUmProduto(CdPessoaUsuaria, NoEntrada, CdProduto)
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Function
	''' <summary>
	''' Each returned DescargaBO carries only CdProdutoDescarga and SomaDeQtUnidadeDescarga; every
	''' other property keeps the value of a freshly built DescargaBO. Needs an already open
	''' connection and does no permission check.
	''' </summary>
	Friend Function _somaDescargaDeUmProduto(ByVal CdPessoaUsuaria As Integer, _
										  	ByVal NoEntrada As Integer, ByVal CdProduto As Integer) As List(Of DescargaBO)
		Dim DAO As IDescargaDAL = FabricaDeDados.FabricarDescargaDAL()
		Dim IDR As DbDataReader = Nothing
		Dim Descargas As New List(Of DescargaBO)
		Try
			IDR = DAO._somaDescargaDeUmProduto(Me.BDados, CdPessoaUsuaria, NoEntrada, CdProduto)
			While IDR.Read
				Dim Descarga As New DescargaBO(Me.BDados)
				With Descarga
					If Not IDR("Cd_ProdutoDescarga") Is DBNull.Value Then .CdProdutoDescarga = CInt(IDR("Cd_ProdutoDescarga")) Else .CdProdutoDescarga = 0
					' A null sum is read as 0D instead of being passed to CDec, which would fail
					' on DBNull.
					If Not IDR("Soma_DeQtUnidadeDescarga") Is DBNull.Value Then .SomaDeQtUnidadeDescarga = CDec(IDR("Soma_DeQtUnidadeDescarga")) Else .SomaDeQtUnidadeDescarga = 0D
				End With
				Descargas.Add(Descarga)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			If IDR IsNot Nothing Then
				IDR.Close()
			End If
		End Try
		Return Descargas
	End Function
	''' <summary>
	''' Reads purchase rows for a user and product with DtLmc passed to the DAL, mapping eight
	''' columns including No_Nota and Dt_Emissao; needs an already open connection and does no
	''' permission check.
	''' </summary>
	Friend Function _compras(ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, _
											ByVal DtLmc As Date) As List(Of DescargaBO)
		Dim DAO As IDescargaDAL = FabricaDeDados.FabricarDescargaDAL()
		Dim IDR As DbDataReader = Nothing
		Dim Descargas As New List(Of DescargaBO)
		Try
			IDR = DAO._compras(Me.BDados, CdPessoaUsuaria, CdProduto, DtLmc)
			While IDR.Read
				Dim Descarga As New DescargaBO(Me.BDados)
				With Descarga
					If Not IDR("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(IDR("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
					If Not IDR("Cd_ProdutoDescarga") Is DBNull.Value Then .CdProdutoDescarga = CInt(IDR("Cd_ProdutoDescarga")) Else .CdProdutoDescarga = 0
					If Not IDR("Cd_SisTubulacao") Is DBNull.Value Then .CdSisTubulacao = CByte(IDR("Cd_SisTubulacao")) Else .CdSisTubulacao = 0
					If Not IDR("No_Tanque") Is DBNull.Value Then .NoTanque = CByte(IDR("No_Tanque")) Else .NoTanque = 0
					If Not IDR("Qt_UnidadeDescarga") Is DBNull.Value Then .QtUnidadeDescarga = CDec(IDR("Qt_UnidadeDescarga")) Else .QtUnidadeDescarga = 0D
					If Not IDR("No_Entrada") Is DBNull.Value Then .NoEntrada = CInt(IDR("No_Entrada")) Else .NoEntrada = 0
					If Not IDR("No_Nota") Is DBNull.Value Then .NoNota = CInt(IDR("No_Nota")) Else .NoNota = 0
					' A null issue date becomes Date.MinValue, so callers test for that value
					' rather than for Nothing.
					If Not IDR("Dt_Emissao") Is DBNull.Value Then .DtEmissao = CDate(IDR("Dt_Emissao")) Else .DtEmissao = Date.MinValue
				End With
				Descargas.Add(Descarga)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			If IDR IsNot Nothing Then
				IDR.Close()
			End If
		End Try
		Return Descargas
	End Function

End Class
