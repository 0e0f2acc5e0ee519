' Manages TEF statement records held as ExtratoTEFBO objects: it reads them through an
' IExtratoTEFDAL obtained from FabricaDeDados, saves, inserts, changes and deletes them, and
' imports them from a remote Controlador.ExtratoTEFBP. Public methods open the shared
' BancoDeDados, run _acessoPermitido, do their work and close the connection in Finally. The
' Friend _consultar and _obter leave the connection state to their caller. Rows are copied field
' by field from a DbDataReader into ExtratoTEFBO objects that hold the same BancoDeDados. Batch
' saves and deletes reopen the connection inside a RequiresNew TransactionScope and complete it
' only after every item succeeds. ObterExtratoTEF returns the list type that SalvarLocal takes,
' and SalvarLocal inserts those records and reconciles TEF transactions.
Imports BriviLio.Valor.Comum
Imports System.Transactions
Imports System.Data.Common

Public Class ExtratoTefBP

	''' <summary>
	''' Connection wrapper shared with every ExtratoTEFBO this class creates or rebinds through
	''' DefinirBDados. Public methods open it and close it in Finally, and the Friend helpers reuse
	''' it as they find it.
	''' </summary>
	Private _BDados As BancoDeDados
	''' <summary>
	''' Caller credentials, handed to Contexto._obterUsuario on every permission check.
	''' </summary>
	Private _usuarioVO As UsuarioVO

	''' <summary>
	''' Parameterless construction is refused outright, so an instance always comes from a
	''' constructor that supplies a module or an existing BancoDeDados.
	''' </summary>
	Public Sub New()
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ExtratoTefBP sem informar o módulo do Sistema")
	End Sub

	''' <summary>
	''' Each listed module builds a BancoDeDados for that same module, with String.Empty as the
	''' second argument. A module value not named in the Select leaves _BDados unset. Both
	''' parameters are ByRef, but neither is reassigned here.
	''' </summary>
	Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema,
				   ByRef UsuarioVO As UsuarioVO)

		Select Case NoModuloSistema
			Case Enumerador.ModuloSistema.Comum
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.Comum, String.Empty)
			Case Enumerador.ModuloSistema.CTe
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe, String.Empty)
			Case Enumerador.ModuloSistema.NFe
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.NFe, String.Empty)
			Case Enumerador.ModuloSistema.Sped
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.Sped, String.Empty)
			Case Enumerador.ModuloSistema.MDFe
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.MDFe, String.Empty)
			Case Enumerador.ModuloSistema.Valor
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.Valor, String.Empty)
			Case Enumerador.ModuloSistema.GestorBPe
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.GestorBPe, String.Empty)
			Case Enumerador.ModuloSistema.GestorRessarcimento
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.GestorRessarcimento, String.Empty)
			Case Enumerador.ModuloSistema.CTeEP
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.CTeEP, String.Empty)
			Case Enumerador.ModuloSistema.ChatTech
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.ChatTech, String.Empty)
		End Select

		_usuarioVO = UsuarioVO

	End Sub
	''' <summary>
	''' Reuses a BancoDeDados already held by another object in the assembly, so both objects work
	''' on the same connection and on any transaction it is enlisted in.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados,
				   ByRef UsuarioVO As UsuarioVO)

		_BDados = BDados
		_usuarioVO = UsuarioVO
	End Sub


	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

	Public ReadOnly Property usuarioVO() As UsuarioVO
		Get
			Return _usuarioVO
		End Get
	End Property

	Public Event AndamentoExtratoTef(ByVal DsAndamento As String)

	''' <summary>
	''' Returns one ExtratoTEFBO, bound to this BDados, for each row the DAL yields for the two
	''' filters. With no rows the result is an empty list, not Nothing. Zero is the default for both
	''' filters and is passed to the DAL unchanged, so what a zero filter selects is decided there.
	''' </summary>
	Public Function Consultar(Optional ByVal CdExtratoTef As Integer = 0,
						   Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of ExtratoTEFBO)

		Dim ExtratoTEFDAL As IExtratoTEFDAL = FabricaDeDados.FabricarExtratoTEFDAL
		Dim Dr As DbDataReader = Nothing
		Dim listExtratoTEFBO As List(Of ExtratoTEFBO) = New List(Of ExtratoTEFBO)

		Try
			' The connection is opened first because the permission check loads the user through
			' Me.BDados.
			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			Dr = ExtratoTEFDAL._consultar(Me.BDados, CdExtratoTef, CdPessoaUsuaria)
			Do While Dr.Read()
				Dim oExtratoTEFBO As ExtratoTEFBO = New ExtratoTEFBO(Me.BDados)
				With oExtratoTEFBO
					' NULL columns become neutral defaults: 0 for codes, numbers and amounts,
					' String.Empty for text, Nothing for dates and False for Ic_Duplicado, so a
					' stored zero and a NULL look the same afterwards. Columns read with CInt
					' raise OverflowException if the stored value exceeds the Integer range.
					If Dr("Cd_ExtratoTef") Is DBNull.Value Then
						.CdExtratoTef = 0
					Else
						.CdExtratoTef = CLng(Dr("Cd_ExtratoTef"))
					End If
					If Dr("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = 0
					Else
						.CdPessoaUsuaria = CInt(Dr("Cd_PessoaUsuaria"))
					End If
					If Dr("Cd_TefHouse") Is DBNull.Value Then
						.CdTefHouse = 0
					Else
						.CdTefHouse = CInt(Dr("Cd_TefHouse"))
					End If
					If Dr("Ds_Autorizacao") Is DBNull.Value Then
						.DsAutorizacao = String.Empty
					Else
						.DsAutorizacao = CStr(Dr("Ds_Autorizacao"))
					End If
					If Dr("Ds_EstadoTransacao") Is DBNull.Value Then
						.DsEstadoTransacao = String.Empty
					Else
						.DsEstadoTransacao = CStr(Dr("Ds_EstadoTransacao"))
					End If
					If Dr("Ds_Loja") Is DBNull.Value Then
						.DsLoja = String.Empty
					Else
						.DsLoja = CStr(Dr("Ds_Loja"))
					End If
					If Dr("Ds_ModoEntrada") Is DBNull.Value Then
						.DsModoEntrada = String.Empty
					Else
						.DsModoEntrada = CStr(Dr("Ds_ModoEntrada"))
					End If
					If Dr("Ds_NumeroCartao") Is DBNull.Value Then
						.DsNumeroCartao = String.Empty
					Else
						.DsNumeroCartao = CStr(Dr("Ds_NumeroCartao"))
					End If
					If Dr("Ds_PDV") Is DBNull.Value Then
						.DsPDV = String.Empty
					Else
						.DsPDV = CStr(Dr("Ds_PDV"))
					End If
					If Dr("Ds_TipoCartao") Is DBNull.Value Then
						.DsTipoCartao = String.Empty
					Else
						.DsTipoCartao = CStr(Dr("Ds_TipoCartao"))
					End If
					If Dr("Ds_TipoProduto") Is DBNull.Value Then
						.DsTipoProduto = String.Empty
					Else
						.DsTipoProduto = CStr(Dr("Ds_TipoProduto"))
					End If
					If Dr("Dt_DocumentoFiscal") Is DBNull.Value Then
						.DtDocumentoFiscal = Nothing
					Else
						.DtDocumentoFiscal = CDate(Dr("Dt_DocumentoFiscal"))
					End If
					If Dr("Dt_Transacao") Is DBNull.Value Then
						.DtTransacao = Nothing
					Else
						.DtTransacao = CDate(Dr("Dt_Transacao"))
					End If
					If Dr("Ic_Duplicado") Is DBNull.Value Then
						.IcDuplicado = False
					Else
						.IcDuplicado = CBool(Dr("Ic_Duplicado"))
					End If
					If Dr("Nm_Bandeira") Is DBNull.Value Then
						.NmBandeira = String.Empty
					Else
						.NmBandeira = CStr(Dr("Nm_Bandeira"))
					End If
					If Dr("Nm_Rede") Is DBNull.Value Then
						.NmRede = String.Empty
					Else
						.NmRede = CStr(Dr("Nm_Rede"))
					End If
					If Dr("No_DocumentoFiscal") Is DBNull.Value Then
						.NoDocumentoFiscal = 0
					Else
						.NoDocumentoFiscal = CLng(Dr("No_DocumentoFiscal"))
					End If
					If Dr("No_Estabelecimento") Is DBNull.Value Then
						.NoEstabelecimento = 0
					Else
						.NoEstabelecimento = CLng(Dr("No_Estabelecimento"))
					End If
					If Dr("No_Parcela") Is DBNull.Value Then
						.NoParcela = 0
					Else
						.NoParcela = CInt(Dr("No_Parcela"))
					End If
					If Dr("No_TransacaoAdquirente") Is DBNull.Value Then
						.NoTransacaoAdquirente = 0
					Else
						.NoTransacaoAdquirente = CLng(Dr("No_TransacaoAdquirente"))
					End If
					If Dr("No_TransacaoTefHouse") Is DBNull.Value Then
						.NoTransacaoTefHouse = 0
					Else
						.NoTransacaoTefHouse = CLng(Dr("No_TransacaoTefHouse"))
					End If
					If Dr("Vl_Saque") Is DBNull.Value Then
						.VlSaque = 0
					Else
						.VlSaque = CDec(Dr("Vl_Saque"))
					End If
					If Dr("Vl_Transacao") Is DBNull.Value Then
						.VlTransacao = 0
					Else
						.VlTransacao = CDec(Dr("Vl_Transacao"))
					End If
					If Dr("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = 0
					Else
						.NoCheckSum = CInt(Dr("No_CheckSum"))
					End If
				End With

				' Each mapped row is appended in reader order, so the list keeps the order the DAL
				' returns.
				listExtratoTEFBO.Add(oExtratoTEFBO)

			Loop
		Catch ex As Exception
			Throw ex
		Finally
			' Runs on success and on failure, closing the connection and then the reader when one
			' was obtained.
			Me.BDados.FecharConexao()
			If Dr IsNot Nothing Then Dr.Close()
		End Try

		Return listExtratoTEFBO

	End Function

	''' <summary>
	''' The guard compares the Integer arguments with Nothing, which for Integer means 0, and throws
	''' only when both are zero. For example, (0, 17) and (42, 0) both go on to the DAL. Only the
	''' first returned row is mapped, and the result is Nothing when no row comes back.
	''' </summary>
	Public Function Obter(ByRef CdExtratoTef As Integer,
							ByRef CdPessoaUsuaria As Integer) As ExtratoTEFBO

		If CdExtratoTef = Nothing And CdPessoaUsuaria = Nothing Then
			Throw New Exception("Erro na consulta da ExtratoTEF, não foi informado o código para pesquisa")
		End If

		Dim ExtratoTEFDAL As IExtratoTEFDAL = FabricaDeDados.FabricarExtratoTEFDAL
		' Dr starts as Nothing because VB zero-initializes locals, so the Finally check still
		' works when the permission check throws before the DAL call.
		Dim Dr As DbDataReader
		Dim ExtratoTEFBO As ExtratoTEFBO = Nothing
		Try
			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			Dr = ExtratoTEFDAL._obter(Me.BDados,
									 CdExtratoTef,
									 CdPessoaUsuaria)
			If Dr.Read Then
				ExtratoTEFBO = New ExtratoTEFBO(Me.BDados)

				With ExtratoTEFBO
					If Dr("Cd_ExtratoTef") Is DBNull.Value Then
						.CdExtratoTef = 0
					Else
						.CdExtratoTef = CLng(Dr("Cd_ExtratoTef"))
					End If
					If Dr("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = 0
					Else
						.CdPessoaUsuaria = CInt(Dr("Cd_PessoaUsuaria"))
					End If
					If Dr("Cd_TefHouse") Is DBNull.Value Then
						.CdTefHouse = 0
					Else
						.CdTefHouse = CInt(Dr("Cd_TefHouse"))
					End If
					If Dr("Ds_Autorizacao") Is DBNull.Value Then
						.DsAutorizacao = String.Empty
					Else
						.DsAutorizacao = CStr(Dr("Ds_Autorizacao"))
					End If
					If Dr("Ds_EstadoTransacao") Is DBNull.Value Then
						.DsEstadoTransacao = String.Empty
					Else
						.DsEstadoTransacao = CStr(Dr("Ds_EstadoTransacao"))
					End If
					If Dr("Ds_Loja") Is DBNull.Value Then
						.DsLoja = String.Empty
					Else
						.DsLoja = CStr(Dr("Ds_Loja"))
					End If
					If Dr("Ds_ModoEntrada") Is DBNull.Value Then
						.DsModoEntrada = String.Empty
					Else
						.DsModoEntrada = CStr(Dr("Ds_ModoEntrada"))
					End If
					If Dr("Ds_NumeroCartao") Is DBNull.Value Then
						.DsNumeroCartao = String.Empty
					Else
						.DsNumeroCartao = CStr(Dr("Ds_NumeroCartao"))
					End If
					If Dr("Ds_PDV") Is DBNull.Value Then
						.DsPDV = String.Empty
					Else
						.DsPDV = CStr(Dr("Ds_PDV"))
					End If
					If Dr("Ds_TipoCartao") Is DBNull.Value Then
						.DsTipoCartao = String.Empty
					Else
						.DsTipoCartao = CStr(Dr("Ds_TipoCartao"))
					End If
					If Dr("Ds_TipoProduto") Is DBNull.Value Then
						.DsTipoProduto = String.Empty
					Else
						.DsTipoProduto = CStr(Dr("Ds_TipoProduto"))
					End If
					If Dr("Dt_DocumentoFiscal") Is DBNull.Value Then
						.DtDocumentoFiscal = Nothing
					Else
						.DtDocumentoFiscal = CDate(Dr("Dt_DocumentoFiscal"))
					End If
					If Dr("Dt_Transacao") Is DBNull.Value Then
						.DtTransacao = Nothing
					Else
						.DtTransacao = CDate(Dr("Dt_Transacao"))
					End If
					If Dr("Ic_Duplicado") Is DBNull.Value Then
						.IcDuplicado = False
					Else
						.IcDuplicado = CBool(Dr("Ic_Duplicado"))
					End If
					If Dr("Nm_Bandeira") Is DBNull.Value Then
						.NmBandeira = String.Empty
					Else
						.NmBandeira = CStr(Dr("Nm_Bandeira"))
					End If
					If Dr("Nm_Rede") Is DBNull.Value Then
						.NmRede = String.Empty
					Else
						.NmRede = CStr(Dr("Nm_Rede"))
					End If
					If Dr("No_DocumentoFiscal") Is DBNull.Value Then
						.NoDocumentoFiscal = 0
					Else
						.NoDocumentoFiscal = CLng(Dr("No_DocumentoFiscal"))
					End If
					If Dr("No_Estabelecimento") Is DBNull.Value Then
						.NoEstabelecimento = 0
					Else
						.NoEstabelecimento = CLng(Dr("No_Estabelecimento"))
					End If
					If Dr("No_Parcela") Is DBNull.Value Then
						.NoParcela = 0
					Else
						.NoParcela = CInt(Dr("No_Parcela"))
					End If
					If Dr("No_TransacaoAdquirente") Is DBNull.Value Then
						.NoTransacaoAdquirente = 0
					Else
						.NoTransacaoAdquirente = CLng(Dr("No_TransacaoAdquirente"))
					End If
					If Dr("No_TransacaoTefHouse") Is DBNull.Value Then
						.NoTransacaoTefHouse = 0
					Else
						.NoTransacaoTefHouse = CLng(Dr("No_TransacaoTefHouse"))
					End If
					If Dr("Vl_Saque") Is DBNull.Value Then
						.VlSaque = 0
					Else
						.VlSaque = CDec(Dr("Vl_Saque"))
					End If
					If Dr("Vl_Transacao") Is DBNull.Value Then
						.VlTransacao = 0
					Else
						.VlTransacao = CDec(Dr("Vl_Transacao"))
					End If
					If Dr("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = 0
					Else
						.NoCheckSum = CInt(Dr("No_CheckSum"))
					End If
				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
			If Dr IsNot Nothing Then Dr.Close()
		End Try

		Return ExtratoTEFBO

	End Function

	''' <summary>
	''' Uses the same row mapping as Consultar but neither opens nor closes the connection, so
	''' Me.BDados must already be open. It can therefore run inside a connection or transaction the
	''' caller holds. Only the reader is closed here.
	''' </summary>
	Friend Function _consultar(Optional ByVal CdExtratoTef As Integer = 0,
											Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of ExtratoTEFBO)

		Dim ExtratoTEFDAL As IExtratoTEFDAL = FabricaDeDados.FabricarExtratoTEFDAL
		Dim Dr As DbDataReader = Nothing
		Dim listExtratoTEFBO As List(Of ExtratoTEFBO) = New List(Of ExtratoTEFBO)

		Try
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			Dr = ExtratoTEFDAL._consultar(Me.BDados, CdExtratoTef, CdPessoaUsuaria)
			Do While Dr.Read()
				Dim oExtratoTEFBO As ExtratoTEFBO = New ExtratoTEFBO(Me.BDados)
				With oExtratoTEFBO
					If Dr("Cd_ExtratoTef") Is DBNull.Value Then
						.CdExtratoTef = 0
					Else
						.CdExtratoTef = CLng(Dr("Cd_ExtratoTef"))
					End If
					If Dr("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = 0
					Else
						.CdPessoaUsuaria = CInt(Dr("Cd_PessoaUsuaria"))
					End If
					If Dr("Cd_TefHouse") Is DBNull.Value Then
						.CdTefHouse = 0
					Else
						.CdTefHouse = CInt(Dr("Cd_TefHouse"))
					End If
					If Dr("Ds_Autorizacao") Is DBNull.Value Then
						.DsAutorizacao = String.Empty
					Else
						.DsAutorizacao = CStr(Dr("Ds_Autorizacao"))
					End If
					If Dr("Ds_EstadoTransacao") Is DBNull.Value Then
						.DsEstadoTransacao = String.Empty
					Else
						.DsEstadoTransacao = CStr(Dr("Ds_EstadoTransacao"))
					End If
					If Dr("Ds_Loja") Is DBNull.Value Then
						.DsLoja = String.Empty
					Else
						.DsLoja = CStr(Dr("Ds_Loja"))
					End If
					If Dr("Ds_ModoEntrada") Is DBNull.Value Then
						.DsModoEntrada = String.Empty
					Else
						.DsModoEntrada = CStr(Dr("Ds_ModoEntrada"))
					End If
					If Dr("Ds_NumeroCartao") Is DBNull.Value Then
						.DsNumeroCartao = String.Empty
					Else
						.DsNumeroCartao = CStr(Dr("Ds_NumeroCartao"))
					End If
					If Dr("Ds_PDV") Is DBNull.Value Then
						.DsPDV = String.Empty
					Else
						.DsPDV = CStr(Dr("Ds_PDV"))
					End If
					If Dr("Ds_TipoCartao") Is DBNull.Value Then
						.DsTipoCartao = String.Empty
					Else
						.DsTipoCartao = CStr(Dr("Ds_TipoCartao"))
					End If
					If Dr("Ds_TipoProduto") Is DBNull.Value Then
						.DsTipoProduto = String.Empty
					Else
						.DsTipoProduto = CStr(Dr("Ds_TipoProduto"))
					End If
					If Dr("Dt_DocumentoFiscal") Is DBNull.Value Then
						.DtDocumentoFiscal = Nothing
					Else
						.DtDocumentoFiscal = CDate(Dr("Dt_DocumentoFiscal"))
					End If
					If Dr("Dt_Transacao") Is DBNull.Value Then
						.DtTransacao = Nothing
					Else
						.DtTransacao = CDate(Dr("Dt_Transacao"))
					End If
					If Dr("Ic_Duplicado") Is DBNull.Value Then
						.IcDuplicado = False
					Else
						.IcDuplicado = CBool(Dr("Ic_Duplicado"))
					End If
					If Dr("Nm_Bandeira") Is DBNull.Value Then
						.NmBandeira = String.Empty
					Else
						.NmBandeira = CStr(Dr("Nm_Bandeira"))
					End If
					If Dr("Nm_Rede") Is DBNull.Value Then
						.NmRede = String.Empty
					Else
						.NmRede = CStr(Dr("Nm_Rede"))
					End If
					If Dr("No_DocumentoFiscal") Is DBNull.Value Then
						.NoDocumentoFiscal = 0
					Else
						.NoDocumentoFiscal = CLng(Dr("No_DocumentoFiscal"))
					End If
					If Dr("No_Estabelecimento") Is DBNull.Value Then
						.NoEstabelecimento = 0
					Else
						.NoEstabelecimento = CLng(Dr("No_Estabelecimento"))
					End If
					If Dr("No_Parcela") Is DBNull.Value Then
						.NoParcela = 0
					Else
						.NoParcela = CInt(Dr("No_Parcela"))
					End If
					If Dr("No_TransacaoAdquirente") Is DBNull.Value Then
						.NoTransacaoAdquirente = 0
					Else
						.NoTransacaoAdquirente = CLng(Dr("No_TransacaoAdquirente"))
					End If
					If Dr("No_TransacaoTefHouse") Is DBNull.Value Then
						.NoTransacaoTefHouse = 0
					Else
						.NoTransacaoTefHouse = CLng(Dr("No_TransacaoTefHouse"))
					End If
					If Dr("Vl_Saque") Is DBNull.Value Then
						.VlSaque = 0
					Else
						.VlSaque = CDec(Dr("Vl_Saque"))
					End If
					If Dr("Vl_Transacao") Is DBNull.Value Then
						.VlTransacao = 0
					Else
						.VlTransacao = CDec(Dr("Vl_Transacao"))
					End If
					If Dr("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = 0
					Else
						.NoCheckSum = CInt(Dr("No_CheckSum"))
					End If
				End With

				listExtratoTEFBO.Add(oExtratoTEFBO)

			Loop
		Catch ex As Exception
			Throw ex
		Finally
			If Dr IsNot Nothing Then Dr.Close()
		End Try

		Return listExtratoTEFBO

	End Function

	''' <summary>
	''' Friend counterpart of Obter, with the same both-zero guard and single-row mapping, leaving
	''' the connection state to the caller.
	''' </summary>
	Friend Function _obter(ByRef CdExtratoTef As Integer,
							ByRef CdPessoaUsuaria As Integer) As ExtratoTEFBO

		If CdExtratoTef = Nothing And CdPessoaUsuaria = Nothing Then
			Throw New Exception("Erro na consulta da ExtratoTEF, não foi informado o código para pesquisa")
		End If

		Dim ExtratoTEFDAL As IExtratoTEFDAL = FabricaDeDados.FabricarExtratoTEFDAL
		Dim Dr As DbDataReader
		Dim ExtratoTEFBO As ExtratoTEFBO = Nothing
		Try
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			Dr = ExtratoTEFDAL._obter(Me.BDados,
									 CdExtratoTef,
									 CdPessoaUsuaria)
			If Dr.Read Then
				ExtratoTEFBO = New ExtratoTEFBO(Me.BDados)

				With ExtratoTEFBO
					If Dr("Cd_ExtratoTef") Is DBNull.Value Then
						.CdExtratoTef = 0
					Else
						.CdExtratoTef = CLng(Dr("Cd_ExtratoTef"))
					End If
					If Dr("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = 0
					Else
						.CdPessoaUsuaria = CInt(Dr("Cd_PessoaUsuaria"))
					End If
					If Dr("Cd_TefHouse") Is DBNull.Value Then
						.CdTefHouse = 0
					Else
						.CdTefHouse = CInt(Dr("Cd_TefHouse"))
					End If
					If Dr("Ds_Autorizacao") Is DBNull.Value Then
						.DsAutorizacao = String.Empty
					Else
						.DsAutorizacao = CStr(Dr("Ds_Autorizacao"))
					End If
					If Dr("Ds_EstadoTransacao") Is DBNull.Value Then
						.DsEstadoTransacao = String.Empty
					Else
						.DsEstadoTransacao = CStr(Dr("Ds_EstadoTransacao"))
					End If
					If Dr("Ds_Loja") Is DBNull.Value Then
						.DsLoja = String.Empty
					Else
						.DsLoja = CStr(Dr("Ds_Loja"))
					End If
					If Dr("Ds_ModoEntrada") Is DBNull.Value Then
						.DsModoEntrada = String.Empty
					Else
						.DsModoEntrada = CStr(Dr("Ds_ModoEntrada"))
					End If
					If Dr("Ds_NumeroCartao") Is DBNull.Value Then
						.DsNumeroCartao = String.Empty
					Else
						.DsNumeroCartao = CStr(Dr("Ds_NumeroCartao"))
					End If
					If Dr("Ds_PDV") Is DBNull.Value Then
						.DsPDV = String.Empty
					Else
						.DsPDV = CStr(Dr("Ds_PDV"))
					End If
					If Dr("Ds_TipoCartao") Is DBNull.Value Then
						.DsTipoCartao = String.Empty
					Else
						.DsTipoCartao = CStr(Dr("Ds_TipoCartao"))
					End If
					If Dr("Ds_TipoProduto") Is DBNull.Value Then
						.DsTipoProduto = String.Empty
					Else
						.DsTipoProduto = CStr(Dr("Ds_TipoProduto"))
					End If
					If Dr("Dt_DocumentoFiscal") Is DBNull.Value Then
						.DtDocumentoFiscal = Nothing
					Else
						.DtDocumentoFiscal = CDate(Dr("Dt_DocumentoFiscal"))
					End If
					If Dr("Dt_Transacao") Is DBNull.Value Then
						.DtTransacao = Nothing
					Else
						.DtTransacao = CDate(Dr("Dt_Transacao"))
					End If
					If Dr("Ic_Duplicado") Is DBNull.Value Then
						.IcDuplicado = False
					Else
						.IcDuplicado = CBool(Dr("Ic_Duplicado"))
					End If
					If Dr("Nm_Bandeira") Is DBNull.Value Then
						.NmBandeira = String.Empty
					Else
						.NmBandeira = CStr(Dr("Nm_Bandeira"))
					End If
					If Dr("Nm_Rede") Is DBNull.Value Then
						.NmRede = String.Empty
					Else
						.NmRede = CStr(Dr("Nm_Rede"))
					End If
					If Dr("No_DocumentoFiscal") Is DBNull.Value Then
						.NoDocumentoFiscal = 0
					Else
						.NoDocumentoFiscal = CLng(Dr("No_DocumentoFiscal"))
					End If
					If Dr("No_Estabelecimento") Is DBNull.Value Then
						.NoEstabelecimento = 0
					Else
						.NoEstabelecimento = CLng(Dr("No_Estabelecimento"))
					End If
					If Dr("No_Parcela") Is DBNull.Value Then
						.NoParcela = 0
					Else
						.NoParcela = CInt(Dr("No_Parcela"))
					End If
					If Dr("No_TransacaoAdquirente") Is DBNull.Value Then
						.NoTransacaoAdquirente = 0
					Else
						.NoTransacaoAdquirente = CLng(Dr("No_TransacaoAdquirente"))
					End If
					If Dr("No_TransacaoTefHouse") Is DBNull.Value Then
						.NoTransacaoTefHouse = 0
					Else
						.NoTransacaoTefHouse = CLng(Dr("No_TransacaoTefHouse"))
					End If
					If Dr("Vl_Saque") Is DBNull.Value Then
						.VlSaque = 0
					Else
						.VlSaque = CDec(Dr("Vl_Saque"))
					End If
					If Dr("Vl_Transacao") Is DBNull.Value Then
						.VlTransacao = 0
					Else
						.VlTransacao = CDec(Dr("Vl_Transacao"))
					End If
					If Dr("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = 0
					Else
						.NoCheckSum = CInt(Dr("No_CheckSum"))
					End If
				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			If Dr IsNot Nothing Then Dr.Close()
		End Try

		Return ExtratoTEFBO
	End Function

	''' <summary>
	''' Only items whose FoiAtualizado is True are rebound and saved, and the others are skipped
	''' without notice. All saves share one transaction: an exception on any item skips Ts.Complete,
	''' and disposing the scope rolls back the earlier saves.
	''' </summary>
	Public Sub Salvar(ByRef ExtratoTEFBO As List(Of ExtratoTEFBO))
		Try
			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			' The connection used for the permission check is closed and then reopened inside the
			' scope, so the saves run on a connection opened while the new ambient transaction is
			' active. RequiresNew keeps this work apart from any transaction the caller already
			' has.
			Me.BDados.FecharConexao()

			Using Ts As New TransactionScope(TransactionScopeOption.RequiresNew)

				Me.BDados.AbrirConexao()

				For Each itm As ExtratoTEFBO In ExtratoTEFBO
					If itm.FoiAtualizado Then
						' DefinirBDados rebinds the item to this class's connection, just opened
						' inside the scope, before _salvar runs.
						itm.DefinirBDados(BDados)
						itm._salvar()
					End If
				Next

				Ts.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Unlike the list overload, this ignores FoiAtualizado and always calls _salvar, inside its
	''' own RequiresNew scope.
	''' </summary>
	Public Sub Salvar(ByRef ExtratoTEFBO As ExtratoTEFBO)
		Try
			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			Me.BDados.FecharConexao()

			Using Ts As New TransactionScope(TransactionScopeOption.RequiresNew)

				Me.BDados.AbrirConexao()

				ExtratoTEFBO.DefinirBDados(BDados)
				ExtratoTEFBO._salvar()

				Ts.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' The connection is used only for the permission check. The returned object holds Me.BDados,
	''' which the Finally closes before the caller receives it; Incluir and Salvar reopen it when
	''' the object is persisted.
	''' </summary>
	Public Function Novo() As ExtratoTEFBO
		Try
			BDados.AbrirConexao()

			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If

			Return New ExtratoTEFBO(Me.BDados)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Returns whatever _incluir returns. No TransactionScope is created here, so the insert joins
	''' the caller's ambient transaction if one exists and otherwise runs on its own.
	''' </summary>
	Public Function Incluir(ByRef ExtratoTEF As ExtratoTEFBO) As Integer
		Try
			BDados.AbrirConexao()

			If Not _acessoPermitido("Incluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			End If

			ExtratoTEF.DefinirBDados(BDados)

			Return ExtratoTEF._incluir()

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Like Incluir, this runs _alterar on the open connection without creating a transaction
	''' scope.
	''' </summary>
	Public Sub Alterar(ByRef ExtratoTEF As ExtratoTEFBO)
		Try
			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If

			ExtratoTEF.DefinirBDados(BDados)

			ExtratoTEF._alterar()
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Deletes every item in one RequiresNew scope. A failure on any item leaves Ts.Complete
	''' unreached, so disposing the scope rolls back the whole batch.
	''' </summary>
	Public Sub Excluir(ByRef ExtratoTEFBO As List(Of ExtratoTEFBO),
					   Optional ByVal IcSincronizando As Boolean = False)
		Try
			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If

			Me.BDados.FecharConexao()

			Using Ts As New TransactionScope(TransactionScopeOption.RequiresNew)

				BDados.AbrirConexao()

				For Each itm As ExtratoTEFBO In ExtratoTEFBO
					itm.DefinirBDados(BDados)
					itm._excluir()

				Next

				Ts.Complete()

			End Using
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Single-item delete that keeps the list overload's order: check, close, then reopen inside
	''' the scope.
	''' </summary>
	Public Sub Excluir(ByRef ExtratoTEFBO As ExtratoTEFBO,
						Optional ByVal IcSincronizando As Boolean = False)
		Try
			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If

			Me.BDados.FecharConexao()

			Using Ts As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				ExtratoTEFBO.DefinirBDados(BDados)
				ExtratoTEFBO._excluir()
				Ts.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Raised by SalvarLocal after each successful insert, carrying the count done so far and the
	''' size of the list.
	''' </summary>
	Public Event AndamentoDaImportacao(ByVal QtRegistroFeito As Integer,
										ByVal QtRegistroTotal As Integer)

	Private _usuarioControladorVO As UsuarioVO
	''' <summary>
	''' Builds the system user from constants on the first call and caches it in the field, so later
	''' calls return the same instance.
	''' </summary>
	Public Function UsuarioControladorVO() As UsuarioVO
		If _usuarioControladorVO Is Nothing Then

			_usuarioControladorVO = New UsuarioVO()
			_usuarioControladorVO.NmUsuario = Constante.USUARIOSISTEMA
			_usuarioControladorVO.DsSenha = Constante.SENHAUSUARIOSISTEMA

		End If
		Return _usuarioControladorVO
	End Function

	Private _ExtratoTEFBPNoControlador As Controlador.ExtratoTEFBP
	''' <summary>
	''' Creates the remote controller once per ExtratoTefBP and authenticates it as the system user
	''' from UsuarioControladorVO, not as the caller's usuarioVO.
	''' </summary>
	Public Function ExtratoTEFBPNoControlador() As Controlador.ExtratoTEFBP
		If _ExtratoTEFBPNoControlador Is Nothing Then
			_ExtratoTEFBPNoControlador = New Controlador.ExtratoTEFBP(Me.UsuarioControladorVO)
		End If
		Return _ExtratoTEFBPNoControlador
	End Function

	''' <summary>
	''' The result starts as False, then the user is loaded through Contexto._obterUsuario with the
	''' caller's credentials and Me.BDados. Callers open the connection before calling this. Each of
	''' the five listed names returns True, and any other name throws ErroGenericoException instead
	''' of returning False.
	''' </summary>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

		_acessoPermitido = False

		Dim oUsuariobo As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

		Select Case dsMetodo
			Case "Consultar"
				_acessoPermitido = True
			Case "Incluir"
				_acessoPermitido = True
			Case "Alterar"
				_acessoPermitido = True
			Case "Excluir"
				_acessoPermitido = True
			Case "Imprimir"
				_acessoPermitido = True
			Case Else

				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
		End Select

	End Function

	''' <summary>
	''' Fetches statement records from the controller with the three filters and copies each one
	''' into a local ExtratoTEFBO bound to Me.BDados. Nothing is written to the database here.
	''' CdPessoaUsuaria comes from Contexto rather than from the remote item, and NoCheckSum is not
	''' assigned, so it keeps whatever value ExtratoTEFBO starts with.
	''' </summary>
	Public Function ObterExtratoTEF(ByVal IdTefHouse As Integer, ByVal DsCNPJ As String, ByVal IdExtratoTef As Long) As List(Of ExtratoTEFBO)

		Dim listExtratoTef_Controlador As List(Of Controlador.ExtratoTEFBO) = New List(Of Controlador.ExtratoTEFBO)
		Dim listExtratoTef_Bo As List(Of ExtratoTEFBO) = New List(Of ExtratoTEFBO)
		Dim listimportar As List(Of ExtratoTEFBO) = New List(Of ExtratoTEFBO)
		Try
			' The connection serves the permission check; the remote call is not given Me.BDados.
			Me.BDados.AbrirConexao()

			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			listExtratoTef_Controlador = ExtratoTEFBPNoControlador.ConsultarExtratoTEFE(IdTefHouse, DsCNPJ, IdExtratoTef)

			For Each item As Controlador.ExtratoTEFBO In listExtratoTef_Controlador
				Dim oExtratoTef_BO As ExtratoTEFBO = New ExtratoTEFBO(BDados)
				With oExtratoTef_BO
					.CdPessoaUsuaria = Contexto.CdPessoaUsuaria
					.CdExtratoTef = item.IdExtratoTef
					.CdTefHouse = item.IdTefHouse
					.DtTransacao = item.DtTransacao
					.DsLoja = item.DsLoja
					.DsNumeroCartao = item.DsNumeroCartao
					.DsPDV = item.DsPDV
					.NoTransacaoTefHouse = item.NoTransacaoTefHouse
					.NoTransacaoAdquirente = item.NoTransacaoAdquirente
					.VlTransacao = item.VlTransacao
					.VlSaque = item.VlSaque
					.NmRede = item.NmRede
					.DsTipoProduto = item.DsTipoProduto
					.DsAutorizacao = item.DsAutorizacao
					.NoEstabelecimento = item.NoEstabelecimento
					.DsModoEntrada = item.DsModoEntrada
					.DtDocumentoFiscal = item.DtDocumentoFiscal
					.NmBandeira = item.NmBandeira
					.DsTipoCartao = item.DsTipoCartao
					.NoParcela = item.NoParcela
					.DsEstadoTransacao = item.DsEstadoTransacao
					.NoDocumentoFiscal = item.NoDocumentoFiscal
					.IcDuplicado = item.IcDuplicado
				End With

				listExtratoTef_Bo.Add(oExtratoTef_BO)

			Next

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try

		Return listExtratoTef_Bo

	End Function

	''' <summary>
	''' Opens the connection and returns the value the DAL reports. Unlike the other public reads,
	''' this method runs no permission check.
	''' </summary>
	Public Function ObterUltimoIdExtratoTEF() As Long

		Dim _ExtratoTefDal As IExtratoTEFDAL = FabricaDeDados.FabricarExtratoTefDal
		Dim Retorno As Long

		Try
			Me.BDados.AbrirConexao()
			Retorno = _ExtratoTefDal._obterUltimoCdExtratoTef(Me.BDados)

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try

		Return Retorno

	End Function

	''' <summary>
	''' Inserts each record on one open connection with no TransactionScope, so records inserted
	''' before a failure stay inserted. qtRegistroFeito is incremented before each insert, so with
	''' three records the progress event fires as (1,3), (2,3) and (3,3).
	''' </summary>
	Public Sub SalvarLocal(ByVal ListExtratoTEFBO As List(Of ExtratoTEFBO))

		Dim _ExtratoTefDal As IExtratoTEFDAL = FabricaDeDados.FabricarExtratoTefDal
		Dim qtRegistroFeito As Integer = 0
		Dim qtRegistroTotal As Integer = 0

		Try
			Me.BDados.AbrirConexao()

			qtRegistroTotal = ListExtratoTEFBO.Count

			For Each oExtratoTEFBO As ExtratoTEFBO In ListExtratoTEFBO
				Try

					qtRegistroFeito = qtRegistroFeito + 1

					With oExtratoTEFBO
						.DefinirBDados(Me.BDados)

						._incluir()

					End With

					RaiseEvent AndamentoDaImportacao(qtRegistroFeito, qtRegistroTotal)

				Catch ex As Exception
					' A timeout is recognized only by this message text. The connection is closed
					' and reopened, and the same record is inserted once more. An error during
					' that retry escapes this Catch and ends the whole import through the outer
					' handler, and any other error is rethrown at once.
					If ex.Message.IndexOf("Tempo Limite de Execução Expirado.") <> -1 Then
						Me.BDados.FecharConexao()
						Me.BDados.AbrirConexao()
						With oExtratoTEFBO
							.DefinirBDados(Me.BDados)

							._incluir()
						End With
						RaiseEvent AndamentoDaImportacao(qtRegistroFeito, qtRegistroTotal)
					Else
						Throw ex
					End If
				End Try
			Next

			' OrderBy sorts by DtTransacao in ascending order and keeps ties in their original
			' order. ToList builds a new list and assigns it to the ByVal parameter, so the
			' caller's list keeps its own order while Item(0) below holds the earliest date.
			ListExtratoTEFBO = ListExtratoTEFBO.OrderBy(Function(e) e.DtTransacao).ToList()

			' Reconciliation starts from the DtTransacao of the list's first element and runs for
			' the current Contexto.CdPessoaUsuaria. With an empty list, reconciliation is skipped.
			If ListExtratoTEFBO.Count > 0 Then
				_ExtratoTefDal._ajustarTransacaoTEFAPartirDoExtratoTEF(Me.BDados, Contexto.CdPessoaUsuaria, ListExtratoTEFBO.Item(0).DtTransacao)
			End If

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try

	End Sub


	''' <summary>
	''' Runs the same DAL reconciliation as SalvarLocal for the current Contexto.CdPessoaUsuaria,
	''' starting from DtInicial, with no permission check.
	''' </summary>
	Public Sub ProcessarTransacaoTEFAPartirDoExtratoTEF(ByVal DtInicial As Date)

		Dim _ExtratoTefDal As IExtratoTEFDAL = FabricaDeDados.FabricarExtratoTefDal

		Try
			Me.BDados.AbrirConexao()

			_ExtratoTefDal._ajustarTransacaoTEFAPartirDoExtratoTEF(Me.BDados, Contexto.CdPessoaUsuaria, DtInicial)

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try

	End Sub


End Class
