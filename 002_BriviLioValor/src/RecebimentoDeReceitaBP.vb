' Wraps data access for receita receipt records with a per-call permission check and connection
' handling around a data-access object made by FabricaDeDados. Public methods open BDados, call
' _acessoPermitido, and then read rows into RecebimentoDeReceitaBO objects or hand the open BDados
' to the objects so they save, insert, update or delete themselves. The Friend constructor and the
' Friend _consultar and _obter methods let other code in the same assembly reuse a BancoDeDados
' whose connection it already manages. Batch saves and deletes check permission on one open
' connection, close it, and reopen it inside a new TransactionScope so that all the writes commit
' or roll back together.
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador

Public Class RecebimentoDeReceitaBP
    ''' <summary>
    ''' Connection wrapper shared by every method and passed into each RecebimentoDeReceitaBO, so
    ''' the objects read and write through the same connection this class opens and closes.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Calling user, passed to Contexto._obterUsuario on each permission check.
    ''' </summary>
    Private _usuarioVO as UsuarioVO

    ''' <summary>
    ''' Construtor para uso local apenas
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Always throws, so an instance can only be built with a module (public constructor) or an
        ' existing BancoDeDados (Friend constructor).
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RecebimentoDeReceitaBP sem informar o módulo do Sistema")
    End Sub


    ''' <summary>
    ''' Construtor para uso com seguraça através do controlador de segurança
    ''' </summary>
    ''' <param name="NoModuloSistema">Modulo do sistema chamador</param>
    ''' <param name="UsuarioVO">Usuário chamador do Metodo</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO as UsuarioVO)
		' Each listed module builds a BancoDeDados for that same module. A module value not
		' covered by any Case leaves _BDados as Nothing, and later calls through BDados would then
		' fail with a null reference.
		Select Case NoModuloSistema
	        Case Enumerador.ModuloSistema.BACKOFISCE
		        _BDados   = new BancoDeDados(Enumerador.ModuloSistema.BACKOFISCE, "")
	        Case Enumerador.ModuloSistema.LOJA_VIRTUAL
		        _BDados   = new BancoDeDados(Enumerador.ModuloSistema.LOJA_VIRTUAL, "")
	        Case Enumerador.ModuloSistema.BLOG
		        _BDados   = new BancoDeDados(Enumerador.ModuloSistema.BLOG, "")
	        Case Enumerador.ModuloSistema.FORUM
		        _BDados   = new BancoDeDados(Enumerador.ModuloSistema.FORUM, "")
	        Case Enumerador.ModuloSistema.EMISSOR
		        _BDados   = new BancoDeDados(Enumerador.ModuloSistema.EMISSOR, "")
	        Case Enumerador.ModuloSistema.NFCE
		        _BDados   = new BancoDeDados(Enumerador.ModuloSistema.NFCE, "")
	        Case Enumerador.ModuloSistema.NOTAFISCAL
		        _BDados   = new BancoDeDados(Enumerador.ModuloSistema.NOTAFISCAL, "")
	        Case Enumerador.ModuloSistema.PLANO_DE_VENDA
		        _BDados   = new BancoDeDados(Enumerador.ModuloSistema.PLANO_DE_VENDA, "")
	        Case Enumerador.ModuloSistema.AGENDAMENTO
		        _BDados   = new BancoDeDados(Enumerador.ModuloSistema.AGENDAMENTO, "")
	        Case Enumerador.ModuloSistema.TAREFA
		        _BDados   = new BancoDeDados(Enumerador.ModuloSistema.TAREFA, "")
	        Case Enumerador.ModuloSistema.FINANCEIRO
		        _BDados   = new BancoDeDados(Enumerador.ModuloSistema.FINANCEIRO, "")
	    End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Construtor usado apenas entre assemblys, para evitar segurança
    ''' </summary>
    ''' <param name="BDados">Ponteiro de uma conexão válida com o banco</param>
    ''' <param name="UsuarioVO">Usuário chamador do Metodo</param>
    ''' <remarks></remarks>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO as UsuarioVO)
        ' The caller keeps ownership of this BancoDeDados. The Friend _consultar and _obter
        ' methods use it without opening or closing the connection.
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Representa a conexão com o banco, responsável por abrir conexoes, 
    ''' criar e associar parametros, transações e executar queries
    ''' </summary>
    ''' <value>ponteiro de conexão com banco</value>
    ''' <returns>ponteiro de conexão com banco</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Usuário chamador do método
    ''' </summary>
    ''' <value>Usuario Chamador</value>
    ''' <returns>Usuario Chamador</returns>
    ''' <remarks></remarks>
    public readonly property usuarioVO as UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Evento de andamento
    ''' </summary>
    ''' <remarks></remarks>
    Public Event AndamentoRecebimentoDeReceita(DsAndamento As String)

    ''' <summary>
    ''' Consulta os recebimentos de receita
    ''' </summary>
    ''' <returns>Lista de objetos RecebimentoDeReceitaBO encontrados</returns>
    ''' <remarks></remarks>
    Public Function Consultar(Optional CdPessoaUsuaria As Integer = Nothing,
                              Optional NoRecebimento As Integer = Nothing,
                              Optional NoReceita As Integer = Nothing
                             ) As List(Of RecebimentoDeReceitaBO)

        ' A fresh DAL comes from the factory on every call. The Optional parameters default to
        ' Nothing, which for Integer is 0, and are passed to the DAL unchanged.
        Dim RecebimentoDeReceitaDAL as IRecebimentoDeReceitaDAL = FabricaDeDados.FabricarRecebimentoDeReceitaDAL
        Dim Dr As DbDataReader = Nothing
        Dim RecebimentoDeReceitaLISTBO as new List(Of RecebimentoDeReceitaBO)

        Try
            BDados.AbrirConexao()
            ' The permission check runs after the connection is opened because _acessoPermitido
            ' passes BDados to Contexto._obterUsuario.
            If Not _acessoPermitido("Consultar") then Throw new ErroGenericoException("Usuário não tem permissão para consultar")
            Dr = RecebimentoDeReceitaDAL._consultar(BDados, CdPessoaUsuaria,NoRecebimento,NoReceita)

            While Dr.Read()

                Dim RecebimentoDeReceitaBO as New RecebimentoDeReceitaBO(BDados)
                With RecebimentoDeReceitaBO
                    ' Each column is tested against DBNull before conversion because CInt or CBool
                    ' on DBNull.Value throws. A null column assigns Nothing, so a null No_CheckSum
                    ' gives 0 if the property is a plain Integer.
                    If Dr("Cd_PessoaUsuaria") is DbNull.Value Then .CdPessoaUsuaria = Nothing Else .CdPessoaUsuaria = CInt(Dr("Cd_PessoaUsuaria"))
                    If Dr("Ic_Sincronizado") is DbNull.Value Then .IcSincronizado = Nothing Else .IcSincronizado = CBool(Dr("Ic_Sincronizado"))
                    If Dr("No_Recebimento") is DbNull.Value Then .NoRecebimento = Nothing Else .NoRecebimento = CInt(Dr("No_Recebimento"))
                    If Dr("No_Receita") is DbNull.Value Then .NoReceita = Nothing Else .NoReceita = CInt(Dr("No_Receita"))
                    If Dr("No_CheckSum") is DbNull.Value Then .NoCheckSum = Nothing Else .NoCheckSum = CInt(Dr("No_CheckSum"))
                End With
                RecebimentoDeReceitaLISTBO.Add(RecebimentoDeReceitaBO)

            End While


        Catch Ex as Exception
            ' Any failure, including the permission exception, propagates to the caller after the
            ' Finally block has run.
            Throw Ex

        Finally
            ' Runs on success and failure alike, so the connection is closed whether the read
            ' finished or threw. Dr is checked for Nothing because the exception may occur before
            ' the reader is assigned.
            BDados.FecharConexao()
            if Dr IsNot Nothing then Dr.Close()
			
        End Try

        ' An empty list, not Nothing, is returned when no rows match.
        Return RecebimentoDeReceitaLISTBO

    End Function

	''' <summary>
	''' Pesquisa um objeto especifico usando o codigo competente
	''' </summary>
	''' <param name="CdPessoaUsuaria">FK->PessoaUsuaria, Chave Primária</param>
	''' <param name="NoRecebimento">Chave Primária</param>
	''' <param name="NoReceita">FK->Receita, Chave Primária</param>
	''' <remarks></remarks>
	Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer, ByRef NoReceita As Integer) As RecebimentoDeReceitaBO

		' Integer parameters equal Nothing when they are 0, so only the all-zero key is rejected.
		' For example, (5, 0, 0) passes to the DAL, while (0, 0, 0) throws before any connection
		' is opened.
		If CdPessoaUsuaria=Nothing and NoRecebimento=Nothing and NoReceita=Nothing Then
			Throw New Exception("Erro na consulta da RecebimentoDeReceita, não foi informado o código para pesquisa")
		End If

        Dim RecebimentoDeReceitaDAL as IRecebimentoDeReceitaDAL = FabricaDeDados.FabricarRecebimentoDeReceitaDAL
		Dim Dr as DbDataReader : Dim RecebimentoDeReceitaBO as RecebimentoDeReceitaBO = Nothing

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") then Throw new ErroGenericoException("Usuário não tem permissão para consultar")
            Dr =  RecebimentoDeReceitaDAL._obter(BDados, CdPessoaUsuaria, NoRecebimento, NoReceita)

            ' Only the first row is read. If there is no row the method returns Nothing, so
            ' callers must test the result before using it.
            If Dr.Read() Then

                RecebimentoDeReceitaBO = New RecebimentoDeReceitaBO(BDados)
                With RecebimentoDeReceitaBO
                    If Dr("Cd_PessoaUsuaria") is DbNull.Value Then .CdPessoaUsuaria = Nothing Else .CdPessoaUsuaria = CInt(Dr("Cd_PessoaUsuaria"))
                    If Dr("Ic_Sincronizado") is DbNull.Value Then .IcSincronizado = Nothing Else .IcSincronizado = CBool(Dr("Ic_Sincronizado"))
                    If Dr("No_Recebimento") is DbNull.Value Then .NoRecebimento = Nothing Else .NoRecebimento = CInt(Dr("No_Recebimento"))
                    If Dr("No_Receita") is DbNull.Value Then .NoReceita = Nothing Else .NoReceita = CInt(Dr("No_Receita"))
                    If Dr("No_CheckSum") is DbNull.Value Then .NoCheckSum = Nothing Else .NoCheckSum = CInt(Dr("No_CheckSum"))
                End With
			End If

        Catch Ex as Exception
        	Throw Ex

        Finally
            BDados.FecharConexao()
            if Dr IsNot Nothing then Dr.Close()
        End Try

        ' Returns Nothing when the key matched no row. Otherwise it returns a BO bound to this
        ' BDados.
        Return RecebimentoDeReceitaBO
	End Function

    ''' <summary>
    ''' Consulta os recebimentos de receita usando a conexão já aberta
    ''' </summary>
    ''' <returns>Lista de objetos RecebimentoDeReceitaBO encontrados</returns>
    ''' <remarks></remarks>
    Friend Function _consultar(Optional CdPessoaUsuaria As Integer = Nothing,
                              Optional NoRecebimento As Integer = Nothing,
                              Optional NoReceita As Integer = Nothing
                             ) As List(Of RecebimentoDeReceitaBO)

        ' Same mapping as Consultar, but it never opens or closes the connection, so BDados must
        ' already be open by the caller, typically code that built this class with the Friend
        ' constructor.
        Dim RecebimentoDeReceitaDAL as IRecebimentoDeReceitaDAL = FabricaDeDados.FabricarRecebimentoDeReceitaDAL
        Dim Dr As DbDataReader = Nothing
        Dim RecebimentoDeReceitaLISTBO as new List(Of RecebimentoDeReceitaBO)

        Try
            If Not _acessoPermitido("Consultar") then Throw new ErroGenericoException("Usuário não tem permissão para consultar")
            Dr = RecebimentoDeReceitaDAL._consultar(BDados, CdPessoaUsuaria,NoRecebimento,NoReceita)

            While Dr.Read()

                Dim RecebimentoDeReceitaBO as New RecebimentoDeReceitaBO(BDados)
                With RecebimentoDeReceitaBO
                    If Dr("Cd_PessoaUsuaria") is DbNull.Value Then .CdPessoaUsuaria = Nothing Else .CdPessoaUsuaria = CInt(Dr("Cd_PessoaUsuaria"))
                    If Dr("Ic_Sincronizado") is DbNull.Value Then .IcSincronizado = Nothing Else .IcSincronizado = CBool(Dr("Ic_Sincronizado"))
                    If Dr("No_Recebimento") is DbNull.Value Then .NoRecebimento = Nothing Else .NoRecebimento = CInt(Dr("No_Recebimento"))
                    If Dr("No_Receita") is DbNull.Value Then .NoReceita = Nothing Else .NoReceita = CInt(Dr("No_Receita"))
                    If Dr("No_CheckSum") is DbNull.Value Then .NoCheckSum = Nothing Else .NoCheckSum = CInt(Dr("No_CheckSum"))
                End With
                RecebimentoDeReceitaLISTBO.Add(RecebimentoDeReceitaBO)

            End While

        Catch Ex as Exception
            Throw Ex

        Finally
            ' Only the reader is closed here. The connection stays as the caller left it.
            if Dr IsNot Nothing then Dr.Close()
        End Try

        Return RecebimentoDeReceitaLISTBO

    End Function

	''' <summary>
	''' Pesquisa um objeto especifico usando o codigo competente
	''' </summary>
	''' <param name="CdPessoaUsuaria">FK->PessoaUsuaria, Chave Primária</param>
	''' <param name="NoRecebimento">Chave Primária</param>
	''' <param name="NoReceita">FK->Receita, Chave Primária</param>
	''' <remarks></remarks>
	Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer, ByRef NoReceita As Integer) As RecebimentoDeReceitaBO

		' Same all-zero key rule as Obter. For example, (0, 7, 0) is accepted and (0, 0, 0)
		' throws.
		If CdPessoaUsuaria=Nothing and NoRecebimento=Nothing and NoReceita=Nothing Then
			Throw New Exception("Erro na consulta da RecebimentoDeReceita, não foi informado o código para pesquisa")
		End If

        Dim RecebimentoDeReceitaDAL as IRecebimentoDeReceitaDAL = FabricaDeDados.FabricarRecebimentoDeReceitaDAL
		Dim Dr as DbDataReader : Dim RecebimentoDeReceitaBO as RecebimentoDeReceitaBO = Nothing

        Try
            ' The permission check still runs on the caller's connection, so that connection must
            ' be open before _obter is called.
            If Not _acessoPermitido("Consultar") then Throw new ErroGenericoException("Usuário não tem permissão para consultar")
            Dr =  RecebimentoDeReceitaDAL._obter(BDados, CdPessoaUsuaria, NoRecebimento, NoReceita)

            If Dr.Read() Then

                RecebimentoDeReceitaBO = New RecebimentoDeReceitaBO(BDados)
                With RecebimentoDeReceitaBO
                    If Dr("Cd_PessoaUsuaria") is DbNull.Value Then .CdPessoaUsuaria = Nothing Else .CdPessoaUsuaria = CInt(Dr("Cd_PessoaUsuaria"))
                    If Dr("Ic_Sincronizado") is DbNull.Value Then .IcSincronizado = Nothing Else .IcSincronizado = CBool(Dr("Ic_Sincronizado"))
                    If Dr("No_Recebimento") is DbNull.Value Then .NoRecebimento = Nothing Else .NoRecebimento = CInt(Dr("No_Recebimento"))
                    If Dr("No_Receita") is DbNull.Value Then .NoReceita = Nothing Else .NoReceita = CInt(Dr("No_Receita"))
                    If Dr("No_CheckSum") is DbNull.Value Then .NoCheckSum = Nothing Else .NoCheckSum = CInt(Dr("No_CheckSum"))
                End With
			End If

        Catch Ex as Exception
        	Throw Ex

        Finally
            if Dr IsNot Nothing then Dr.Close()
        End Try

        ' Nothing when no row was found, as in Obter.
        Return RecebimentoDeReceitaBO
	End Function				


	''' <summary>
	''' Salva em massa 
	''' </summary>
	''' <param name="RecebimentoDeReceitaBO"></param>
	''' <remarks></remarks>
	Public Sub Salvar(ByRef RecebimentoDeReceitaBO As List(Of RecebimentoDeReceitaBO))

		' The permission check gets its own short-lived connection, which is closed before the
		' transaction starts, so the writes below run on a connection opened inside the scope.
		Try
			BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") then Throw new ErroGenericoException("Usuário não tem permissão para salvar")
	        BDados.FecharConexao()

	        ' RequiresNew starts a transaction independent of any transaction the caller may
	        ' already have, so these saves commit or roll back on their own.
	        Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
		        ' Opened inside the scope so the connection takes part in the ambient transaction
		        ' created above.
		        BDados.AbrirConexao()
		        
		        For Each i as RecebimentoDeReceitaBO in RecebimentoDeReceitaBO
			        ' Only objects whose FoiAtualizado flag is True are written. Untouched items
			        ' are skipped and do not need a valid BDados.
			        If i.FoiAtualizado Then
				        ' Each object is rebound to this class's BDados so that _salvar uses the
				        ' connection enlisted in the transaction.
				        i.DefinirBDados(BDados)
				        i._salvar()
			        End If
		        Next
		        ' Complete must be reached for the writes to commit. If any _salvar throws, the
		        ' Using block disposes the scope without Complete and all writes in the batch are
		        ' rolled back.
		        ts.Complete()
		        
	        End Using

		Catch Ex as Exception
			Throw Ex

		Finally
			' Closes the connection opened inside the scope, or the permission-check connection if
			' the failure happened earlier.
			BDados.FecharConexao()

		End Try

	End Sub

	''' <summary>
	''' Salva um objeto
	''' </summary>
	''' <param name="RecebimentoDeReceitaBO"></param>
	''' <remarks></remarks>
	Public Sub Salvar(ByRef RecebimentoDeReceitaBO As RecebimentoDeReceitaBO)

		' Same sequence as the batch Salvar: check permission on one connection, close it, then
		' save inside a new transaction. Unlike the batch version, the object is saved without
		' testing FoiAtualizado.
		Try
			BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") then Throw new ErroGenericoException("Usuário não tem permissão para salvar")
	        BDados.FecharConexao()

	        Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
		        BDados.AbrirConexao()

		        RecebimentoDeReceitaBO.DefinirBDados(BDados)
		        ' Any exception skips Complete, so the scope rolls back this single save on
		        ' dispose.
		        RecebimentoDeReceitaBO._salvar()

		        ts.Complete()
	        End Using

		Catch Ex as Exception
			Throw Ex

		Finally
			BDados.FecharConexao()

		End Try

	End Sub


	''' <summary>
	''' Cria um Objeto novo RecebimentoDeReceita
	''' </summary>
	''' <return>Retorna um objeto RecebimentoDeReceitaBO para ser persistido</return>
	''' <remarks></remarks>
	Public Function Novo() As RecebimentoDeReceitaBO

        ' Opens the connection only so the permission check can run. No row is written here; the
        ' returned object is persisted later through Incluir or Salvar.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            ' The new object holds a reference to BDados. The Finally block closes the connection
            ' after this value is computed, so the object is handed back with a closed connection.
            Return new RecebimentoDeReceitaBO(BDados)

        Catch Ex as Exception
            Throw Ex

        Finally
            BDados.FecharConexao()

        End Try
	End Function
	
	''' <summary>
	''' Salva um Objeto Novo RecebimentoDeReceita
	''' </summary>
	''' <param name="RecebimentoDeReceita">Objeto a ser criado no Banco de dados</param>
	''' <remarks></remarks>	
	Public Function Incluir(ByRef RecebimentoDeReceita As RecebimentoDeReceitaBO) As Integer 

		' Unlike Salvar and Excluir, the insert runs on the connection directly, with no
		' TransactionScope.
		Try
			BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

			RecebimentoDeReceita.DefinirBDados(BDados)
			' Returns whatever Integer _incluir produces. The connection is still closed by the
			' Finally block after the return value is taken.
			Return RecebimentoDeReceita._incluir()

		Catch Ex as Exception
			Throw Ex

		Finally
			BDados.FecharConexao()
		End Try 

		
	End Function 

	''' <summary>
	''' Altera um objeto ja existente no Banco de dados
	''' </summary>
	''' <param name="RecebimentoDeReceita">Objeto a ser atualizado no Banco de dados</param>
	''' <remarks></remarks>
	Public Sub Alterar(ByRef RecebimentoDeReceita As RecebimentoDeReceitaBO)

		' Runs the update directly on the open connection with no TransactionScope, and requires
		' the Alterar permission.
		Try
			BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

			RecebimentoDeReceita.DefinirBDados(BDados)
			RecebimentoDeReceita._alterar()

		Catch Ex as Exception
			Throw Ex

		Finally
			BDados.FecharConexao()
		End Try 
        
	End Sub

	''' <summary>
	''' Exclui uma lista de objetos EMLote Existente no banco de dados
	''' </summary>
	''' <param name="RecebimentoDeReceitaBO">Objetos a serem excluídos do Banco de dados</param>
	''' <remarks></remarks>
	Public Sub Excluir(ByRef RecebimentoDeReceitaBO As List(Of RecebimentoDeReceitaBO),Optional ByVal IcSincronizando As Boolean = False)

		' Permission is checked on its own connection, which is closed before the transactional
		' delete starts.
		Try
			BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			BDados.FecharConexao()

			' RequiresNew puts every delete in one independent transaction, so a failure on any
			' item rolls back the deletes already made in the batch.
			Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()

				' Every item in the list is deleted. There is no FoiAtualizado filter here, unlike
				' the batch Salvar.
				For Each i As RecebimentoDeReceitaBO in RecebimentoDeReceitaBO
					i.DefinirBDados(BDados)
					i._excluir()
				Next
				ts.Complete()
			End Using

		Catch Ex as Exception
			Throw Ex

		Finally
			BDados.FecharConexao()
		End Try

	End Sub

	''' <summary>
	''' Exclui o objeto existente no banco de dados
	''' </summary>
	''' <param name="RecebimentoDeReceitaBO">Objeto a ser excluído do Banco de dados</param>
	''' <remarks></remarks>
	Public Sub Excluir(ByRef RecebimentoDeReceitaBO As RecebimentoDeReceitaBO,Optional ByVal IcSincronizando As Boolean = False)

		' Same check, close, and transactional sequence as the batch Excluir, applied to one
		' object.
		Try
			BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			BDados.FecharConexao()

			Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()

				RecebimentoDeReceitaBO.DefinirBDados(BDados)
				' If _excluir throws, Complete is skipped and the delete is rolled back when the
				' scope is disposed.
				RecebimentoDeReceitaBO._excluir()

				ts.Complete()
			End Using

		Catch Ex as Exception
			Throw Ex

		Finally
			BDados.FecharConexao()
		End Try

	End Sub

	''' <summary>
	''' verifica se o usuario tema acesso ao metodo chamado
	''' </summary>
	''' <returns>True or false</returns>
	''' <remarks></remarks>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
		' Returns True for each of the five method names in the Select. Any other name throws, so
		' callers never receive False from this function.
		Dim Result As Boolean = False

        ' The user is resolved through the open BDados, which is why every caller opens or already
        ' has an open connection before calling this function.
        Dim UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

		Select Case dsMetodo
			Case "Consultar"
				Result = True
			Case "Incluir"
				Result = True
			Case "Alterar"
				Result = True
			Case "Excluir"
				Result = True
			Case "Impremir"
				Result = True
			Case Else
				' A misspelled or unknown method name ends in an exception rather than a False
				' result.
				Throw new ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
		End Select
		
		Return Result
	End Function

End Class
