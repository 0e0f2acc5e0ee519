' Reads and writes the print-layout fields of outgoing invoices: each field row carries a user
' code, a field name, a character count, left and top distances in millimetres, a sync flag and a
' checksum. Queries get a data reader from the DAL that FabricaDeDados builds, and copy each row
' into a LayOutCamposNotaFiscalSaidaBO bound to this instance's BancoDeDados. Writes hand each BO
' that same BancoDeDados and call the BO's own _salvar, _incluir, _alterar or _excluir. Every
' entry point first passes _acessoPermitido. The public methods open and close the connection
' themselves, while the Friend _consultar and _obter expect it to be open already.
Imports BriviLio.Valor.Comum.Enumerador

Public Class LayOutCamposNotaFiscalSaidaBP
#Region "Construtores"
	''' <summary>
	''' Calling the parameterless constructor always throws, so every instance must be created with
	''' a system module or with an existing BancoDeDados.
	''' </summary>
	Public Sub New()
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LayOutCamposNotaFiscalSaidaBP sem informar o módulo do Sistema")
	End Sub

	''' <summary>
	''' Each listed ModuloSistema member is passed straight to a new BancoDeDados with an empty
	''' second argument. A value not in the list leaves _BDados as Nothing, and every later method
	''' then fails on its first BDados call. Neither parameter is reassigned, so ByRef writes
	''' nothing back to the caller.
	''' </summary>
	Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
		Select Case NoModuloSistema
			Case ModuloSistema.folha
				_BDados = New BancoDeDados(ModuloSistema.folha, "")
			Case ModuloSistema.Valor
				_BDados = New BancoDeDados(ModuloSistema.Valor, "")
			Case ModuloSistema.Ponto
				_BDados = New BancoDeDados(ModuloSistema.Ponto, "")
			Case ModuloSistema.Vigilante
                _BDados = New BancoDeDados(ModuloSistema.Vigilante, "")
            Case ModuloSistema.Temperatura
                _BDados = New BancoDeDados(ModuloSistema.Temperatura, "")
            Case ModuloSistema.Web
                _BDados = New BancoDeDados(ModuloSistema.Web, "")
            Case ModuloSistema.Site
                _BDados = New BancoDeDados(ModuloSistema.Site, "")
            Case ModuloSistema.SicroWave
                _BDados = New BancoDeDados(ModuloSistema.SicroWave, "")
            Case ModuloSistema.Sevidor
                _BDados = New BancoDeDados(ModuloSistema.Sevidor, "")
            Case ModuloSistema.Atualizador
                _BDados = New BancoDeDados(ModuloSistema.Atualizador, "")
            Case ModuloSistema.MobileDados
                _BDados = New BancoDeDados(ModuloSistema.MobileDados, "")
        End Select
        ' The user is kept only for _acessoPermitido, which resolves it through
        ' Contexto._obterUsuario on each check.
        Me._usuarioVO = UsuarioVO
    End Sub

	''' <summary>
	''' This lets code in the same assembly reuse a BancoDeDados it already holds. The Friend
	''' _consultar and _obter depend on that, because they never open or close the connection
	''' themselves.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
		_BDados = BDados
		Me._usuarioVO = UsuarioVO
	End Sub
#End Region

#Region "Propriedades da Classe"

	''' <summary>
	''' This is the single connection holder for every call on this instance. Public methods open it
	''' on entry and close it in Finally, and each BO receives it through its constructor or through
	''' DefinirBDados.
	''' </summary>
	Private _BDados As BancoDeDados

	ReadOnly Property BDados() As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

	Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
	ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
		Get
			Return _usuarioVO
		End Get
	End Property
#End Region

#Region "Delegates - EventHandlers"
	Public Event AndamentoLayOutCamposNotaFiscalSaida(ByVal DsAndamento As String)
#End Region

#Region "Consultas"

	''' <summary>
	''' Both filters are optional: an omitted CdPessoaUsuaria is 0, because Nothing for Integer is
	''' 0, and an omitted NmCampo is "". Both values go unchanged to the DAL's _consultar, which
	''' decides how 0 and "" filter.
	''' </summary>
	Public Function Consultar(Optional CdPessoaUsuaria As Integer = Nothing, Optional NmCampo As String = "") As Generic.List(Of LayOutCamposNotaFiscalSaidaBO)

		Dim LayOutCamposNotaFiscalSaidaDAL	As ILayOutCamposNotaFiscalSaidaDAL = FabricaDeDados.FabricarLayOutCamposNotaFiscalSaidaDAL
		Dim DataReader						As Common.DbDataReader = Nothing
		Dim ListaLayOutCamposNotaFiscalSaida As New Generic.List(Of LayOutCamposNotaFiscalSaidaBO)

		Try
			BDados.AbrirConexao()
			' The permission check runs after the connection is opened, so Contexto._obterUsuario
			' inside _acessoPermitido runs with BDados open.
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			DataReader = LayOutCamposNotaFiscalSaidaDAL._consultar(BDados, CdPessoaUsuaria, NmCampo)

			Do While DataReader.Read
				' Each row becomes a new BO sharing this instance's BDados, so later writes
				' through those BOs use the same BancoDeDados.
				Dim LayOutCamposNotaFiscalSaida As New LayOutCamposNotaFiscalSaidaBO(BDados)

				With LayOutCamposNotaFiscalSaida

					' DBNull fallbacks: integer columns get Nothing, which is 0, Ic_Sincronizado
					' gets False, and Nm_Campo gets String.Empty. A null Qt_Caracter and a stored
					' 0 therefore both read back as 0.
					If DataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = CType(DataReader("Cd_PessoaUsuaria"), Integer)
					Else
						.CdPessoaUsuaria = Nothing
					End If

					If DataReader("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = CType(DataReader("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = Nothing
					End If

					If DataReader("Nm_Campo") IsNot DBNull.Value Then
						.NmCampo = CType(DataReader("Nm_Campo"), String)
					Else
						.NmCampo = String.Empty
					End If

					If DataReader("Qt_Caracter") IsNot DBNull.Value Then
						.QtCaracter = CType(DataReader("Qt_Caracter"), Integer)
					Else
						.QtCaracter = Nothing
					End If

					If DataReader("Qt_DistanciaEsquerdaEmMilimetro") IsNot DBNull.Value Then
						.QtDistanciaEsquerdaEmMilimetro = CType(DataReader("Qt_DistanciaEsquerdaEmMilimetro"), Integer)
					Else
						.QtDistanciaEsquerdaEmMilimetro = Nothing
					End If

					If DataReader("Qt_DistanciaTopoEmMilimetro") IsNot DBNull.Value Then
						.QtDistanciaTopoEmMilimetro = CType(DataReader("Qt_DistanciaTopoEmMilimetro"), Integer)
					Else
						.QtDistanciaTopoEmMilimetro = Nothing
					End If

					If DataReader("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CType(DataReader("No_CheckSum"), Integer)
					Else
						.NoCheckSum = Nothing
					End If

				End With

				ListaLayOutCamposNotaFiscalSaida.Add(LayOutCamposNotaFiscalSaida)

			Loop

		Catch ex As Exception
			' The caught exception is rethrown; the Finally block still runs whether the read
			' succeeded or failed.
			Throw ex
		Finally
			' By the time the list reaches the caller, the connection shared by the returned BOs
			' has already been closed here.
			BDados.FecharConexao()
			If DataReader IsNot Nothing Then DataReader.Close()
		End Try

        Return ListaLayOutCamposNotaFiscalSaida

	End Function

	Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NmCampo As String) As LayOutCamposNotaFiscalSaidaBO
		' Integer Nothing is 0, and a String compares equal to Nothing when it is Nothing or "".
		' So Obter(0, "") throws, while Obter(0, "ABC") or Obter(5, "") reaches the DAL. And does
		' not short-circuit, so both comparisons are always evaluated.
		If CdPessoaUsuaria = Nothing And NmCampo = Nothing Then
			Throw New Exception("Erro na consulta da LayOutCamposNotaFiscalSaida, não foi informado o código para pesquisa")
		End If
		Dim LayOutCamposNotaFiscalSaidaDAL	As ILayOutCamposNotaFiscalSaidaDAL = FabricaDeDados.FabricarLayOutCamposNotaFiscalSaidaDAL
		' With no initializer, this reference variable starts as Nothing. If the DAL call is never
		' reached, the Finally check therefore skips Close.
		Dim DataReader						As Common.DbDataReader
		Dim LayOutCamposNotaFiscalSaida		As LayOutCamposNotaFiscalSaidaBO = Nothing

		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			DataReader = LayOutCamposNotaFiscalSaidaDAL._obter(BDados, CdPessoaUsuaria, NmCampo)

			' Only the first row is read and any further rows are ignored. When the DAL returns no
			' row, the method returns Nothing, so callers must test for it.
			If DataReader.Read Then
				LayOutCamposNotaFiscalSaida = New LayOutCamposNotaFiscalSaidaBO(BDados)
				With LayOutCamposNotaFiscalSaida

					If DataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = CType(DataReader("Cd_PessoaUsuaria"), Integer)
					Else
						.CdPessoaUsuaria = Nothing
					End If

					If DataReader("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = CType(DataReader("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = Nothing
					End If

					If DataReader("Nm_Campo") IsNot DBNull.Value Then
						.NmCampo = CType(DataReader("Nm_Campo"), String)
					Else
						.NmCampo = String.Empty
					End If

					If DataReader("Qt_Caracter") IsNot DBNull.Value Then
						.QtCaracter = CType(DataReader("Qt_Caracter"), Integer)
					Else
						.QtCaracter = Nothing
					End If

					If DataReader("Qt_DistanciaEsquerdaEmMilimetro") IsNot DBNull.Value Then
						.QtDistanciaEsquerdaEmMilimetro = CType(DataReader("Qt_DistanciaEsquerdaEmMilimetro"), Integer)
					Else
						.QtDistanciaEsquerdaEmMilimetro = Nothing
					End If

					If DataReader("Qt_DistanciaTopoEmMilimetro") IsNot DBNull.Value Then
						.QtDistanciaTopoEmMilimetro = CType(DataReader("Qt_DistanciaTopoEmMilimetro"), Integer)
					Else
						.QtDistanciaTopoEmMilimetro = Nothing
					End If

					If DataReader("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CType(DataReader("No_CheckSum"), Integer)
					Else
						.NoCheckSum = Nothing
					End If

				End With

			End If

		Catch ex As Exception
			Throw ex

		Finally
			BDados.FecharConexao()
			If DataReader IsNot Nothing Then DataReader.Close()

		End Try

		Return LayOutCamposNotaFiscalSaida

	End Function

	''' <summary>
	''' Consulta sem abrir e fechar a conexão<br></br>
	''' Só pode ser acessado por dentro do BLL
	''' </summary>
	''' <param name="CdPessoaUsuaria"></param>
	''' <param name="NmCampo"></param>
	Friend Function _consultar(Optional CdPessoaUsuaria As Integer = Nothing, Optional NmCampo As String = "") As Generic.List(Of LayOutCamposNotaFiscalSaidaBO)

		' This is the same row mapping as Consultar, but without AbrirConexao or FecharConexao.
		' The caller must already have BDados open, and the connection stays in whatever state the
		' caller left it.
		Dim LayOutCamposNotaFiscalSaidaDAL	As ILayOutCamposNotaFiscalSaidaDAL = FabricaDeDados.FabricarLayOutCamposNotaFiscalSaidaDAL
		Dim DataReader						As Common.DbDataReader = Nothing
		Dim ListaLayOutCamposNotaFiscalSaida As New Generic.List(Of LayOutCamposNotaFiscalSaidaBO)

		Try
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			DataReader = LayOutCamposNotaFiscalSaidaDAL._consultar(BDados, CdPessoaUsuaria, NmCampo)

			Do While DataReader.Read
				Dim LayOutCamposNotaFiscalSaida As New LayOutCamposNotaFiscalSaidaBO(BDados)

				With LayOutCamposNotaFiscalSaida

					If DataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = CType(DataReader("Cd_PessoaUsuaria"), Integer)
					Else
						.CdPessoaUsuaria = Nothing
					End If

					If DataReader("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = CType(DataReader("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = Nothing
					End If

					If DataReader("Nm_Campo") IsNot DBNull.Value Then
						.NmCampo = CType(DataReader("Nm_Campo"), String)
					Else
						.NmCampo = String.Empty
					End If

					If DataReader("Qt_Caracter") IsNot DBNull.Value Then
						.QtCaracter = CType(DataReader("Qt_Caracter"), Integer)
					Else
						.QtCaracter = Nothing
					End If

					If DataReader("Qt_DistanciaEsquerdaEmMilimetro") IsNot DBNull.Value Then
						.QtDistanciaEsquerdaEmMilimetro = CType(DataReader("Qt_DistanciaEsquerdaEmMilimetro"), Integer)
					Else
						.QtDistanciaEsquerdaEmMilimetro = Nothing
					End If

					If DataReader("Qt_DistanciaTopoEmMilimetro") IsNot DBNull.Value Then
						.QtDistanciaTopoEmMilimetro = CType(DataReader("Qt_DistanciaTopoEmMilimetro"), Integer)
					Else
						.QtDistanciaTopoEmMilimetro = Nothing
					End If

					If DataReader("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CType(DataReader("No_CheckSum"), Integer)
					Else
						.NoCheckSum = Nothing
					End If

				End With

				ListaLayOutCamposNotaFiscalSaida.Add(LayOutCamposNotaFiscalSaida)

			Loop

		Catch ex As Exception
			Throw ex
		Finally
			' Only the reader is closed here; the connection is left to the caller.
			If DataReader IsNot Nothing Then DataReader.Close()
		End Try

        Return ListaLayOutCamposNotaFiscalSaida

	End Function

	''' <summary>
	''' Obter uma LayOutCamposNotaFiscalSaida usando DataReader sem abrir e fechar a conexão<br></br>
	''' Só pode ser acessado por dentro do BLL
	''' </summary>
	Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NmCampo As String) As LayOutCamposNotaFiscalSaidaBO
		' The same guard as in Obter applies: a code of 0 together with an empty or Nothing name
		' throws before any DAL call.
		If CdPessoaUsuaria = Nothing And NmCampo = Nothing Then
			Throw New Exception("Erro na consulta da LayOutCamposNotaFiscalSaida, não foi informado o código para pesquisa")
		End If
		Dim LayOutCamposNotaFiscalSaidaDAL	As ILayOutCamposNotaFiscalSaidaDAL = FabricaDeDados.FabricarLayOutCamposNotaFiscalSaidaDAL
		Dim DataReader						As Common.DbDataReader
		Dim LayOutCamposNotaFiscalSaida		As LayOutCamposNotaFiscalSaidaBO = Nothing

		Try
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			DataReader = LayOutCamposNotaFiscalSaidaDAL._obter(BDados, CdPessoaUsuaria, NmCampo)

			' No row means the method returns Nothing.
			If DataReader.Read Then
				LayOutCamposNotaFiscalSaida = New LayOutCamposNotaFiscalSaidaBO(BDados)
				With LayOutCamposNotaFiscalSaida

					If DataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = CType(DataReader("Cd_PessoaUsuaria"), Integer)
					Else
						.CdPessoaUsuaria = Nothing
					End If

					If DataReader("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = CType(DataReader("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = Nothing
					End If

					If DataReader("Nm_Campo") IsNot DBNull.Value Then
						.NmCampo = CType(DataReader("Nm_Campo"), String)
					Else
						.NmCampo = String.Empty
					End If

					If DataReader("Qt_Caracter") IsNot DBNull.Value Then
						.QtCaracter = CType(DataReader("Qt_Caracter"), Integer)
					Else
						.QtCaracter = Nothing
					End If

					If DataReader("Qt_DistanciaEsquerdaEmMilimetro") IsNot DBNull.Value Then
						.QtDistanciaEsquerdaEmMilimetro = CType(DataReader("Qt_DistanciaEsquerdaEmMilimetro"), Integer)
					Else
						.QtDistanciaEsquerdaEmMilimetro = Nothing
					End If

					If DataReader("Qt_DistanciaTopoEmMilimetro") IsNot DBNull.Value Then
						.QtDistanciaTopoEmMilimetro = CType(DataReader("Qt_DistanciaTopoEmMilimetro"), Integer)
					Else
						.QtDistanciaTopoEmMilimetro = Nothing
					End If

					If DataReader("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CType(DataReader("No_CheckSum"), Integer)
					Else
						.NoCheckSum = Nothing
					End If

				End With

			End If

		Catch ex As Exception
			Throw ex

		Finally
			If DataReader IsNot Nothing Then DataReader.Close()

		End Try

		Return LayOutCamposNotaFiscalSaida

	End Function

#End Region

#Region "Transações"

    ''' <summary>
    ''' Only items whose FoiAtualizado returns True are saved, and all of them run in one new
    ''' transaction. For example, a list of three with two changed calls _salvar twice. If the
    ''' second call throws, the scope is disposed without Complete and the first save is rolled back
    ''' too.
    ''' </summary>
    Public Sub Salvar(ByRef LayOutCamposNotaFiscalSaidaBO As Generic.List(Of LayOutCamposNotaFiscalSaidaBO))
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			' The connection is closed after the permission check and reopened inside the scope,
			' so the reopened connection takes part in the new transaction.
			BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any ambient one. These saves
            ' therefore commit or roll back on their own, even when Salvar is called inside an
            ' outer scope.
            Using scope As Transactions.TransactionScope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each LayOutCamposNotaFiscalSaidaBOItem As LayOutCamposNotaFiscalSaidaBO In LayOutCamposNotaFiscalSaidaBO
                    If LayOutCamposNotaFiscalSaidaBOItem.FoiAtualizado() = True Then
                        ' Each item is rebound to this instance's BDados before saving, so it
                        ' writes through the connection opened inside the scope.
                        LayOutCamposNotaFiscalSaidaBOItem.DefinirBDados(BDados)
                        LayOutCamposNotaFiscalSaidaBOItem._salvar()
                    End If
                Next LayOutCamposNotaFiscalSaidaBOItem
                ' Complete is the last statement in the scope. An exception in the loop skips it,
                ' and the disposal at End Using then rolls everything back.
                scope.Complete()
            End Using

		Catch ex As Exception
			Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' This single-item variant uses the same close-and-reopen pattern, running one _salvar in its
    ''' own new transaction. There is no FoiAtualizado check here, so the item is saved even when it
    ''' is unchanged.
    ''' </summary>
    Public Sub Salvar(ByRef LayOutCamposNotaFiscalSaidaBO As LayOutCamposNotaFiscalSaidaBO)
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Alterar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			BDados.FecharConexao()

			Using scope As Transactions.TransactionScope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				LayOutCamposNotaFiscalSaidaBO.DefinirBDados(BDados)
				LayOutCamposNotaFiscalSaidaBO._salvar()
				scope.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Permission is checked against "Alterar", not "Incluir". The returned BO is bound to BDados,
	''' but Finally closes the connection after the Return value is built and before the caller gets
	''' it.
	''' </summary>
	Public Function Novo() As LayOutCamposNotaFiscalSaidaBO
		Try
			BDados.AbrirConexao()

			If _acessoPermitido("Alterar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If

            Return New LayOutCamposNotaFiscalSaidaBO(BDados)

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' The method returns whatever _incluir returns. Unlike Salvar and Excluir, it creates no
	''' TransactionScope, so the insert runs directly on the opened connection.
	''' </summary>
	Public Function Incluir(ByRef LayOutCamposNotaFiscalSaida As LayOutCamposNotaFiscalSaidaBO) As Integer
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Incluir") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			End If

			LayOutCamposNotaFiscalSaida.DefinirBDados(BDados)
			Return (LayOutCamposNotaFiscalSaida._incluir)

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Like Incluir, this runs without a TransactionScope; the single _alterar call uses the
	''' connection opened here.
	''' </summary>
	Public Sub Alterar(ByRef LayOutCamposNotaFiscalSaida As LayOutCamposNotaFiscalSaidaBO)
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Alterar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If

			LayOutCamposNotaFiscalSaida.DefinirBDados(BDados)
			LayOutCamposNotaFiscalSaida._alterar()

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

    ''' <summary>
    ''' Every item in the list is deleted, with no FoiAtualizado filter, inside one new transaction.
    ''' If the third of five _excluir calls throws, the first two deletions are rolled back as well.
    ''' </summary>
    Public Sub Excluir(ByRef LayOutCamposNotaFiscalSaidaBO As Generic.List(Of LayOutCamposNotaFiscalSaidaBO), Optional IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using scope As Transactions.TransactionScope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each LayOutCamposNotaFiscalSaidaBOItem As LayOutCamposNotaFiscalSaidaBO In LayOutCamposNotaFiscalSaidaBO
                    ' Rebinding each item to BDados makes its delete run on the connection opened
                    ' inside the scope.
                    LayOutCamposNotaFiscalSaidaBOItem.DefinirBDados(BDados)
                    LayOutCamposNotaFiscalSaidaBOItem._excluir()
                Next LayOutCamposNotaFiscalSaidaBOItem
                scope.Complete()
            End Using

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

    ''' <summary>
    ''' This single-item delete runs in its own RequiresNew transaction, committed only when
    ''' _excluir returns normally.
    ''' </summary>
    Public Sub Excluir(ByRef LayOutCamposNotaFiscalSaidaBO As LayOutCamposNotaFiscalSaidaBO, Optional IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using scope As Transactions.TransactionScope = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
				LayOutCamposNotaFiscalSaidaBO.DefinirBDados(BDados)
				LayOutCamposNotaFiscalSaidaBO._excluir()
				scope.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

#End Region

#Region "Métodos Privados do BLL"
	''' <summary>
	''' Each of the names "Consultar", "Incluir", "Alterar", "Excluir" and "Impremir" yields True.
	''' Any other string throws ErroGenericoException with the method name in its message. Callers
	''' pass "Consultar" for reads, "Incluir" for Incluir, "Excluir" for deletes, and "Alterar" for
	''' Salvar, Novo and Alterar.
	''' </summary>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
		Dim _Autorizado As Boolean = False
        ' The user is resolved through Contexto._obterUsuario on every check, before the method
        ' name is examined, with BDados passed along. Every caller opens the connection before
        ' calling this.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, BDados)

		Select Case dsMetodo
			Case "Consultar"
				_Autorizado = True
			Case "Incluir"
				_Autorizado = True
			Case "Alterar"
				_Autorizado = True
			Case "Excluir"
				_Autorizado = True
			Case "Impremir"
				_Autorizado = True
			Case Else
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
		End Select

		Return _Autorizado

	End Function
#End Region

End Class
