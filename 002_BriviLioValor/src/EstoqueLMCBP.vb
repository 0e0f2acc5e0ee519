' Manages LMC stock records (EstoqueLMCBO) between callers and the data layer. Reads get a DAL
' from FabricaDeDados, run it on the shared BancoDeDados and turn each reader row into a BO, with
' NULL columns replaced by defaults. Writes hand the connection to each BO and let the BO's own
' _salvar, _incluir, _alterar or _excluir do the work, and saves and deletes run inside a new
' TransactionScope. Every public method opens the connection, checks permission and closes it in
' Finally. The Friend underscore methods skip opening and closing, so the caller must already have
' the connection open.
Option Strict On
Option Explicit On

Imports BriviLio.Valor.Comum.Enumerador


Public Class EstoqueLMCBP
	''' <summary>
	''' Connection wrapper used by every operation here. It is also given to each BO through its
	''' constructor or DefinirBDados, so BOs run on this same connection.
	''' </summary>
	Private _BDados As BancoDeDados
	''' <summary>
	''' User whose record _acessoPermitido loads through Contexto before each permission check.
	''' </summary>
	Private _usuarioVO As Comum.UsuarioVO

	Public Event AndamentoEstoqueLMC(ByVal DsAndamento As String)

#Region "Propriedades"
	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return Me._BDados
		End Get
	End Property

	Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
		Get
			Return Me._usuarioVO
		End Get
	End Property
#End Region

#Region "Métodos"
	''' <summary>
	''' Always throws, so no instance can exist without a system module and therefore without a
	''' BancoDeDados.
	''' </summary>
	Public Sub New()
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe EstoqueLMCBP sem informar o módulo do Sistema")
	End Sub

	''' <summary>
	''' Each listed module gets its own BancoDeDados, built with an empty second argument. A module
	''' value not listed here leaves _BDados as Nothing, so callers must pass one of these modules
	''' before using any method that touches BDados.
	''' </summary>
	Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
		Select Case NoModuloSistema
			Case ModuloSistema.Campo
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Campo, String.Empty)
			Case ModuloSistema.Cnpj
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Cnpj, String.Empty)
			Case ModuloSistema.Gfinanceiro
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Gfinanceiro, String.Empty)
			Case ModuloSistema.Manutencao
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Manutencao, String.Empty)
			Case ModuloSistema.Comercial
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Comercial, String.Empty)
			Case ModuloSistema.Integrador
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Integrador, String.Empty)
			Case ModuloSistema.Frota
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Frota, String.Empty)
			Case ModuloSistema.Transporte
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Transporte, String.Empty)
			Case ModuloSistema.ORA_Cnpj
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ORA_Cnpj, String.Empty)
			Case ModuloSistema.ORA_Frota
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ORA_Frota, String.Empty)
			Case ModuloSistema.APV
				_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.APV, String.Empty)
		End Select
		Me._usuarioVO = UsuarioVO
	End Sub

	''' <summary>
	''' Shares a BancoDeDados the caller already owns, so this instance works on the caller's
	''' connection and, where one is open, the caller's transaction. This is the setup the Friend
	''' underscore methods rely on.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
		_BDados = BDados
		Me._usuarioVO = UsuarioVO
	End Sub

	''' <summary>
	''' Parameters left out arrive as their type's default (0 or the empty Date), and the DAL's
	''' _consultar decides how such values filter. The result is always a new list, which is empty
	''' when no row matches.
	''' </summary>
	Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdProduto As Integer = Nothing, Optional ByVal DtLmc As Date = Nothing, Optional ByVal NoTanque As Byte = Nothing) As Generic.List(Of EstoqueLMCBO)
		Dim EstoqueLMCDAL As IEstoqueLMCDAL = FabricaDeDados.FabricarEstoqueLMCDAL()
		Dim DataReader As Data.Common.DbDataReader = Nothing
		Dim EstoqueLMCBO As Generic.List(Of EstoqueLMCBO) = New Generic.List(Of EstoqueLMCBO)
        Dim vEstoqueLmcBO As Valor.EstoqueLMCBO

		Try
			' The connection is opened before the permission check because _acessoPermitido reads
			' the user through Contexto using this same BDados.
			Me.BDados.AbrirConexao()
			If Me._acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

            DataReader = EstoqueLMCDAL._consultar(Me.BDados, CdPessoaUsuaria, CdProduto, DtLmc, NoTanque)
			' Each NULL column becomes a default: 0 for numbers, String.Empty for Ds_Tanque, False
			' for Ic_Sincronizado and Nothing for Dt_Lmc. A row with Qt_Estoque NULL therefore
			' yields QtEstoque = 0, the same as a stored zero.
			Do While DataReader.Read()
                ' The BO is built with this BDados so that later calls on it use the same
                ' connection.
                vEstoqueLmcBO = New Valor.EstoqueLMCBO(Me.BDados)


                If DataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    vEstoqueLmcBO.CdPessoaUsuaria = CInt(DataReader("Cd_PessoaUsuaria"))
                Else
                    vEstoqueLmcBO.CdPessoaUsuaria = 0
                End If

                If DataReader("Cd_Produto") IsNot DBNull.Value Then
                    vEstoqueLmcBO.CdProduto = CInt(DataReader("Cd_Produto"))
                Else
                    vEstoqueLmcBO.CdProduto = 0
                End If

                If DataReader("Cd_SisTubulacao") IsNot DBNull.Value Then
                    vEstoqueLmcBO.CdSisTubulacao = CByte(DataReader("Cd_SisTubulacao"))
                Else
                    vEstoqueLmcBO.CdSisTubulacao = 0
                End If

                If DataReader("Ds_Tanque") IsNot DBNull.Value Then
                    vEstoqueLmcBO.DsTanque = CStr(DataReader("Ds_Tanque"))
                Else
                    vEstoqueLmcBO.DsTanque = String.Empty
                End If

                If DataReader("Dt_Lmc") IsNot DBNull.Value Then
                    vEstoqueLmcBO.DtLmc = CDate(DataReader("Dt_Lmc"))
                Else
                    vEstoqueLmcBO.DtLmc = Nothing
                End If

                If DataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                    vEstoqueLmcBO.IcSincronizado = CBool(DataReader("Ic_Sincronizado"))
                Else
                    vEstoqueLmcBO.IcSincronizado = False
                End If

                If DataReader("No_Tanque") IsNot DBNull.Value Then
                    vEstoqueLmcBO.NoTanque = CByte(DataReader("No_Tanque"))
                Else
                    vEstoqueLmcBO.NoTanque = 0
                End If

                If DataReader("Qt_Estoque") IsNot DBNull.Value Then
                    vEstoqueLmcBO.QtEstoque = CDbl(DataReader("Qt_Estoque"))
                Else
                    vEstoqueLmcBO.QtEstoque = 0
                End If

                If DataReader("No_CheckSum") IsNot DBNull.Value Then
                    vEstoqueLmcBO.NoCheckSum = CInt(DataReader("No_CheckSum"))
                Else
                    vEstoqueLmcBO.NoCheckSum = 0
                End If


                EstoqueLMCBO.Add(vEstoqueLmcBO)
                vEstoqueLmcBO = Nothing
            Loop
		Catch ex As System.Exception
			Throw ex
		Finally
			' Finally runs on success and on failure, so the connection is closed and the reader
			' released even if a column conversion such as CByte throws partway through a row.
			Me.BDados.FecharConexao()

			If (DataReader IsNot Nothing) Then
				DataReader.Close()
			End If
		End Try

		Return EstoqueLMCBO
	End Function

    ''' <summary>
    ''' Looks up a single record by its four key values. It returns Nothing when no row matches.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtLmc As Date, ByRef NoTanque As Byte) As EstoqueLMCBO

        ' Throws only when all four keys are at their defaults together. For example, CdProduto =
        ' 5 with the other three at 0 or the empty Date passes the check and reaches the DAL.
        If CdPessoaUsuaria = Nothing And CdProduto = Nothing And DtLmc = Nothing And NoTanque = Nothing Then
            Throw New System.Exception("Erro na consulta da EstoqueLMC, não foi informado o código para pesquisa")
        End If

        Dim EstoqueLMCDAL As IEstoqueLMCDAL = FabricaDeDados.FabricarEstoqueLMCDAL()
        Dim DataReader As Data.Common.DbDataReader = Nothing
        Dim EstoqueLMCBO As EstoqueLMCBO = Nothing
        Dim vEstoqueLmcBO As Valor.EstoqueLMCBO

        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DataReader = EstoqueLMCDAL._obter(Me.BDados, CdPessoaUsuaria, CdProduto, DtLmc, NoTanque)
            ' Only the first row is read, so if the DAL returns several rows, the rest are
            ' ignored.
            If DataReader.Read Then
                vEstoqueLmcBO = New Valor.EstoqueLMCBO(Me.BDados)


                If DataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    vEstoqueLmcBO.CdPessoaUsuaria = CInt(DataReader("Cd_PessoaUsuaria"))
                Else
                    vEstoqueLmcBO.CdPessoaUsuaria = 0
                End If

                If DataReader("Cd_Produto") IsNot DBNull.Value Then
                    vEstoqueLmcBO.CdProduto = CInt(DataReader("Cd_Produto"))
                Else
                    vEstoqueLmcBO.CdProduto = 0
                End If

                If DataReader("Cd_SisTubulacao") IsNot DBNull.Value Then
                    vEstoqueLmcBO.CdSisTubulacao = CByte(DataReader("Cd_SisTubulacao"))
                Else
                    vEstoqueLmcBO.CdSisTubulacao = 0
                End If

                If DataReader("Ds_Tanque") IsNot DBNull.Value Then
                    vEstoqueLmcBO.DsTanque = CStr(DataReader("Ds_Tanque"))
                Else
                    vEstoqueLmcBO.DsTanque = String.Empty
                End If

                If DataReader("Dt_Lmc") IsNot DBNull.Value Then
                    vEstoqueLmcBO.DtLmc = CDate(DataReader("Dt_Lmc"))
                Else
                    vEstoqueLmcBO.DtLmc = Nothing
                End If

                If DataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                    vEstoqueLmcBO.IcSincronizado = CBool(DataReader("Ic_Sincronizado"))
                Else
                    vEstoqueLmcBO.IcSincronizado = False
                End If

                If DataReader("No_Tanque") IsNot DBNull.Value Then
                    vEstoqueLmcBO.NoTanque = CByte(DataReader("No_Tanque"))
                Else
                    vEstoqueLmcBO.NoTanque = 0
                End If

                If DataReader("Qt_Estoque") IsNot DBNull.Value Then
                    vEstoqueLmcBO.QtEstoque = CDbl(DataReader("Qt_Estoque"))
                Else
                    vEstoqueLmcBO.QtEstoque = 0
                End If

                If DataReader("No_CheckSum") IsNot DBNull.Value Then
                    vEstoqueLmcBO.NoCheckSum = CInt(DataReader("No_CheckSum"))
                Else
                    vEstoqueLmcBO.NoCheckSum = 0
                End If

                EstoqueLMCBO = vEstoqueLmcBO
                vEstoqueLmcBO = Nothing
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

            If (DataReader IsNot Nothing) Then
                DataReader.Close()
            End If
        End Try

        Return EstoqueLMCBO
    End Function

	''' <summary>
	''' Same mapping as Consultar, but with no AbrirConexao or FecharConexao. BDados must already be
	''' open, and it stays open afterwards for the caller's next step. Only the reader is closed
	''' here.
	''' </summary>
	Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdProduto As Integer = Nothing, Optional ByVal DtLmc As Date = Nothing, Optional ByVal NoTanque As Byte = Nothing) As Generic.List(Of EstoqueLMCBO)
		Dim EstoqueLMCDAL As IEstoqueLMCDAL = FabricaDeDados.FabricarEstoqueLMCDAL()
		Dim DataReader As Data.Common.DbDataReader = Nothing
        Dim EstoqueLMCBO As Generic.List(Of EstoqueLMCBO) = New Generic.List(Of EstoqueLMCBO)
        Dim vEstoqueLmcBO As Valor.EstoqueLMCBO

		Try
			If Me._acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

            DataReader = EstoqueLMCDAL._consultar(Me.BDados, CdPessoaUsuaria, CdProduto, DtLmc, NoTanque)
			Do While DataReader.Read()
                vEstoqueLmcBO = New Valor.EstoqueLMCBO(Me.BDados)


                If DataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    vEstoqueLmcBO.CdPessoaUsuaria = CInt(DataReader("Cd_PessoaUsuaria"))
                Else
                    vEstoqueLmcBO.CdPessoaUsuaria = 0
                End If

                If DataReader("Cd_Produto") IsNot DBNull.Value Then
                    vEstoqueLmcBO.CdProduto = CInt(DataReader("Cd_Produto"))
                Else
                    vEstoqueLmcBO.CdProduto = 0
                End If

                If DataReader("Cd_SisTubulacao") IsNot DBNull.Value Then
                    vEstoqueLmcBO.CdSisTubulacao = CByte(DataReader("Cd_SisTubulacao"))
                Else
                    vEstoqueLmcBO.CdSisTubulacao = 0
                End If

                If DataReader("Ds_Tanque") IsNot DBNull.Value Then
                    vEstoqueLmcBO.DsTanque = CStr(DataReader("Ds_Tanque"))
                Else
                    vEstoqueLmcBO.DsTanque = String.Empty
                End If

                If DataReader("Dt_Lmc") IsNot DBNull.Value Then
                    vEstoqueLmcBO.DtLmc = CDate(DataReader("Dt_Lmc"))
                Else
                    vEstoqueLmcBO.DtLmc = Nothing
                End If

                If DataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                    vEstoqueLmcBO.IcSincronizado = CBool(DataReader("Ic_Sincronizado"))
                Else
                    vEstoqueLmcBO.IcSincronizado = False
                End If

                If DataReader("No_Tanque") IsNot DBNull.Value Then
                    vEstoqueLmcBO.NoTanque = CByte(DataReader("No_Tanque"))
                Else
                    vEstoqueLmcBO.NoTanque = 0
                End If

                If DataReader("Qt_Estoque") IsNot DBNull.Value Then
                    vEstoqueLmcBO.QtEstoque = CDbl(DataReader("Qt_Estoque"))
                Else
                    vEstoqueLmcBO.QtEstoque = 0
                End If

                If DataReader("No_CheckSum") IsNot DBNull.Value Then
                    vEstoqueLmcBO.NoCheckSum = CInt(DataReader("No_CheckSum"))
                Else
                    vEstoqueLmcBO.NoCheckSum = 0
                End If


                EstoqueLMCBO.Add(vEstoqueLmcBO)
                vEstoqueLmcBO = Nothing
            Loop
		Catch ex As System.Exception
			Throw ex
		Finally
			If (DataReader IsNot Nothing) Then
				DataReader.Close()
			End If
		End Try

		Return EstoqueLMCBO
	End Function

    ''' <summary>
    ''' Friend variant of Obter. It applies the same all-defaults guard and first-row-only read, and
    ''' leaves the connection's lifetime to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtLmc As Date, ByRef NoTanque As Byte) As EstoqueLMCBO
        If CdPessoaUsuaria = Nothing And CdProduto = Nothing And DtLmc = Nothing And NoTanque = Nothing Then
            Throw New Exception("Erro na consulta da EstoqueLMC, não foi informado o código para pesquisa")
        End If

        Dim EstoqueLMCDAL As IEstoqueLMCDAL = FabricaDeDados.FabricarEstoqueLMCDAL()
        Dim DataReader As Data.Common.DbDataReader = Nothing
        Dim EstoqueLMCBO As EstoqueLMCBO = Nothing
        Dim vEstoqueLmcBO As Valor.EstoqueLMCBO

        Try
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DataReader = EstoqueLMCDAL._obter(Me.BDados, CdPessoaUsuaria, CdProduto, DtLmc, NoTanque)
            If DataReader.Read Then
                vEstoqueLmcBO = New Valor.EstoqueLMCBO(Me.BDados)


                If DataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    vEstoqueLmcBO.CdPessoaUsuaria = CInt(DataReader("Cd_PessoaUsuaria"))
                Else
                    vEstoqueLmcBO.CdPessoaUsuaria = 0
                End If

                If DataReader("Cd_Produto") IsNot DBNull.Value Then
                    vEstoqueLmcBO.CdProduto = CInt(DataReader("Cd_Produto"))
                Else
                    vEstoqueLmcBO.CdProduto = 0
                End If

                If DataReader("Cd_SisTubulacao") IsNot DBNull.Value Then
                    vEstoqueLmcBO.CdSisTubulacao = CByte(DataReader("Cd_SisTubulacao"))
                Else
                    vEstoqueLmcBO.CdSisTubulacao = 0
                End If

                If DataReader("Ds_Tanque") IsNot DBNull.Value Then
                    vEstoqueLmcBO.DsTanque = CStr(DataReader("Ds_Tanque"))
                Else
                    vEstoqueLmcBO.DsTanque = String.Empty
                End If

                If DataReader("Dt_Lmc") IsNot DBNull.Value Then
                    vEstoqueLmcBO.DtLmc = CDate(DataReader("Dt_Lmc"))
                Else
                    vEstoqueLmcBO.DtLmc = Nothing
                End If

                If DataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                    vEstoqueLmcBO.IcSincronizado = CBool(DataReader("Ic_Sincronizado"))
                Else
                    vEstoqueLmcBO.IcSincronizado = False
                End If

                If DataReader("No_Tanque") IsNot DBNull.Value Then
                    vEstoqueLmcBO.NoTanque = CByte(DataReader("No_Tanque"))
                Else
                    vEstoqueLmcBO.NoTanque = 0
                End If

                If DataReader("Qt_Estoque") IsNot DBNull.Value Then
                    vEstoqueLmcBO.QtEstoque = CDbl(DataReader("Qt_Estoque"))
                Else
                    vEstoqueLmcBO.QtEstoque = 0
                End If

                If DataReader("No_CheckSum") IsNot DBNull.Value Then
                    vEstoqueLmcBO.NoCheckSum = CInt(DataReader("No_CheckSum"))
                Else
                    vEstoqueLmcBO.NoCheckSum = 0
                End If

                EstoqueLMCBO = vEstoqueLmcBO
                vEstoqueLmcBO = Nothing
            End If

        Catch ex As System.Exception
            Throw ex
        Finally
            If (DataReader IsNot Nothing) Then
                DataReader.Close()
            End If
        End Try

        Return EstoqueLMCBO
    End Function

	''' <summary>
	''' Saves a batch as one unit: either every changed item is committed or none is.
	''' </summary>
	Public Sub Salvar(ByRef EstoqueLMCBO As Generic.List(Of EstoqueLMCBO))
		Try
			Me.BDados.AbrirConexao()
			' The permission check runs on a short-lived connection that is closed before the
			' scope starts. The connection is then opened again inside the scope, so the saves run
			' while the new transaction is active.
			If (Me._acessoPermitido("Alterar") = False) Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If
			Me.BDados.FecharConexao()

			' RequiresNew starts an independent transaction even when the caller is already inside
			' one. These saves therefore commit or roll back separately from any surrounding
			' transaction.
			Using Transacao As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()

                Dim Item As EstoqueLMCBO

                For Each Item In EstoqueLMCBO
                    ' Only items whose FoiAtualizado is True are written. Unchanged items are
                    ' skipped and keep whatever connection they had.
                    If Item.FoiAtualizado Then
                        Item.DefinirBDados(Me.BDados)
                        Item._salvar()
                    End If
				Next

				' Complete is reached only if every _salvar returned. An exception leaves the
				' scope uncompleted, and disposing it at End Using rolls back all the saves in the
				' batch.
				Transacao.Complete()
			End Using
		Catch ex As System.Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Single-item save. Unlike the list overload, it does not check FoiAtualizado, so _salvar
	''' always runs, still inside its own new transaction.
	''' </summary>
	Public Sub Salvar(ByRef EstoqueLMCBO As EstoqueLMCBO)
		Try
			Me.BDados.AbrirConexao()
			If (Me._acessoPermitido("Alterar") = False) Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If
			Me.BDados.FecharConexao()

			Using Transacao As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()
				EstoqueLMCBO.DefinirBDados(Me.BDados)
				EstoqueLMCBO._salvar()
				Transacao.Complete()
			End Using
		Catch ex As System.Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Returns an empty BO bound to BDados. Finally closes the connection before the caller
	''' receives the BO, so the BO holds a closed connection until a later method opens it again.
	''' </summary>
	Public Function Novo() As EstoqueLMCBO
		Try
			Me.BDados.AbrirConexao()
			If (Me._acessoPermitido("Alterar") = False) Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If
			Return New EstoqueLMCBO(Me.BDados)
		Catch ex As System.Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Returns the integer produced by the BO's _incluir. No TransactionScope is created here, so
	''' the insert is bound only by the connection and any transaction the caller already has.
	''' </summary>
	Public Function Incluir(ByRef EstoqueLMC As EstoqueLMCBO) As Integer
		Try
			Me.BDados.AbrirConexao()
			If (Me._acessoPermitido("Incluir") = False) Then
				Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			End If
			EstoqueLMC.DefinirBDados(Me.BDados)
			Return EstoqueLMC._incluir()
		Catch ex As System.Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Updates one record through the BO's _alterar, with no TransactionScope of its own, unlike
	''' Salvar and Excluir.
	''' </summary>
	Public Sub Alterar(ByRef EstoqueLMC As EstoqueLMCBO)
		Try
			Me.BDados.AbrirConexao()
			If (Me._acessoPermitido("Alterar") = False) Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If
			EstoqueLMC.DefinirBDados(Me.BDados)
			EstoqueLMC._alterar()
		Catch ex As System.Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Deletes every item in the list, whatever its FoiAtualizado flag, inside one new transaction,
	''' so a failure on any item rolls back the deletes made before it. An empty list commits an
	''' empty transaction.
	''' </summary>
	Public Sub Excluir(ByRef EstoqueLMCBO As Generic.List(Of EstoqueLMCBO), Optional ByVal IcSincronizando As Boolean = False)
		Try
			Me.BDados.AbrirConexao()

			If (Me._acessoPermitido("Excluir") = False) Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If
			Me.BDados.FecharConexao()

			Using Transacao As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()

				For Each Item As EstoqueLMCBO In EstoqueLMCBO
					Item.DefinirBDados(Me.BDados)
					Item._excluir()
				Next

				Transacao.Complete()
			End Using
		Catch ex As System.Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Single-item delete, wrapped in its own RequiresNew scope exactly like the list overload.
	''' </summary>
	Public Sub Excluir(ByRef EstoqueLMCBO As EstoqueLMCBO, Optional ByVal IcSincronizando As Boolean = False)
		Try
			Me.BDados.AbrirConexao()
			If (Me._acessoPermitido("Excluir") = False) Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If
			Me.BDados.FecharConexao()

			Using Transacao As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()
				EstoqueLMCBO.DefinirBDados(Me.BDados)
				EstoqueLMCBO._excluir()
				Transacao.Complete()
			End Using
		Catch ex As System.Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Returns True for the five names matched below: Consultar, Incluir, Alterar, Excluir and
	''' Impremir. Any other name throws ErroGenericoException with the name in the message. The user
	''' is loaded through Contexto before the match, so BDados must be usable at that point.
	''' </summary>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
		Dim AcessoPermitido As Boolean = False

		' VALIDAÇÃO DO ACESSO A ROTINA
		Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
		' Matches the exact strings passed by the callers in this class. A new caller must pass
		' one of these five spellings, "Impremir" included, or the method throws instead of
		' returning False.
		Select Case dsMetodo
			Case "Consultar"
				AcessoPermitido = True
			Case "Incluir"
				AcessoPermitido = True
			Case "Alterar"
				AcessoPermitido = True
			Case "Excluir"
				AcessoPermitido = True
			Case "Impremir"
				AcessoPermitido = True
			Case Else
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", (dsMetodo & " procure o suporte técnico")))
		End Select

		Return AcessoPermitido
	End Function

    ''' <summary>
    ''' Passes straight to the DAL with no permission check and no connection handling. The caller
    ''' must supply an open BDados, typically through the Friend constructor.
    ''' </summary>
    Friend Sub _incluirEstoqueLmc(ByVal CdPessoaUsuaria As Integer, ByVal DtLmc As Date)
        Dim EstoqueLMCDAL As IEstoqueLMCDAL = FabricaDeDados.FabricarEstoqueLMCDAL()
        EstoqueLMCDAL._incluirEstoqueLmc(Me.BDados, CdPessoaUsuaria, DtLmc)
    End Sub

    ''' <summary>
    ''' Returns True whenever the DAL call comes back without throwing. A failure arrives as an
    ''' exception rather than a False result.
    ''' </summary>
    Friend Function _excluirEstoqueLmc(ByVal CdPessoaUsuaria As Integer, ByVal DtLmc As Date) As Boolean
        Dim EstoqueLMCDAL As IEstoqueLMCDAL = FabricaDeDados.FabricarEstoqueLMCDAL()
        Dim AcessoPermitido As Boolean = False

        EstoqueLMCDAL._excluirEstoqueLmc(Me.BDados, CdPessoaUsuaria, DtLmc)
        AcessoPermitido = True
        Return AcessoPermitido
    End Function
#End Region
End Class
