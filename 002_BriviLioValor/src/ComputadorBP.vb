' Loads, saves and deletes computer records, and switches a computer's NFC-e emission between
' online and offline. Reads get a data reader from the DAL object built by FabricaDeDados and copy
' each column into a ComputadorBO, with a typed default for each DBNull. Writes bind each
' ComputadorBO to this class's BancoDeDados and call its own _salvar, _incluir, _alterar or
' _excluir; multi-step writes run inside a new TransactionScope. All instance work goes through
' the _BDados and _usuarioVO fields set by a constructor. Public methods other than
' VerificarSeComputadorVaiFazerNotaOnLineOuOffLine open and close the connection themselves, while
' the Friend underscore methods expect the caller to have opened it already.
Imports System.Data.Common
Imports System.Transactions

Public Class ComputadorBP
	Dim _BDados As BancoDeDados
	Dim _usuarioVO As Comum.UsuarioVO

	''' <summary>
	''' The parameterless constructor always throws, so every instance must be built with a module
	''' or with an existing BancoDeDados.
	''' </summary>
	Public Sub New()
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ComputadorBP sem informar o módulo do Sistema")
	End Sub
	''' <summary>
	''' Builds a BancoDeDados for the given module with an empty second argument. A module value
	''' outside the nine cases below leaves _BDados as Nothing, so the first AbrirConexao call on
	''' this instance would raise a NullReferenceException.
	''' </summary>
	Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
		Select Case NoModuloSistema
			Case Comum.Enumerador.ModuloSistema.cAdministrativo
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.cAdministrativo, "")
			Case Comum.Enumerador.ModuloSistema.cComercial
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.cComercial, "")
			Case Comum.Enumerador.ModuloSistema.cEstoque
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.cEstoque, "")
			Case Comum.Enumerador.ModuloSistema.cContabil
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.cContabil, "")
			Case Comum.Enumerador.ModuloSistema.cFinanceiro
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.cFinanceiro, "")
			Case Comum.Enumerador.ModuloSistema.cPontoDeVenda
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.cPontoDeVenda, "")
			Case Comum.Enumerador.ModuloSistema.cOnLine
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.cOnLine, "")
			Case Comum.Enumerador.ModuloSistema.cOffLine
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.cOffLine, "")
			Case Comum.Enumerador.ModuloSistema.cBoletoBancario
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.cBoletoBancario, "")
		End Select
		_usuarioVO = UsuarioVO
	End Sub
	''' <summary>
	''' Reuses a BancoDeDados instance the caller already holds instead of creating one, so work
	''' done here runs on that same instance and whatever connection state it carries.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
		_BDados = BDados
		_usuarioVO = UsuarioVO
	End Sub
#Region " Propriedades "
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
#Region " Delegates "
	Public Event AndamentoComputador(ByVal DsAndamento As String)
#End Region

#Region " Métodos PUBlicos "
	''' <summary>
	''' Opens the connection, checks the "Consultar" permission, then passes every filter unchanged
	''' to the DAL's _consultar. Zero and empty-string defaults are forwarded as given, and the DAL
	''' decides how they filter. One ComputadorBO is returned per row read, and the list is empty
	''' when no row comes back.
	''' </summary>
	Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
													Optional ByVal NmComputador As String = "",
													Optional ByVal DsSerie As String = "",
													Optional ByVal NoTipoImpresso As Integer = 0,
													Optional ByVal NoModeloImpressora As Integer = 0) As List(Of ComputadorBO)
		Dim IComputadorDAL As IComputadorDAL = FabricaDeDados.FabricarComputadorDAL
		Dim Rst As DbDataReader = Nothing
		Dim ListaComputadorBO As New List(Of ComputadorBO)
		Try
			_BDados.AbrirConexao()
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			Rst = IComputadorDAL._consultar(_BDados, CdPessoaUsuaria, NmComputador, DsSerie, NoTipoImpresso, NoModeloImpressora)
			' Each row becomes a new ComputadorBO bound to _BDados, so the objects returned can
			' later be saved through the same database object.
			While Rst.Read = True
				Dim objeto As ComputadorBO = New ComputadorBO(_BDados)
				With objeto
					' Every column follows the same rule: DBNull becomes 0, False, String.Empty or
					' Nothing, so callers never receive DBNull in a property.
					If Not Rst("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = Rst("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = 0
					End If
					If Not Rst("Ds_Certificado") Is DBNull.Value Then
						.DsCertificado = Rst("Ds_Certificado")
					Else
						.DsCertificado = String.Empty
					End If
					If Not Rst("Ds_Serie") Is DBNull.Value Then
						.DsSerie = Rst("Ds_Serie")
					Else
						.DsSerie = String.Empty
					End If
					If Not Rst("Nm_Computador") Is DBNull.Value Then
						.NmComputador = Rst("Nm_Computador")
					Else
						.NmComputador = String.Empty
					End If
					If Not Rst("Dt_MaximaEnvioNfeOffLine") Is DBNull.Value Then
						.DtMaximaEnvioNfeOffLine = Rst("Dt_MaximaEnvioNfeOffLine")
					Else
						.DtMaximaEnvioNfeOffLine = Nothing
					End If
					If Not Rst("No_VersaoTLS") Is DBNull.Value Then
						.NoVersaoTLS = Rst("No_VersaoTLS")
					Else
						.NoVersaoTLS = 0
					End If


					If Not Rst("Ic_Sincronizado") Is DBNull.Value Then
						.IcSincronizado = Rst("Ic_Sincronizado")
					Else
						.IcSincronizado = False
					End If

					If Not Rst("Ds_PortaOuIP") Is DBNull.Value Then
						.DsPortaOuIP = Rst("Ds_PortaOuIP")
					Else
						.DsPortaOuIP = String.Empty
					End If
					If Not Rst("No_ModeloImpressora") Is DBNull.Value Then
						.NoModeloImpressora = Rst("No_ModeloImpressora")
					Else
						.NoModeloImpressora = 0
					End If
					If Not Rst("No_TipoImpresso") Is DBNull.Value Then
						.NoTipoImpresso = Rst("No_TipoImpresso")
					Else
						.NoTipoImpresso = 0
					End If
					If Not Rst("Qt_MinutoNfeOffLine") Is DBNull.Value Then
						.QtMinutoNfeOffLine = Rst("Qt_MinutoNfeOffLine")
					Else
						.QtMinutoNfeOffLine = 0
					End If
					If Not Rst("Ds_PortaSerial") Is DBNull.Value Then
						.DsPortaSerial = Rst("Ds_PortaSerial")
					Else
						.DsPortaSerial = String.Empty
					End If
					If Not Rst("Ds_CaminhoBaseGunnebo") Is DBNull.Value Then
						.DsCaminhoBaseGunnebo = Rst("Ds_CaminhoBaseGunnebo")
					Else
						.DsCaminhoBaseGunnebo = String.Empty
					End If
					If Not Rst("Ds_IPServidorGunnebo") Is DBNull.Value Then
						.DsIPServidorGunnebo = Rst("Ds_IPServidorGunnebo")
					Else
						.DsIPServidorGunnebo = String.Empty
					End If
					If Not Rst("No_PDVGunnebo") Is DBNull.Value Then
						.NoPDVGunnebo = Rst("No_PDVGunnebo")
					Else
						.NoPDVGunnebo = 0
					End If
					If Not Rst("Qt_SegundosEntrarOffLine") Is DBNull.Value Then
						.QtSegundosEntrarOffLine = Rst("Qt_SegundosEntrarOffLine")
					Else
						.QtSegundosEntrarOffLine = 0
					End If
					If Not Rst("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = Rst("No_CheckSum")
					Else
						.NoCheckSum = 0
					End If
				End With
				ListaComputadorBO.Add(objeto)
			End While
		Catch e As Exception
			Throw e
		Finally
			' The connection is closed first and the reader after it. Rst stays Nothing if the
			' permission check or the DAL call throws, which is why it is tested before Close.
			_BDados.FecharConexao()
			If Not Rst Is Nothing Then
				Rst.Close()
			End If
		End Try
		Return ListaComputadorBO
	End Function

	''' <summary>
	''' Needs at least one of CdPessoaUsuaria or NmComputador. For example, 0 with "" throws, while
	''' 0 with "CAIXA1" goes on. DsSerie may be empty. Only the first row is read; the result is
	''' Nothing when the DAL returns no row.
	''' </summary>
	Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef DsSerie As String, ByRef NmComputador As String) As ComputadorBO
		If CdPessoaUsuaria = 0 And NmComputador = String.Empty Then
			Throw New Exception("Erro na consulta da Computador, não foi informado o código para pesquisa")
		End If
		Dim IComputadorDAL As IComputadorDAL = FabricaDeDados.FabricarComputadorDAL
		Dim Rst As DbDataReader
		Dim ObjetoRetorno As ComputadorBO = Nothing
		Try
			_BDados.AbrirConexao()

			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			' The DAL's _obter takes DsSerie before NmComputador, the reverse of this method's own
			' parameter order.
			Rst = IComputadorDAL._obter(_BDados, CdPessoaUsuaria, DsSerie, NmComputador)
			If Rst.Read Then
				Dim objeto As ComputadorBO = New ComputadorBO(_BDados)
				With objeto
					If Not Rst("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = Rst("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = 0
					End If
					If Not Rst("Ds_Certificado") Is DBNull.Value Then
						.DsCertificado = Rst("Ds_Certificado")
					Else
						.DsCertificado = String.Empty
					End If
					If Not Rst("Ds_Serie") Is DBNull.Value Then
						.DsSerie = Rst("Ds_Serie")
					Else
						.DsSerie = String.Empty
					End If
					If Not Rst("Nm_Computador") Is DBNull.Value Then
						.NmComputador = Rst("Nm_Computador")
					Else
						.NmComputador = String.Empty
					End If
					If Not Rst("Dt_MaximaEnvioNfeOffLine") Is DBNull.Value Then
						.DtMaximaEnvioNfeOffLine = Rst("Dt_MaximaEnvioNfeOffLine")
					Else
						.DtMaximaEnvioNfeOffLine = Nothing
					End If
					If Not Rst("No_VersaoTLS") Is DBNull.Value Then
						.NoVersaoTLS = Rst("No_VersaoTLS")
					Else
						.NoVersaoTLS = 0
					End If

					If Not Rst("Ds_PortaOuIP") Is DBNull.Value Then
						.DsPortaOuIP = Rst("Ds_PortaOuIP")
					Else
						.DsPortaOuIP = String.Empty
					End If
					If Not Rst("No_ModeloImpressora") Is DBNull.Value Then
						.NoModeloImpressora = Rst("No_ModeloImpressora")
					Else
						.NoModeloImpressora = 0
					End If
					If Not Rst("No_TipoImpresso") Is DBNull.Value Then
						.NoTipoImpresso = Rst("No_TipoImpresso")
					Else
						.NoTipoImpresso = 0
					End If
					If Not Rst("Ic_Sincronizado") Is DBNull.Value Then
						.IcSincronizado = Rst("Ic_Sincronizado")
					Else
						.IcSincronizado = False
					End If
					If Not Rst("Qt_MinutoNfeOffLine") Is DBNull.Value Then
						.QtMinutoNfeOffLine = Rst("Qt_MinutoNfeOffLine")
					Else
						.QtMinutoNfeOffLine = 0
					End If
					If Not Rst("Ds_PortaSerial") Is DBNull.Value Then
						.DsPortaSerial = Rst("Ds_PortaSerial")
					Else
						.DsPortaSerial = String.Empty
					End If
					If Not Rst("Ds_CaminhoBaseGunnebo") Is DBNull.Value Then
						.DsCaminhoBaseGunnebo = Rst("Ds_CaminhoBaseGunnebo")
					Else
						.DsCaminhoBaseGunnebo = String.Empty
					End If
					If Not Rst("Ds_IPServidorGunnebo") Is DBNull.Value Then
						.DsIPServidorGunnebo = Rst("Ds_IPServidorGunnebo")
					Else
						.DsIPServidorGunnebo = String.Empty
					End If
					If Not Rst("No_PDVGunnebo") Is DBNull.Value Then
						.NoPDVGunnebo = Rst("No_PDVGunnebo")
					Else
						.NoPDVGunnebo = 0
					End If
					If Not Rst("Qt_SegundosEntrarOffLine") Is DBNull.Value Then
						.QtSegundosEntrarOffLine = Rst("Qt_SegundosEntrarOffLine")
					Else
						.QtSegundosEntrarOffLine = 0
					End If
					If Not Rst("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = Rst("No_CheckSum")
					Else
						.NoCheckSum = 0
					End If
				End With
				ObjetoRetorno = objeto
			End If
		Catch e As Exception
			Throw e
		Finally
			_BDados.FecharConexao()
			If Not Rst Is Nothing Then
				Rst.Close()
			End If
		End Try
		Return ObjetoRetorno
	End Function

	''' <summary>
	''' Same mapping as Consultar, but the connection is neither opened nor closed here, so the
	''' caller must already have _BDados open, for example inside its own transaction. Only the
	''' reader is closed on the way out.
	''' </summary>
	Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
													Optional ByVal NmComputador As String = "",
													Optional ByVal DsSerie As String = "",
													Optional ByVal NoTipoImpresso As Integer = 0,
													Optional ByVal NoModeloImpressora As Integer = 0) As List(Of ComputadorBO)
		Dim IComputadorDAL As IComputadorDAL = FabricaDeDados.FabricarComputadorDAL
		Dim Rst As DbDataReader = Nothing
		Dim ListaComputadorBO As New List(Of ComputadorBO)
		Try
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			Rst = IComputadorDAL._consultar(_BDados, CdPessoaUsuaria, NmComputador, DsSerie, NoTipoImpresso, NoModeloImpressora)
			While Rst.Read = True
				Dim objeto As ComputadorBO = New ComputadorBO(_BDados)
				With objeto
					If Not Rst("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = Rst("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = 0
					End If
					If Not Rst("Ds_Certificado") Is DBNull.Value Then
						.DsCertificado = Rst("Ds_Certificado")
					Else
						.DsCertificado = String.Empty
					End If
					If Not Rst("Ds_Serie") Is DBNull.Value Then
						.DsSerie = Rst("Ds_Serie")
					Else
						.DsSerie = String.Empty
					End If
					If Not Rst("Nm_Computador") Is DBNull.Value Then
						.NmComputador = Rst("Nm_Computador")
					Else
						.NmComputador = String.Empty
					End If
					If Not Rst("Dt_MaximaEnvioNfeOffLine") Is DBNull.Value Then
						.DtMaximaEnvioNfeOffLine = Rst("Dt_MaximaEnvioNfeOffLine")
					Else
						.DtMaximaEnvioNfeOffLine = Nothing
					End If
					If Not Rst("No_VersaoTLS") Is DBNull.Value Then
						.NoVersaoTLS = Rst("No_VersaoTLS")
					Else
						.NoVersaoTLS = 0
					End If

					If Not Rst("Ds_PortaOuIP") Is DBNull.Value Then
						.DsPortaOuIP = Rst("Ds_PortaOuIP")
					Else
						.DsPortaOuIP = String.Empty
					End If
					If Not Rst("No_ModeloImpressora") Is DBNull.Value Then
						.NoModeloImpressora = Rst("No_ModeloImpressora")
					Else
						.NoModeloImpressora = 0
					End If

					If Not Rst("No_TipoImpresso") Is DBNull.Value Then
						.NoTipoImpresso = Rst("No_TipoImpresso")
					Else
						.NoTipoImpresso = 0
					End If
					If Not Rst("Ic_Sincronizado") Is DBNull.Value Then
						.IcSincronizado = Rst("Ic_Sincronizado")
					Else
						.IcSincronizado = False
					End If

					If Not Rst("Qt_MinutoNfeOffLine") Is DBNull.Value Then
						.QtMinutoNfeOffLine = Rst("Qt_MinutoNfeOffLine")
					Else
						.QtMinutoNfeOffLine = 0
					End If
					If Not Rst("Ds_PortaSerial") Is DBNull.Value Then
						.DsPortaSerial = Rst("Ds_PortaSerial")
					Else
						.DsPortaSerial = String.Empty
					End If
					If Not Rst("Ds_CaminhoBaseGunnebo") Is DBNull.Value Then
						.DsCaminhoBaseGunnebo = Rst("Ds_CaminhoBaseGunnebo")
					Else
						.DsCaminhoBaseGunnebo = String.Empty
					End If
					If Not Rst("Ds_IPServidorGunnebo") Is DBNull.Value Then
						.DsIPServidorGunnebo = Rst("Ds_IPServidorGunnebo")
					Else
						.DsIPServidorGunnebo = String.Empty
					End If
					If Not Rst("No_PDVGunnebo") Is DBNull.Value Then
						.NoPDVGunnebo = Rst("No_PDVGunnebo")
					Else
						.NoPDVGunnebo = 0
					End If
					If Not Rst("Qt_SegundosEntrarOffLine") Is DBNull.Value Then
						.QtSegundosEntrarOffLine = Rst("Qt_SegundosEntrarOffLine")
					Else
						.QtSegundosEntrarOffLine = 0
					End If
					If Not Rst("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = Rst("No_CheckSum")
					Else
						.NoCheckSum = 0
					End If
				End With
				ListaComputadorBO.Add(objeto)
			End While
		Catch e As Exception
			Throw e
		Finally
			If Not Rst Is Nothing Then
				Rst.Close()
			End If
		End Try
		Return ListaComputadorBO
	End Function

	''' <summary>
	''' Same check and mapping as Obter, without touching the connection. The caller owns opening
	''' and closing _BDados, and this method closes only the reader.
	''' </summary>
	Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef DsSerie As String, ByRef NmComputador As String) As ComputadorBO
		If CdPessoaUsuaria = 0 And NmComputador = String.Empty Then
			Throw New Exception("Erro na consulta da Computador, não foi informado o código para pesquisa")
		End If
		Dim IComputadorDAL As IComputadorDAL = FabricaDeDados.FabricarComputadorDAL
		Dim Rst As DbDataReader = Nothing
		Dim ObjetoRetorno As ComputadorBO = Nothing
		Try
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			Rst = IComputadorDAL._obter(_BDados, CdPessoaUsuaria, DsSerie, NmComputador)
			If Rst.Read Then
				Dim objeto As ComputadorBO = New ComputadorBO(_BDados)
				With objeto
					If Not Rst("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = Rst("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = 0
					End If
					If Not Rst("Ds_Certificado") Is DBNull.Value Then
						.DsCertificado = Rst("Ds_Certificado")
					Else
						.DsCertificado = String.Empty
					End If
					If Not Rst("Ds_Serie") Is DBNull.Value Then
						.DsSerie = Rst("Ds_Serie")
					Else
						.DsSerie = String.Empty
					End If
					If Not Rst("Nm_Computador") Is DBNull.Value Then
						.NmComputador = Rst("Nm_Computador")
					Else
						.NmComputador = String.Empty
					End If
					If Not Rst("Dt_MaximaEnvioNfeOffLine") Is DBNull.Value Then
						.DtMaximaEnvioNfeOffLine = Rst("Dt_MaximaEnvioNfeOffLine")
					Else
						.DtMaximaEnvioNfeOffLine = Nothing
					End If
					If Not Rst("No_VersaoTLS") Is DBNull.Value Then
						.NoVersaoTLS = Rst("No_VersaoTLS")
					Else
						.NoVersaoTLS = 0
					End If
					If Not Rst("Ic_Sincronizado") Is DBNull.Value Then
						.IcSincronizado = Rst("Ic_Sincronizado")
					Else
						.IcSincronizado = False
					End If

					If Not Rst("Ds_PortaOuIP") Is DBNull.Value Then
						.DsPortaOuIP = Rst("Ds_PortaOuIP")
					Else
						.DsPortaOuIP = String.Empty
					End If
					If Not Rst("No_ModeloImpressora") Is DBNull.Value Then
						.NoModeloImpressora = Rst("No_ModeloImpressora")
					Else
						.NoModeloImpressora = 0
					End If


					If Not Rst("No_TipoImpresso") Is DBNull.Value Then
						.NoTipoImpresso = Rst("No_TipoImpresso")
					Else
						.NoTipoImpresso = 0
					End If
					If Not Rst("Qt_MinutoNfeOffLine") Is DBNull.Value Then
						.QtMinutoNfeOffLine = Rst("Qt_MinutoNfeOffLine")
					Else
						.QtMinutoNfeOffLine = 0
					End If

					If Not Rst("Ds_PortaSerial") Is DBNull.Value Then
						.DsPortaSerial = Rst("Ds_PortaSerial")
					Else
						.DsPortaSerial = String.Empty
					End If
					If Not Rst("Ds_CaminhoBaseGunnebo") Is DBNull.Value Then
						.DsCaminhoBaseGunnebo = Rst("Ds_CaminhoBaseGunnebo")
					Else
						.DsCaminhoBaseGunnebo = String.Empty
					End If
					If Not Rst("Ds_IPServidorGunnebo") Is DBNull.Value Then
						.DsIPServidorGunnebo = Rst("Ds_IPServidorGunnebo")
					Else
						.DsIPServidorGunnebo = String.Empty
					End If
					If Not Rst("No_PDVGunnebo") Is DBNull.Value Then
						.NoPDVGunnebo = Rst("No_PDVGunnebo")
					Else
						.NoPDVGunnebo = 0
					End If
					If Not Rst("Qt_SegundosEntrarOffLine") Is DBNull.Value Then
						.QtSegundosEntrarOffLine = Rst("Qt_SegundosEntrarOffLine")
					Else
						.QtSegundosEntrarOffLine = 0
					End If
					If Not Rst("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = Rst("No_CheckSum")
					Else
						.NoCheckSum = 0
					End If
				End With
				ObjetoRetorno = objeto
			End If
		Catch e As Exception
			Throw e
		Finally
			If Not Rst Is Nothing Then
				Rst.Close()
			End If
		End Try
		Return ObjetoRetorno
	End Function

	''' <summary>
	''' The permission check runs on its own short-lived connection, which is then closed. The
	''' connection is reopened inside the new scope so that it is opened while the ambient
	''' transaction exists. RequiresNew gives a separate transaction even when an outer scope is
	''' active. Complete is reached only after every item is processed, so an exception in any item
	''' leaves the scope without Complete and rolls the whole batch back.
	''' </summary>
	Public Sub Salvar(ByRef ComputadorBO As List(Of ComputadorBO))
	
		Try
			_BDados.AbrirConexao()
			If _acessoPermitido("Alterar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If
			_BDados.FecharConexao()
			Using transacao As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
				_BDados.AbrirConexao()
				For Each obj As ComputadorBO In ComputadorBO
					' Items whose FoiAtualizado is False are skipped. A list with no updated items
					' still completes an empty transaction.
					If obj.FoiAtualizado Then
						' The object is bound to this instance's BancoDeDados before _salvar, so
						' the write goes through the connection opened inside the scope.
						obj.DefinirBDados(_BDados)
						obj._salvar()
					End If
				Next
				transacao.Complete()
			End Using
		Catch e As Exception
			Throw e
		Finally
			_BDados.FecharConexao()
		End Try

	End Sub

	''' <summary>
	''' Single-object variant: the object is saved unconditionally, with no FoiAtualizado test,
	''' inside its own RequiresNew transaction.
	''' </summary>
	Public Sub Salvar(ByRef ComputadorBO As ComputadorBO)
		
		Try
			_BDados.AbrirConexao()
			If _acessoPermitido("Alterar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If
			_BDados.FecharConexao()
			Using transacao As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
				_BDados.AbrirConexao()
				ComputadorBO.DefinirBDados(_BDados)
				ComputadorBO._salvar()
				transacao.Complete()
			End Using
		Catch e As Exception
			Throw e
		Finally
			_BDados.FecharConexao()
		End Try

	End Sub


	''' <summary>
	''' The connection is opened only for the "Incluir" permission check. Finally closes it even
	''' after the Return, so the new ComputadorBO is handed back bound to a BancoDeDados whose
	''' connection is closed.
	''' </summary>
	Public Function Novo() As ComputadorBO
		Try
			_BDados.AbrirConexao()
			If _acessoPermitido("Incluir") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If
			Return New ComputadorBO(_BDados)
           Catch e As Exception
               Throw e
           Finally
               _BDados.FecharConexao()
           End Try
       End Function

	''' <summary>
	''' Runs _incluir on an open connection but outside any TransactionScope, and returns the
	''' Integer that _incluir produces unchanged.
	''' </summary>
	Public Function Incluir(ByRef Computador As ComputadorBO) As Integer
           Try
               _BDados.AbrirConexao()
               If _acessoPermitido("Incluir") = False Then
                   Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
               End If
               Computador.DefinirBDados(_BDados)
			Return Computador._incluir
		Catch e As Exception
			Throw e
		Finally
			_BDados.FecharConexao()
		End Try
      
	End Function

	''' <summary>
	''' Updates through _alterar under the "Alterar" permission. No TransactionScope is created, so
	''' the update is not wrapped in a transaction here.
	''' </summary>
	Public Sub Alterar(ByRef Computador As ComputadorBO)
		
		Try
			_BDados.AbrirConexao()
			If _acessoPermitido("Alterar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If
			Computador.DefinirBDados(_BDados)
			Computador._alterar()
		Catch e As Exception
			Throw e
		Finally
			_BDados.FecharConexao()
		End Try
	
	End Sub


	''' <summary>
	''' Deletes every object in the list, with no FoiAtualizado filter, inside one RequiresNew
	''' transaction. If any _excluir throws before Complete, all deletions in the batch roll back.
	''' As in Salvar, the connection is closed after the permission check and reopened inside the
	''' scope.
	''' </summary>
	Public Sub Excluir(ByRef ComputadorBO As List(Of ComputadorBO), Optional ByVal IcSincronizando As Boolean = False)
	
		Try
			_BDados.AbrirConexao()
			If _acessoPermitido("Excluir") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If
			_BDados.FecharConexao()
			Using transacao As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
				_BDados.AbrirConexao()
				For Each obj As ComputadorBO In ComputadorBO
                       obj.DefinirBDados(_BDados)
                       obj._excluir()
				Next
				transacao.Complete()
			End Using
		Catch e As Exception
			Throw e
		Finally
			_BDados.FecharConexao()
		End Try
   
	End Sub

	''' <summary>
	''' Single-object delete with the same permission check, close and reopen sequence as the list
	''' version.
	''' </summary>
	Public Sub Excluir(ByRef ComputadorBO As ComputadorBO, Optional ByVal IcSincronizando As Boolean = False)
	
		Try
			_BDados.AbrirConexao()
			If _acessoPermitido("Excluir") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If
			_BDados.FecharConexao()
			Using transacao As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
				_BDados.AbrirConexao()
				ComputadorBO.DefinirBDados(_BDados)
				ComputadorBO._excluir()
				transacao.Complete()
			End Using
		Catch e As Exception
			Throw e
		Finally
			_BDados.FecharConexao()
		End Try
	
	End Sub
#End Region
	''' <summary>
	''' Loads the user through Contexto with the current UsuarioVO and BancoDeDados, then decides by
	''' method name. "Consultar", "Incluir", "Alterar", "Excluir" and "Imprimir" each return True,
	''' and any other name throws. For example, "Imprimir" yields True, while "Exportar" throws
	''' ErroGenericoException with that name in the message. Every public caller opens the
	''' connection before calling it.
	''' </summary>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
		Dim icAcessoPermitido As Boolean = False
		Dim objUsuarioBO As UsuarioBO
		objUsuarioBO = Contexto._obterUsuario(_usuarioVO, _BDados)
		Select Case dsMetodo

			Case "Consultar"
				icAcessoPermitido = True

			Case "Incluir"
				icAcessoPermitido = True
			Case "Alterar"
				icAcessoPermitido = True
			Case "Excluir"
				icAcessoPermitido = True
			Case "Imprimir"
				icAcessoPermitido = True
			Case Else
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
		End Select


		Return icAcessoPermitido
	End Function
	''' <summary>
	''' Stricter than Obter: all three keys are required, because of Or. For example,
	''' CdPessoaUsuaria 5, NmComputador "CAIXA1" and DsSerie "" throws. Only a subset of the columns
	''' is mapped, so the other properties keep whatever value a new ComputadorBO starts with.
	''' </summary>
	Public Function ObterComputador(ByRef CdPessoaUsuaria As Int32, ByRef NmComputador As String, ByRef DsSerie As String) As ComputadorBO
		If CdPessoaUsuaria = 0 Or DsSerie = String.Empty Or NmComputador = String.Empty Then
			Throw New Exception("Erro na consulta da Computador, não foi informado o código para pesquisa")
		End If
		Dim IComputadorDAL As IComputadorDAL = FabricaDeDados.FabricarComputadorDAL
		Dim Rst As DbDataReader
		Dim ObjetoRetorno As ComputadorBO = Nothing
		Try
			_BDados.AbrirConexao()

			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			' Arguments are reordered here to match the DAL signature (code, serie, name), even
			' though this method receives the name before the serie.
			Rst = IComputadorDAL._obter(_BDados, CdPessoaUsuaria, DsSerie, NmComputador)
			If Rst.Read Then
				Dim objeto As ComputadorBO = New ComputadorBO(_BDados)
				With objeto
					If Not Rst("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = Rst("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = 0
					End If
					If Not Rst("Ds_Certificado") Is DBNull.Value Then
						.DsCertificado = Rst("Ds_Certificado")
					Else
						.DsCertificado = String.Empty
					End If
					If Not Rst("Ds_Serie") Is DBNull.Value Then
						.DsSerie = Rst("Ds_Serie")
					Else
						.DsSerie = String.Empty
					End If
					If Not Rst("Ds_PortaOuIP") Is DBNull.Value Then
						.DsPortaOuIP = Rst("Ds_PortaOuIP")
					Else
						.DsPortaOuIP = String.Empty
					End If
					If Not Rst("No_ModeloImpressora") Is DBNull.Value Then
						.NoModeloImpressora = Rst("No_ModeloImpressora")
					Else
						.NoModeloImpressora = 0
					End If
					If Not Rst("Nm_Computador") Is DBNull.Value Then
						.NmComputador = Rst("Nm_Computador")
					Else
						.NmComputador = String.Empty
					End If
					If Not Rst("Ic_Sincronizado") Is DBNull.Value Then
						.IcSincronizado = Rst("Ic_Sincronizado")
					Else
						.IcSincronizado = False
					End If
					If Not Rst("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = Rst("No_CheckSum")
					Else
						.NoCheckSum = 0
					End If
				End With
				ObjetoRetorno = objeto
			End If
		Catch e As Exception
			' As in Consultar, the reader is tested for Nothing because an exception can be thrown
			' before the DAL call assigns it.
			Throw e
		Finally
			_BDados.FecharConexao()
			If Not Rst Is Nothing Then
				Rst.Close()
			End If
		End Try
		Return ObjetoRetorno

	End Function

	''' <summary>
	''' Asks the DAL for the limit date of this computer and compares it with the emission date.
	''' This method neither opens nor closes _BDados and does no permission check, unlike the other
	''' public methods, so the caller must provide an open connection.
	''' </summary>
	Public Function VerificarSeComputadorVaiFazerNotaOnLineOuOffLine(ByVal CdPessoaUsuaria As Integer, ByVal NmComputador As String, ByVal DsSerie As String, ByVal DtEmissaoNF As Date) As Boolean
		If CdPessoaUsuaria = 0 Then
			Throw New Exception("Erro na consulta VerificarSeComputadorVaiFazerNotaOnLineOuOffLine não foi informado CdPessoaUsuaria para pesquisa")
		End If
		If NmComputador = String.Empty Then
			Throw New Exception("Erro na consulta VerificarSeComputadorVaiFazerNotaOnLineOuOffLine não foi informado NmComputador para pesquisa")
		End If
		If DsSerie = String.Empty Then
			Throw New Exception("Erro na consulta VerificarSeComputadorVaiFazerNotaOnLineOuOffLine não foi informado DsSerie para pesquisa")
		End If
		' For a Date, comparing with Nothing compares with the default value 01/01/0001 00:00:00,
		' so only that exact date is rejected.
		If DtEmissaoNF = Nothing Then
			Throw New Exception("Erro na consulta VerificarSeComputadorVaiFazerNotaOnLineOuOffLine não foi informado DtEnvioDaNotaFical para pesquisa")
		End If
		Dim IComputadorDAL As IComputadorDAL = FabricaDeDados.FabricarComputadorDAL

		Dim DtLimiteParaFazerNotaOnLine As Date = IComputadorDAL._verificarSeComputadorVaiFazerNotaOffLine(_BDados, CdPessoaUsuaria, NmComputador, DsSerie)
		' The comparison is strict. For example, with a limit of 10:00, an emission at 10:00
		' returns False, while one at 10:05 goes on to the internet check.
		If DtEmissaoNF > DtLimiteParaFazerNotaOnLine Then
			' Returns True only when the emission is past the limit and a connection to the
			' internet exists. Past the limit without internet, the computer is first switched to
			' offline emission and then False is returned.
			If Comum.Computador.ExisteConexaoInternet = True Then
				Return True
			Else
				' The offline switch runs on the connection the caller already opened, using the
				' Friend variant that does no open or close of its own.
				Me._colocarEmissaoNfceEmOffLine(CdPessoaUsuaria, NmComputador, DsSerie)
				Return False
			End If
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Public wrapper that opens the connection, switches the computer to offline emission through
	''' the Friend variant, and always closes the connection, with no permission check.
	''' </summary>
	Public Sub ColocarEmissaoNfceEmOffLine(CdPessoaUsuaria As Integer, NmComputador As String, DsSerie As String)
		Try
			_BDados.AbrirConexao()
			_colocarEmissaoNfceEmOffLine(CdPessoaUsuaria, NmComputador, DsSerie)

		Catch e As Exception
			Throw e
		Finally
			_BDados.FecharConexao()
		End Try


	End Sub
	''' <summary>
	''' Public wrapper for switching back to online emission. It follows the same open, delegate and
	''' close pattern, also without a permission check.
	''' </summary>
	Public Sub ColocarEmissaoNfceEmOnLine(CdPessoaUsuaria As Integer, NmComputador As String, DsSerie As String)
		Try
			_BDados.AbrirConexao()
			_colocarEmissaoNfceEmOnLine(CdPessoaUsuaria, NmComputador, DsSerie)

		Catch e As Exception
			Throw e
		Finally
			_BDados.FecharConexao()
		End Try


	End Sub

	''' <summary>
	''' Returns the value from the DAL unchanged. The local starts at 0, but an exception is
	''' rethrown rather than returning that 0.
	''' </summary>
	Public Function ObterTempoParaEntrarOffLine(ByRef CdPessoaUsuaria As Int32, ByRef NmComputador As String, ByRef DsSerie As String) As Integer
		Dim NoSegundoParaFicarAguardando As Integer = 0
		Try
			_BDados.AbrirConexao()
			NoSegundoParaFicarAguardando = _obterTempoParaEntrarOffLine(CdPessoaUsuaria, NmComputador, DsSerie)

		Catch e As Exception
			Throw e
		Finally
			_BDados.FecharConexao()
		End Try
		Return NoSegundoParaFicarAguardando
	End Function

	''' <summary>
	''' Friend variants below pass _BDados directly to the DAL, so they depend on the caller having
	''' opened the connection. They also skip the permission check.
	''' </summary>
	Friend Sub _colocarEmissaoNfceEmOffLine(CdPessoaUsuaria As Integer, NmComputador As String, DsSerie As String)
		Dim IComputadorDAL As IComputadorDAL = FabricaDeDados.FabricarComputadorDAL
		IComputadorDAL._colocarEmissaoNfceEmOffLine(_BDados, CdPessoaUsuaria, NmComputador, DsSerie)
	End Sub

	Friend Sub _colocarEmissaoNfceEmOnLine(CdPessoaUsuaria As Integer, NmComputador As String, DsSerie As String)
		Dim IComputadorDAL As IComputadorDAL = FabricaDeDados.FabricarComputadorDAL
		IComputadorDAL._colocarEmissaoNfceEmOnLine(_BDados, CdPessoaUsuaria, NmComputador, DsSerie)
	End Sub

	''' <summary>
	''' Returns exactly what the DAL's _ObterTempoParaEntrarOffLine returns for this computer, with
	''' no default applied here.
	''' </summary>
	Friend Function _obterTempoParaEntrarOffLine(CdPessoaUsuaria As Integer, NmComputador As String, DsSerie As String) As Integer
		Dim IComputadorDAL As IComputadorDAL = FabricaDeDados.FabricarComputadorDAL
		Return IComputadorDAL._ObterTempoParaEntrarOffLine(_BDados, CdPessoaUsuaria, NmComputador, DsSerie)

	End Function
End Class
