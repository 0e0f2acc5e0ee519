Imports System.Data.Common
Imports System.Transactions

Imports BriviLio.ValorCTe
Imports BriviLio.Valor.Comum

''' <summary>
''' Classe de Regras de Negócio (BP) com os métodos para manipulação da tabela CorrecaoNotaFiscal
''' </summary>
''' <remarks>
''' NAO ALTERE ESTA CLASSE POIS O CODIGO É GERADO PELO VALORGEN.
'''
''' Para incluir comportamento nova conforme requisito de negócio,
''' crie metodos no objeto CorrecaoNotaFiscalBP que é estendido desta classe.
'''
'''
''' </remarks>
Public Class CorrecaoNotaFiscalBP
	Private _BDados As BancoDeDados
	Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
	''' <summary>
	''' Construtor da Classe de Regras de negócio
	''' </summary>
	''' <remarks>
	''' NAO UTILIZE ESSE METODO, ELE ORIGINA UMA EXCEPTION PARA DIZER QUE O MODULO DO SARQ NECESSARIO NAO FOI PASSADO! USE O METODO COM PARAMETRO
	''' </remarks>
	Public Sub New()
		'Força o uso do metodo com parametro, pois é necessário saber qual o modulo utilizado para rodar a aplicação
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CorrecaoNotaFiscalBP sem informar o módulo do Sistema")
	End Sub
	''' <summary>
	''' Construtor da Classe de Regras de negócio
	''' </summary>
	''' <param name="NoModuloSistema">Informar qual é o modulo que vai consultar o banco Enum Shared Modulos </param>
	''' <param name="UsuarioVO">VO do usuário</param>
	''' <remarks>
	''' </remarks>
	Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
		Select Case NoModuloSistema
			Case Enumerador.ModuloSistema.Global_
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.Global_, "")
			Case Enumerador.ModuloSistema.CadastroGeral
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.CadastroGeral, "")
			Case Enumerador.ModuloSistema.ControleEstoque
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleEstoque, "")
			Case Enumerador.ModuloSistema.ControleFinanceiro
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleFinanceiro, "")
			Case Enumerador.ModuloSistema.ControleRepresentacao
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleRepresentacao, "")
			Case Enumerador.ModuloSistema.NotaFiscalEletronica
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.NotaFiscalEletronica, "")
			Case Enumerador.ModuloSistema.ConhecimentoTransporteEletronico
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.ConhecimentoTransporteEletronico, "")
			Case Enumerador.ModuloSistema.Fiscal
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")
			Case Enumerador.ModuloSistema.Configurador
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.Configurador, "")
			Case Enumerador.ModuloSistema.Importacao
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.Importacao, "")
			Case Enumerador.ModuloSistema.ManifestoEletronico
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.ManifestoEletronico, "")
		End Select
		_usuarioVO = UsuarioVO
	End Sub
	''' <summary>
	''' Construtor que monta a Classe com um ADO já criado
	''' </summary>
	''' <param name="BDados">Conexão com o banco de dados</param>
	''' <param name="UsuarioVO">VO do usuário</param>
	''' <remarks>
	''' Não gere objetos BP com essa sobrecarga, use: Barramento.FabricarCorrecaoNotaFiscalBP()
	''' </remarks>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
		_BDados = BDados
		_usuarioVO = UsuarioVO
	End Sub
	''' <summary>
	''' Conexão com o banco de dados
	''' </summary>
	''' <value>propriedade somente leitura com o ADO da conexão</value>
	''' <remarks>Se o ADO não esta aberto, vai abrir uma nova conexão com o banco de dados</remarks>
	ReadOnly Property BDados() As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property
	''' <summary>
	''' VO do usuário
	''' </summary>
	''' <value>propriedade somente leitura com o VO do usuário</value>
	''' <remarks></remarks>
	ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
		Get
			Return _usuarioVO
		End Get
	End Property
#Region "Eventos"
	Public Event AndamentoCorrecaoNotaFiscal(ByVal DsAndamento As String)
#End Region
#Region "Consulta"
	Public Function Consultar(Optional ByVal CdCorrecaoNotaFiscal As Integer = Nothing, Optional ByVal CdFornecedor As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdTipoNFEntrada As Byte = Nothing, Optional ByVal CdTipoNFSaida As Byte = Nothing, Optional ByVal DtEnvio As DateTime = Nothing, Optional ByVal NoNotaEntrada As Integer = Nothing, Optional ByVal NoNotaSaida As Integer = Nothing, Optional ByVal NoSequencial As Integer = Nothing, Optional ByVal NoTipoNotaFiscal As Integer = Nothing) As List(Of CorrecaoNotaFiscalBO)
		Dim cmdADO As ICorrecaoNotaFiscalDAL = FabricaDeDados.FabricarCorrecaoNotaFiscalDAL
		Dim drADO As DbDataReader = Nothing
		Dim ListaCorrecaoNotaFiscalBO As New List(Of CorrecaoNotaFiscalBO)
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			drADO = cmdADO._consultar(BDados, CdCorrecaoNotaFiscal, CdFornecedor, CdPessoaUsuaria, CdTipoNFEntrada, CdTipoNFSaida, DtEnvio, NoNotaEntrada, NoNotaSaida, NoSequencial, NoTipoNotaFiscal, 0)
			Do While drADO.Read
				Dim CorrecaoNotaFiscalBO As New CorrecaoNotaFiscalBO(BDados)
				With CorrecaoNotaFiscalBO
					If drADO("Cd_CorrecaoNotaFiscal") Is DBNull.Value = False Then
						.CdCorrecaoNotaFiscal = CType(drADO("Cd_CorrecaoNotaFiscal"), Integer)
					Else
						.CdCorrecaoNotaFiscal = 0
					End If
					If drADO("Cd_Fornecedor") Is DBNull.Value = False Then
						.CdFornecedor = CType(drADO("Cd_Fornecedor"), Integer)
					Else
						.CdFornecedor = 0
					End If
					If drADO("Cd_PessoaUsuaria") Is DBNull.Value = False Then
						.CdPessoaUsuaria = CType(drADO("Cd_PessoaUsuaria"), Integer)
					Else
						.CdPessoaUsuaria = 0
					End If
					If drADO("Cd_TipoNFEntrada") Is DBNull.Value = False Then
						.CdTipoNFEntrada = CType(drADO("Cd_TipoNFEntrada"), Byte)
					Else
						.CdTipoNFEntrada = 0
					End If
					If drADO("Cd_TipoNFSaida") Is DBNull.Value = False Then
						.CdTipoNFSaida = CType(drADO("Cd_TipoNFSaida"), Byte)
					Else
						.CdTipoNFSaida = 0
					End If
					If drADO("Ds_Correcao") Is DBNull.Value = False Then
						.DsCorrecao = CType(drADO("Ds_Correcao"), String)
					Else
						.DsCorrecao = String.Empty
					End If
					If drADO("Ds_MotivoRejeicao") Is DBNull.Value = False Then
						.DsMotivoRejeicao = CType(drADO("Ds_MotivoRejeicao"), String)
					Else
						.DsMotivoRejeicao = String.Empty
					End If
					If drADO("Ds_Protocolo") Is DBNull.Value = False Then
						.DsProtocolo = CType(drADO("Ds_Protocolo"), String)
					Else
						.DsProtocolo = String.Empty
					End If
					If drADO("Ds_ProtocoloCancelamento") Is DBNull.Value = False Then
						.DsProtocoloCancelamento = CType(drADO("Ds_ProtocoloCancelamento"), String)
					Else
						.DsProtocoloCancelamento = String.Empty
					End If
					If drADO("Dt_Envio") Is DBNull.Value = False Then
						.DtEnvio = CType(drADO("Dt_Envio"), Date)
					Else
						.DtEnvio = Nothing
					End If
					If drADO("Ic_Sincronizado") Is DBNull.Value = False Then
						.IcSincronizado = CType(drADO("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If
					If drADO("No_NotaEntrada") Is DBNull.Value = False Then
						.NoNotaEntrada = CType(drADO("No_NotaEntrada"), Integer)
					Else
						.NoNotaEntrada = 0
					End If
					If drADO("No_NotaSaida") Is DBNull.Value = False Then
						.NoNotaSaida = CType(drADO("No_NotaSaida"), Integer)
					Else
						.NoNotaSaida = 0
					End If
					If drADO("No_SequencialNotaSaida") Is DBNull.Value = False Then
						.NoSequencialNotaSaida = CType(drADO("No_SequencialNotaSaida"), Integer)
					Else
						.NoSequencialNotaSaida = 0
					End If
					If drADO("No_SequencialNotaEntrada") Is DBNull.Value = False Then
						.NoSequencialNotaEntrada = CType(drADO("No_SequencialNotaEntrada"), Integer)
					Else
						.NoSequencialNotaEntrada = 0
					End If
					If drADO("No_TipoNotaFiscal") Is DBNull.Value = False Then
						.NoTipoNotaFiscal = CType(drADO("No_TipoNotaFiscal"), Integer)
					Else
						.NoTipoNotaFiscal = 0
					End If
					If drADO("No_CheckSum") Is DBNull.Value = False Then
						.NoCheckSum = CType(drADO("No_CheckSum"), Integer)
					Else
						.NoCheckSum = 0
					End If
				End With
				ListaCorrecaoNotaFiscalBO.Add(CorrecaoNotaFiscalBO)
			Loop
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If Not drADO Is Nothing Then
				drADO.Close()
			End If
		End Try
		Return ListaCorrecaoNotaFiscalBO
	End Function
	Public Function Obter(ByRef CdCorrecaoNotaFiscal As Integer, ByRef CdPessoaUsuaria As Integer) As CorrecaoNotaFiscalBO
		If CdCorrecaoNotaFiscal = 0 And CdPessoaUsuaria = 0 Then
			Throw New Exception("Erro na consulta da CorrecaoNotaFiscal, não foi informado o código para pesquisa")
		End If
		Dim cmdADO As ICorrecaoNotaFiscalDAL = FabricaDeDados.FabricarCorrecaoNotaFiscalDAL
		Dim drADO As DbDataReader
		Dim CorrecaoNotaFiscalBO As CorrecaoNotaFiscalBO = Nothing
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			drADO = cmdADO._obter(BDados, CdCorrecaoNotaFiscal, CdPessoaUsuaria)
			If drADO.Read Then
				CorrecaoNotaFiscalBO = New CorrecaoNotaFiscalBO(BDados)
				With CorrecaoNotaFiscalBO
					If drADO("Cd_CorrecaoNotaFiscal") Is DBNull.Value = False Then
						.CdCorrecaoNotaFiscal = CType(drADO("Cd_CorrecaoNotaFiscal"), Integer)
					Else
						.CdCorrecaoNotaFiscal = 0
					End If
					If drADO("Cd_Fornecedor") Is DBNull.Value = False Then
						.CdFornecedor = CType(drADO("Cd_Fornecedor"), Integer)
					Else
						.CdFornecedor = 0
					End If
					If drADO("Cd_PessoaUsuaria") Is DBNull.Value = False Then
						.CdPessoaUsuaria = CType(drADO("Cd_PessoaUsuaria"), Integer)
					Else
						.CdPessoaUsuaria = 0
					End If
					If drADO("Cd_TipoNFEntrada") Is DBNull.Value = False Then
						.CdTipoNFEntrada = CType(drADO("Cd_TipoNFEntrada"), Byte)
					Else
						.CdTipoNFEntrada = 0
					End If
					If drADO("Cd_TipoNFSaida") Is DBNull.Value = False Then
						.CdTipoNFSaida = CType(drADO("Cd_TipoNFSaida"), Byte)
					Else
						.CdTipoNFSaida = 0
					End If
					If drADO("Ds_Correcao") Is DBNull.Value = False Then
						.DsCorrecao = CType(drADO("Ds_Correcao"), String)
					Else
						.DsCorrecao = String.Empty
					End If
					If drADO("Ds_MotivoRejeicao") Is DBNull.Value = False Then
						.DsMotivoRejeicao = CType(drADO("Ds_MotivoRejeicao"), String)
					Else
						.DsMotivoRejeicao = String.Empty
					End If
					If drADO("Ds_Protocolo") Is DBNull.Value = False Then
						.DsProtocolo = CType(drADO("Ds_Protocolo"), String)
					Else
						.DsProtocolo = String.Empty
					End If
					If drADO("Ds_ProtocoloCancelamento") Is DBNull.Value = False Then
						.DsProtocoloCancelamento = CType(drADO("Ds_ProtocoloCancelamento"), String)
					Else
						.DsProtocoloCancelamento = String.Empty
					End If
					If drADO("Dt_Envio") Is DBNull.Value = False Then
						.DtEnvio = CType(drADO("Dt_Envio"), Date)
					Else
						.DtEnvio = Nothing
					End If
					If drADO("Ic_Sincronizado") Is DBNull.Value = False Then
						.IcSincronizado = CType(drADO("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If
					If drADO("No_NotaEntrada") Is DBNull.Value = False Then
						.NoNotaEntrada = CType(drADO("No_NotaEntrada"), Integer)
					Else
						.NoNotaEntrada = 0
					End If
					If drADO("No_NotaSaida") Is DBNull.Value = False Then
						.NoNotaSaida = CType(drADO("No_NotaSaida"), Integer)
					Else
						.NoNotaSaida = 0
					End If
					If drADO("No_SequencialNotaSaida") Is DBNull.Value = False Then
						.NoSequencialNotaSaida = CType(drADO("No_SequencialNotaSaida"), Integer)
					Else
						.NoSequencialNotaSaida = 0
					End If
					If drADO("No_SequencialNotaEntrada") Is DBNull.Value = False Then
						.NoSequencialNotaEntrada = CType(drADO("No_SequencialNotaEntrada"), Integer)
					Else
						.NoSequencialNotaEntrada = 0
					End If
					If drADO("No_TipoNotaFiscal") Is DBNull.Value = False Then
						.NoTipoNotaFiscal = CType(drADO("No_TipoNotaFiscal"), Integer)
					Else
						.NoTipoNotaFiscal = 0
					End If
					If drADO("No_CheckSum") Is DBNull.Value = False Then
						.NoCheckSum = CType(drADO("No_CheckSum"), Integer)
					Else
						.NoCheckSum = 0
					End If
				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If Not drADO Is Nothing Then
				drADO.Close()
			End If
		End Try
		Return CorrecaoNotaFiscalBO
	End Function
	''' <summary>
	''' [Não utilize esse método dentro de uma transação, pois o ADO já esta aberto evitando que seja aberto uma nova coneão] 
	''' Consulta o Objeto CorrecaoNotaFiscalBO com alguns parâmetros de pesquisa.
	''' </summary>
	''' <param name="CdCorrecaoNotaFiscal">Código para consulta</param>
	''' <param name="CdFornecedor">Código para consulta</param>
	''' <param name="CdPessoaUsuaria">Código para consulta</param>
	''' <param name="CdTipoNFEntrada">Código para consulta</param>
	''' <param name="CdTipoNFSaida">Código para consulta</param>
	''' <param name="DtEnvio">Código para consulta</param>
	''' <returns>System.Collections.Generic.List(Of)</returns>
	''' <remarks></remarks>
	Friend Function _consultar(Optional ByVal CdCorrecaoNotaFiscal As Integer = Nothing, Optional ByVal CdFornecedor As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdTipoNFEntrada As Byte = Nothing, Optional ByVal CdTipoNFSaida As Byte = Nothing, Optional ByVal DtEnvio As DateTime = Nothing, Optional ByVal NoNotaEntrada As Integer = Nothing, Optional ByVal NoNotaSaida As Integer = Nothing, Optional ByVal NoSequencial As Integer = Nothing, Optional ByVal NoTipoNotaFiscal As Integer = Nothing) As List(Of CorrecaoNotaFiscalBO)
		Dim cmdADO As ICorrecaoNotaFiscalDAL = FabricaDeDados.FabricarCorrecaoNotaFiscalDAL
		Dim drADO As DbDataReader = Nothing
		Dim ListaCorrecaoNotaFiscalBO As New List(Of CorrecaoNotaFiscalBO)
		Try
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			drADO = cmdADO._consultar(BDados, CdCorrecaoNotaFiscal, CdFornecedor, CdPessoaUsuaria, CdTipoNFEntrada, CdTipoNFSaida, DtEnvio, NoNotaEntrada, NoNotaSaida, NoSequencial, NoTipoNotaFiscal, 0)
			Do While drADO.Read
				Dim CorrecaoNotaFiscalBO As New CorrecaoNotaFiscalBO(BDados)
				With CorrecaoNotaFiscalBO
					If drADO("Cd_CorrecaoNotaFiscal") Is DBNull.Value = False Then
						.CdCorrecaoNotaFiscal = CType(drADO("Cd_CorrecaoNotaFiscal"), Integer)
					Else
						.CdCorrecaoNotaFiscal = 0
					End If
					If drADO("Cd_Fornecedor") Is DBNull.Value = False Then
						.CdFornecedor = CType(drADO("Cd_Fornecedor"), Integer)
					Else
						.CdFornecedor = 0
					End If
					If drADO("Cd_PessoaUsuaria") Is DBNull.Value = False Then
						.CdPessoaUsuaria = CType(drADO("Cd_PessoaUsuaria"), Integer)
					Else
						.CdPessoaUsuaria = 0
					End If
					If drADO("Cd_TipoNFEntrada") Is DBNull.Value = False Then
						.CdTipoNFEntrada = CType(drADO("Cd_TipoNFEntrada"), Byte)
					Else
						.CdTipoNFEntrada = 0
					End If
					If drADO("Cd_TipoNFSaida") Is DBNull.Value = False Then
						.CdTipoNFSaida = CType(drADO("Cd_TipoNFSaida"), Byte)
					Else
						.CdTipoNFSaida = 0
					End If
					If drADO("Ds_Correcao") Is DBNull.Value = False Then
						.DsCorrecao = CType(drADO("Ds_Correcao"), String)
					Else
						.DsCorrecao = String.Empty
					End If
					If drADO("Ds_MotivoRejeicao") Is DBNull.Value = False Then
						.DsMotivoRejeicao = CType(drADO("Ds_MotivoRejeicao"), String)
					Else
						.DsMotivoRejeicao = String.Empty
					End If
					If drADO("Ds_Protocolo") Is DBNull.Value = False Then
						.DsProtocolo = CType(drADO("Ds_Protocolo"), String)
					Else
						.DsProtocolo = String.Empty
					End If
					If drADO("Ds_ProtocoloCancelamento") Is DBNull.Value = False Then
						.DsProtocoloCancelamento = CType(drADO("Ds_ProtocoloCancelamento"), String)
					Else
						.DsProtocoloCancelamento = String.Empty
					End If
					If drADO("Dt_Envio") Is DBNull.Value = False Then
						.DtEnvio = CType(drADO("Dt_Envio"), Date)
					Else
						.DtEnvio = Nothing
					End If
					If drADO("Ic_Sincronizado") Is DBNull.Value = False Then
						.IcSincronizado = CType(drADO("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If
					If drADO("No_NotaEntrada") Is DBNull.Value = False Then
						.NoNotaEntrada = CType(drADO("No_NotaEntrada"), Integer)
					Else
						.NoNotaEntrada = 0
					End If
					If drADO("No_NotaSaida") Is DBNull.Value = False Then
						.NoNotaSaida = CType(drADO("No_NotaSaida"), Integer)
					Else
						.NoNotaSaida = 0
					End If
					If drADO("No_SequencialNotaSaida") Is DBNull.Value = False Then
						.NoSequencialNotaSaida = CType(drADO("No_SequencialNotaSaida"), Integer)
					Else
						.NoSequencialNotaSaida = 0
					End If
					If drADO("No_SequencialNotaEntrada") Is DBNull.Value = False Then
						.NoSequencialNotaEntrada = CType(drADO("No_SequencialNotaEntrada"), Integer)
					Else
						.NoSequencialNotaEntrada = 0
					End If
					If drADO("No_TipoNotaFiscal") Is DBNull.Value = False Then
						.NoTipoNotaFiscal = CType(drADO("No_TipoNotaFiscal"), Integer)
					Else
						.NoTipoNotaFiscal = 0
					End If
					If drADO("No_CheckSum") Is DBNull.Value = False Then
						.NoCheckSum = CType(drADO("No_CheckSum"), Integer)
					Else
						.NoCheckSum = 0
					End If
				End With
				ListaCorrecaoNotaFiscalBO.Add(CorrecaoNotaFiscalBO)
			Loop
		Catch ex As Exception
			Throw ex
		Finally
			If Not drADO Is Nothing Then
				drADO.Close()
			End If
		End Try
		Return ListaCorrecaoNotaFiscalBO
	End Function
	''' <summary>
	''' [Não utilize esse método dentro de uma transação, pois o ADO já esta aberto evitando que seja aberto uma nova coneão] 
	''' Obtém o Objeto CorrecaoNotaFiscalBO com o seu código-chave.
	''' </summary>
	''' <param name="CdCorrecaoNotaFiscal">Código-Chave para consulta</param>
	''' <param name="CdPessoaUsuaria">Código-Chave para consulta</param>
	''' <returns>CorrecaoNotaFiscalBO, caso não encontre o objeto, trará o objeto como nulo</returns>
	''' <remarks>Só utilize esse método se existir o índice 'Cd_CorrecaoNotaFiscal, Cd_PessoaUsuaria' na tabela</remarks>
	Friend Function _obter(ByRef CdCorrecaoNotaFiscal As Integer, ByRef CdPessoaUsuaria As Integer) As CorrecaoNotaFiscalBO
		If CdCorrecaoNotaFiscal = 0 And CdPessoaUsuaria = 0 Then
			Throw New Exception("Erro na consulta da CorrecaoNotaFiscal, não foi informado o código para pesquisa")
		End If
		Dim cmdADO As ICorrecaoNotaFiscalDAL = FabricaDeDados.FabricarCorrecaoNotaFiscalDAL
		Dim drADO As DbDataReader
		Dim CorrecaoNotaFiscalBO As CorrecaoNotaFiscalBO = Nothing
		Try
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			drADO = cmdADO._obter(BDados, CdCorrecaoNotaFiscal, CdPessoaUsuaria)
			If drADO.Read Then
				CorrecaoNotaFiscalBO = New CorrecaoNotaFiscalBO(BDados)
				With CorrecaoNotaFiscalBO
					If drADO("Cd_CorrecaoNotaFiscal") Is DBNull.Value = False Then
						.CdCorrecaoNotaFiscal = CType(drADO("Cd_CorrecaoNotaFiscal"), Integer)
					Else
						.CdCorrecaoNotaFiscal = 0
					End If
					If drADO("Cd_Fornecedor") Is DBNull.Value = False Then
						.CdFornecedor = CType(drADO("Cd_Fornecedor"), Integer)
					Else
						.CdFornecedor = 0
					End If
					If drADO("Cd_PessoaUsuaria") Is DBNull.Value = False Then
						.CdPessoaUsuaria = CType(drADO("Cd_PessoaUsuaria"), Integer)
					Else
						.CdPessoaUsuaria = 0
					End If
					If drADO("Cd_TipoNFEntrada") Is DBNull.Value = False Then
						.CdTipoNFEntrada = CType(drADO("Cd_TipoNFEntrada"), Byte)
					Else
						.CdTipoNFEntrada = 0
					End If
					If drADO("Cd_TipoNFSaida") Is DBNull.Value = False Then
						.CdTipoNFSaida = CType(drADO("Cd_TipoNFSaida"), Byte)
					Else
						.CdTipoNFSaida = 0
					End If
					If drADO("Ds_Correcao") Is DBNull.Value = False Then
						.DsCorrecao = CType(drADO("Ds_Correcao"), String)
					Else
						.DsCorrecao = String.Empty
					End If
					If drADO("Ds_MotivoRejeicao") Is DBNull.Value = False Then
						.DsMotivoRejeicao = CType(drADO("Ds_MotivoRejeicao"), String)
					Else
						.DsMotivoRejeicao = String.Empty
					End If
					If drADO("Ds_Protocolo") Is DBNull.Value = False Then
						.DsProtocolo = CType(drADO("Ds_Protocolo"), String)
					Else
						.DsProtocolo = String.Empty
					End If
					If drADO("Ds_ProtocoloCancelamento") Is DBNull.Value = False Then
						.DsProtocoloCancelamento = CType(drADO("Ds_ProtocoloCancelamento"), String)
					Else
						.DsProtocoloCancelamento = String.Empty
					End If
					If drADO("Dt_Envio") Is DBNull.Value = False Then
						.DtEnvio = CType(drADO("Dt_Envio"), Date)
					Else
						.DtEnvio = Nothing
					End If
					If drADO("Ic_Sincronizado") Is DBNull.Value = False Then
						.IcSincronizado = CType(drADO("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If
					If drADO("No_NotaEntrada") Is DBNull.Value = False Then
						.NoNotaEntrada = CType(drADO("No_NotaEntrada"), Integer)
					Else
						.NoNotaEntrada = 0
					End If
					If drADO("No_NotaSaida") Is DBNull.Value = False Then
						.NoNotaSaida = CType(drADO("No_NotaSaida"), Integer)
					Else
						.NoNotaSaida = 0
					End If
					If drADO("No_SequencialNotaSaida") Is DBNull.Value = False Then
						.NoSequencialNotaSaida = CType(drADO("No_SequencialNotaSaida"), Integer)
					Else
						.NoSequencialNotaSaida = 0
					End If
					If drADO("No_SequencialNotaEntrada") Is DBNull.Value = False Then
						.NoSequencialNotaEntrada = CType(drADO("No_SequencialNotaEntrada"), Integer)
					Else
						.NoSequencialNotaEntrada = 0
					End If
					If drADO("No_TipoNotaFiscal") Is DBNull.Value = False Then
						.NoTipoNotaFiscal = CType(drADO("No_TipoNotaFiscal"), Integer)
					Else
						.NoTipoNotaFiscal = 0
					End If
					If drADO("No_CheckSum") Is DBNull.Value = False Then
						.NoCheckSum = CType(drADO("No_CheckSum"), Integer)
					Else
						.NoCheckSum = 0
					End If
				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			If Not drADO Is Nothing Then
				drADO.Close()
			End If
		End Try
		Return CorrecaoNotaFiscalBO
	End Function
#End Region
#Region "Salvar"
	''' <summary>
	''' Salva uma lista de Objetos do tipo CorrecaoNotaFiscalBo
	''' </summary>
	''' <param name="CorrecaoNotaFiscalBO">Lista de Objetos CorrecaoNotaFiscalBO para salvar</param>
	''' <remarks>
	''' Metodo que abre uma Transação, para cada objeto é verificado se antes do Salvar ele já existe na Base
	''' se não existir, executa o SQL de Insert com os dados do objeto na base
	''' se ja existir, executa o SQL de Update na Base
	''' </remarks>
	Sub Salvar(ByRef CorrecaoNotaFiscalBO As Generic.List(Of CorrecaoNotaFiscalBO))
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If
			BDados.FecharConexao()
			'Inicia Transacao
			Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				For Each CorrecaoNotaFiscal As CorrecaoNotaFiscalBO In CorrecaoNotaFiscalBO
					If (CorrecaoNotaFiscal.FoiAtualizado) Then
						CorrecaoNotaFiscal.DefinirBDados(BDados)
						CorrecaoNotaFiscal._salvar()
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
	''' Salva um Objeto do tipo CorrecaoNotaFiscalBO
	''' </summary>
	''' <param name="CorrecaoNotaFiscalBO">Objeto CorrecaoNotaFiscalBO para salvar</param>
	''' <remarks>
	''' Metodo que verifica se o Objeto já existe na Base,
	''' se não existir, chamo o Metodo Incluir da classe
	''' se ja existir, chamo o Metodo Alterar da classe
	''' </remarks>
	Sub Salvar(ByRef CorrecaoNotaFiscalBO As CorrecaoNotaFiscalBO)
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If
			BDados.FecharConexao()
			'Inicia Transacao
			Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				With CorrecaoNotaFiscalBO
					.DefinirBDados(BDados)
					._salvar()
				End With
				scope.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub
#End Region
#Region "Inclusao"
	Public Function Novo() As CorrecaoNotaFiscalBO
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Incluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If
			Return New CorrecaoNotaFiscalBO(BDados)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
	Public Function Incluir(ByRef CorrecaoNotaFiscal As CorrecaoNotaFiscalBO) As Integer
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Incluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			End If
			CorrecaoNotaFiscal.DefinirBDados(BDados)
			Return CorrecaoNotaFiscal._incluir()
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
#End Region
#Region "Alteração"
	Public Sub Alterar(ByRef CorrecaoNotaFiscal As CorrecaoNotaFiscalBO)
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If
			CorrecaoNotaFiscal.DefinirBDados(BDados)
			CorrecaoNotaFiscal._alterar()
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub
#End Region
#Region "Exclusão"
	''' <summary>
	''' Exclui um Obejto CorrecaoNotaFiscalBO da Base de Dados
	''' </summary>
	''' <param name="CorrecaoNotaFiscalBO">Objeto CorrecaoNotaFiscalBO que será excluido da base</param>
	Public Sub Excluir(ByRef CorrecaoNotaFiscalBO As Generic.List(Of CorrecaoNotaFiscalBO), Optional ByVal IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If
			BDados.FecharConexao()
			'Inicia Transacao
			Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				For Each CorrecaoNotaFiscal As CorrecaoNotaFiscalBO In CorrecaoNotaFiscalBO
					CorrecaoNotaFiscal.DefinirBDados(BDados)
					CorrecaoNotaFiscal._excluir()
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
	''' Exclui um Obejto CorrecaoNotaFiscalBO da Base de Dados
	''' </summary>
	''' <param name="CorrecaoNotaFiscalBO">Objeto CorrecaoNotaFiscalBO que será excluido da base</param>
	Public Sub Excluir(ByRef CorrecaoNotaFiscalBO As CorrecaoNotaFiscalBO, Optional ByVal IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If
			BDados.FecharConexao()
			'Inicia Transacao
			Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				With CorrecaoNotaFiscalBO
					.DefinirBDados(BDados)
					._excluir()
				End With
				scope.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub
#End Region
#Region "Permissoes do Banco"
	''' <summary>
	''' Verifica se o usuário logado tem permissão para executar o método
	''' </summary>
	''' <param name="dsMetodo">Pode executar Incluir, Alterar, Excluir, Consultar</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
		Dim Retorno As Boolean = False
		Dim Usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

		Select Case dsMetodo
			Case "Consultar", "Incluir", "Alterar", "Excluir", "Imprimir"
				Retorno = True
			Case Else
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
		End Select

		Return Retorno
	End Function
#End Region
#Region "Metodos Especificos"
	''' <summary>
	''' Envia um CCe para o sefaz.
	''' </summary>
	''' <param name="CdPessoaUsuaria"></param>
	''' <param name="CdCorrecaoNotaFiscal"></param>
	''' <param name="DsTipoNotaFiscal">NotaDeEntrada, NotaDeSaida</param>
	''' <param name="NoNotaSaida"></param>
	''' <param name="NoNotaEntrada"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function EnviarParaSefaz(ByVal CdPessoaUsuaria As Int32, ByVal CdCorrecaoNotaFiscal As Int32, ByVal DsTipoNotaFiscal As String, Optional ByVal NoNotaSaida As Int32 = Nothing, Optional ByVal NoNotaEntrada As Int32 = Nothing) As Boolean
		Dim CorrecaoNotaFiscalBO As New CorrecaoNotaFiscalBO(BDados)
		Dim RetornoEnvio As Boolean = True
		Try
			BDados.AbrirConexao()
			CorrecaoNotaFiscalBO = _obter(CdPessoaUsuaria, CdCorrecaoNotaFiscal, NoNotaSaida, NoNotaEntrada)
			If CorrecaoNotaFiscalBO Is Nothing Then
				Return False
			End If
			With CorrecaoNotaFiscalBO
				If DsTipoNotaFiscal = "NotaDeSaida" Then
					If Not ._enviarCartaCorrecaoNotaSaidaParaSefaz(NoNotaSaida) Then
						Return False
					End If
				ElseIf DsTipoNotaFiscal = "NotaDeEntrada" Then
					If Not ._enviarCartaCorrecaoNotaEntradaParaSefaz(NoNotaEntrada) Then
						Return False
					End If
				End If
			End With
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
		Return True
	End Function
	''' <summary>
	''' Metodo que imprime o Danfe da Carta de correção
	''' </summary>
	''' <param name="CdPessoaUsuaria">Id da pessoa Logada do usuário solicitante</param>
	''' <param name="CdCorrecaoNotaFiscal"></param>
	''' <param name="DsTipoNotaFiscal">Tipo da nota Fiscal Saida ou Entrada NotaDeSaida; NotaDeEntrada</param>
	''' <param name="NoNotaSaida">Identificador da nota de Saida</param>
	''' <param name="NoNotaEntrada">Identificador da nota de Entrada</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function ImprimirCartaCorrecao(ByVal CdPessoaUsuaria As Integer, ByVal CdCorrecaoNotaFiscal As Integer, ByVal DsTipoNotaFiscal As String, Optional ByVal NoNotaSaida As Int32 = Nothing, Optional ByVal NoNotaEntrada As Int32 = Nothing) As Boolean
		Dim CorrecaoNotaFiscalBO As New CorrecaoNotaFiscalBO(BDados)
		Dim Retorno As Boolean = True
		Try
			BDados.AbrirConexao()
			CorrecaoNotaFiscalBO = _obter(CdPessoaUsuaria, CdCorrecaoNotaFiscal, NoNotaSaida, NoNotaEntrada)
			If CorrecaoNotaFiscalBO Is Nothing Then
				Return False
			End If
			With CorrecaoNotaFiscalBO
				If DsTipoNotaFiscal = "NotaDeSaida" Then
					If Not ._imprimirCartaCarrecaoNotaSaidaDanfe(NoNotaSaida) Then
						Return False
					End If
				ElseIf DsTipoNotaFiscal = "NotaDeEntrada" Then
					If Not ._imprimirCartaCarrecaoNotaEntradaDanfe(NoNotaEntrada) Then
						Return False
					End If
				End If
			End With
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
		Return True
	End Function
	''' <summary>
	''' Metodo que envia por e-mail a Carta de correção
	''' </summary>
	''' <param name="CdPessoaUsuaria">Id da pessoa Logada do usuário solicitante</param>
	''' <param name="CdCorrecaoNotaFiscal"></param>
	''' <param name="DsTipoNotaFiscal">Tipo da nota Fiscal Saida ou Entrada NotaDeSaida; NotaDeEntrada</param>
	''' <param name="NoNotaSaida">Identificador da nota de Saida</param>
	''' <param name="NoNotaEntrada">Identificador da nota de Entrada</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function EnviarEmailDaCartaCorrecao(ByVal CdPessoaUsuaria As Integer, ByVal CdCorrecaoNotaFiscal As Integer, ByVal DsTipoNotaFiscal As String, ByVal IcEnviarEmailDoFormulario As Boolean, Optional ByVal NoNotaSaida As Int32 = Nothing, Optional ByVal NoNotaEntrada As Int32 = Nothing) As Boolean
		Dim CorrecaoNotaFiscalBO As New CorrecaoNotaFiscalBO(BDados)
		Dim Retorno As Boolean = True
		Try
			BDados.AbrirConexao()
			CorrecaoNotaFiscalBO = _obter(CdPessoaUsuaria, CdCorrecaoNotaFiscal, NoNotaSaida, NoNotaEntrada)
			If CorrecaoNotaFiscalBO Is Nothing Then
				Return False
			End If
			With CorrecaoNotaFiscalBO
				If DsTipoNotaFiscal = "NotaDeSaida" Then
					If Not ._enviarEmailNotaSaida(IcEnviarEmailDoFormulario) Then
						Return False
					End If
				ElseIf DsTipoNotaFiscal = "NotaDeEntrada" Then
					If Not ._enviarEmailNotaEntrada(IcEnviarEmailDoFormulario) Then
						Return False
					End If
				End If
			End With
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
		Return True
	End Function

	''' <summary>
	''' Metodo que retorna o andamento de uma carta de corecção para Nota de Saida
	''' </summary>
	''' <param name="CdPessoaUsuaria">Identificador da pessoa Logada do usuário solicitante</param>
	''' <param name="NoNotaSaida">Identificador da nota de Saida</param>
	''' <param name="NoNotaEntrada">Identificador da nota de Entrada</param>
	''' <returns>String com o andamento da nota com a Carta de correção</returns>
	''' <remarks></remarks>
	Public Function ObterUltimaCartaCorrecao(ByVal CdPessoaUsuaria As Integer, Optional ByVal NoNotaSaida As Integer = Nothing, Optional ByVal NoNotaEntrada As Integer = Nothing) As String
		Dim CorrecaoNotaFiscalDAL As ICorrecaoNotaFiscalDAL = FabricaDeDados.FabricarCorrecaoNotaFiscalDAL
		Try
			BDados.AbrirConexao()
			Return CorrecaoNotaFiscalDAL._obterUltimaCartaCorrecao(BDados, CdPessoaUsuaria, NoNotaSaida, NoNotaEntrada)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
	''' <summary>
	''' [Não utilize esse método dentro de uma transação, pois o ADO já esta aberto evitando que seja aberto uma nova coneão] 
	''' Obtém o ultima carta de correção com o código da NotaFiscal ou o Código da PessoaUsuaria.
	''' </summary>
	''' <param name="CdCorrecaoNotaFiscal">Código-Chave para consulta</param>
	''' <param name="CdPessoaUsuaria">Código-Chave para consulta</param>
	''' <returns>CorrecaoNotaFiscalBO, caso não encontre o objeto, trará o objeto como nulo</returns>
	''' <remarks></remarks>
	Private Function _obter(ByVal CdPessoaUsuaria As Integer, ByVal CdCorrecaoNotaFiscal As Integer, Optional ByVal NoNotaSaida As Int32 = Nothing, Optional ByVal NoNotaEntrada As Int32 = Nothing) As CorrecaoNotaFiscalBO
		If CdCorrecaoNotaFiscal = 0 And CdPessoaUsuaria = 0 And NoNotaSaida = 0 And NoNotaEntrada = 0 Then
			Throw New Exception("Erro na consulta da CorrecaoNotaFiscal, não foi informado o código para pesquisa")
		End If
		Dim cmdADO As ICorrecaoNotaFiscalDAL = FabricaDeDados.FabricarCorrecaoNotaFiscalDAL
		Dim drADO As DbDataReader = Nothing
		Dim CorrecaoNotaFiscalBO As CorrecaoNotaFiscalBO = Nothing
		Try
			drADO = cmdADO._consultar(BDados, CdCorrecaoNotaFiscal, 0, CdPessoaUsuaria, 0, 0, Nothing, NoNotaEntrada, NoNotaSaida, 0, 0, 0)
			If drADO.Read Then
				CorrecaoNotaFiscalBO = New CorrecaoNotaFiscalBO(BDados)
				With CorrecaoNotaFiscalBO
					If drADO("Cd_CorrecaoNotaFiscal") Is DBNull.Value = False Then
						.CdCorrecaoNotaFiscal = CType(drADO("Cd_CorrecaoNotaFiscal"), Integer)
					Else
						.CdCorrecaoNotaFiscal = 0
					End If
					If drADO("Cd_Fornecedor") Is DBNull.Value = False Then
						.CdFornecedor = CType(drADO("Cd_Fornecedor"), Integer)
					Else
						.CdFornecedor = 0
					End If
					If drADO("Cd_PessoaUsuaria") Is DBNull.Value = False Then
						.CdPessoaUsuaria = CType(drADO("Cd_PessoaUsuaria"), Integer)
					Else
						.CdPessoaUsuaria = 0
					End If
					If drADO("Cd_TipoNFEntrada") Is DBNull.Value = False Then
						.CdTipoNFEntrada = CType(drADO("Cd_TipoNFEntrada"), Byte)
					Else
						.CdTipoNFEntrada = 0
					End If
					If drADO("Cd_TipoNFSaida") Is DBNull.Value = False Then
						.CdTipoNFSaida = CType(drADO("Cd_TipoNFSaida"), Byte)
					Else
						.CdTipoNFSaida = 0
					End If
					If drADO("Ds_Correcao") Is DBNull.Value = False Then
						.DsCorrecao = CType(drADO("Ds_Correcao"), String)
					Else
						.DsCorrecao = String.Empty
					End If
					If drADO("Ds_MotivoRejeicao") Is DBNull.Value = False Then
						.DsMotivoRejeicao = CType(drADO("Ds_MotivoRejeicao"), String)
					Else
						.DsMotivoRejeicao = String.Empty
					End If
					If drADO("Ds_Protocolo") Is DBNull.Value = False Then
						.DsProtocolo = CType(drADO("Ds_Protocolo"), String)
					Else
						.DsProtocolo = String.Empty
					End If
					If drADO("Ds_ProtocoloCancelamento") Is DBNull.Value = False Then
						.DsProtocoloCancelamento = CType(drADO("Ds_ProtocoloCancelamento"), String)
					Else
						.DsProtocoloCancelamento = String.Empty
					End If
					If drADO("Dt_Envio") Is DBNull.Value = False Then
						.DtEnvio = CType(drADO("Dt_Envio"), Date)
					Else
						.DtEnvio = Nothing
					End If
					If drADO("Ic_Sincronizado") Is DBNull.Value = False Then
						.IcSincronizado = CType(drADO("Ic_Sincronizado"), Boolean)
					Else
						.IcSincronizado = False
					End If
					If drADO("No_NotaEntrada") Is DBNull.Value = False Then
						.NoNotaEntrada = CType(drADO("No_NotaEntrada"), Integer)
					Else
						.NoNotaEntrada = 0
					End If
					If drADO("No_NotaSaida") Is DBNull.Value = False Then
						.NoNotaSaida = CType(drADO("No_NotaSaida"), Integer)
					Else
						.NoNotaSaida = 0
					End If
					If drADO("No_SequencialNotaSaida") Is DBNull.Value = False Then
						.NoSequencialNotaSaida = CType(drADO("No_SequencialNotaSaida"), Integer)
					Else
						.NoSequencialNotaSaida = 0
					End If
					If drADO("No_SequencialNotaEntrada") Is DBNull.Value = False Then
						.NoSequencialNotaEntrada = CType(drADO("No_SequencialNotaEntrada"), Integer)
					Else
						.NoSequencialNotaEntrada = 0
					End If
					If drADO("No_TipoNotaFiscal") Is DBNull.Value = False Then
						.NoTipoNotaFiscal = CType(drADO("No_TipoNotaFiscal"), Integer)
					Else
						.NoTipoNotaFiscal = 0
					End If
					If drADO("No_CheckSum") Is DBNull.Value = False Then
						.NoCheckSum = CType(drADO("No_CheckSum"), Integer)
					Else
						.NoCheckSum = 0
					End If
				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			If Not drADO Is Nothing Then
				drADO.Close()
			End If
		End Try
		Return CorrecaoNotaFiscalBO
	End Function
#End Region
End Class
