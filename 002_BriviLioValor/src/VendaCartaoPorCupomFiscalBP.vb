Option Explicit On
Option Strict On

Imports BriviLio.Valor.Comum

Public Class VendaCartaoPorCupomFiscalBP

	Private _BDados As BancoDeDados
	Private _usuarioVO As UsuarioVO

#Region " CONSTRUTORES "
	''' <summary>
	''' Classe de negócio do objeto VendaCartaoPorCupomFiscal
	''' </summary>
	Public Sub New()
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe VendaCartaoPorCupomFiscalBP sem informar o módulo do Sistema")
	End Sub

	''' <summary>
	''' Classe de negócio do objeto VendaCartaoPorCupomFiscal
	''' </summary>
	Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema,
				   ByRef UsuarioVO As UsuarioVO)

		Select Case NoModuloSistema
			Case Enumerador.ModuloSistema.CTe : _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe, "")
			Case Enumerador.ModuloSistema.CrmProjecao : _BDados = New BancoDeDados(Enumerador.ModuloSistema.CrmProjecao, "")
			Case Enumerador.ModuloSistema.Financeiro : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
			Case Enumerador.ModuloSistema.Fiscal : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")
			Case Enumerador.ModuloSistema.Estoque : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Estoque, "")
			Case Enumerador.ModuloSistema.VendasSite : _BDados = New BancoDeDados(Enumerador.ModuloSistema.VendasSite, "")
			Case Enumerador.ModuloSistema.CmsBlog : _BDados = New BancoDeDados(Enumerador.ModuloSistema.CmsBlog, "")
			Case Enumerador.ModuloSistema.BackOffice : _BDados = New BancoDeDados(Enumerador.ModuloSistema.BackOffice, "")
			Case Enumerador.ModuloSistema.ContaCorrente : _BDados = New BancoDeDados(Enumerador.ModuloSistema.ContaCorrente, "")
			Case Enumerador.ModuloSistema.OrcamentoVenda : _BDados = New BancoDeDados(Enumerador.ModuloSistema.OrcamentoVenda, "")
			Case Enumerador.ModuloSistema.MDFe : _BDados = New BancoDeDados(Enumerador.ModuloSistema.MDFe, "")
		End Select
		_usuarioVO = UsuarioVO

	End Sub

	''' <summary>
	''' Classe de negócio do objeto VendaCartaoPorCupomFiscal
	''' </summary>
	''' <param name="BDados">conexão com o banco de dados ja aberta</param>
	''' <param name="usuarioVO">pessoa que esta logando no sistema</param>
	Friend Sub New(ByRef BDados As BancoDeDados, _
				   ByRef UsuarioVO As UsuarioVO)

		_BDados = BDados
		_usuarioVO = UsuarioVO

	End Sub

	''' <summary>
	''' conexão com o banco de dados
	''' </summary>
	Public ReadOnly Property BDados As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

	''' <summary>
	''' pessoa que esta logada no sistema e ta usando as classes da aplicação
	''' </summary>
	Public ReadOnly Property usuarioVO As UsuarioVO
		Get
			Return _usuarioVO
		End Get
	End Property
#End Region

#Region " EVENTOS "
	''' <summary>
	''' Evento de atualização do status de salvamento da classe de negócios.
	''' </summary>
	Public Event AndamentoVendaCartaoPorCupomFiscal(ByVal DsAndamento As String)
#End Region

#Region " PÚBLICO "

	''' <summary>
	''' Consulta objetos VendaCartaoPorCupomFiscalBO no banco de dados pelos dados informados.
	''' </summary>
	''' <param name="CdCartao">Código da Cartao.</param>
	''' <param name="CdPessoaUsuaria">Código da PessoaUsuaria.</param>
	''' <param name="CdTipoCartao">Código do tipo do Cartao da VendaCartaoPorCupomFiscal</param>
	''' <param name="DtEmissao">Data da Emissão do cupom Fiscal.</param>
	''' <param name="NoCupomFiscal">Número Cupom Fiscal.</param>
	''' <param name="NoImpressora">Número da Impressora</param>
	''' <returns>Retornará uma coleção de objetos VendaCartaoPorCupomFiscalBO</returns>
	Public Function Consultar(Optional ByVal CdCartao As Integer = 0,
							  Optional ByVal CdPessoaUsuaria As Integer = 0,
							  Optional ByVal CdTipoCartao As Integer = 0,
							  Optional ByVal DtEmissao As Date = Nothing,
							  Optional ByVal NoCupomFiscal As Integer = 0,
							  Optional ByVal NoImpressora As Byte = 0) As List(Of VendaCartaoPorCupomFiscalBO)

		Dim _VendaCartaoPorCupomFiscalDAL As IVendaCartaoPorCupomFiscalDAL = FabricaDeDados.FabricarVendaCartaoPorCupomFiscalDAL
		Dim _dataReader As System.Data.Common.DbDataReader = Nothing
		Dim _coll As New List(Of VendaCartaoPorCupomFiscalBO)

		Try
			BDados.AbrirConexao()

			'Verificar se usuario e permitido acessar o metodo 
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")

			End If
			_dataReader = _VendaCartaoPorCupomFiscalDAL._consultar(BDados, CdCartao, CdPessoaUsuaria, CdTipoCartao, DtEmissao, NoCupomFiscal, NoImpressora)

			While _dataReader.Read
				Dim _VendaCartaoPorCupomFiscalBO As New VendaCartaoPorCupomFiscalBO(BDados)
				With _VendaCartaoPorCupomFiscalBO
					If Not (_dataReader("Cd_Cartao") Is DBNull.Value) Then
						.CdCartao = CType(_dataReader("Cd_Cartao"), Integer)
					Else
						.CdCartao = 0
					End If
					If Not (_dataReader("Cd_PessoaUsuaria") Is DBNull.Value) Then
						.CdPessoaUsuaria = CType(_dataReader("Cd_PessoaUsuaria"), Integer)
					Else
						.CdPessoaUsuaria = 0
					End If
					If Not (_dataReader("Cd_TipoCartao") Is DBNull.Value) Then
						.CdTipoCartao = CType(_dataReader("Cd_TipoCartao"), Integer)
					Else
						.CdTipoCartao = 0
					End If
					If Not (_dataReader("Dt_Aprovacao") Is DBNull.Value) Then
						.DtAprovacao = CType(_dataReader("Dt_Aprovacao"), Date)
					Else
						.DtAprovacao = Nothing
					End If
					If Not (_dataReader("Dt_Emissao") Is DBNull.Value) Then
						.DtEmissao = CType(_dataReader("Dt_Emissao"), Date)
					Else
						.DtEmissao = Nothing
					End If
					If Not (_dataReader("Ic_Aprovado") Is DBNull.Value) Then
						.IcAprovado = CType(_dataReader("Ic_Aprovado"), Boolean)
					Else
						.IcAprovado = False
					End If
					If Not (_dataReader("Ic_Sincronizado") Is DBNull.Value) Then
						.IcSincronizado = CType(_dataReader("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If
					If Not (_dataReader("No_CupomFiscal") Is DBNull.Value) Then
						.NoCupomFiscal = CType(_dataReader("No_CupomFiscal"), Integer)
					Else
						.NoCupomFiscal = 0
					End If
					If Not (_dataReader("No_Impressora") Is DBNull.Value) Then
						.NoImpressora = CType(_dataReader("No_Impressora"), Byte)
					Else
						.NoImpressora = 0
					End If
					If Not (_dataReader("No_CheckSum") Is DBNull.Value) Then
						.NoCheckSum = CType(_dataReader("No_CheckSum"), Integer)
					Else
						.NoCheckSum = 0
					End If
				End With
				_coll.Add(_VendaCartaoPorCupomFiscalBO)
			End While

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If _dataReader IsNot Nothing Then _dataReader.Close()
		End Try

		Return _coll

	End Function

	''' <summary>
	''' Consulta um objeto VendaCartaoPorCupomFiscalBO no banco de dados pelos dados informados.
	''' </summary>
	''' <param name="CdCartao">Código da Cartao.</param>
	''' <param name="CdPessoaUsuaria">Código da PessoaUsuaria.</param>
	''' <param name="CdTipoCartao">Código do tipo do Cartao da VendaCartaoPorCupomFiscal</param>
	''' <param name="DtEmissao">Data da Emissão do cupom Fiscal.</param>
	''' <param name="NoCupomFiscal">Número Cupom Fiscal.</param>
	''' <param name="NoImpressora">Número da Impressora</param>
	''' <returns>Se encontrado, retornará o objeto VendaCartaoPorCupomFiscalBO.</returns>
	Public Function Obter(ByRef CdCartao As Integer,
						  ByRef CdPessoaUsuaria As Integer,
						  ByRef CdTipoCartao As Integer,
						  ByRef DtEmissao As Date,
						  ByRef NoCupomFiscal As Integer,
						  ByRef NoImpressora As Byte) As VendaCartaoPorCupomFiscalBO

		If CdCartao = 0 And CdPessoaUsuaria = 0 And CdTipoCartao = 0 And DtEmissao = Nothing And NoCupomFiscal = 0 And NoImpressora = 0 Then
			Throw New Exception("Erro na consulta da VendaCartaoPorCupomFiscal, não foi informado o código para pesquisa")
		End If
		Dim _VendaCartaoPorCupomFiscalDAL As IVendaCartaoPorCupomFiscalDAL = FabricaDeDados.FabricarVendaCartaoPorCupomFiscalDAL
		Dim _dataReader As System.Data.Common.DbDataReader
		Dim _VendaCartaoPorCupomFiscalBO As VendaCartaoPorCupomFiscalBO = Nothing

		Try
			BDados.AbrirConexao()

			'Verificar se usuario e permitido acessar o metodo 
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			_dataReader = _VendaCartaoPorCupomFiscalDAL._obter(BDados, CdCartao, CdPessoaUsuaria, CdTipoCartao, DtEmissao, NoCupomFiscal, NoImpressora)

			If _dataReader.Read Then
				Dim _novoVendaCartaoPorCupomFiscalBO As New VendaCartaoPorCupomFiscalBO(BDados)
				With _novoVendaCartaoPorCupomFiscalBO
					If Not (_dataReader("Cd_Cartao") Is DBNull.Value) Then
						.CdCartao = CType(_dataReader("Cd_Cartao"), Integer)
					Else
						.CdCartao = 0
					End If
					If Not (_dataReader("Cd_PessoaUsuaria") Is DBNull.Value) Then
						.CdPessoaUsuaria = CType(_dataReader("Cd_PessoaUsuaria"), Integer)
					Else
						.CdPessoaUsuaria = 0
					End If
					If Not (_dataReader("Cd_TipoCartao") Is DBNull.Value) Then
						.CdTipoCartao = CType(_dataReader("Cd_TipoCartao"), Integer)
					Else
						.CdTipoCartao = 0
					End If
					If Not (_dataReader("Dt_Aprovacao") Is DBNull.Value) Then
						.DtAprovacao = CType(_dataReader("Dt_Aprovacao"), Date)
					Else
						.DtAprovacao = Nothing
					End If
					If Not (_dataReader("Dt_Emissao") Is DBNull.Value) Then
						.DtEmissao = CType(_dataReader("Dt_Emissao"), Date)
					Else
						.DtEmissao = Nothing
					End If
					If Not (_dataReader("Ic_Aprovado") Is DBNull.Value) Then
						.IcAprovado = CType(_dataReader("Ic_Aprovado"), Boolean)
					Else
						.IcAprovado = False
					End If
					If Not (_dataReader("Ic_Sincronizado") Is DBNull.Value) Then
						.IcSincronizado = CType(_dataReader("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If
					If Not (_dataReader("No_CupomFiscal") Is DBNull.Value) Then
						.NoCupomFiscal = CType(_dataReader("No_CupomFiscal"), Integer)
					Else
						.NoCupomFiscal = 0
					End If
					If Not (_dataReader("No_Impressora") Is DBNull.Value) Then
						.NoImpressora = CType(_dataReader("No_Impressora"), Byte)
					Else
						.NoImpressora = 0
					End If
					If Not (_dataReader("No_CheckSum") Is DBNull.Value) Then
						.NoCheckSum = CType(_dataReader("No_CheckSum"), Integer)
					Else
						.NoCheckSum = 0
					End If
				End With
				_VendaCartaoPorCupomFiscalBO = _novoVendaCartaoPorCupomFiscalBO
			End If

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If _dataReader IsNot Nothing Then _dataReader.Close()
		End Try

		Return _VendaCartaoPorCupomFiscalBO

	End Function

	''' <summary>
	''' Consulta objetos VendaCartaoPorCupomFiscalBO usando a conexão já aberta.
	''' </summary>
	''' <param name="CdCartao">Código da Cartao.</param>
	''' <param name="CdPessoaUsuaria">Código da PessoaUsuaria.</param>
	''' <param name="CdTipoCartao">Código do tipo do Cartao da VendaCartaoPorCupomFiscal</param>
	''' <param name="DtEmissao">Data da Emissão do cupom Fiscal.</param>
	''' <param name="NoCupomFiscal">Número Cupom Fiscal.</param>
	''' <param name="NoImpressora">Número da Impressora</param>
	''' <returns>Retornará uma coleção de objetos VendaCartaoPorCupomFiscalBO</returns>
	Friend Function _consultar(Optional ByVal CdCartao As Integer = 0,
							   Optional ByVal CdPessoaUsuaria As Integer = 0,
							   Optional ByVal CdTipoCartao As Integer = 0,
							   Optional ByVal DtEmissao As Date = Nothing,
							   Optional ByVal NoCupomFiscal As Integer = 0,
							   Optional ByVal NoImpressora As Byte = 0) As List(Of VendaCartaoPorCupomFiscalBO)

		Dim _VendaCartaoPorCupomFiscalDAL As IVendaCartaoPorCupomFiscalDAL = FabricaDeDados.FabricarVendaCartaoPorCupomFiscalDAL
		Dim _dataReader As System.Data.Common.DbDataReader = Nothing
		Dim _coll As New List(Of VendaCartaoPorCupomFiscalBO)

		Try
			'Verificar se usuario e permitido acessar o metodo 
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			_dataReader = _VendaCartaoPorCupomFiscalDAL._consultar(BDados, CdCartao, CdPessoaUsuaria, CdTipoCartao, DtEmissao, NoCupomFiscal, NoImpressora)

			While _dataReader.Read
				Dim _VendaCartaoPorCupomFiscalBO As New VendaCartaoPorCupomFiscalBO(BDados)
				With _VendaCartaoPorCupomFiscalBO
					If Not (_dataReader("Cd_Cartao") Is DBNull.Value) Then
						.CdCartao = CType(_dataReader("Cd_Cartao"), Integer)
					Else
						.CdCartao = 0
					End If
					If Not (_dataReader("Cd_PessoaUsuaria") Is DBNull.Value) Then
						.CdPessoaUsuaria = CType(_dataReader("Cd_PessoaUsuaria"), Integer)
					Else
						.CdPessoaUsuaria = 0
					End If
					If Not (_dataReader("Cd_TipoCartao") Is DBNull.Value) Then
						.CdTipoCartao = CType(_dataReader("Cd_TipoCartao"), Integer)
					Else
						.CdTipoCartao = 0
					End If
					If Not (_dataReader("Dt_Aprovacao") Is DBNull.Value) Then
						.DtAprovacao = CType(_dataReader("Dt_Aprovacao"), Date)
					Else
						.DtAprovacao = Nothing
					End If
					If Not (_dataReader("Dt_Emissao") Is DBNull.Value) Then
						.DtEmissao = CType(_dataReader("Dt_Emissao"), Date)
					Else
						.DtEmissao = Nothing
					End If
					If Not (_dataReader("Ic_Aprovado") Is DBNull.Value) Then
						.IcAprovado = CType(_dataReader("Ic_Aprovado"), Boolean)
					Else
						.IcAprovado = False
					End If
					If Not (_dataReader("Ic_Sincronizado") Is DBNull.Value) Then
						.IcSincronizado = CType(_dataReader("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If
					If Not (_dataReader("No_CupomFiscal") Is DBNull.Value) Then
						.NoCupomFiscal = CType(_dataReader("No_CupomFiscal"), Integer)
					Else
						.NoCupomFiscal = 0
					End If
					If Not (_dataReader("No_Impressora") Is DBNull.Value) Then
						.NoImpressora = CType(_dataReader("No_Impressora"), Byte)
					Else
						.NoImpressora = 0
					End If
					If Not (_dataReader("No_CheckSum") Is DBNull.Value) Then
						.NoCheckSum = CType(_dataReader("No_CheckSum"), Integer)
					Else
						.NoCheckSum = 0
					End If
				End With
				_coll.Add(_VendaCartaoPorCupomFiscalBO)
			End While

		Catch ex As Exception
			Throw ex
		Finally
			If _dataReader IsNot Nothing Then _dataReader.Close()
		End Try

		Return _coll

	End Function

	''' <summary>
	''' Consulta um objeto VendaCartaoPorCupomFiscalBO usando a conexão já aberta.
	''' </summary>
	''' <param name="CdCartao">Código da Cartao.</param>
	''' <param name="CdPessoaUsuaria">Código da PessoaUsuaria.</param>
	''' <param name="CdTipoCartao">Código do tipo do Cartao da VendaCartaoPorCupomFiscal</param>
	''' <param name="DtEmissao">Data da Emissão do cupom Fiscal.</param>
	''' <param name="NoCupomFiscal">Número Cupom Fiscal.</param>
	''' <param name="NoImpressora">Número da Impressora</param>
	''' <returns>Se encontrado, retornará o objeto VendaCartaoPorCupomFiscalBO.</returns>
	Friend Function _obter(ByRef CdCartao As Integer,
						   ByRef CdPessoaUsuaria As Integer,
						   ByRef CdTipoCartao As Integer,
						   ByRef DtEmissao As Date,
						   ByRef NoCupomFiscal As Integer,
						   ByRef NoImpressora As Byte) As VendaCartaoPorCupomFiscalBO

		If CdCartao = 0 And CdPessoaUsuaria = 0 And CdTipoCartao = 0 And DtEmissao = Nothing And NoCupomFiscal = 0 And NoImpressora = 0 Then
			Throw New Exception("Erro na consulta da VendaCartaoPorCupomFiscal, não foi informado o código para pesquisa")
		End If
		Dim _VendaCartaoPorCupomFiscalDAL As IVendaCartaoPorCupomFiscalDAL = FabricaDeDados.FabricarVendaCartaoPorCupomFiscalDAL
		Dim _dataReader As System.Data.Common.DbDataReader
		Dim _VendaCartaoPorCupomFiscalBO As VendaCartaoPorCupomFiscalBO = Nothing

		Try
			'Verificar se usuario e permitido acessar o metodo 
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			_dataReader = _VendaCartaoPorCupomFiscalDAL._obter(BDados, CdCartao, CdPessoaUsuaria, CdTipoCartao, DtEmissao, NoCupomFiscal, NoImpressora)

			If _dataReader.Read Then
				Dim _novoVendaCartaoPorCupomFiscalBO As New VendaCartaoPorCupomFiscalBO(BDados)
				With _novoVendaCartaoPorCupomFiscalBO
					If Not (_dataReader("Cd_Cartao") Is DBNull.Value) Then
						.CdCartao = CType(_dataReader("Cd_Cartao"), Integer)
					Else
						.CdCartao = 0
					End If
					If Not (_dataReader("Cd_PessoaUsuaria") Is DBNull.Value) Then
						.CdPessoaUsuaria = CType(_dataReader("Cd_PessoaUsuaria"), Integer)
					Else
						.CdPessoaUsuaria = 0
					End If
					If Not (_dataReader("Cd_TipoCartao") Is DBNull.Value) Then
						.CdTipoCartao = CType(_dataReader("Cd_TipoCartao"), Integer)
					Else
						.CdTipoCartao = 0
					End If
					If Not (_dataReader("Dt_Aprovacao") Is DBNull.Value) Then
						.DtAprovacao = CType(_dataReader("Dt_Aprovacao"), Date)
					Else
						.DtAprovacao = Nothing
					End If
					If Not (_dataReader("Dt_Emissao") Is DBNull.Value) Then
						.DtEmissao = CType(_dataReader("Dt_Emissao"), Date)
					Else
						.DtEmissao = Nothing
					End If
					If Not (_dataReader("Ic_Aprovado") Is DBNull.Value) Then
						.IcAprovado = CType(_dataReader("Ic_Aprovado"), Boolean)
					Else
						.IcAprovado = False
					End If
					If Not (_dataReader("Ic_Sincronizado") Is DBNull.Value) Then
						.IcSincronizado = CType(_dataReader("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If
					If Not (_dataReader("No_CupomFiscal") Is DBNull.Value) Then
						.NoCupomFiscal = CType(_dataReader("No_CupomFiscal"), Integer)
					Else
						.NoCupomFiscal = 0
					End If
					If Not (_dataReader("No_Impressora") Is DBNull.Value) Then
						.NoImpressora = CType(_dataReader("No_Impressora"), Byte)
					Else
						.NoImpressora = 0
					End If
					If Not (_dataReader("No_CheckSum") Is DBNull.Value) Then
						.NoCheckSum = CType(_dataReader("No_CheckSum"), Integer)
					Else
						.NoCheckSum = 0
					End If
				End With
				_VendaCartaoPorCupomFiscalBO = _novoVendaCartaoPorCupomFiscalBO
			End If

		Catch ex As Exception
			Throw ex
		Finally
			If _dataReader IsNot Nothing Then _dataReader.Close()
		End Try

		Return _VendaCartaoPorCupomFiscalBO

	End Function

	''' <summary>
	''' Salva um conjunto de objetos VendaCartaoPorCupomFiscalBO no banco de dados.
	''' </summary>
	''' <remarks>
	''' Utiliza o Microsoft Distributed Transaction Coordinator para controle transacional.
	''' </remarks>
	Public Sub Salvar(ByRef VendaCartaoPorCupomFiscalBO As List(Of VendaCartaoPorCupomFiscalBO))

		Try
			BDados.AbrirConexao()

			'Verificar se usuario e permitido acessar o metodo 
			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			BDados.FecharConexao()

			Using _scope As New Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()

				For Each _VendaCartaoPorCupomFiscalBO As VendaCartaoPorCupomFiscalBO In VendaCartaoPorCupomFiscalBO
					If _VendaCartaoPorCupomFiscalBO.FoiAtualizado Then
						_VendaCartaoPorCupomFiscalBO.DefinirBDados(BDados)
						_VendaCartaoPorCupomFiscalBO._salvar()
					End If
				Next

				_scope.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Sub

	''' <summary>
	''' Salva um objeto VendaCartaoPorCupomFiscalBO no banco de dados.
	''' </summary>
	''' <remarks>
	''' Utiliza o Microsoft Distributed Transaction Coordinator para controle transacional.
	''' </remarks>
	Public Sub Salvar(ByRef VendaCartaoPorCupomFiscalBO As VendaCartaoPorCupomFiscalBO)

		Try
			BDados.AbrirConexao()

			'Verificar se usuario e permitido acessar o metodo 
			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			BDados.FecharConexao()

			Using _scope As New Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)

				BDados.AbrirConexao()

				VendaCartaoPorCupomFiscalBO.DefinirBDados(BDados)
				VendaCartaoPorCupomFiscalBO._salvar()
				_scope.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Sub

	''' <summary>
	''' Cria uma nova instância do tipo VendaCartaoPorCupomFiscalBO, inicializando com os valores padrão.
	''' </summary>
	''' <returns>Uma nova instância do tipo VendaCartaoPorCupomFiscalBO.</returns>
	Public Function Novo() As VendaCartaoPorCupomFiscalBO
		Try
			BDados.AbrirConexao()

			'Verificar se usuario e permitido acessar o metodo 
			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If

			Return New VendaCartaoPorCupomFiscalBO(BDados)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Insere um objeto do tipo VendaCartaoPorCupomFiscalBO no banco de dados.
	''' </summary>
	''' <param name="VendaCartaoPorCupomFiscal">Objeto do tipo VendaCartaoPorCupomFiscalBO que ser á inserido.</param>
	''' <remarks>
	''' Utiliza o Microsoft Distributed Transaction Coordinator para controle transacional.
	''' </remarks>
	Public Function Incluir(ByRef VendaCartaoPorCupomFiscal As VendaCartaoPorCupomFiscalBO) As Integer
		Try
			BDados.AbrirConexao()

			'Verificar se usuario e permitido acessar o metodo 
			If Not _acessoPermitido("Incluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			End If

			VendaCartaoPorCupomFiscal.DefinirBDados(BDados)

			Return VendaCartaoPorCupomFiscal._incluir()

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Altera os dados de um objeto VendaCartaoPorCupomFiscalBO no banco de dados.
	''' </summary>
	''' <param name="VendaCartaoPorCupomFiscal">Objeto VendaCartaoPorCupomFiscalBO que será alterado.</param>
	''' <remarks>
	''' Utiliza o Microsoft Distributed Transaction Coordinator para controle transacional.
	''' </remarks>
	Public Sub Alterar(ByRef VendaCartaoPorCupomFiscal As VendaCartaoPorCupomFiscalBO)

		Try
			BDados.AbrirConexao()

			'Verificar se usuario e permitido acessar o metodo 
			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If

			VendaCartaoPorCupomFiscal.DefinirBDados(BDados)

			VendaCartaoPorCupomFiscal._alterar()

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Sub

	''' <summary>
	''' Exclui um conjunto de objetos do tipo VendaCartaoPorCupomFiscalBO no banco de dados.
	''' </summary>
	''' <remarks>
	''' Utiliza o Microsoft Distributed Transaction Coordinator para controle transacional.
	''' </remarks>
	Public Sub Excluir(ByRef VendaCartaoPorCupomFiscalBO As List(Of VendaCartaoPorCupomFiscalBO),
					   Optional ByVal IcSincronizando As Boolean = False)

		Try
			BDados.AbrirConexao()

			'Verificar se usuario e permitido acessar o metodo 
			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")

			End If

			BDados.FecharConexao()

			Using _scope As New Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)

				BDados.AbrirConexao()

				For Each _VendaCartaoPorCupomFiscalBO As VendaCartaoPorCupomFiscalBO In VendaCartaoPorCupomFiscalBO

					_VendaCartaoPorCupomFiscalBO.DefinirBDados(BDados)
					_VendaCartaoPorCupomFiscalBO._excluir()

				Next

				_scope.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Sub

	''' <summary>
	''' Exclui um objeto do tipo VendaCartaoPorCupomFiscalBO no banco de dados.
	''' </summary>
	''' <remarks>
	''' Utiliza o Microsoft Distributed Transaction Coordinator para controle transacional.
	''' </remarks>
	Public Sub Excluir(ByRef VendaCartaoPorCupomFiscalBO As VendaCartaoPorCupomFiscalBO,
					   Optional ByVal IcSincronizando As Boolean = False)

		Try
			BDados.AbrirConexao()

			'Verificar se usuario e permitido acessar o metodo 
			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If

			BDados.FecharConexao()

			Using _scope As New Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)

				BDados.AbrirConexao()

				VendaCartaoPorCupomFiscalBO.DefinirBDados(BDados)
				VendaCartaoPorCupomFiscalBO._excluir()

				_scope.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Sub
#End Region

#Region " PRIVADO "
	''' <summary>
	''' Responsável por verificar se o acesso do usuario para o metodo e permitido 
	''' </summary>
	''' <param name="dsMetodo">nome do metodo da chamada so sistema que quer acessar</param>
	''' <returns>retorn se ele pode ou não acessar o metodo</returns>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
		Dim _UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
		Dim bRetorno As Boolean = False

		Select Case dsMetodo
			Case "Consultar"
				bRetorno = True
			Case "Incluir"
				bRetorno = True
			Case "Alterar"
				bRetorno = True
			Case "Excluir"
				bRetorno = True
			Case "Impremir"
				bRetorno = True
			Case Else
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
		End Select
		Return bRetorno
	End Function
#End Region

End Class
