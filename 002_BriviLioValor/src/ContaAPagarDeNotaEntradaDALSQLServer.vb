' Reads and writes ContaAPagarDeNotaEntrada rows in SQL Server, identified by CdFornecedor,
' CdPessoaUsuaria, CdTipoNF, NoContasAPagar and NoNota. SQL text comes from
' ContaAPagarDeNotaEntradaDALSQL. This class creates each SqlCommand on the caller's BancoDeDados
' connection, binds values and executes it. Lookups add a filter parameter only for non-zero
' arguments, with names like @CdFornecedor. Writes and checksum checks use parameters named like
' @Cd_Fornecedor and bind zero as NULL; all but the per-row check get their commands from the
' Comandos helpers. Every SqlException raised while executing is rethrown as ExecuteSqlException,
' and all members are Private, so the entry points are the IContaAPagarDeNotaEntradaDAL
' implementations.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient
Public Class ContaAPagarDeNotaEntradaDALSqlServer
	Implements IContaAPagarDeNotaEntradaDAL


#Region "Consultar"
	''' <summary>
	''' Returns an open reader over the rows matching whichever filters are non-zero. A zero
	''' argument, or an empty IdDocumentoFornecedor, means no filter, so rows cannot be filtered on
	''' the value 0. The connection must already be open, and the caller owns the reader and must
	''' close it.
	''' </summary>
	Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdFornecedor As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional CdTipoNF As Byte = 0, Optional NoContasAPagar As Integer = 0, Optional NoNota As Integer = 0, Optional IdDocumentoFornecedor As String = "") As Data.Common.DbDataReader Implements IContaAPagarDeNotaEntradaDAL._consultar
		Dim strSQL As String

		' The builder gets the same arguments that decide which parameters are added below, so its
		' text and the parameter list must agree. A name used in the SQL with no matching
		' parameter fails at execution.
		strSQL = ContaAPagarDeNotaEntradaDALSQL._consultarSQLSelect(CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoContasAPagar, NoNota, IdDocumentoFornecedor)
		Dim cmdSelect As New SqlCommand(strSQL, BDados.Conexao)
		With cmdSelect
			' For an Integer, <> Nothing compares with 0. Example: CdFornecedor = 0 and NoNota =
			' 15 adds only @NoNota, with the value 15.
			If CdFornecedor <> Nothing Then
				.Parameters.Add("@CdFornecedor", SqlDbType.Int)
				.Parameters("@CdFornecedor").Value = CdFornecedor
			End If

			If CdPessoaUsuaria <> Nothing Then
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End If

			' CdTipoNF is a Byte but is sent as Int, so any value from 0 to 255 fits.
			If CdTipoNF <> Nothing Then
				.Parameters.Add("@CdTipoNF", SqlDbType.Int)
				.Parameters("@CdTipoNF").Value = CdTipoNF
			End If

			If NoContasAPagar <> Nothing Then
				.Parameters.Add("@NoContasAPagar", SqlDbType.Int)
				.Parameters("@NoContasAPagar").Value = NoContasAPagar
			End If

			If NoNota <> Nothing Then
				.Parameters.Add("@NoNota", SqlDbType.Int)
				.Parameters("@NoNota").Value = NoNota
			End If

			' VB string comparison treats Nothing as equal to an empty string, so both skip this
			' filter. No size is set, so it is taken from the value.
			If IdDocumentoFornecedor <> String.Empty Then
				.Parameters.Add("@IdDocumentoFornecedor", SqlDbType.VarChar)
				.Parameters("@IdDocumentoFornecedor").Value = IdDocumentoFornecedor
			End If


		End With

		Try
			Dim dtr As SqlDataReader
			' The reader stays open on BDados.Conexao. Without multiple active result sets, no
			' other command can run on that connection until the reader is closed.
			dtr = cmdSelect.ExecuteReader

			Return dtr
		Catch ex As SqlException

			' Wraps the failure in text merged from the command and the SqlException, and keeps
			' the original as the inner exception.
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSelect, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Same filtering and reader ownership as _consultar, without the IdDocumentoFornecedor filter.
	''' The ByRef arguments are only read, never changed.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoContasAPagar As Integer, ByRef NoNota As Integer) As Data.Common.DbDataReader Implements IContaAPagarDeNotaEntradaDAL._obter
		Dim strSQL As String

		strSQL = ContaAPagarDeNotaEntradaDALSQL._obterSQLSelect(CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoContasAPagar, NoNota)
		Dim cmdSelect As New SqlCommand(strSQL, BDados.Conexao)
		With cmdSelect
			If CdFornecedor <> Nothing Then
				.Parameters.Add("@CdFornecedor", SqlDbType.Int)
				.Parameters("@CdFornecedor").Value = CdFornecedor
			End If

			If CdPessoaUsuaria <> Nothing Then
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End If

			If CdTipoNF <> Nothing Then
				.Parameters.Add("@CdTipoNF", SqlDbType.Int)
				.Parameters("@CdTipoNF").Value = CdTipoNF
			End If

			If NoContasAPagar <> Nothing Then
				.Parameters.Add("@NoContasAPagar", SqlDbType.Int)
				.Parameters("@NoContasAPagar").Value = NoContasAPagar
			End If

			If NoNota <> Nothing Then
				.Parameters.Add("@NoNota", SqlDbType.Int)
				.Parameters("@NoNota").Value = NoNota
			End If


		End With

		Try
			Dim dtr As SqlDataReader

			dtr = cmdSelect.ExecuteReader

			Return dtr

		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSelect, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

#End Region

#Region "Incluir,Alterar"
	''' <summary>
	''' Inserts one row from the BO through the six-parameter command built by
	''' _consultarComandoIncluir.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ContaAPagarDeNotaEntradaBO As ContaAPagarDeNotaEntradaBO) Implements IContaAPagarDeNotaEntradaDAL._incluir
		Dim cmdInsert As Data.Common.DbCommand

		cmdInsert = _consultarComandoIncluir(BDados.Conexao)
		With cmdInsert
			' Inside this inner With, a leading dot refers to the BO, so the command is named
			' explicitly. After End With, the dot refers to cmdInsert again, which is what runs
			' ExecuteNonQuery.
			With ContaAPagarDeNotaEntradaBO
				' Zero means unset and is written as NULL. Example: NoNota = 0 binds @No_Nota to
				' DBNull, while NoNota = 15 binds 15.
				If .CdFornecedor <> Nothing Then
					cmdInsert.Parameters("@Cd_Fornecedor").Value = .CdFornecedor
				Else
					cmdInsert.Parameters("@Cd_Fornecedor").Value = Convert.DBNull
				End If

				If .CdPessoaUsuaria <> Nothing Then
					cmdInsert.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
				Else
					cmdInsert.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
				End If

				If .CdTipoNF <> Nothing Then
					cmdInsert.Parameters("@Cd_TipoNF").Value = .CdTipoNF
				Else
					cmdInsert.Parameters("@Cd_TipoNF").Value = Convert.DBNull
				End If

				' The flag is tested for DBNull rather than for zero, so a False value is written
				' as a real bit, not as NULL.
				If Not IsDBNull(.IcSincronizado) Then
					cmdInsert.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
				Else
					cmdInsert.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
				End If

				If .NoContasAPagar <> Nothing Then
					cmdInsert.Parameters("@No_ContasAPagar").Value = .NoContasAPagar
				Else
					cmdInsert.Parameters("@No_ContasAPagar").Value = Convert.DBNull
				End If

				If .NoNota <> Nothing Then
					cmdInsert.Parameters("@No_Nota").Value = .NoNota
				Else
					cmdInsert.Parameters("@No_Nota").Value = Convert.DBNull
				End If


			End With

			Try
				' The affected-row count is discarded, so an insert that adds no row is not
				' reported here.
				.ExecuteNonQuery()
			Catch ex As SqlException
				Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdInsert, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try
		End With
	End Sub

	''' <summary>
	''' Updates through the command from _consultarComandoAtualizar. It binds the same six fields
	''' with the same zero-to-NULL and DBNull rules as _incluir, so the two must stay in step when a
	''' column is added.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ContaAPagarDeNotaEntradaBO As ContaAPagarDeNotaEntradaBO) Implements IContaAPagarDeNotaEntradaDAL._alterar
		Dim cmdupdate As Data.Common.DbCommand

		cmdupdate = _consultarComandoAtualizar(BDados.Conexao)
		With cmdupdate
			With ContaAPagarDeNotaEntradaBO
				If .CdFornecedor <> Nothing Then
					cmdupdate.Parameters("@Cd_Fornecedor").Value = .CdFornecedor
				Else
					cmdupdate.Parameters("@Cd_Fornecedor").Value = Convert.DBNull
				End If

				If .CdPessoaUsuaria <> Nothing Then
					cmdupdate.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
				Else
					cmdupdate.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
				End If

				If .CdTipoNF <> Nothing Then
					cmdupdate.Parameters("@Cd_TipoNF").Value = .CdTipoNF
				Else
					cmdupdate.Parameters("@Cd_TipoNF").Value = Convert.DBNull
				End If

				If Not IsDBNull(.IcSincronizado) Then
					cmdupdate.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
				Else
					cmdupdate.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
				End If

				If .NoContasAPagar <> Nothing Then
					cmdupdate.Parameters("@No_ContasAPagar").Value = .NoContasAPagar
				Else
					cmdupdate.Parameters("@No_ContasAPagar").Value = Convert.DBNull
				End If

				If .NoNota <> Nothing Then
					cmdupdate.Parameters("@No_Nota").Value = .NoNota
				Else
					cmdupdate.Parameters("@No_Nota").Value = Convert.DBNull
				End If


			End With
			Try
				.ExecuteNonQuery()
			Catch ex As SqlException
				Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdupdate, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try
		End With
	End Sub
#End Region

#Region "Excluir,Existe,ObterProximo"
	''' <summary>
	''' Deletes by the five key fields. The helper receives the key values but only declares the
	''' parameters; the values are set here.
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoContasAPagar As Integer, ByRef NoNota As Integer) Implements IContaAPagarDeNotaEntradaDAL._excluir
		Dim cmdDelete As Data.Common.DbCommand

		cmdDelete = _consultarComandoExcluir(BDados.Conexao, CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoContasAPagar, NoNota)
		With cmdDelete
			' Unlike _incluir, this makes no zero-to-NULL mapping, so a zero key is sent as 0.
			.Parameters("@Cd_Fornecedor").Value = CdFornecedor
			.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
			.Parameters("@Cd_TipoNF").Value = CdTipoNF
			.Parameters("@No_ContasAPagar").Value = NoContasAPagar
			.Parameters("@No_Nota").Value = NoNota

			Try
				.ExecuteNonQuery()
			Catch ex As SqlException
				Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDelete, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try
		End With
	End Sub

	''' <summary>
	''' Reports whether the existence query returns a non-empty first value for the non-zero filters
	''' given.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoContasAPagar As Integer, ByRef NoNota As Integer) As Boolean Implements IContaAPagarDeNotaEntradaDAL._existe
		Dim strSQL As String
		Dim strTemp As String
		strSQL = ContaAPagarDeNotaEntradaDALSQL._existeSQLSelect(CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoContasAPagar, NoNota)
		Dim cmdExiste As New SqlCommand(strSQL, BDados.Conexao)

		With cmdExiste
			If CdFornecedor <> Nothing Then
				.Parameters.Add("@CdFornecedor", SqlDbType.Int)
				.Parameters("@CdFornecedor").Value = CdFornecedor
			End If

			If CdPessoaUsuaria <> Nothing Then
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End If

			If CdTipoNF <> Nothing Then
				.Parameters.Add("@CdTipoNF", SqlDbType.Int)
				.Parameters("@CdTipoNF").Value = CdTipoNF
			End If

			If NoContasAPagar <> Nothing Then
				.Parameters.Add("@NoContasAPagar", SqlDbType.Int)
				.Parameters("@NoContasAPagar").Value = NoContasAPagar
			End If

			If NoNota <> Nothing Then
				.Parameters.Add("@NoNota", SqlDbType.Int)
				.Parameters("@NoNota").Value = NoNota
			End If


		End With
		Try
			' The scalar is converted to String. No row gives Nothing, which VB compares equal to
			' String.Empty, so the result is False. Any value that converts to non-empty text
			' gives True, even 0, which becomes "0".
			strTemp = cmdExiste.ExecuteScalar()

			If strTemp <> String.Empty Then
				_existe = True
			Else
				_existe = False
			End If

		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdExiste, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns the scalar of the text from _existeSQLSelect called with no arguments, filtered by
	''' whichever of the four arguments are non-zero. NoContasAPagar is not among these filters.
	''' </summary>
	Private Function _obterNoContasAPagar(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As Integer Implements IContaAPagarDeNotaEntradaDAL._obterNoContasAPagar
		Dim strSQL As String
		Dim strTemp As Integer

		' The text is built without the arguments, so the parameters added below are the only
		' thing that varies between calls.
		strSQL = ContaAPagarDeNotaEntradaDALSQL._existeSQLSelect()
		Dim cmdObterNum As New SqlCommand(strSQL, BDados.Conexao)
		With cmdObterNum

			If CdFornecedor <> Nothing Then
				.Parameters.Add("@CdFornecedor", SqlDbType.Int)
				.Parameters("@CdFornecedor").Value = CdFornecedor
			End If

			If CdPessoaUsuaria <> Nothing Then
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End If

			If CdTipoNF <> Nothing Then
				.Parameters.Add("@CdTipoNF", SqlDbType.Int)
				.Parameters("@CdTipoNF").Value = CdTipoNF
			End If

			If NoNota <> Nothing Then
				.Parameters.Add("@NoNota", SqlDbType.Int)
				.Parameters("@NoNota").Value = NoNota
			End If


		End With

		Try
			' Assigning the scalar to an Integer turns no row (Nothing) into 0.
			strTemp = cmdObterNum.ExecuteScalar

			Return strTemp
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdObterNum, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Runs the identifier query with no parameters and converts its scalar to Integer, so an empty
	''' result becomes 0.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IContaAPagarDeNotaEntradaDAL._consultarIdentificador
		Dim strSQL As String
		strSQL = ContaAPagarDeNotaEntradaDALSQL._consultarSQLSelectIdentificador()
		Dim cmdObterNum As New SqlCommand(strSQL, BDados.Conexao)
		Try
			Return cmdObterNum.ExecuteScalar
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdObterNum, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function
#End Region

#Region "Obter Dados Para O PAF"

	''' <summary>
	''' Reads the stored checksum for the non-zero key filters. A NULL value and no row both give 0.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoContasAPagar As Integer, ByRef NoNota As Integer) As Integer Implements IContaAPagarDeNotaEntradaDAL._obterNoCheckSum
		Dim strSQL As String

		strSQL = ContaAPagarDeNotaEntradaDALSQL._obterNoCheckSumSQLSelect(CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoContasAPagar, NoNota)
		Dim cmdSelect As New SqlCommand(strSQL, BDados.Conexao)
		With cmdSelect

			If CdFornecedor <> Nothing Then
				.Parameters.Add("@CdFornecedor", SqlDbType.Int)
				.Parameters("@CdFornecedor").Value = CdFornecedor
			End If

			If CdPessoaUsuaria <> Nothing Then
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End If

			If CdTipoNF <> Nothing Then
				.Parameters.Add("@CdTipoNF", SqlDbType.Int)
				.Parameters("@CdTipoNF").Value = CdTipoNF
			End If

			If NoContasAPagar <> Nothing Then
				.Parameters.Add("@NoContasAPagar", SqlDbType.Int)
				.Parameters("@NoContasAPagar").Value = NoContasAPagar
			End If

			If NoNota <> Nothing Then
				.Parameters.Add("@NoNota", SqlDbType.Int)
				.Parameters("@NoNota").Value = NoNota
			End If

		End With
		Try
			Dim noCheckSum As Object

			' This first run only decides between NULL and a value.
			noCheckSum = cmdSelect.ExecuteScalar

			If IsDBNull(noCheckSum) Then
				Return 0
			Else
				' The query runs a second time, and the result of that run is returned, converted
				' to Integer. If that run finds no row, Nothing converts to 0.
				Return cmdSelect.ExecuteScalar
			End If

		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSelect, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function


	''' <summary>
	''' Runs the per-row checksum update for the BO's five key fields, with zero sent as NULL.
	''' IcSincronizado is not bound, because _obterComandoCheckSumDeRegistroPAF declares no
	''' parameter for it.
	''' </summary>
	Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaAPagarDeNotaEntradaBO As ContaAPagarDeNotaEntradaBO) Implements IContaAPagarDeNotaEntradaDAL._atualizarCheckSumDeRegistroPAF
		Dim cmdupdate As Data.Common.DbCommand

		cmdupdate = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
		With cmdupdate
			With ContaAPagarDeNotaEntradaBO
				If .CdFornecedor <> Nothing Then
					cmdupdate.Parameters("@Cd_Fornecedor").Value = .CdFornecedor
				Else
					cmdupdate.Parameters("@Cd_Fornecedor").Value = Convert.DBNull
				End If

				If .CdPessoaUsuaria <> Nothing Then
					cmdupdate.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
				Else
					cmdupdate.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
				End If

				If .CdTipoNF <> Nothing Then
					cmdupdate.Parameters("@Cd_TipoNF").Value = .CdTipoNF
				Else
					cmdupdate.Parameters("@Cd_TipoNF").Value = Convert.DBNull
				End If

				If .NoContasAPagar <> Nothing Then
					cmdupdate.Parameters("@No_ContasAPagar").Value = .NoContasAPagar
				Else
					cmdupdate.Parameters("@No_ContasAPagar").Value = Convert.DBNull
				End If

				If .NoNota <> Nothing Then
					cmdupdate.Parameters("@No_Nota").Value = .NoNota
				Else
					cmdupdate.Parameters("@No_Nota").Value = Convert.DBNull
				End If


			End With
			Try
				.ExecuteNonQuery()
			Catch ex As SqlException
				Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdupdate, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try
		End With

	End Sub


	''' <summary>
	''' Runs the table-wide checksum command, which takes no parameters.
	''' </summary>
	Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IContaAPagarDeNotaEntradaDAL._atualizarCheckSumDeTabelaPAF
		Dim cmdupdate As Data.Common.DbCommand

		cmdupdate = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
		With cmdupdate

			Try
				.ExecuteNonQuery()
			Catch ex As SqlException
				Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdupdate, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try
		End With
	End Sub

	''' <summary>
	''' Returns True when the validation scalar equals 0; any other number gives False. Under late
	''' binding, no row (Nothing) also compares equal to 0, so an empty result counts as True.
	''' </summary>
	Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IContaAPagarDeNotaEntradaDAL._validarCheckSumDeTabelaPAF
		Dim cmdExiste As New SqlCommand(ContaAPagarDeNotaEntradaDALSQL._selectValidarCheckSumDeTabelaPAFSQL, BDados.Conexao)
		Dim booRetorno As Boolean = False

		Try
			If cmdExiste.ExecuteScalar = 0 Then
				booRetorno = True
			Else
				booRetorno = False
			End If

			Return booRetorno
		Catch ex As SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdExiste, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaAPagarDeNotaEntradaBO As ContaAPagarDeNotaEntradaBO) As Boolean Implements IContaAPagarDeNotaEntradaDAL._validarCheckSumDeRegistroPAF

		Dim cmdExiste As New SqlCommand(ContaAPagarDeNotaEntradaDALSQL._selectValidarCheckSumDeRegistroPAFSQL, BDados.Conexao)
		With cmdExiste
			Dim booRetorno As Boolean
			.Parameters.Add("@Cd_Fornecedor", SqlDbType.Int, 10, "Cd_Fornecedor")
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
			.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")
			.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
			With ContaAPagarDeNotaEntradaBO

				If .CdFornecedor <> Nothing Then
					cmdExiste.Parameters("@Cd_Fornecedor").Value = .CdFornecedor
				Else
					cmdExiste.Parameters("@Cd_Fornecedor").Value = Convert.DBNull
				End If

				If .CdPessoaUsuaria <> Nothing Then
					cmdExiste.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
				Else
					cmdExiste.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
				End If

				If .CdTipoNF <> Nothing Then
					cmdExiste.Parameters("@Cd_TipoNF").Value = .CdTipoNF
				Else
					cmdExiste.Parameters("@Cd_TipoNF").Value = Convert.DBNull
				End If

				If .NoContasAPagar <> Nothing Then
					cmdExiste.Parameters("@No_ContasAPagar").Value = .NoContasAPagar
				Else
					cmdExiste.Parameters("@No_ContasAPagar").Value = Convert.DBNull
				End If

				If .NoNota <> Nothing Then
					cmdExiste.Parameters("@No_Nota").Value = .NoNota
				Else
					cmdExiste.Parameters("@No_Nota").Value = Convert.DBNull
				End If


			End With
			Try
				If .ExecuteScalar = 0 Then
					booRetorno = True
				Else
					booRetorno = False
				End If

				Return booRetorno
			Catch ex As SqlException
				Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdExiste, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try
		End With
	End Function

#End Region

#Region "Comandos"
	''' <summary>
	''' Declares the six insert parameters with type, size and source column, but no values. The
	''' command is created fresh on each call, so _incluir must set every value; a parameter left
	''' without a value fails as not supplied.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
		Dim cmdInsert As SqlCommand
		Dim strSQL As String

		strSQL = ContaAPagarDeNotaEntradaDALSQL._consultarSQLInsert()
		cmdInsert = New SqlCommand(strSQL, conexao)
		With cmdInsert
			' These @Cd_ names must match the text from _consultarSQLInsert. The filter names such
			' as @CdFornecedor belong only to the query builders used by the lookups.
			.Parameters.Add("@Cd_Fornecedor", SqlDbType.Int, 10, "Cd_Fornecedor")
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
			.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
			.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")
			.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")

		End With

		Return cmdInsert
	End Function

	''' <summary>
	''' Declares the same six parameters as the insert command, for the text from
	''' _consultarSQLUpdate.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
		Dim strSQL As String
		Dim cmdupdate As SqlCommand
		strSQL = ContaAPagarDeNotaEntradaDALSQL._consultarSQLUpdate()
		cmdupdate = New SqlCommand(strSQL, conexao)
		With cmdupdate
			.Parameters.Add("@Cd_Fornecedor", SqlDbType.Int, 10, "Cd_Fornecedor")
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
			.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
			.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")
			.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
		End With
		Return cmdupdate
	End Function

	''' <summary>
	''' The key arguments are accepted but not used here; _excluir assigns the values after the
	''' command is returned.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoContasAPagar As Integer, ByRef NoNota As Integer) As Data.Common.DbCommand
		Dim strSQL As String
		Dim cmdDelete As SqlCommand
		strSQL = ContaAPagarDeNotaEntradaDALSQL._consultarSQLDelete()
		cmdDelete = New SqlCommand(strSQL, conexao)
		With cmdDelete
			.Parameters.Add("@Cd_Fornecedor", SqlDbType.Int, 10, "Cd_Fornecedor")
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
			.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")
			.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
		End With

		Return cmdDelete
	End Function

	'Comandos Obter Dados Para O PAF

	Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
		' Declares only the five key parameters, with no flag, for the per-row checksum update
		' text.
		Dim strSQL As String
		Dim cmdUpdateCheckSumDeRegistroPAF As SqlCommand

		strSQL = ContaAPagarDeNotaEntradaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
		cmdUpdateCheckSumDeRegistroPAF = New SqlCommand(strSQL, conexao)
		With cmdUpdateCheckSumDeRegistroPAF
			.Parameters.Add("@Cd_Fornecedor", SqlDbType.Int, 10, "Cd_Fornecedor")
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
			.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")
			.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
		End With
		Return cmdUpdateCheckSumDeRegistroPAF
	End Function

	''' <summary>
	''' Returns the table-wide checksum command with no parameters, so its SQL must reference none.
	''' </summary>
	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
		Dim strSQL As String
		Dim cmdatualizarCheckSumdeTabelaPAF As SqlCommand

		strSQL = ContaAPagarDeNotaEntradaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
		cmdatualizarCheckSumdeTabelaPAF = New SqlCommand(strSQL, conexao)
		Return cmdatualizarCheckSumdeTabelaPAF
	End Function


#End Region

End Class
