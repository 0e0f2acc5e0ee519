' Business layer for the AcumuloFidelidadeAdministradoraNotaSaida records: it reads rows through a
' DAL from FabricaDeDados and turns them into BO objects, and it sends BOs back to their own
' _salvar, _incluir, _alterar and _excluir after binding them to this class's BancoDeDados. Each
' public method opens the shared connection, checks access with _acessoPermitido, does its work
' and closes the connection in Finally. The Friend _consultar and _obter do the same reads but
' leave opening and closing the connection to the caller. Batch saves and deletes run inside a new
' TransactionScope, so either every row is committed or none is.
Imports System.Transactions

Public Class AcumuloFidelidadeAdministradoraNotaSaidaBP
	''' <summary>
	''' Connection wrapper used by every method and passed into each BO that is built or saved here;
	''' the Friend constructor can make several objects share one instance.
	''' </summary>
	Private _BDados As BancoDeDados
	Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module, which picks the database.
    ''' </summary>
    Sub New
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe AcumuloFidelidadeAdministradoraNotaSaidaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module, always with an empty second argument. A module
    ''' value not listed leaves _BDados as Nothing, and every later method would then fail when it
    ''' opens the connection. Neither ByRef argument is reassigned.
    ''' </summary>
    Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.AreaAdministrador
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.AreaAdministrador, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.AreaCliente
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.AreaCliente, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Robo
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Robo, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Mobile
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Mobile, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Servidor
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Servidor, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Admin_Valor_Nuvem
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Admin_Valor_Nuvem, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SistemaExterno
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.SistemaExterno, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.MobileServidor
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.MobileServidor, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.MobileApp
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.MobileApp, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.RegraS
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.RegraS, "")
        End Select
		_UsuarioVO = UsuarioVO
	End Sub

	''' <summary>
	''' Reuses a BancoDeDados the caller already holds, so this object works on that caller's
	''' connection and any transaction it has joined.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
	End Sub

	Public ReadOnly Property BDados As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

    Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

	''' <summary>
	''' Passes the four filters to the DAL as given, with 0 as the default for each. The connection
	''' is opened before the access check because _acessoPermitido reads the user through BDados.
	''' Each row becomes a BO bound to BDados. DBNull columns become 0, String.Empty or Nothing, so
	''' a missing value can't be told apart from a stored zero. No rows gives an empty list, not
	''' Nothing.
	''' </summary>
	Public Function Consultar(Optional ByVal CdAcumuloFidelidadeAdministradora As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal NoNota As Int32 = 0) As List(Of AcumuloFidelidadeAdministradoraNotaSaidaBO)

		Dim _dal = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraNotaSaidaDAL
		Dim dr As Data.Common.DbDataReader = Nothing
		Dim listaBO As New List(Of AcumuloFidelidadeAdministradoraNotaSaidaBO)
		Try

			BDados.AbrirConexao()


			If Not Me._acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			dr = _dal._consultar(BDados, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, CdTipoNF, NoNota)


			While dr.Read()
				Dim boTemp = New AcumuloFidelidadeAdministradoraNotaSaidaBO(BDados)

				With boTemp
					' The column names and conversions here are the same in Obter, _consultar and
					' _obter; a schema change must be made in all four.
					If Not dr("Cd_AcumuloFidelidadeAdministradora") Is DBNull.Value Then .CdAcumuloFidelidadeAdministradora = CInt(dr("Cd_AcumuloFidelidadeAdministradora")) Else .CdAcumuloFidelidadeAdministradora = 0
					If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
					If Not dr("Cd_TipoNF") Is DBNull.Value Then .CdTipoNF = CByte(dr("Cd_TipoNF")) Else .CdTipoNF = 0
					If Not dr("No_Nota") Is DBNull.Value Then .NoNota = CInt(dr("No_Nota")) Else .NoNota = 0
					If Not dr("Ds_IdentificacaoVenda") Is DBNull.Value Then .DsIdentificacaoVenda = CStr(dr("Ds_IdentificacaoVenda")) Else .DsIdentificacaoVenda = String.Empty
					If Not dr("No_Andamento") Is DBNull.Value Then .NoAndamento = CInt(dr("No_Andamento")) Else .NoAndamento = 0
					If Not dr("Dt_AcumuloFidelidadeAdministradora") Is DBNull.Value Then .DtAcumuloFidelidadeAdministradora = CDate(dr("Dt_AcumuloFidelidadeAdministradora")) Else .DtAcumuloFidelidadeAdministradora = Nothing
					If Not dr("Vl_Compra") Is DBNull.Value Then .VlCompra = CDec(dr("Vl_Compra")) Else .VlCompra = 0D
					If Not dr("Ds_CPFCliente") Is DBNull.Value Then .DsCPFCliente = CStr(dr("Ds_CPFCliente")) Else .DsCPFCliente = String.Empty
					' No_CheckSum is assigned without an explicit conversion, so it depends on the
					' implicit conversion to the property's type.
					If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
				End With

				listaBO.Add(boTemp)
			End While

		Catch ex As Exception
			Throw ex
		Finally
			' Runs on success, on a failed access check and on a DAL error. dr is checked for
			' Nothing because the access check can throw before the reader exists.
			BDados.FecharConexao()
			If Not dr Is Nothing Then dr.Close()
		End Try

		Return listaBO

	End Function

    ''' <summary>
    ''' Rejects a key made entirely of zeros before any connection is opened: (0,0,0,0) throws,
    ''' while (5,0,0,0) goes on to the DAL. Only the first row is read. The method returns Nothing
    ''' when the DAL yields no row. The ByRef keys are not changed.
    ''' </summary>
    Public Function Obter(ByRef CdAcumuloFidelidadeAdministradora As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Byte, ByRef NoNota As Int32) As AcumuloFidelidadeAdministradoraNotaSaidaBO


		' And is not short-circuiting, but every operand is a plain comparison, so the result
		' matches AndAlso.
		If (CdAcumuloFidelidadeAdministradora = 0 And CdPessoaUsuaria = 0 And CdTipoNF = 0 And NoNota = 0) Then Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradoraNotaSaida, não foi informado o código para pesquisa")

		Dim _dal = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraNotaSaidaDAL
		Dim dr As Data.Common.DbDataReader = Nothing
		Dim BO As AcumuloFidelidadeAdministradoraNotaSaidaBO = Nothing
		Try

			BDados.AbrirConexao()

			If Not Me._acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			dr = _dal._obter(BDados, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, CdTipoNF, NoNota)

			If dr.Read() Then

				Dim boTemp = New AcumuloFidelidadeAdministradoraNotaSaidaBO(BDados)

				With boTemp
					If Not dr("Cd_AcumuloFidelidadeAdministradora") Is DBNull.Value Then .CdAcumuloFidelidadeAdministradora = CInt(dr("Cd_AcumuloFidelidadeAdministradora")) Else .CdAcumuloFidelidadeAdministradora = 0
					If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
					If Not dr("Cd_TipoNF") Is DBNull.Value Then .CdTipoNF = CByte(dr("Cd_TipoNF")) Else .CdTipoNF = 0
					If Not dr("No_Nota") Is DBNull.Value Then .NoNota = CInt(dr("No_Nota")) Else .NoNota = 0
					If Not dr("Ds_IdentificacaoVenda") Is DBNull.Value Then .DsIdentificacaoVenda = CStr(dr("Ds_IdentificacaoVenda")) Else .DsIdentificacaoVenda = String.Empty
					If Not dr("No_Andamento") Is DBNull.Value Then .NoAndamento = CInt(dr("No_Andamento")) Else .NoAndamento = 0
					If Not dr("Dt_AcumuloFidelidadeAdministradora") Is DBNull.Value Then .DtAcumuloFidelidadeAdministradora = CDate(dr("Dt_AcumuloFidelidadeAdministradora")) Else .DtAcumuloFidelidadeAdministradora = Nothing
					If Not dr("Vl_Compra") Is DBNull.Value Then .VlCompra = CDec(dr("Vl_Compra")) Else .VlCompra = 0D
					If Not dr("Ds_CPFCliente") Is DBNull.Value Then .DsCPFCliente = CStr(dr("Ds_CPFCliente")) Else .DsCPFCliente = String.Empty
					If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0

				End With


				BO = boTemp


			End If


		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If Not dr Is Nothing Then dr.Close()
		End Try

		Return BO

	End Function

	''' <summary>
	''' Same mapping as Consultar, but it never opens or closes BDados. It runs in whatever
	''' connection state the caller has set up, and only the reader is closed here.
	''' </summary>
	Friend Function _consultar(Optional ByVal CdAcumuloFidelidadeAdministradora As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal NoNota As Int32 = 0) As List(Of AcumuloFidelidadeAdministradoraNotaSaidaBO)

		Dim _dal = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraNotaSaidaDAL
		Dim dr As Data.Common.DbDataReader = Nothing
		Dim listaBO As New List(Of AcumuloFidelidadeAdministradoraNotaSaidaBO)
		Try

			If Not Me._acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			dr = _dal._consultar(BDados, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, CdTipoNF, NoNota)


			While dr.Read()
				Dim boTemp = New AcumuloFidelidadeAdministradoraNotaSaidaBO(BDados)

				With boTemp
					If Not dr("Cd_AcumuloFidelidadeAdministradora") Is DBNull.Value Then .CdAcumuloFidelidadeAdministradora = CInt(dr("Cd_AcumuloFidelidadeAdministradora")) Else .CdAcumuloFidelidadeAdministradora = 0
					If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
					If Not dr("Cd_TipoNF") Is DBNull.Value Then .CdTipoNF = CByte(dr("Cd_TipoNF")) Else .CdTipoNF = 0
					If Not dr("No_Nota") Is DBNull.Value Then .NoNota = CInt(dr("No_Nota")) Else .NoNota = 0
					If Not dr("Ds_IdentificacaoVenda") Is DBNull.Value Then .DsIdentificacaoVenda = CStr(dr("Ds_IdentificacaoVenda")) Else .DsIdentificacaoVenda = String.Empty
					If Not dr("No_Andamento") Is DBNull.Value Then .NoAndamento = CInt(dr("No_Andamento")) Else .NoAndamento = 0
					If Not dr("Dt_AcumuloFidelidadeAdministradora") Is DBNull.Value Then .DtAcumuloFidelidadeAdministradora = CDate(dr("Dt_AcumuloFidelidadeAdministradora")) Else .DtAcumuloFidelidadeAdministradora = Nothing
					If Not dr("Vl_Compra") Is DBNull.Value Then .VlCompra = CDec(dr("Vl_Compra")) Else .VlCompra = 0D
					If Not dr("Ds_CPFCliente") Is DBNull.Value Then .DsCPFCliente = CStr(dr("Ds_CPFCliente")) Else .DsCPFCliente = String.Empty
					If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
				End With

				listaBO.Add(boTemp)
			End While

		Catch ex As Exception
			Throw ex
		Finally
			If Not dr Is Nothing Then dr.Close()
		End Try

		Return listaBO

	End Function

	''' <summary>
	''' Same rules as Obter (all-zero key throws, no row returns Nothing), but it uses the caller's
	''' connection and leaves it open.
	''' </summary>
	Friend Function _obter(ByRef CdAcumuloFidelidadeAdministradora As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Byte, ByRef NoNota As Int32) As AcumuloFidelidadeAdministradoraNotaSaidaBO


		If (CdAcumuloFidelidadeAdministradora = 0 And CdPessoaUsuaria = 0 And CdTipoNF = 0 And NoNota = 0) Then Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradoraNotaSaida, não foi informado o código para pesquisa")

		Dim _dal = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraNotaSaidaDAL
		Dim dr As Data.Common.DbDataReader = Nothing
		Dim BO As AcumuloFidelidadeAdministradoraNotaSaidaBO = Nothing
		Try
			If Not Me._acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			dr = _dal._obter(BDados, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, CdTipoNF, NoNota)
			If dr.Read() Then

				Dim boTemp = New AcumuloFidelidadeAdministradoraNotaSaidaBO(BDados)

				With boTemp
					If Not dr("Cd_AcumuloFidelidadeAdministradora") Is DBNull.Value Then .CdAcumuloFidelidadeAdministradora = CInt(dr("Cd_AcumuloFidelidadeAdministradora")) Else .CdAcumuloFidelidadeAdministradora = 0
					If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
					If Not dr("Cd_TipoNF") Is DBNull.Value Then .CdTipoNF = CByte(dr("Cd_TipoNF")) Else .CdTipoNF = 0
					If Not dr("No_Nota") Is DBNull.Value Then .NoNota = CInt(dr("No_Nota")) Else .NoNota = 0
					If Not dr("Ds_IdentificacaoVenda") Is DBNull.Value Then .DsIdentificacaoVenda = CStr(dr("Ds_IdentificacaoVenda")) Else .DsIdentificacaoVenda = String.Empty
					If Not dr("No_Andamento") Is DBNull.Value Then .NoAndamento = CInt(dr("No_Andamento")) Else .NoAndamento = 0
					If Not dr("Dt_AcumuloFidelidadeAdministradora") Is DBNull.Value Then .DtAcumuloFidelidadeAdministradora = CDate(dr("Dt_AcumuloFidelidadeAdministradora")) Else .DtAcumuloFidelidadeAdministradora = Nothing
					If Not dr("Vl_Compra") Is DBNull.Value Then .VlCompra = CDec(dr("Vl_Compra")) Else .VlCompra = 0D
					If Not dr("Ds_CPFCliente") Is DBNull.Value Then .DsCPFCliente = CStr(dr("Ds_CPFCliente")) Else .DsCPFCliente = String.Empty
					If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
				End With
				BO = boTemp
			End If
		Catch ex As Exception
			Throw ex
		Finally
			If Not dr Is Nothing Then dr.Close()
		End Try
		Return BO
	End Function

	''' <summary>
	''' The access check runs on its own connection, which is closed before the scope starts, so the
	''' connection reopened inside the scope enlists in the new transaction. Only BOs with
	''' FoiAtualizado set are saved; an empty list, or one with no changed items, commits nothing.
	''' If any _salvar throws, Complete is skipped and disposing the scope rolls back every earlier
	''' save in the loop.
	''' </summary>
	Public Sub Salvar(ByRef AcumuloFidelidadeAdministradoraNotaSaidaBO As List(Of AcumuloFidelidadeAdministradoraNotaSaidaBO))

		Try
			BDados.AbrirConexao()
			If Not Me._acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If
			BDados.FecharConexao()
			' RequiresNew starts an independent transaction even if the caller already has an
			' ambient one, so this batch commits or rolls back on its own.
			Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				For Each boTemp In AcumuloFidelidadeAdministradoraNotaSaidaBO
					If boTemp.FoiAtualizado Then
						' Each BO is rebound to this BP's BancoDeDados so its _salvar runs on the
						' connection enlisted in the scope.
						boTemp.DefinirBDados(BDados)
						boTemp._salvar()
					End If
				Next
				scope.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Sub

	''' <summary>
	''' Same transaction pattern as the list overload, but it calls _salvar without checking
	''' FoiAtualizado.
	''' </summary>
	Public Sub Salvar(ByRef AcumuloFidelidadeAdministradoraNotaSaidaBO As AcumuloFidelidadeAdministradoraNotaSaidaBO)

		Try
			BDados.AbrirConexao()
			If Not Me._acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If
			BDados.FecharConexao()
			Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				AcumuloFidelidadeAdministradoraNotaSaidaBO.DefinirBDados(BDados)
				AcumuloFidelidadeAdministradoraNotaSaidaBO._salvar()
				scope.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Sub

	''' <summary>
	''' Opens the connection only for the "Alterar" access check. The new BO is bound to BDados, but
	''' Finally closes the connection before the caller gets the object, so later use of it depends
	''' on the BO opening the connection itself.
	''' </summary>
	Public Function Novo() As AcumuloFidelidadeAdministradoraNotaSaidaBO
		Try
			BDados.AbrirConexao()
			If Not Me._acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If
			Return New AcumuloFidelidadeAdministradoraNotaSaidaBO(BDados)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Returns whatever the BO's _incluir returns. It runs on the connection opened here with no
	''' TransactionScope, so it joins any ambient transaction the caller has.
	''' </summary>
	Public Function Incluir(ByRef AcumuloFidelidadeAdministradoraNotaSaida As AcumuloFidelidadeAdministradoraNotaSaidaBO) As Integer
		Try
			BDados.AbrirConexao()
			If Not Me._acessoPermitido("Incluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			End If
			AcumuloFidelidadeAdministradoraNotaSaida.DefinirBDados(BDados)
			Return AcumuloFidelidadeAdministradoraNotaSaida._incluir()
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Like Incluir: there is no own TransactionScope, and the change runs on the connection opened
	''' here, inside any ambient transaction.
	''' </summary>
	Public Sub Alterar(ByRef AcumuloFidelidadeAdministradoraNotaSaida As AcumuloFidelidadeAdministradoraNotaSaidaBO)
		Try
			BDados.AbrirConexao()
			If Not Me._acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If
			AcumuloFidelidadeAdministradoraNotaSaida.DefinirBDados(BDados)
			AcumuloFidelidadeAdministradoraNotaSaida._alterar()
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Sub

	''' <summary>
	''' Deletes every BO in list order inside one new transaction; if one _excluir throws, the
	''' deletes already done in the loop are rolled back. The access check uses a separate
	''' connection, closed before the scope so the reopened one enlists.
	''' </summary>
	Public Sub Excluir(ByRef AcumuloFidelidadeAdministradoraNotaSaidaBO As List(Of AcumuloFidelidadeAdministradoraNotaSaidaBO), Optional ByVal IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()
			If Not Me._acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If
			BDados.FecharConexao()
			Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				For Each boTemp In AcumuloFidelidadeAdministradoraNotaSaidaBO
					' Each BO is rebound so its delete uses the connection enlisted in this scope
					' and not one it was built with.
					boTemp.DefinirBDados(BDados)
					boTemp._excluir()
				Next
				scope.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Sub
	''' <summary>
	''' Single-item form of the list Excluir, with the same access check, reopening and new
	''' transaction.
	''' </summary>
	Public Sub Excluir(ByRef AcumuloFidelidadeAdministradoraNotaSaidaBO As AcumuloFidelidadeAdministradoraNotaSaidaBO, Optional ByVal IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()
			If Not Me._acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If
			BDados.FecharConexao()
			Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				AcumuloFidelidadeAdministradoraNotaSaidaBO.DefinirBDados(BDados)
				AcumuloFidelidadeAdministradoraNotaSaidaBO._excluir()
				scope.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Sub

    ''' <summary>
    ''' Resolves the current user through Contexto on BDados, which is why every public caller opens
    ''' the connection before calling it. A method name that matches one of the five listed cases
    ''' reaches the final line and returns True. Any other name throws, so the name must be spelled
    ''' exactly as in the cases.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        _acessoPermitido = False
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"

            Case "Incluir"

            Case "Alterar"

            Case "Excluir"

            Case "Imprimir"

            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        _acessoPermitido = True
    End Function

    Public Event AndamentoAcumuloFidelidadeAdministradoraNotaSaida(ByVal DsAndamento As String)

End Class
