Imports System.Data.Common
Imports System.Transactions

''' <summary>
''' Esta classe é responsável por controlar a camada de persistência dos dados, ou seja, solicitar que os objetos de negócio e chaves sejam manipulados na camada DALSQL
''' </summary>
''' <remarks></remarks>
Public Class ProdutoProgramaFidelidadeAdministradoraBP


	Public Event AndamentoProdutoProgramaFidelidadeAdministradora(ByVal DsAndamento As String)

	Private _BDados As BancoDeDados
	Private _usuarioVO As Comum.UsuarioVO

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

	''' <summary>
	''' Método construtor.
	''' </summary>
	''' <remarks></remarks>
	Sub New()
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ProdutoProgramaFidelidadeAdministradoraBP sem informar o módulo do Sistema")
	End Sub

	''' <summary>
	''' Método construtor.
	''' </summary>
	''' <param name="NoModuloSistema">Recebe uma enumerador ModuloSistema.</param>
	''' <remarks></remarks>
	Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
		Select Case NoModuloSistema
			Case Comum.Enumerador.ModuloSistema.FATURAMENTO
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FATURAMENTO, "")
			Case Comum.Enumerador.ModuloSistema.FINANCEIRO
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FINANCEIRO, "")
			Case Comum.Enumerador.ModuloSistema.SEGURANCA
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SEGURANCA, "")
			Case Comum.Enumerador.ModuloSistema.TRANSPORTE
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.TRANSPORTE, "")
			Case Comum.Enumerador.ModuloSistema.CONTABIL
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CONTABIL, "")
			Case Comum.Enumerador.ModuloSistema.PARCERIA
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PARCERIA, "")
			Case Comum.Enumerador.ModuloSistema.DFE
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DFE, "")
			Case Comum.Enumerador.ModuloSistema.BI
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BI, "")
			Case Comum.Enumerador.ModuloSistema.SUPORTE
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SUPORTE, "")
			Case Comum.Enumerador.ModuloSistema.LOG
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.LOG, "")

		End Select
		Me._usuarioVO = UsuarioVO
	End Sub

	''' <summary>
	''' Método construtor.
	''' </summary>
	''' <param name="BDados">Recebe uma classe BancoDeDados.</param>
	''' <remarks></remarks>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
		Me._BDados = BDados
		Me._usuarioVO = UsuarioVO
	End Sub

	''' <summary>
	''' Consultar 
	''' </summary>
	''' <returns>List(Of ProdutoProgramaFidelidadeAdministradoraBO)</returns>
    ''' <param name="CdPessoaUsuaria">    Filtro de pesquisa    </param>
    ''' <param name="CdProduto">    Filtro de pesquisa    </param>
    ''' <param name="CdProgramaFidelidadeAdministradora">    Filtro de pesquisa    </param>
    ''' <remarks>Método Público</remarks>
    Public Function Consultar(Optional CdPessoaUsuaria As Integer = 0, Optional CdProduto As Integer = 0, Optional CdProgramaFidelidadeAdministradora As Integer = 0) As List(Of ProdutoProgramaFidelidadeAdministradoraBO)
		Dim _FabricaDeDados As IProdutoProgramaFidelidadeAdministradoraDAL
		_FabricaDeDados = FabricaDeDados.FabricarProdutoProgramaFidelidadeAdministradoraDAL
        Dim dr As DbDataReader = Nothing
        Dim l As New List(Of ProdutoProgramaFidelidadeAdministradoraBO)

		Try
			Me.BDados.AbrirConexao()
			If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = _FabricaDeDados._consultar(Me.BDados, CdPessoaUsuaria, CdProduto, CdProgramaFidelidadeAdministradora)
            While dr.Read()
                Dim bo As New ProdutoProgramaFidelidadeAdministradoraBO(Me.BDados)
                With bo
                    If Not dr("Cd_PessoaUsuaria") Is System.DBNull.Value Then .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If Not dr("Cd_Produto") Is System.DBNull.Value Then .CdProduto = CInt(dr("Cd_Produto")) Else .CdProduto = Nothing
                    If Not dr("Cd_ProgramaFidelidadeAdministradora") Is System.DBNull.Value Then .CdProgramaFidelidadeAdministradora = CInt(dr("Cd_ProgramaFidelidadeAdministradora")) Else .CdProgramaFidelidadeAdministradora = Nothing
                    If Not dr("Ds_ModalidadeProduto") Is System.DBNull.Value Then .DsModalidadeProduto = CStr(dr("Ds_ModalidadeProduto")) Else .DsModalidadeProduto = String.Empty
                    If Not dr("No_CheckSum") Is System.DBNull.Value Then .NoCheckSum = CInt(dr("No_CheckSum")) Else .NoCheckSum = Nothing
				End With
                l.Add(bo)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
            If Not dr Is Nothing Then
                dr.Close()
            End If
		End Try
        Return l
	End Function

	''' <summary>
	''' Obter 
	''' </summary>
	''' <returns>ProdutoProgramaFidelidadeAdministradoraBO</returns>
	''' <param name="CdPessoaUsuaria"></param>
	''' <param name="CdProduto"></param>
	''' <param name="CdProgramaFidelidadeAdministradora"></param>
	''' <remarks>Método Público</remarks>
	Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) As ProdutoProgramaFidelidadeAdministradoraBO
		If CdPessoaUsuaria = 0 And CdProduto = 0 And CdProgramaFidelidadeAdministradora = 0 Then Throw New Exception("Erro na consulta da ProdutoProgramaFidelidadeAdministradora, não foi informado o código para pesquisa")
		Dim _FabricaDeDados As IProdutoProgramaFidelidadeAdministradoraDAL
		_FabricaDeDados = FabricaDeDados.FabricarProdutoProgramaFidelidadeAdministradoraDAL
		Dim o As ProdutoProgramaFidelidadeAdministradoraBO = Nothing
		Dim dr As DbDataReader
		Try
			Me.BDados.AbrirConexao()
			If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			dr = _FabricaDeDados._obter(Me.BDados, CdPessoaUsuaria, CdProduto, CdProgramaFidelidadeAdministradora)
			If dr.Read() Then
                Dim bo As New ProdutoProgramaFidelidadeAdministradoraBO(Me.BDados)
                With bo
                    If Not dr("Cd_PessoaUsuaria") Is System.DBNull.Value Then .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If Not dr("Cd_Produto") Is System.DBNull.Value Then .CdProduto = CInt(dr("Cd_Produto")) Else .CdProduto = Nothing
                    If Not dr("Cd_ProgramaFidelidadeAdministradora") Is System.DBNull.Value Then .CdProgramaFidelidadeAdministradora = CInt(dr("Cd_ProgramaFidelidadeAdministradora")) Else .CdProgramaFidelidadeAdministradora = Nothing
                    If Not dr("Ds_ModalidadeProduto") Is System.DBNull.Value Then .DsModalidadeProduto = CStr(dr("Ds_ModalidadeProduto")) Else .DsModalidadeProduto = String.Empty
                    If Not dr("No_CheckSum") Is System.DBNull.Value Then .NoCheckSum = CInt(dr("No_CheckSum")) Else .NoCheckSum = Nothing
				End With
                o = bo
            End If
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
			If Not dr Is Nothing Then
				dr.Close()
			End If
		End Try
		Return o
	End Function

	''' <summary>
	''' Trás os dados da entidade ProdutoProgramaFidelidadeAdministradora com uma lista de códigos chaves passadas por parâmetro.
	''' </summary>
	''' <param name="CdPessoaUsuaria">Chave primária - Cd_PessoaUsuaria.</param>
	''' <param name="CdProduto">Chave primária - Cd_Produto.</param>
	''' <param name="CdProgramaFidelidadeAdministradora">Chave primária - Cd_ProgramaFidelidadeAdministradora.</param>
	''' <returns>Retorna uma classe ProdutoProgramaFidelidadeAdministradoraBO.</returns>
	''' <remarks>Método interno do módulo ProgramaFidelidadeAdministradoraBP</remarks>
	Friend Function _consultar(Optional CdPessoaUsuaria As Integer = 0, Optional CdProduto As Integer = 0, Optional CdProgramaFidelidadeAdministradora As Integer = 0) As List(Of ProdutoProgramaFidelidadeAdministradoraBO)
		Dim _FabricaDeDados As IProdutoProgramaFidelidadeAdministradoraDAL
		_FabricaDeDados = FabricaDeDados.FabricarProdutoProgramaFidelidadeAdministradoraDAL
        Dim dr As DbDataReader = Nothing
        Dim l As New List(Of ProdutoProgramaFidelidadeAdministradoraBO)
		Try
			If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = _FabricaDeDados._consultar(Me.BDados, CdPessoaUsuaria, CdProduto, CdProgramaFidelidadeAdministradora)
            While dr.Read()
                Dim bo As New ProdutoProgramaFidelidadeAdministradoraBO(Me.BDados)
                With bo
                    If Not dr("Cd_PessoaUsuaria") Is System.DBNull.Value Then .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If Not dr("Cd_Produto") Is System.DBNull.Value Then .CdProduto = CInt(dr("Cd_Produto")) Else .CdProduto = Nothing
                    If Not dr("Cd_ProgramaFidelidadeAdministradora") Is System.DBNull.Value Then .CdProgramaFidelidadeAdministradora = CInt(dr("Cd_ProgramaFidelidadeAdministradora")) Else .CdProgramaFidelidadeAdministradora = Nothing
                    If Not dr("Ds_ModalidadeProduto") Is System.DBNull.Value Then .DsModalidadeProduto = CStr(dr("Ds_ModalidadeProduto")) Else .DsModalidadeProduto = String.Empty
                    If Not dr("No_CheckSum") Is System.DBNull.Value Then .NoCheckSum = CInt(dr("No_CheckSum")) Else .NoCheckSum = Nothing
				End With
                l.Add(bo)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			If Not dr Is Nothing Then
				dr.Close()
			End If
		End Try
        Return l
	End Function

	''' <summary>
	''' Traz os dados da entidade ProdutoProgramaFidelidadeAdministradoraBO com uma lista de códigos chaves passadas por parâmetro.
	''' </summary>
	''' <param name="CdPessoaUsuaria">Chave primária - Cd_PessoaUsuaria.</param>
	''' <param name="CdProduto">Chave primária - Cd_Produto.</param>
	''' <param name="CdProgramaFidelidadeAdministradora">Chave primária - Cd_ProgramaFidelidadeAdministradora.</param>
	''' <returns>Retorna uma classe ProdutoProgramaFidelidadeAdministradoraBO.</returns>
	''' <remarks>Método está com o modificador de escopo em Friend, para acessibilidade apenas no namespace e nos módulos BL e BL do Valor.</remarks>
	Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) As ProdutoProgramaFidelidadeAdministradoraBO
		If CdPessoaUsuaria = 0 And CdProduto = 0 And CdProgramaFidelidadeAdministradora = 0 Then Throw New Exception("Erro na consulta da ProdutoProgramaFidelidadeAdministradora, não foi informado o código para pesquisa")
        Dim _FabricaDeDados As IProdutoProgramaFidelidadeAdministradoraDAL
        _FabricaDeDados = FabricaDeDados.FabricarProdutoProgramaFidelidadeAdministradoraDAL
		Dim dr As DbDataReader
		Dim o As ProdutoProgramaFidelidadeAdministradoraBO = Nothing
		Try
			If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			dr = _FabricaDeDados._obter(Me.BDados, CdPessoaUsuaria, CdProduto, CdProgramaFidelidadeAdministradora)
			If dr.Read() Then
                Dim bo As New ProdutoProgramaFidelidadeAdministradoraBO(Me.BDados)
                With bo
                    If Not dr("Cd_PessoaUsuaria") Is System.DBNull.Value Then .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If Not dr("Cd_Produto") Is System.DBNull.Value Then .CdProduto = CInt(dr("Cd_Produto")) Else .CdProduto = Nothing
                    If Not dr("Cd_ProgramaFidelidadeAdministradora") Is System.DBNull.Value Then .CdProgramaFidelidadeAdministradora = CInt(dr("Cd_ProgramaFidelidadeAdministradora")) Else .CdProgramaFidelidadeAdministradora = Nothing
                    If Not dr("Ds_ModalidadeProduto") Is System.DBNull.Value Then .DsModalidadeProduto = CStr(dr("Ds_ModalidadeProduto")) Else .DsModalidadeProduto = String.Empty
                    If Not dr("No_CheckSum") Is System.DBNull.Value Then .NoCheckSum = CInt(dr("No_CheckSum")) Else .NoCheckSum = Nothing
				End With
                o = bo
            End If
		Catch ex As Exception
			Throw ex
		Finally
			If Not dr Is Nothing Then
				dr.Close()
			End If
		End Try
		Return o
	End Function

	''' <summary>
	''' Responsável por salvar um lote de objetos ProdutoProgramaFidelidadeAdministradoraBO.
	''' Esta rotina detecta através do estado (status) do objeto ProdutoProgramaFidelidadeAdministradora, quando o objeto é novo e então executa a inserção
	''' ou quando o objeto já existe e então executa a alteração.
	''' </summary>
	''' <param name="ProdutoProgramaFidelidadeAdministradoraBO"></param>
	''' <remarks>Método público</remarks>
	Public Sub Salvar(ByRef ProdutoProgramaFidelidadeAdministradoraBO As List(Of ProdutoProgramaFidelidadeAdministradoraBO))
		Try
			Me.BDados.AbrirConexao()
			If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			Me.BDados.FecharConexao()
			Using Sessao As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()
				For Each bo As ProdutoProgramaFidelidadeAdministradoraBO In ProdutoProgramaFidelidadeAdministradoraBO
					If bo.FoiAtualizado Then
						bo.DefinirBDados(Me.BDados)
						bo._salvar()
					End If
				Next
				Sessao.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Responsável por salvar um objetos ProdutoProgramaFidelidadeAdministradoraBO.
	''' Esta rotina detecta através do estado (status) do objeto ProdutoProgramaFidelidadeAdministradoraBO, quando o objeto é novo e então executa a inserção
	''' ou quando o objeto já existe e então executa a alteração.
	''' </summary>
	''' <param name="ProdutoProgramaFidelidadeAdministradoraBO"></param>
	''' <remarks>Método público</remarks>
	Public Sub Salvar(ByRef ProdutoProgramaFidelidadeAdministradoraBO As ProdutoProgramaFidelidadeAdministradoraBO)
		Try
			Me.BDados.AbrirConexao()
			If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			Me.BDados.FecharConexao()
			Using Sessao As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()
				ProdutoProgramaFidelidadeAdministradoraBO.DefinirBDados(Me.BDados)
				ProdutoProgramaFidelidadeAdministradoraBO._salvar()
				Sessao.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Alimenta e retorna um objeto novo ProdutoProgramaFidelidadeAdministradoraBO.
	''' </summary>
	''' <returns>Retorna um objeto ProdutoProgramaFidelidadeAdministradoraBO</returns>
	''' <remarks>Método Público.</remarks>
	Public Function Novo() As ProdutoProgramaFidelidadeAdministradoraBO
		Try
			Me.BDados.AbrirConexao()
			If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			Return New ProdutoProgramaFidelidadeAdministradoraBO(Me.BDados)
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Responsável por inserir um objetos ProdutoProgramaFidelidadeAdministradoraBO.
	''' Esta rotina detecta através do estado (status) do objeto ProdutoProgramaFidelidadeAdministradoraBO, quando o objeto é novo e então executa a inserção
	''' ou quando o objeto já existe e então executa a alteração.
	''' </summary>
	''' <param name="ProdutoProgramaFidelidadeAdministradora"></param>
	''' <remarks>Método público</remarks>
	Public Function Incluir(ByRef ProdutoProgramaFidelidadeAdministradora As ProdutoProgramaFidelidadeAdministradoraBO) As Integer
		Try
			Me.BDados.AbrirConexao()
			If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			ProdutoProgramaFidelidadeAdministradora.DefinirBDados(Me.BDados)
			Return ProdutoProgramaFidelidadeAdministradora._incluir()
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Responsável por alterar um objetos ProdutoProgramaFidelidadeAdministradoraBO.
	''' Esta rotina detecta através do estado (status) do objeto ProdutoProgramaFidelidadeAdministradoraBO, quando o objeto é novo e então executa a inserção
	''' ou quando o objeto já existe e então executa a alteração.
	''' </summary>
	''' <param name="ProdutoProgramaFidelidadeAdministradora"></param>
	''' <remarks>Método público</remarks>
	Public Sub Alterar(ByRef ProdutoProgramaFidelidadeAdministradora As ProdutoProgramaFidelidadeAdministradoraBO)
		Try
			Me.BDados.AbrirConexao()
			If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			ProdutoProgramaFidelidadeAdministradora.DefinirBDados(Me.BDados)
			ProdutoProgramaFidelidadeAdministradora._alterar()
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Responsável por excluir um ou mais objetos ProdutoProgramaFidelidadeAdministradoraBO passados por coleção List.
	''' </summary>
	''' <param name="ProdutoProgramaFidelidadeAdministradoraBO"></param>
	''' <param name="IcSincronizando"></param>
	''' <remarks>Método público da classe ProgramaFidelidadeAdministradoraBP</remarks>
	Public Sub Excluir(ByRef ProdutoProgramaFidelidadeAdministradoraBO As List(Of ProdutoProgramaFidelidadeAdministradoraBO), Optional ByVal IcSincronizando As Boolean = False)
		Try
			Me.BDados.AbrirConexao()
			If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			Me.BDados.FecharConexao()
			Using Sessao As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()
				For Each bo As ProdutoProgramaFidelidadeAdministradoraBO In ProdutoProgramaFidelidadeAdministradoraBO
					bo.DefinirBDados(Me.BDados)
					bo._excluir()
				Next
				Sessao.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Responsável por excluir um objeto ProdutoProgramaFidelidadeAdministradoraBO.
	''' </summary>
	''' <param name="ProdutoProgramaFidelidadeAdministradoraBO"></param>
	''' <param name="IcSincronizando">Informe True quando a chamada partir de uma sicronização de dados.</param>
	''' <remarks>Método público da classe ProgramaFidelidadeAdministradoraBP</remarks>
	Public Sub Excluir(ByRef ProdutoProgramaFidelidadeAdministradoraBO As ProdutoProgramaFidelidadeAdministradoraBO, Optional ByVal IcSincronizando As Boolean = False)

		Try
			Me.BDados.AbrirConexao()

			If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			Me.BDados.FecharConexao()

			Using Sessao As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()
				ProdutoProgramaFidelidadeAdministradoraBO.DefinirBDados(Me.BDados)
				ProdutoProgramaFidelidadeAdministradoraBO._excluir()
				Sessao.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

		Dim blRetorno As Boolean = False
		Dim UsuarioBO As UsuarioBO

		UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

		Select Case dsMetodo
			Case "Consultar"
				blRetorno = True
			Case "Incluir"
				blRetorno = True
			Case "Alterar"
				blRetorno = True
			Case "Excluir"
				blRetorno = True
			Case "Imprimir"
				blRetorno = True
			Case Else
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
		End Select

		Return blRetorno

	End Function

End Class
