' Reads and writes connection records in SQL Server. Each method takes the open connection held by
' a BancoDeDados, builds a SqlCommand from SQL text returned by the ConexaoDALSQL builder
' functions, binds parameters and runs it. The lookup methods bind a parameter only for filters
' that are non-zero or non-empty, and they return a live DbDataReader or a scalar. Insert and
' update fill a fixed parameter set, prepared by _consultarComandoIncluir or
' _consultarComandoAtualizar, from a ConexaoBO, and they turn unset values into NULL. Every
' execution wraps SqlException in ExecuteSqlException and rethrows any other exception.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Controlador.ConexaoDALSQL

''' <summary>
''' Implements IConexaoDAL. Members declared Private, such as _consultarConexao and
''' _obterNmDispositivo, can still be called from outside through that interface.
''' </summary>
Public Class ConexaoDALSqlServer
	Implements IConexaoDAL

	Friend Function _consultar(ByRef BDados As BancoDeDados,
							   Optional ByVal IdConexao As Int32 = 0,
							   Optional ByVal IdClienteBD As Int32 = 0,
							   Optional ByVal IdClienteServicoWeb As Int32 = 0,
							   Optional ByVal CdCnpjOucCpf As String = "",
							   Optional ByVal DsSerie As String = "",
							   Optional ByVal DsCPF As String = "",
							   Optional ByVal DsTelefone As String = "",
							   Optional ByVal IdDispositivo As Int32 = 0,
							   Optional ByVal IdUsuarioExterno As Int32 = 0,
							   Optional ByVal IdModuloSistema As Int32 = 0,
							   Optional ByVal IdBD As Int32 = 0,
							   Optional ByVal NoTipoConexao As Int32 = 0,
							   Optional ByVal NmDispositivo As String = "",
							   Optional ByVal NmFantasiaClienteBD As String = "") As DbDataReader Implements IConexaoDAL._consultar

		Dim Sql As String = _consultarSQLSelect(IdConexao, IdClienteBD, IdClienteServicoWeb, CdCnpjOucCpf, DsSerie, DsCPF, DsTelefone, IdDispositivo, IdUsuarioExterno, IdModuloSistema, IdBD, NoTipoConexao, NmDispositivo, NmFantasiaClienteBD)
		' The command runs on BDados.Conexao, which must already be open before ExecuteReader is
		' called.
		Dim Cmd As SqlCommand = New SqlClient.SqlCommand(Sql, BDados.Conexao)

		If IdConexao <> 0 Then
			With Cmd
				.Parameters.Add("@IdConexao", SqlDbType.Int)
				.Parameters("@IdConexao").Value = IdConexao
			End With
		End If

		If IdClienteBD <> 0 Then
			With Cmd
				.Parameters.Add("@IdClienteBD", SqlDbType.Int)
				.Parameters("@IdClienteBD").Value = IdClienteBD
			End With
		End If

		If IdClienteServicoWeb <> 0 Then
			With Cmd
				.Parameters.Add("@IdClienteServicoWeb", SqlDbType.Int)
				.Parameters("@IdClienteServicoWeb").Value = IdClienteServicoWeb
			End With
		End If

		' In VB, a string compared with String.Empty treats Nothing as equal to it, so a Nothing
		' argument is skipped just like "".
		If CdCnpjOucCpf <> String.Empty Then
			With Cmd
				' No size is given, so the VarChar parameter takes its length from the value
				' assigned.
				.Parameters.Add("@CdCnpjOucCpf", SqlDbType.VarChar)
				.Parameters("@CdCnpjOucCpf").Value = CdCnpjOucCpf
			End With
		End If

		If DsSerie <> String.Empty Then
			With Cmd
				.Parameters.Add("@DsSerie", SqlDbType.VarChar)
				.Parameters("@DsSerie").Value = DsSerie
			End With
		End If

		If DsCPF <> String.Empty Then
			With Cmd
				.Parameters.Add("@DsCPF", SqlDbType.VarChar)
				.Parameters("@DsCPF").Value = DsCPF
			End With
		End If

		If DsTelefone <> String.Empty Then
			With Cmd
				.Parameters.Add("@DsTelefone", SqlDbType.VarChar)
				.Parameters("@DsTelefone").Value = DsTelefone
			End With
		End If

		If IdDispositivo <> 0 Then
			With Cmd
				.Parameters.Add("@IdDispositivo", SqlDbType.Int)
				.Parameters("@IdDispositivo").Value = IdDispositivo
			End With
		End If

		If IdUsuarioExterno <> 0 Then
			With Cmd
				.Parameters.Add("@IdUsuarioExterno", SqlDbType.Int)
				.Parameters("@IdUsuarioExterno").Value = IdUsuarioExterno
			End With
		End If

		If IdModuloSistema <> 0 Then
			With Cmd
				.Parameters.Add("@IdModuloSistema", SqlDbType.Int)
				.Parameters("@IdModuloSistema").Value = IdModuloSistema
			End With
		End If

		If IdBD <> 0 Then
			With Cmd
				.Parameters.Add("@IdBD", SqlDbType.Int)
				.Parameters("@IdBD").Value = IdBD
			End With
		End If

		If NoTipoConexao <> 0 Then
			With Cmd
				.Parameters.Add("@NoTipoConexao", SqlDbType.Int)
				.Parameters("@NoTipoConexao").Value = NoTipoConexao
			End With
		End If

		If NmDispositivo <> String.Empty Then
			With Cmd
				.Parameters.Add("@NmDispositivo", SqlDbType.VarChar)
				.Parameters("@NmDispositivo").Value = NmDispositivo
			End With
		End If

		If NmFantasiaClienteBD <> String.Empty Then
			With Cmd
				.Parameters.Add("@NmFantasiaClienteBD", SqlDbType.VarChar)
				.Parameters("@NmFantasiaClienteBD").Value = NmFantasiaClienteBD
			End With
		End If
		Try
			' The reader stays open on the shared connection. The caller must close it before
			' running another command on that connection, unless multiple active result sets are
			' enabled.
			Return Cmd.ExecuteReader
		Catch ex As SqlException
			' MergeSqlEParametro builds the new message from the command and the SQL error, and
			' the original exception is kept as the inner exception.
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Looks up connections by a portal account string. An empty account binds no parameter, so the
	''' SQL from _obterConexaoPeloContaPortalClienteSQL has to work for that case too.
	''' </summary>
	Friend Function _obterConexaoPeloContaPortalCliente(ByRef BDados As BancoDeDados, ByVal DsContaPortalCliente As String) As DbDataReader Implements IConexaoDAL._obterConexaoPeloContaPortalCliente

		Dim Sql As String = _obterConexaoPeloContaPortalClienteSQL(DsContaPortalCliente)
		Dim Cmd As SqlCommand = New SqlClient.SqlCommand(Sql, BDados.Conexao)

		If DsContaPortalCliente <> String.Empty Then
			With Cmd
				.Parameters.Add("@DsContaPortalCliente", SqlDbType.VarChar)
				.Parameters("@DsContaPortalCliente").Value = DsContaPortalCliente
			End With
		End If

		Try
			Return Cmd.ExecuteReader
		Catch ex As SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Friend Function _obter(ByRef BDados As BancoDeDados,
						  ByRef IdConexao As Int32) As DbDataReader Implements IConexaoDAL._obter

		Dim Sql As String = _obterSQLSelect(IdConexao)
		Dim Cmd As SqlCommand = New SqlClient.SqlCommand(Sql, BDados.Conexao)

		If IdConexao <> 0 Then
			With Cmd
				.Parameters.Add("@IdConexao", SqlDbType.Int)
				.Parameters("@IdConexao").Value = IdConexao
			End With
		End If
		Try
			Return Cmd.ExecuteReader
		Catch ex As SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Inserts a connection from a ConexaoBO. Every one of the fourteen parameters prepared by
	''' _consultarComandoIncluir receives a value here, either the member or NULL, so none is left
	''' unset.
	''' </summary>
	Friend Sub _incluir(ByRef BDados As BancoDeDados,
						ByRef ConexaoBO As ConexaoBO) Implements IConexaoDAL._incluir

		Dim Cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)
		With ConexaoBO
			' Integer members use 0 to mean "not set". For example, IdConexao = 0 is sent as NULL,
			' while IdConexao = 12 is sent as 12.
			If (.IdConexao <> 0) Then
				Cmd.Parameters("@IdConexao").Value = .IdConexao
			Else
				Cmd.Parameters("@IdConexao").Value = Convert.DBNull
			End If
			' IsDBNull is true only for a DBNull value. For members tested this way, a zero or any
			' other ordinary value is sent unchanged rather than becoming NULL, unlike the members
			' tested against 0.
			If (Not IsDBNull(.CdAutomacaoBomba)) Then
				Cmd.Parameters("@CdAutomacaoBomba").Value = .CdAutomacaoBomba
			Else
				Cmd.Parameters("@CdAutomacaoBomba").Value = Convert.DBNull
			End If
			If (Not IsDBNull(.CdMedidorDeTanque)) Then
				Cmd.Parameters("@CdMedidorDeTanque").Value = .CdMedidorDeTanque
			Else
				Cmd.Parameters("@CdMedidorDeTanque").Value = Convert.DBNull
			End If
			If (Not IsDBNull(.CdFazenda)) Then
				Cmd.Parameters("@CdFazenda").Value = .CdFazenda
			Else
				Cmd.Parameters("@CdFazenda").Value = Convert.DBNull
			End If
			If (Not IsDBNull(.CdPessoaUsuaria)) Then
				Cmd.Parameters("@CdPessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				Cmd.Parameters("@CdPessoaUsuaria").Value = Convert.DBNull
			End If
			' A missing date format is stored as an empty string, not NULL. The parameter was
			' declared VarChar of size 10, so longer values are cut to 10 characters.
			If (.DsFormatoData IsNot Nothing) Then
				Cmd.Parameters("@DsFormatoData").Value = .DsFormatoData
			Else
				Cmd.Parameters("@DsFormatoData").Value = String.Empty
			End If
			' Comparing with Nothing tests against the default value of the member's type. That
			' default is sent as NULL, and any other value is sent as it is.
			If (.HrUltimoAcesso <> Nothing) Then
				Cmd.Parameters("@HrUltimoAcesso").Value = .HrUltimoAcesso
			Else
				Cmd.Parameters("@HrUltimoAcesso").Value = Convert.DBNull
			End If
			If (.IdBD <> 0) Then
				Cmd.Parameters("@IdBD").Value = .IdBD
			Else
				Cmd.Parameters("@IdBD").Value = Convert.DBNull
			End If
			If (.IdDispositivo <> 0) Then
				Cmd.Parameters("@IdDispositivo").Value = .IdDispositivo
			Else
				Cmd.Parameters("@IdDispositivo").Value = Convert.DBNull
			End If
			If (.IdModuloSistema <> 0) Then
				Cmd.Parameters("@IdModuloSistema").Value = .IdModuloSistema
			Else
				Cmd.Parameters("@IdModuloSistema").Value = Convert.DBNull
			End If
			If (Not IsDBNull(.IdPosto)) Then
				Cmd.Parameters("@IdPosto").Value = .IdPosto
			Else
				Cmd.Parameters("@IdPosto").Value = Convert.DBNull
			End If
			If (.IdUsuarioExterno <> 0) Then
				Cmd.Parameters("@IdUsuarioExterno").Value = .IdUsuarioExterno
			Else
				Cmd.Parameters("@IdUsuarioExterno").Value = Convert.DBNull
			End If
			If (Not IsDBNull(.NoTipoConexao)) Then
				Cmd.Parameters("@NoTipoConexao").Value = .NoTipoConexao
			Else
				Cmd.Parameters("@NoTipoConexao").Value = Convert.DBNull
			End If
			If (.IdServicoWeb <> 0) Then
				Cmd.Parameters("@IdServicoWeb").Value = .IdServicoWeb
			Else
				Cmd.Parameters("@IdServicoWeb").Value = Convert.DBNull
			End If
		End With

		Try
			' ExecuteNonQuery's row count is discarded, so an insert that affects no rows is not
			' reported.
			Cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Updates a connection using exactly the same member-to-parameter mapping as _incluir, on the
	''' command built by _consultarComandoAtualizar. Any change to the mapping should be made in
	''' both methods.
	''' </summary>
	Friend Sub _alterar(ByRef BDados As BancoDeDados,
						ByRef ConexaoBO As ConexaoBO) Implements IConexaoDAL._alterar

		Dim Cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
		With ConexaoBO
			If (.IdConexao <> 0) Then
				Cmd.Parameters("@IdConexao").Value = .IdConexao
			Else
				Cmd.Parameters("@IdConexao").Value = Convert.DBNull
			End If
			If (Not IsDBNull(.CdAutomacaoBomba)) Then
				Cmd.Parameters("@CdAutomacaoBomba").Value = .CdAutomacaoBomba
			Else
				Cmd.Parameters("@CdAutomacaoBomba").Value = Convert.DBNull
			End If
			If (Not IsDBNull(.CdMedidorDeTanque)) Then
				Cmd.Parameters("@CdMedidorDeTanque").Value = .CdMedidorDeTanque
			Else
				Cmd.Parameters("@CdMedidorDeTanque").Value = Convert.DBNull
			End If
			If (Not IsDBNull(.CdFazenda)) Then
				Cmd.Parameters("@CdFazenda").Value = .CdFazenda
			Else
				Cmd.Parameters("@CdFazenda").Value = Convert.DBNull
			End If
			If (Not IsDBNull(.CdPessoaUsuaria)) Then
				Cmd.Parameters("@CdPessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				Cmd.Parameters("@CdPessoaUsuaria").Value = Convert.DBNull
			End If
			If (.DsFormatoData IsNot Nothing) Then
				Cmd.Parameters("@DsFormatoData").Value = .DsFormatoData
			Else
				Cmd.Parameters("@DsFormatoData").Value = String.Empty
			End If
			If (.HrUltimoAcesso <> Nothing) Then
				Cmd.Parameters("@HrUltimoAcesso").Value = .HrUltimoAcesso
			Else
				Cmd.Parameters("@HrUltimoAcesso").Value = Convert.DBNull
			End If
			If (.IdBD <> 0) Then
				Cmd.Parameters("@IdBD").Value = .IdBD
			Else
				Cmd.Parameters("@IdBD").Value = Convert.DBNull
			End If
			If (.IdDispositivo <> 0) Then
				Cmd.Parameters("@IdDispositivo").Value = .IdDispositivo
			Else
				Cmd.Parameters("@IdDispositivo").Value = Convert.DBNull
			End If
			If (.IdModuloSistema <> 0) Then
				Cmd.Parameters("@IdModuloSistema").Value = .IdModuloSistema
			Else
				Cmd.Parameters("@IdModuloSistema").Value = Convert.DBNull
			End If
			If (Not IsDBNull(.IdPosto)) Then
				Cmd.Parameters("@IdPosto").Value = .IdPosto
			Else
				Cmd.Parameters("@IdPosto").Value = Convert.DBNull
			End If
			If (.IdUsuarioExterno <> 0) Then
				Cmd.Parameters("@IdUsuarioExterno").Value = .IdUsuarioExterno
			Else
				Cmd.Parameters("@IdUsuarioExterno").Value = Convert.DBNull
			End If
			If (Not IsDBNull(.NoTipoConexao)) Then
				Cmd.Parameters("@NoTipoConexao").Value = .NoTipoConexao
			Else
				Cmd.Parameters("@NoTipoConexao").Value = Convert.DBNull
			End If
			If (.IdServicoWeb <> 0) Then
				Cmd.Parameters("@IdServicoWeb").Value = .IdServicoWeb
			Else
				Cmd.Parameters("@IdServicoWeb").Value = Convert.DBNull
			End If
		End With

		Try
			Cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Deletes by id through the command from _consultarComandoExcluir. The id is assigned here
	''' even though the builder also receives it.
	''' </summary>
	Friend Sub _excluir(ByRef BDados As BancoDeDados,
						ByRef IdConexao As Int32) Implements IConexaoDAL._excluir

		Dim Cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, IdConexao)
		Cmd.Parameters("@IdConexao").Value = IdConexao

		Try
			Cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Reports whether a scalar query for the id returned a value.
	''' </summary>
	Friend Function _existe(ByRef BDados As BancoDeDados,
					 ByRef IdConexao As Int32) As Boolean Implements IConexaoDAL._existe

		Dim Sql As String = _existeSQLSelect(IdConexao)
		Dim Cmd As SqlCommand = New SqlClient.SqlCommand(Sql, BDados.Conexao)
		Dim Ret As String

		If IdConexao <> 0 Then
			With Cmd
				.Parameters.Add("@IdConexao", SqlDbType.Int)
				.Parameters("@IdConexao").Value = IdConexao
			End With
		End If

		Try
			' The scalar result is converted to String. When no row comes back, ExecuteScalar
			' yields Nothing, which VB compares as equal to String.Empty, so the method returns
			' False.
			Ret = Cmd.ExecuteScalar
			If Ret <> String.Empty Then
				Return True
			Else
				Return False
			End If
		Catch ex As SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Runs the parameterless query from _consultarSQLSelectIdentificador and converts its scalar
	''' result implicitly to Int32.
	''' </summary>
	Friend Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IConexaoDAL._consultarIdentificador
		Dim Sql As String = _consultarSQLSelectIdentificador()
		Dim Cmd As SqlCommand = New SqlClient.SqlCommand(Sql, BDados.Conexao)

		Try
			Return Cmd.ExecuteScalar
		Catch ex As SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns the scalar from _obterNoCheckSumSQLSelect for one connection id.
	''' </summary>
	Friend Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
					   ByRef IdConexao As Int32) As Integer Implements IConexaoDAL._obterNoCheckSum

		Dim Sql As String = _obterNoCheckSumSQLSelect(IdConexao)
		Dim Cmd As SqlCommand = New SqlClient.SqlCommand(Sql, BDados.Conexao)

		If IdConexao <> 0 Then
			With Cmd
				.Parameters.Add("@IdConexao", SqlDbType.Int)
				.Parameters("@IdConexao").Value = IdConexao
			End With
		End If
		Try
			' When the result is DBNull, the method returns Nothing, which becomes 0 as an
			' Integer, so callers see 0 for a NULL value.
			If (IsDBNull(Cmd.ExecuteScalar())) Then
				Return Nothing
			End If
			Return Cmd.ExecuteScalar
		Catch ex As SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' A second search with its own filter set of client, device, module, connection, device name,
	''' series, CPF and CNPJ. It uses the same rule of binding only the non-zero or non-empty values
	''' that _consultarConexaoSQLSelect receives.
	''' </summary>
	Private Function _consultarConexao(ByRef BDados As BancoDeDados,
									  Optional ByVal IdCliente As Int32 = 0,
									  Optional ByVal IdDispositivo As Int32 = 0,
									  Optional ByVal IdModuloSistema As Int32 = 0,
									  Optional ByVal IdConexao As Int32 = 0,
									  Optional ByVal NmDispositivo As String = "",
									  Optional ByVal DsSerie As String = "",
									  Optional ByVal DsCPF As String = "",
									  Optional ByVal DsCnpj As String = "") As DbDataReader Implements IConexaoDAL._consultarConexao

		' The SQL text and the parameters below must stay in step. A placeholder the text uses
		' without a matching parameter fails when the command executes.
		Dim Sql As String = _consultarConexaoSQLSelect(IdCliente, IdDispositivo, IdModuloSistema, IdConexao, NmDispositivo, DsSerie, DsCPF, DsCnpj)

		Dim Cmd As SqlCommand = New SqlClient.SqlCommand(Sql, BDados.Conexao)

		If IdCliente <> 0 Then
			With Cmd
				.Parameters.Add("@IdCliente", SqlDbType.Int)
				.Parameters("@IdCliente").Value = IdCliente
			End With
		End If

		If IdDispositivo <> 0 Then
			With Cmd
				.Parameters.Add("@IdDispositivo", SqlDbType.Int)
				.Parameters("@IdDispositivo").Value = IdDispositivo
			End With
		End If

		If IdModuloSistema <> 0 Then
			With Cmd
				.Parameters.Add("@IdModuloSistema", SqlDbType.VarChar)
				.Parameters("@IdModuloSistema").Value = IdModuloSistema
			End With
		End If

		If IdConexao <> 0 Then
			With Cmd
				.Parameters.Add("@IdConexao", SqlDbType.Int)
				.Parameters("@IdConexao").Value = IdConexao
			End With
		End If

		If NmDispositivo <> String.Empty Then
			With Cmd
				.Parameters.Add("@NmDispositivo", SqlDbType.VarChar)
				.Parameters("@NmDispositivo").Value = NmDispositivo
			End With
		End If

		If DsSerie <> String.Empty Then
			With Cmd
				.Parameters.Add("@DsSerie", SqlDbType.VarChar)
				.Parameters("@DsSerie").Value = DsSerie
			End With
		End If

		If DsCPF <> String.Empty Then
			With Cmd
				.Parameters.Add("@DsCPF", SqlDbType.VarChar)
				.Parameters("@DsCPF").Value = DsCPF
			End With
		End If

		If DsCnpj <> String.Empty Then
			With Cmd
				.Parameters.Add("@DsCnpj", SqlDbType.VarChar)
				.Parameters("@DsCnpj").Value = DsCnpj
			End With
		End If
		Try

			Return Cmd.ExecuteReader
		Catch ex As SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Private Function _obterNmDispositivo(ByRef BDados As BancoDeDados, ByVal IdDispositivo As Int32) As String Implements IConexaoDAL._obterNmDispositivo
		Dim Sql As String = _obterNmDispositivoSQL()
		Dim Cmd As SqlCommand = New SqlClient.SqlCommand(Sql, BDados.Conexao)

		If IdDispositivo <> 0 Then
			With Cmd
				.Parameters.Add("@IdDispositivo", SqlDbType.Int)
				.Parameters("@IdDispositivo").Value = IdDispositivo
			End With
		End If

		Try
			' The scalar result is converted implicitly to String on return.
			Return Cmd.ExecuteScalar
		Catch ex As SqlException
			Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' Builds the insert command with all fourteen parameters declared but no values, leaving
	''' _incluir to fill them in by name. The fourth argument is the source column name, which only
	''' a data adapter would use.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

		Dim Sql As String = _consultarSQLInsert()
		' Although conexao is typed as DbConnection, it is passed where a SqlConnection is
		' expected and converted implicitly, so the object must actually be a SqlConnection.
		Dim Cmd As SqlCommand = New SqlClient.SqlCommand(Sql, conexao)

		' For Int parameters the size of 10 has no effect, because the SQL type fixes the width.
		Cmd.Parameters.Add("@IdConexao", SqlDbType.Int, 10, "IdConexao")
		Cmd.Parameters.Add("@CdAutomacaoBomba", SqlDbType.Int, 10, "CdAutomacaoBomba")
		Cmd.Parameters.Add("@CdMedidorDeTanque", SqlDbType.Int, 10, "CdMedidorDeTanque")
		Cmd.Parameters.Add("@CdFazenda", SqlDbType.Int, 10, "CdFazenda")
		Cmd.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int, 10, "CdPessoaUsuaria")
		Cmd.Parameters.Add("@DsFormatoData", SqlDbType.VarChar, 10, "DsFormatoData")
		' HrUltimoAcesso is sent as VarChar with size 0, so its length comes from the value, which
		' is converted to text before it reaches the server.
		Cmd.Parameters.Add("@HrUltimoAcesso", SqlDbType.VarChar, 0, "HrUltimoAcesso")
		Cmd.Parameters.Add("@IdBD", SqlDbType.Int, 10, "IdBD")
		Cmd.Parameters.Add("@IdDispositivo", SqlDbType.Int, 10, "IdDispositivo")
		Cmd.Parameters.Add("@IdModuloSistema", SqlDbType.Int, 10, "IdModuloSistema")
		Cmd.Parameters.Add("@IdPosto", SqlDbType.Int, 10, "IdPosto")
		Cmd.Parameters.Add("@IdUsuarioExterno", SqlDbType.Int, 10, "IdUsuarioExterno")
		Cmd.Parameters.Add("@NoTipoConexao", SqlDbType.Int, 10, "NoTipoConexao")
		Cmd.Parameters.Add("@IdServicoWeb", SqlDbType.Int, 10, "IdServicoWeb")

		Return Cmd
	End Function
	''' <summary>
	''' Builds the update command with the same fourteen parameter names and types as the insert
	''' builder. _alterar assigns values by these names, and looking up a name that is not in the
	''' collection throws IndexOutOfRangeException.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

		Dim Sql As String = _consultarSQLUpdate()
		Dim Cmd As SqlCommand = New SqlClient.SqlCommand(Sql, conexao)

		Cmd.Parameters.Add("@IdConexao", SqlDbType.Int, 10, "IdConexao")
		Cmd.Parameters.Add("@CdAutomacaoBomba", SqlDbType.Int, 10, "CdAutomacaoBomba")
		Cmd.Parameters.Add("@CdMedidorDeTanque", SqlDbType.Int, 10, "CdMedidorDeTanque")
		Cmd.Parameters.Add("@CdFazenda", SqlDbType.Int, 10, "CdFazenda")
		Cmd.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int, 10, "CdPessoaUsuaria")
		Cmd.Parameters.Add("@DsFormatoData", SqlDbType.VarChar, 10, "DsFormatoData")
		Cmd.Parameters.Add("@HrUltimoAcesso", SqlDbType.VarChar, 0, "HrUltimoAcesso")
		Cmd.Parameters.Add("@IdBD", SqlDbType.Int, 10, "IdBD")
		Cmd.Parameters.Add("@IdDispositivo", SqlDbType.Int, 10, "IdDispositivo")
		Cmd.Parameters.Add("@IdModuloSistema", SqlDbType.Int, 10, "IdModuloSistema")
		Cmd.Parameters.Add("@IdPosto", SqlDbType.Int, 10, "IdPosto")
		Cmd.Parameters.Add("@IdUsuarioExterno", SqlDbType.Int, 10, "IdUsuarioExterno")
		Cmd.Parameters.Add("@NoTipoConexao", SqlDbType.Int, 10, "NoTipoConexao")
		Cmd.Parameters.Add("@IdServicoWeb", SqlDbType.Int, 10, "IdServicoWeb")

		Return Cmd
	End Function
	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection,
											  ByRef IdConexao As Int32) As DbCommand

		Dim Sql As String = _consultarSQLDelete()
		Dim Cmd As SqlCommand = New SqlClient.SqlCommand(Sql, conexao)

		Cmd.Parameters.Add("@IdConexao", SqlDbType.Int, 10, "IdConexao")

		Return Cmd
	End Function

End Class
