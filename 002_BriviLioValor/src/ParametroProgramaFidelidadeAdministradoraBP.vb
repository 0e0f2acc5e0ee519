' Business layer for parameter records keyed by a user-person code and a
' loyalty-program-administrator code. It reads them through a DAL from FabricaDeDados and writes
' them through the business objects' own _salvar, _incluir, _alterar and _excluir methods. Every
' operation shares one BancoDeDados held by the instance. Each public method opens that
' connection, runs _acessoPermitido, does its work and closes the connection in a Finally block.
' The Friend _consultar and _obter skip the open and close, so a caller that shares its connection
' through the Friend constructor must already have it open. Public batch and save/delete methods
' run their writes inside a new TransactionScope, so a failure on any item undoes the whole call.
Imports BriviLio.Valor.Comum
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Controlador

Public Class ParametroProgramaFidelidadeAdministradoraBP

	''' <summary>
	''' Connection shared by every method and handed to each business object through its constructor
	''' or DefinirBDados. It stays Nothing when the module passed to the public constructor matches
	''' none of the listed cases, and then the first AbrirConexao call fails.
	''' </summary>
	Private _BDados As BancoDeDados
	''' <summary>
	''' Passed to Contexto._obterUsuario on every access check, together with the shared connection.
	''' </summary>
	Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

	Public Sub New()
		' Always throws, so an instance can only be built from a module and a user, or from an
		' existing connection.
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParametroProgramaFidelidadeAdministradoraBP sem informar o módulo do Sistema")
	End Sub
	Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
		' Each listed module creates a BancoDeDados for that same module, with an empty second
		' argument. Any other enumeration value leaves _BDados unset.
		Select Case NoModuloSistema
			Case Comum.Enumerador.ModuloSistema.ValorPosSitef
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorPosSitef, "")
			Case Comum.Enumerador.ModuloSistema.DFe
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DFe, "")
			Case Comum.Enumerador.ModuloSistema.Pdv
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Pdv, "")
			Case Comum.Enumerador.ModuloSistema.WebService
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.WebService, "")
			Case Comum.Enumerador.ModuloSistema.SAT
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SAT, "")
			Case Comum.Enumerador.ModuloSistema.SintegraServer
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SintegraServer, "")
			Case Comum.Enumerador.ModuloSistema.PafDFe
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PafDFe, "")
			Case Comum.Enumerador.ModuloSistema.ValorFidelidadeCliente
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorFidelidadeCliente, "")
			Case Comum.Enumerador.ModuloSistema.SPEDFiscal
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SPEDFiscal, "")
			Case Comum.Enumerador.ModuloSistema.SerialDFe
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SerialDFe, "")
			Case Comum.Enumerador.ModuloSistema.FidelidadePetrobras
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FidelidadePetrobras, "")
		End Select
		Me._usuarioVO = UsuarioVO
	End Sub
	''' <summary>
	''' Reuses a connection owned by another object in the assembly instead of creating one. This is
	''' the pairing the Friend _consultar and _obter expect, since neither opens nor closes the
	''' connection.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
		Me._BDados = BDados
		Me._usuarioVO = UsuarioVO
	End Sub

	Public ReadOnly Property BDados As BancoDeDados
		Get
			Return Me._BDados
		End Get
	End Property
	Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
		Get
			Return Me._usuarioVO
		End Get
	End Property


	Public Event AndamentoParametroProgramaFidelidadeAdministradora(DsAndamento As String)

	#Region "CRUD"
	''' <summary>
	''' Both filters default to 0. The DAL's _consultar decides how a 0 filter narrows the query.
	''' The result is a new list, empty when no row comes back, and never Nothing.
	''' </summary>
	Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProgramaFidelidadeAdministradora As Integer = 0) As List(Of ParametroProgramaFidelidadeAdministradoraBO)

		Dim dal As IParametroProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarParametroProgramaFidelidadeAdministradoraDAL
		Dim dr As DbDataReader = Nothing
		Dim lista As New List(Of ParametroProgramaFidelidadeAdministradoraBO)

		Try

			' The connection is opened before the access check because _acessoPermitido loads the
			' user through Contexto using this same connection.
			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			dr = dal._consultar(BDados, CdPessoaUsuaria, CdProgramaFidelidadeAdministradora)

			' Every row becomes its own business object bound to the shared connection, so later
			' _salvar or _excluir calls on it use this instance's database.
			While dr.Read()

				Dim BO As New ParametroProgramaFidelidadeAdministradoraBO(BDados)
				With BO
					' For a DBNull column, assigning Nothing gives the property its type's default
					' value. Only No_BDFezAtualizacao (-1) and No_CheckSum (empty string) get
					' explicit fallbacks further down.
					If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = Nothing
					End If
					If Not dr("Cd_ProgramaFidelidadeAdministradora") Is DBNull.Value Then
						.CdProgramaFidelidadeAdministradora = dr.Item("Cd_ProgramaFidelidadeAdministradora")
					Else
						.CdProgramaFidelidadeAdministradora = Nothing
					End If
					If Not dr("Ic_AceitoEmRecebimentoCartaoPOS") Is DBNull.Value Then
						.IcAceitoEmRecebimentoCartaoPOS = dr.Item("Ic_AceitoEmRecebimentoCartaoPOS")
					Else
						.IcAceitoEmRecebimentoCartaoPOS = Nothing
					End If
					If Not dr("Ic_AceitoEmRecebimentoCartaoTEF") Is DBNull.Value Then
						.IcAceitoEmRecebimentoCartaoTEF = dr.Item("Ic_AceitoEmRecebimentoCartaoTEF")
					Else
						.IcAceitoEmRecebimentoCartaoTEF = Nothing
					End If
					If Not dr("Ic_AceitoEmRecebimentoCheque") Is DBNull.Value Then
						.IcAceitoEmRecebimentoCheque = dr.Item("Ic_AceitoEmRecebimentoCheque")
					Else
						.IcAceitoEmRecebimentoCheque = Nothing
					End If
					If Not dr("Ic_AceitoEmRecebimentoDinheiro") Is DBNull.Value Then
						.IcAceitoEmRecebimentoDinheiro = dr.Item("Ic_AceitoEmRecebimentoDinheiro")
					Else
						.IcAceitoEmRecebimentoDinheiro = Nothing
					End If
					If Not dr("No_RegraAcumulo") Is DBNull.Value Then
						.NoRegraAcumulo = dr.Item("No_RegraAcumulo")
					Else
						.NoRegraAcumulo = Nothing
					End If
					If Not dr("Ic_Sincronizado") Is DBNull.Value Then
						.IcSincronizado = dr.Item("Ic_Sincronizado")
					Else
						.IcSincronizado = Nothing
					End If
					If Not dr("No_BDFezAtualizacao") Is DBNull.Value Then
						.NoBDFezAtualizacao = dr.Item("No_BDFezAtualizacao")
					Else
						' A null No_BDFezAtualizacao becomes -1 rather than 0, so it stays
						' distinguishable from a stored 0.
						.NoBDFezAtualizacao = -1
					End If
					If Not dr("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = dr.Item("No_CheckSum")
					Else
						.NoCheckSum = String.Empty
					End If

				End With

				lista.Add(BO)

			End While

		Catch ex As Exception
			Throw ex
		Finally
			' Runs whether reading succeeded or threw. It closes the connection and then the
			' reader, if one was obtained.
			Me.BDados.FecharConexao()

			If dr IsNot Nothing Then dr.Close()
		End Try

		Return lista
	End Function
	''' <summary>
	''' Looks up one record by both keys. The codes are ByRef but never modified here. It returns
	''' Nothing when the DAL yields no row.
	''' </summary>
	Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) As ParametroProgramaFidelidadeAdministradoraBO
		' Comparing an Integer to Nothing compares it to 0, and And requires both to be 0 before
		' throwing. For example, Obter(5, 0) proceeds to the DAL, while Obter(0, 0) throws before
		' any connection is opened.
		If CdPessoaUsuaria = Nothing And CdProgramaFidelidadeAdministradora = Nothing Then
			Throw New Exception("Erro na consulta da ParametroProgramaFidelidadeAdministradora, não foi informado o código para pesquisa")
		End If

		Dim dal As IParametroProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarParametroProgramaFidelidadeAdministradoraDAL
		Dim dr As DbDataReader = Nothing
		Dim Obj As ParametroProgramaFidelidadeAdministradoraBO = Nothing

		Try

			Me.BDados.AbrirConexao()
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			dr = dal._obter(BDados, CdPessoaUsuaria, CdProgramaFidelidadeAdministradora)

			' Only the first row is mapped. Any further rows the reader holds are ignored.
			If dr.Read() Then
				Dim BO As New ParametroProgramaFidelidadeAdministradoraBO(BDados)
				With BO
					If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = Nothing
					End If
					If Not dr("Cd_ProgramaFidelidadeAdministradora") Is DBNull.Value Then
						.CdProgramaFidelidadeAdministradora = dr.Item("Cd_ProgramaFidelidadeAdministradora")
					Else
						.CdProgramaFidelidadeAdministradora = Nothing
					End If
					If Not dr("Ic_AceitoEmRecebimentoCartaoPOS") Is DBNull.Value Then
						.IcAceitoEmRecebimentoCartaoPOS = dr.Item("Ic_AceitoEmRecebimentoCartaoPOS")
					Else
						.IcAceitoEmRecebimentoCartaoPOS = Nothing
					End If
					If Not dr("Ic_AceitoEmRecebimentoCartaoTEF") Is DBNull.Value Then
						.IcAceitoEmRecebimentoCartaoTEF = dr.Item("Ic_AceitoEmRecebimentoCartaoTEF")
					Else
						.IcAceitoEmRecebimentoCartaoTEF = Nothing
					End If
					If Not dr("Ic_AceitoEmRecebimentoCheque") Is DBNull.Value Then
						.IcAceitoEmRecebimentoCheque = dr.Item("Ic_AceitoEmRecebimentoCheque")
					Else
						.IcAceitoEmRecebimentoCheque = Nothing
					End If
					If Not dr("Ic_AceitoEmRecebimentoDinheiro") Is DBNull.Value Then
						.IcAceitoEmRecebimentoDinheiro = dr.Item("Ic_AceitoEmRecebimentoDinheiro")
					Else
						.IcAceitoEmRecebimentoDinheiro = Nothing
					End If
					If Not dr("No_RegraAcumulo") Is DBNull.Value Then
						.NoRegraAcumulo = dr.Item("No_RegraAcumulo")
					Else
						.NoRegraAcumulo = Nothing
					End If
					If Not dr("Ic_Sincronizado") Is DBNull.Value Then
						.IcSincronizado = dr.Item("Ic_Sincronizado")
					Else
						.IcSincronizado = Nothing
					End If
					If Not dr("No_BDFezAtualizacao") Is DBNull.Value Then
						.NoBDFezAtualizacao = dr.Item("No_BDFezAtualizacao")
					Else
						.NoBDFezAtualizacao = -1
					End If
					If Not dr("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = dr.Item("No_CheckSum")
					Else
						.NoCheckSum = String.Empty
					End If

				End With

				Obj = BO

			End If

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()

			If dr IsNot Nothing Then dr.Close()
		End Try

		Return Obj
	End Function
	#End Region
	#Region "Membros CRUD interno"


	''' <summary>
	''' Same mapping as Consultar, but it never opens or closes the connection, only the reader.
	''' BDados must already be open, for example by a caller that built this instance with the
	''' Friend constructor.
	''' </summary>
	Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProgramaFidelidadeAdministradora As Integer = 0) As List(Of ParametroProgramaFidelidadeAdministradoraBO)

		Dim dal As IParametroProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarParametroProgramaFidelidadeAdministradoraDAL
		Dim dr As DbDataReader = Nothing
		Dim lista As New List(Of ParametroProgramaFidelidadeAdministradoraBO)

		Try

			' The access check still runs here, so Contexto._obterUsuario is executed on the
			' caller's already-open connection.
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			dr = dal._consultar(BDados, CdPessoaUsuaria, CdProgramaFidelidadeAdministradora)

			While dr.Read()

				Dim BO As New ParametroProgramaFidelidadeAdministradoraBO(BDados)
				With BO
					If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = Nothing
					End If
					If Not dr("Cd_ProgramaFidelidadeAdministradora") Is DBNull.Value Then
						.CdProgramaFidelidadeAdministradora = dr.Item("Cd_ProgramaFidelidadeAdministradora")
					Else
						.CdProgramaFidelidadeAdministradora = Nothing
					End If
					If Not dr("Ic_AceitoEmRecebimentoCartaoPOS") Is DBNull.Value Then
						.IcAceitoEmRecebimentoCartaoPOS = dr.Item("Ic_AceitoEmRecebimentoCartaoPOS")
					Else
						.IcAceitoEmRecebimentoCartaoPOS = Nothing
					End If
					If Not dr("Ic_AceitoEmRecebimentoCartaoTEF") Is DBNull.Value Then
						.IcAceitoEmRecebimentoCartaoTEF = dr.Item("Ic_AceitoEmRecebimentoCartaoTEF")
					Else
						.IcAceitoEmRecebimentoCartaoTEF = Nothing
					End If
					If Not dr("Ic_AceitoEmRecebimentoCheque") Is DBNull.Value Then
						.IcAceitoEmRecebimentoCheque = dr.Item("Ic_AceitoEmRecebimentoCheque")
					Else
						.IcAceitoEmRecebimentoCheque = Nothing
					End If
					If Not dr("Ic_AceitoEmRecebimentoDinheiro") Is DBNull.Value Then
						.IcAceitoEmRecebimentoDinheiro = dr.Item("Ic_AceitoEmRecebimentoDinheiro")
					Else
						.IcAceitoEmRecebimentoDinheiro = Nothing
					End If
					If Not dr("No_RegraAcumulo") Is DBNull.Value Then
						.NoRegraAcumulo = dr.Item("No_RegraAcumulo")
					Else
						.NoRegraAcumulo = Nothing
					End If
					If Not dr("Ic_Sincronizado") Is DBNull.Value Then
						.IcSincronizado = dr.Item("Ic_Sincronizado")
					Else
						.IcSincronizado = Nothing
					End If
					If Not dr("No_BDFezAtualizacao") Is DBNull.Value Then
						.NoBDFezAtualizacao = dr.Item("No_BDFezAtualizacao")
					Else
						.NoBDFezAtualizacao = -1
					End If
					If Not dr("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = dr.Item("No_CheckSum")
					Else
						.NoCheckSum = String.Empty
					End If

				End With

				lista.Add(BO)

			End While

		Catch ex As Exception
			Throw ex
		Finally

			If dr IsNot Nothing Then dr.Close()
		End Try

		Return lista
	End Function
	''' <summary>
	''' Same guard and single-row mapping as Obter, but it relies on the caller having opened BDados
	''' and closes only the reader.
	''' </summary>
	Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) As ParametroProgramaFidelidadeAdministradoraBO
		If CdPessoaUsuaria = Nothing And CdProgramaFidelidadeAdministradora = Nothing Then
			Throw New Exception("Erro na consulta da ParametroProgramaFidelidadeAdministradora, não foi informado o código para pesquisa")
		End If

		Dim dal As IParametroProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarParametroProgramaFidelidadeAdministradoraDAL
		Dim dr As DbDataReader = Nothing
		Dim Obj As ParametroProgramaFidelidadeAdministradoraBO = Nothing

		Try

			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			dr = dal._obter(BDados, CdPessoaUsuaria, CdProgramaFidelidadeAdministradora)

			If dr.Read() Then
				Dim BO As New ParametroProgramaFidelidadeAdministradoraBO(BDados)
				With BO
					If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = Nothing
					End If
					If Not dr("Cd_ProgramaFidelidadeAdministradora") Is DBNull.Value Then
						.CdProgramaFidelidadeAdministradora = dr.Item("Cd_ProgramaFidelidadeAdministradora")
					Else
						.CdProgramaFidelidadeAdministradora = Nothing
					End If
					If Not dr("Ic_AceitoEmRecebimentoCartaoPOS") Is DBNull.Value Then
						.IcAceitoEmRecebimentoCartaoPOS = dr.Item("Ic_AceitoEmRecebimentoCartaoPOS")
					Else
						.IcAceitoEmRecebimentoCartaoPOS = Nothing
					End If
					If Not dr("Ic_AceitoEmRecebimentoCartaoTEF") Is DBNull.Value Then
						.IcAceitoEmRecebimentoCartaoTEF = dr.Item("Ic_AceitoEmRecebimentoCartaoTEF")
					Else
						.IcAceitoEmRecebimentoCartaoTEF = Nothing
					End If
					If Not dr("Ic_AceitoEmRecebimentoCheque") Is DBNull.Value Then
						.IcAceitoEmRecebimentoCheque = dr.Item("Ic_AceitoEmRecebimentoCheque")
					Else
						.IcAceitoEmRecebimentoCheque = Nothing
					End If
					If Not dr("Ic_AceitoEmRecebimentoDinheiro") Is DBNull.Value Then
						.IcAceitoEmRecebimentoDinheiro = dr.Item("Ic_AceitoEmRecebimentoDinheiro")
					Else
						.IcAceitoEmRecebimentoDinheiro = Nothing
					End If
					If Not dr("No_RegraAcumulo") Is DBNull.Value Then
						.NoRegraAcumulo = dr.Item("No_RegraAcumulo")
					Else
						.NoRegraAcumulo = Nothing
					End If
					If Not dr("Ic_Sincronizado") Is DBNull.Value Then
						.IcSincronizado = dr.Item("Ic_Sincronizado")
					Else
						.IcSincronizado = Nothing
					End If
					If Not dr("No_BDFezAtualizacao") Is DBNull.Value Then
						.NoBDFezAtualizacao = dr.Item("No_BDFezAtualizacao")
					Else
						.NoBDFezAtualizacao = -1
					End If
					If Not dr("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = dr.Item("No_CheckSum")
					Else
						.NoCheckSum = String.Empty
					End If

				End With

				Obj = BO

			End If

		Catch ex As Exception
			Throw ex
		Finally

			If dr IsNot Nothing Then dr.Close()
		End Try

		Return Obj
	End Function
	#End Region

	#Region "CRUD Externo"
	''' <summary>
	''' Saves a batch atomically. Permission is checked on a short-lived connection. The connection
	''' is then reopened inside a RequiresNew scope, so the writes run in a transaction independent
	''' of any ambient one the caller holds.
	''' </summary>
	Public Sub Salvar(ByRef ParametroProgramaFidelidadeAdministradoraBO As List(Of ParametroProgramaFidelidadeAdministradoraBO))
		Try

			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			' Closed here so that the next open happens after the TransactionScope exists, letting
			' the connection be used within that transaction.
			Me.BDados.FecharConexao()

			Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()

				' An empty list commits an empty transaction.
				For Each f As ParametroProgramaFidelidadeAdministradoraBO In ParametroProgramaFidelidadeAdministradoraBO
					' Only objects with FoiAtualizado set are written, so unchanged items in the
					' list cost no database call.
					If f.FoiAtualizado Then
						' Rebinds each object to this instance's connection, because it may have
						' been created against another BancoDeDados.
						f.DefinirBDados(BDados)
						f._salvar()
					End If
				Next

				' If any _salvar throws, Complete is skipped and disposing the scope rolls back
				' every item already saved in this loop.
				scope.Complete()
			End Using
		Catch e As Exception
			Throw e
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Unlike the list overload, this one calls _salvar without checking FoiAtualizado.
	''' </summary>
	Public Sub Salvar(ByRef ParametroProgramaFidelidadeAdministradoraBO As ParametroProgramaFidelidadeAdministradoraBO)
		Try

			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			Me.BDados.FecharConexao()

			Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()
				ParametroProgramaFidelidadeAdministradoraBO.DefinirBDados(BDados)
				ParametroProgramaFidelidadeAdministradoraBO._salvar()
				scope.Complete()
			End Using
		Catch e As Exception
			Throw e
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' The connection is opened only for the permission check. The Finally block closes it after
	''' the return value is built, so the new object holds a closed connection until a save method
	''' reopens it.
	''' </summary>
	Public Function Novo() As ParametroProgramaFidelidadeAdministradoraBO
		Try
			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If

			Return New ParametroProgramaFidelidadeAdministradoraBO(Me.BDados)
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Function
	''' <summary>
	''' Checks the "Incluir" operation and returns whatever _incluir yields. There is no
	''' TransactionScope here, so the insert runs in whatever transaction, if any, the caller
	''' already has.
	''' </summary>
	Public Function Incluir(ByRef ParametroProgramaFidelidadeAdministradora As ParametroProgramaFidelidadeAdministradoraBO) As Integer
		Try

			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Incluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			End If

			ParametroProgramaFidelidadeAdministradora.DefinirBDados(BDados)
			Return ParametroProgramaFidelidadeAdministradora._incluir()
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Function
	''' <summary>
	''' Like Incluir, this runs without its own TransactionScope, unlike the Salvar and Excluir
	''' overloads.
	''' </summary>
	Public Sub Alterar(ByRef ParametroProgramaFidelidadeAdministradora As ParametroProgramaFidelidadeAdministradoraBO)
		Try

			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If

			ParametroProgramaFidelidadeAdministradora.DefinirBDados(BDados)
			ParametroProgramaFidelidadeAdministradora._alterar()
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Deletes every object in the list, without any FoiAtualizado filter, inside one RequiresNew
	''' transaction. If one _excluir throws, all earlier deletions in the call are rolled back.
	''' </summary>
	Public Sub Excluir(ByRef ParametroProgramaFidelidadeAdministradoraBO As List(Of ParametroProgramaFidelidadeAdministradoraBO), Optional ByVal IcSincronizando As [Boolean] = False)
		Try

			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If

			' Same close-then-reopen-inside-scope order as Salvar, so the deletions run inside the
			' new transaction.
			Me.BDados.FecharConexao()
			Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()
				For Each BO As ParametroProgramaFidelidadeAdministradoraBO In ParametroProgramaFidelidadeAdministradoraBO
					BO.DefinirBDados(BDados)
					BO._excluir()
				Next
				scope.Complete()
			End Using

		Catch e As Exception
			Throw e
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Single-object delete with the same permission check and separate transaction as the list
	''' overload.
	''' </summary>
	Public Sub Excluir(ByRef ParametroProgramaFidelidadeAdministradoraBO As ParametroProgramaFidelidadeAdministradoraBO, Optional ByVal IcSincronizando As [Boolean] = False)
		Try

			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If

			Me.BDados.FecharConexao()
			Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()
				ParametroProgramaFidelidadeAdministradoraBO.DefinirBDados(BDados)
				ParametroProgramaFidelidadeAdministradoraBO._excluir()
				scope.Complete()
			End Using

		Catch e As Exception
			Throw e
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

	#End Region


	''' <summary>
	''' The user is loaded first, so any exception from Contexto._obterUsuario, including one caused
	''' by a closed connection, stops the operation before the method name is examined. The returned
	''' value is decided only by dsMetodo.
	''' </summary>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
		Dim _return As Boolean = False

		Dim Usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, BDados)

		Select Case dsMetodo
			' The five recognised operation names all return True. Names are matched
			' case-sensitively as exact strings.
			Case "Consultar"
				_return = True
			Case "Incluir"
				_return = True
			Case "Alterar"
				_return = True
			Case "Excluir"
				_return = True
			Case "Imprimir"
				_return = True
			Case Else
				' Any unrecognised name throws instead of returning False. For example, "Listar"
				' produces "O usuário não tem permissão para modulo  : Listar procure o suporte
				' técnico".
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
		End Select

		Return _return
	End Function
	''' <summary>
	''' Returns the Integer produced by the DAL's _consultarRegraAcumulo for the two codes. This
	''' method opens and closes the connection itself but, unlike the other public methods, does not
	''' call _acessoPermitido.
	''' </summary>
	Public Function ConsultarRegraAcumulo(ByVal CdPessoaUsuaria As Integer, ByVal CdProgramaFidelidadeAdministradora As Integer) As Integer
		Dim dal As IParametroProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarParametroProgramaFidelidadeAdministradoraDAL

		Try
			Me.BDados.AbrirConexao()

			Return dal._consultarRegraAcumulo(BDados, CdPessoaUsuaria, CdProgramaFidelidadeAdministradora)
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try

	End Function
End Class
