' Keeps process-wide login state in shared fields: the validated user, its user group, when each
' was last loaded, and the database type, all exposed through plain shared properties. Callers
' pass a BancoDeDados with the credentials. _obterUsuario and _obterGrupoUsuario load through
' UsuarioBO or GrupoUsuarioBO on the first call, then reuse the cached object for up to 30 minutes
' unless the request no longer matches it. Because the fields are Shared, every caller in the
' process reads and overwrites the same cached user and group.
' _obterConfiguracaoDeConexaoComOBancoDeDados separately takes the server and database names from
' the connection string of the given BancoDeDados.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.VO
Imports Npgsql
Public Class Contexto

#Region "Attributes"
	Private Shared NmEmpresa As String
	Private Shared _IdUsuario As Integer
	Private Shared _nmUsuario As String
	''' <summary>
	''' Time of the last successful user load; _obterUsuario compares it with DateTime.Now to decide
	''' whether the cached user is stale.
	''' </summary>
	Private Shared _hrDaUltimaConsulta As DateTime
	Private Shared _hrDaUltimaConsultaGrupoUsuario As DateTime
	Private Shared _DsCriptoSenha As String
	''' <summary>
	''' Cached user handed out by _obterUsuario; while it is Nothing, the next call always goes to
	''' the database.
	''' </summary>
	Private Shared _UsuarioBO As UsuarioBO
	Private Shared _grupoUsuarioBO As GrupoUsuarioBO
	Private Shared _noTipoBD As Integer

#End Region

#Region "Construtores"
#End Region

#Region "Properties"

	Public Shared Property IdUsuario As Integer
		Get
			Return _IdUsuario
		End Get
		Set(ByVal value As Integer)
			_IdUsuario = value
		End Set
	End Property

	Public Shared Property NmUsuario As String
		Get
			Return _nmUsuario
		End Get
		Set(ByVal value As String)
			_nmUsuario = value
		End Set
	End Property

	Public Shared Property HrDaUltimaConsulta As DateTime
		Get
			Return _hrDaUltimaConsulta
		End Get
		Set(ByVal value As DateTime)
			_hrDaUltimaConsulta = value
		End Set
	End Property

	Public Shared Property HrDaUltimaConsultaGrupoUsuario As DateTime
		Get
			Return _hrDaUltimaConsultaGrupoUsuario
		End Get
		Set(ByVal value As DateTime)
			_hrDaUltimaConsultaGrupoUsuario = value
		End Set
	End Property

	Public Shared Property DsCriptoSenha As String
		Get
			Return _DsCriptoSenha
		End Get
		Set(ByVal value As String)
			_DsCriptoSenha = value
		End Set
	End Property

	Public Shared Property UsuarioBO As UsuarioBO
		Get
			Return _UsuarioBO
		End Get
		Set(ByVal value As UsuarioBO)
			_UsuarioBO = value
		End Set
	End Property

	Public Shared Property GrupoUsuarioBO As GrupoUsuarioBO
		Get
			Return _grupoUsuarioBO
		End Get
		Set(ByVal value As GrupoUsuarioBO)
			_grupoUsuarioBO = value
		End Set
	End Property

	Public Shared Property NoTipoBD As Integer
		Get
			Return _noTipoBD
		End Get
		Set(ByVal value As Integer)
			_noTipoBD = value
		End Set
	End Property

#End Region

#Region "métodos"

	''' <summary>
	''' Returns the cached user when it is under 30 minutes old and still matches the requested id,
	''' name and password; otherwise it reloads and revalidates. A numeric NmUsuario is looked up as
	''' an id with an empty name, and any other text by name with id 0, so the login '123' searches
	''' id 123. A missing user, or a password hash that differs ignoring case, raises LoginException
	''' with the same message in both cases.
	''' </summary>
	Friend Shared Function _obterUsuario(ByVal BDados As BancoDeDados, ByVal UsuarioVO As UsuarioVO) As UsuarioBO
		If _UsuarioBO Is Nothing Then
			Dim p_UsuarioBO As New UsuarioBO(BDados)
			If IsNumeric(UsuarioVO.NmUsuario) Then
				_UsuarioBO = p_UsuarioBO._obter(CInt(UsuarioVO.NmUsuario), "")
			Else
				_UsuarioBO = p_UsuarioBO._obter(0, UsuarioVO.NmUsuario)
			End If
			If _UsuarioBO Is Nothing Then Throw New LoginException("Usuário ou Senha Inválida")
			If _UsuarioBO.DsHashSenha.ToUpper <> UsuarioVO.DsSenha.ToUpper Then Throw New LoginException("Usuário ou Senha Inválida")
			HrDaUltimaConsulta = DateTime.Now
			IdUsuario = p_UsuarioBO.IdUsuario
			NmUsuario = UsuarioVO.NmUsuario
			Return _UsuarioBO
		Else
			' Math.Abs keeps the age positive even if the clock moved backwards. For example, a
			' user loaded at 10:00 and requested at 10:31 gives 31 > 30 and forces a reload, while
			' exactly 30 minutes still reuses the cache.
			If Math.Abs(DateDiff(DateInterval.Minute, HrDaUltimaConsulta, DateTime.Now)) > 30 Then
				Dim p_UsuarioBO As New UsuarioBO(BDados)
				If IsNumeric(UsuarioVO.NmUsuario) Then
					_UsuarioBO = p_UsuarioBO._obter(CInt(UsuarioVO.NmUsuario), "")
				Else
					_UsuarioBO = p_UsuarioBO._obter(0, UsuarioVO.NmUsuario)
				End If
				If _UsuarioBO Is Nothing Then Throw New LoginException("Usuário ou Senha Inválida")
				If _UsuarioBO.DsHashSenha.ToUpper <> UsuarioVO.DsSenha.ToUpper Then Throw New LoginException("Usuário ou Senha Inválida")
				HrDaUltimaConsulta = DateTime.Now
				IdUsuario = _UsuarioBO.IdUsuario
				NmUsuario = UsuarioVO.NmUsuario
				Return _UsuarioBO
			Else
				' Within the 30 minutes, a different login name or password still forces a lookup,
				' so the cached object is only returned for the credentials it was validated with.
				If _UsuarioBO.IdUsuario <> IdUsuario OrElse NmUsuario <> UsuarioVO.NmUsuario OrElse _UsuarioBO.DsHashSenha.ToUpper <> UsuarioVO.DsSenha.ToUpper Then
					Dim p_UsuarioBO As New UsuarioBO(BDados)
					If IsNumeric(UsuarioVO.NmUsuario) Then
						_UsuarioBO = p_UsuarioBO._obter(CInt(UsuarioVO.NmUsuario), "")
					Else
						_UsuarioBO = p_UsuarioBO._obter(0, UsuarioVO.NmUsuario)
					End If
					If _UsuarioBO Is Nothing Then Throw New LoginException("Usuário ou Senha Inválida")
					If _UsuarioBO.DsHashSenha.ToUpper <> UsuarioVO.DsSenha.ToUpper Then Throw New LoginException("Usuário ou Senha Inválida")
					HrDaUltimaConsulta = DateTime.Now
					IdUsuario = _UsuarioBO.IdUsuario
					NmUsuario = UsuarioVO.NmUsuario
					Return _UsuarioBO
				Else
					Return _UsuarioBO
				End If
			End If
		End If
	End Function

	''' <summary>
	''' Same cache pattern for the user group. A first call, more than 30 minutes since
	''' HrDaUltimaConsultaGrupoUsuario, or a different IdGrupoUsuario each cause a load through
	''' GrupoUsuarioBO, and a group that is not found raises LoginException.
	''' </summary>
	Friend Shared Function _obterGrupoUsuario(ByVal BDados As BancoDeDados, ByVal IdGrupoUsuario As Integer) As GrupoUsuarioBO
		If _grupoUsuarioBO Is Nothing Then
			Dim p_grupoUsuarioBO As New GrupoUsuarioBO(BDados)
			_grupoUsuarioBO = p_grupoUsuarioBO._obter(IdGrupoUsuario)
			If _grupoUsuarioBO Is Nothing Then Throw New LoginException("GrupoUsuario não existe")
			HrDaUltimaConsultaGrupoUsuario = DateTime.Now
			Return _grupoUsuarioBO
		Else
			If Math.Abs(DateDiff(DateInterval.Minute, HrDaUltimaConsultaGrupoUsuario, DateTime.Now)) > 30 Then
				Dim p_grupoUsuarioBO As New GrupoUsuarioBO(BDados)
				_grupoUsuarioBO = p_grupoUsuarioBO._obter(IdGrupoUsuario)
				If _grupoUsuarioBO Is Nothing Then Throw New LoginException("GrupoUsuario não existe")
				Return _grupoUsuarioBO
			Else
				If _grupoUsuarioBO.IdGrupoUsuario <> IdGrupoUsuario Then
					Dim p_grupoUsuarioBO As New GrupoUsuarioBO(BDados)
					_grupoUsuarioBO = p_grupoUsuarioBO._obter(IdGrupoUsuario)
					If _grupoUsuarioBO Is Nothing Then Throw New LoginException("GrupoUsuario não existe")
					Return _grupoUsuarioBO
				Else
					Return _grupoUsuarioBO
				End If
			End If
		End If
	End Function

	''' <summary>
	''' Replaces the cached user with the result of UsuarioBP.Obter for the VO's CdUsuario, without
	''' checking a password and without touching HrDaUltimaConsulta, IdUsuario or NmUsuario.
	''' </summary>
	Friend Shared Sub _obterUsuarioBO(ByVal BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
		'Essa pprocedure tem que ter essa declatação no módulo sistema.

		Dim p_UsuarioBO As New UsuarioBP(UsuarioVO)
		_UsuarioBO = p_UsuarioBO.Obter(UsuarioVO.CdUsuario, String.Empty)


	End Sub

	Friend Shared Function _obterConfiguracaoDeConexaoComOBancoDeDados(ByVal BDados As BancoDeDados) As ConexaoBancoDeDadosVO
		'Essa function tem que ter essa declatação no módulo sistema.

		'Object peculiar de uma fábrica de Dados
		Dim p_DbConnection As Common.DbConnection = BDados.Conexao
		Dim p_ConexaoBancoDeDadosVO As New ConexaoBancoDeDadosVO

		Dim p_strTextoInserido As String = p_DbConnection.ConnectionString
		' The connection string is split on ';' into key=value pairs, then each pair on '='; only
		' index 1 is kept, so a value containing '=' is cut there. Example: 'Data
		' Source=srv1;Initial Catalog=base' yields Nm_Servidor 'srv1' and Nm_BancoDeDados 'base'.
		Dim p_strSeparados() As String = p_strTextoInserido.Split(";"c)


		For i As Integer = 0 To p_strSeparados.Length - 1

			Dim p_strArray() As String = p_strSeparados(i).Split("="c)

			' StartsWith is case sensitive and nothing is trimmed, so ' Initial Catalog' or 'data
			' source' is not recognised and leaves the field unset.
			If p_strSeparados(i).StartsWith("Data Source") = True Then
				p_ConexaoBancoDeDadosVO.Nm_Servidor = p_strArray(1)
			ElseIf p_strSeparados(i).StartsWith("Initial Catalog") = True Then
				p_ConexaoBancoDeDadosVO.Nm_BancoDeDados = p_strArray(1)
			End If

		Next

		' User name and password are set to fixed literals, not read from the connection string.
		p_ConexaoBancoDeDadosVO.Nm_Usuario = "DB_USER_PLACEHOLDER"
		p_ConexaoBancoDeDadosVO.Ds_Senha = "DB_PASSWORD_PLACEHOLDER"

		Return p_ConexaoBancoDeDadosVO

	End Function

#End Region

End Class
