' Runs SQL Server data access for EDI sale receipts behind IComprovanteDeVendaEDIDAL. Each
' interface method takes its SQL text from ComprovanteDeVendaEDIDALSQL, builds a SqlCommand on the
' caller's BancoDeDados connection, binds values and executes it. Insert and update first get a
' command with sixteen parameters already declared by a private builder, then copy each field of a
' ComprovanteDeVendaEDIBO into those parameters by name, so the builder and the copying code must
' use the same names. Queries hand back an open data reader or a scalar, and every executing
' method turns a SqlException into an ExecuteSqlException.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common


''' <summary>
''' The implementing members are Private, so callers reach them only through a reference typed as
''' IComprovanteDeVendaEDIDAL. The class keeps no fields, so every call works only on the connection
''' passed in BDados.
''' </summary>
Public Class ComprovanteDeVendaEDIDALSqlServer
	Implements IComprovanteDeVendaEDIDAL

#Region "Consultar"
	''' <summary>
	''' Each filter is optional, and a filter left at its type's default is treated as absent. Both
	''' the SQL builder and the parameter list below see the same eight values.
	''' </summary>
	Private Function IComprovanteDeVendaEDIDAL_Consultar( _
		ByRef BDados As BancoDeDados, _
		Optional ByVal DtComprovanteVenda As DateTime = Nothing, _
		Optional ByVal IdAdministradoraCartao As System.Int32 = Nothing, _
		Optional ByVal IdArquivoEDI As System.Int32 = Nothing, _
		Optional ByVal IdComprovanteVenda As System.Int32 = Nothing, _
		Optional ByVal IdMotivoRejeicao As System.Int32 = Nothing, _
		Optional ByVal IdResumoDeVenda As System.Int32 = Nothing, _
		Optional ByVal IdTipoCaptura As System.Int32 = Nothing, _
		Optional ByVal NoEstabelecimento As System.Int32 = Nothing _
		) As System.Data.Common.DbDataReader Implements IComprovanteDeVendaEDIDAL._consultar

		' The SQL text depends on which filters are given, so it is built before any parameter is
		' added.
		Dim SQL As String = ComprovanteDeVendaEDIDALSQL._consultarSQLSelect(DtComprovanteVenda, IdAdministradoraCartao, IdArquivoEDI, IdComprovanteVenda, IdMotivoRejeicao, IdResumoDeVenda, IdTipoCaptura, NoEstabelecimento)
		Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)

		' Nothing for a DateTime is 0001-01-01 00:00, so that date can never be used as a filter
		' value.
		If Not DtComprovanteVenda = Nothing Then
			With Cmd
				.Parameters.Add("@DtComprovanteVenda", SqlDbType.DateTime)
				.Parameters("@DtComprovanteVenda").Value = DtComprovanteVenda
			End With
		End If
		' For Int32, Nothing equals 0, so an ID of 0 is indistinguishable from an omitted filter.
		' For example, IdAdministradoraCartao = 0 adds no @IdAdministradoraCartao parameter, while
		' 7 adds it with value 7.
		If Not IdAdministradoraCartao = Nothing Then
			With Cmd
				.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
				.Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
			End With
		End If
		If Not IdArquivoEDI = Nothing Then
			With Cmd
				.Parameters.Add("@IdArquivoEDI", SqlDbType.Int)
				.Parameters("@IdArquivoEDI").Value = IdArquivoEDI
			End With
		End If
		If Not IdComprovanteVenda = Nothing Then
			With Cmd
				.Parameters.Add("@IdComprovanteVenda", SqlDbType.Int)
				.Parameters("@IdComprovanteVenda").Value = IdComprovanteVenda
			End With
		End If
		If Not IdMotivoRejeicao = Nothing Then
			With Cmd
				.Parameters.Add("@IdMotivoRejeicao", SqlDbType.Int)
				.Parameters("@IdMotivoRejeicao").Value = IdMotivoRejeicao
			End With
		End If
		If Not IdResumoDeVenda = Nothing Then
			With Cmd
				.Parameters.Add("@IdResumoDeVenda", SqlDbType.Int)
				.Parameters("@IdResumoDeVenda").Value = IdResumoDeVenda
			End With
		End If
		If Not IdTipoCaptura = Nothing Then
			With Cmd
				.Parameters.Add("@IdTipoCaptura", SqlDbType.Int)
				.Parameters("@IdTipoCaptura").Value = IdTipoCaptura
			End With
		End If
		If Not NoEstabelecimento = Nothing Then
			With Cmd
				.Parameters.Add("@NoEstabelecimento", SqlDbType.Int)
				.Parameters("@NoEstabelecimento").Value = NoEstabelecimento
			End With
		End If

		Try
			' The reader is returned still open and the caller owns it. It must be closed before
			' the same connection runs another command.
			Return Cmd.ExecuteReader
		Catch sqle As SqlClient.SqlException
			' The original SqlException is kept as the inner exception. The message is built from
			' both the command and the error.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, sqle), sqle)
		Catch ex As Exception
			' Exceptions other than SqlException go out without being wrapped.
			Throw ex
		End Try

	End Function
#End Region

#Region "Obter"
	''' <summary>
	''' No parameters are bound here; the SQL text from _obterSQLSelect runs exactly as returned.
	''' </summary>
	Private Function IComprovanteDeVendaEDIDAL_Obter(ByRef BDados As BancoDeDados) As System.Data.Common.DbDataReader Implements IComprovanteDeVendaEDIDAL._obter

		Dim SQL As String = ComprovanteDeVendaEDIDALSQL._obterSQLSelect()
		Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)

		Try
			Return Cmd.ExecuteReader
		Catch sqle As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, sqle), sqle)
		Catch ex As Exception
			Throw ex
		End Try

	End Function
#End Region

#Region "Incluir"
	Private Sub IComprovanteDeVendaEDIDAL_Incluir(ByRef BDados As BancoDeDados, ByRef ComprovanteDeVendaEDIBO As ComprovanteDeVendaEDIBO) Implements IComprovanteDeVendaEDIDAL._incluir

		' The returned command already holds every parameter name used below. Looking up a name
		' that the builder did not add fails at run time, so both lists must change together.
		Dim Cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

		' Null strings are sent as an empty string rather than NULL, while value fields left at
		' their default are sent as DBNull.
		With ComprovanteDeVendaEDIBO
			'DsAutorizacao
			If Not .DsAutorizacao Is Nothing Then
				Cmd.Parameters("@DsAutorizacao").Value = .DsAutorizacao
			Else
				Cmd.Parameters("@DsAutorizacao").Value = String.Empty
			End If

			'DsComprovanteVenda
			If Not .DsComprovanteVenda Is Nothing Then
				Cmd.Parameters("@DsComprovanteVenda").Value = .DsComprovanteVenda
			Else
				Cmd.Parameters("@DsComprovanteVenda").Value = String.Empty
			End If

			'DsNumeroCartao
			If Not .DsNumeroCartao Is Nothing Then
				Cmd.Parameters("@DsNumeroCartao").Value = .DsNumeroCartao
			Else
				Cmd.Parameters("@DsNumeroCartao").Value = String.Empty
			End If

			'DsTerminal
			If Not .DsTerminal Is Nothing Then
				Cmd.Parameters("@DsTerminal").Value = .DsTerminal
			Else
				Cmd.Parameters("@DsTerminal").Value = String.Empty
			End If

			'DtComprovanteVenda
			If Not .DtComprovanteVenda = Nothing Then
				Cmd.Parameters("@DtComprovanteVenda").Value = .DtComprovanteVenda
			Else
				' A DtComprovanteVenda at the DateTime default (0001-01-01) is stored as NULL, not
				' as that date.
				Cmd.Parameters("@DtComprovanteVenda").Value = DBNull.Value
			End If

			'IdAdministradoraCartao
			If Not .IdAdministradoraCartao = Nothing Then
				Cmd.Parameters("@IdAdministradoraCartao").Value = .IdAdministradoraCartao
			Else
				' Integer IDs use the default test, so an IdAdministradoraCartao, IdArquivoEDI,
				' IdMotivoRejeicao, IdResumoDeVenda, IdTipoCaptura or NoEstabelecimento of 0 is
				' written as NULL.
				Cmd.Parameters("@IdAdministradoraCartao").Value = DBNull.Value
			End If

			'IdArquivoEDI
			If Not .IdArquivoEDI = Nothing Then
				Cmd.Parameters("@IdArquivoEDI").Value = .IdArquivoEDI
			Else
				Cmd.Parameters("@IdArquivoEDI").Value = DBNull.Value
			End If

			'IdComprovanteVenda
			If Not IsDBNull(.IdComprovanteVenda) Then
				' IdComprovanteVenda and the four Vl amounts are tested with IsDBNull instead, so
				' a zero is sent as 0. For example, VlDesconto = 0 is stored as 0, whereas
				' IdArquivoEDI = 0 becomes NULL.
				Cmd.Parameters("@IdComprovanteVenda").Value = .IdComprovanteVenda
			Else
				Cmd.Parameters("@IdComprovanteVenda").Value = DBNull.Value
			End If

			'IdMotivoRejeicao
			If Not .IdMotivoRejeicao = Nothing Then
				Cmd.Parameters("@IdMotivoRejeicao").Value = .IdMotivoRejeicao
			Else
				Cmd.Parameters("@IdMotivoRejeicao").Value = DBNull.Value
			End If

			'IdResumoDeVenda
			If Not .IdResumoDeVenda = Nothing Then
				Cmd.Parameters("@IdResumoDeVenda").Value = .IdResumoDeVenda
			Else
				Cmd.Parameters("@IdResumoDeVenda").Value = DBNull.Value
			End If

			'IdTipoCaptura
			If Not .IdTipoCaptura = Nothing Then
				Cmd.Parameters("@IdTipoCaptura").Value = .IdTipoCaptura
			Else
				Cmd.Parameters("@IdTipoCaptura").Value = DBNull.Value
			End If

			'NoEstabelecimento
			If Not .NoEstabelecimento = Nothing Then
				Cmd.Parameters("@NoEstabelecimento").Value = .NoEstabelecimento
			Else
				Cmd.Parameters("@NoEstabelecimento").Value = DBNull.Value
			End If

			'VlComprovanteVenda
			If Not IsDBNull(.VlComprovanteVenda) Then
				Cmd.Parameters("@VlComprovanteVenda").Value = .VlComprovanteVenda
			Else
				Cmd.Parameters("@VlComprovanteVenda").Value = DBNull.Value
			End If

			'VlDesconto
			If Not IsDBNull(.VlDesconto) Then
				Cmd.Parameters("@VlDesconto").Value = .VlDesconto
			Else
				Cmd.Parameters("@VlDesconto").Value = DBNull.Value
			End If

			'VlGorjeta
			If Not IsDBNull(.VlGorjeta) Then
				Cmd.Parameters("@VlGorjeta").Value = .VlGorjeta
			Else
				Cmd.Parameters("@VlGorjeta").Value = DBNull.Value
			End If

			'VlLiquido
			If Not IsDBNull(.VlLiquido) Then
				Cmd.Parameters("@VlLiquido").Value = .VlLiquido
			Else
				Cmd.Parameters("@VlLiquido").Value = DBNull.Value
			End If

		End With
		Try
			' Execution happens only after all sixteen values are set. Any parameter left without
			' a value here would go to the server unset.
			Cmd.ExecuteNonQuery()
		Catch sqle As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, sqle), sqle)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub
#End Region

#Region "Alterar"
	Private Sub IComprovanteDeVendaEDIDAL_Alterar(ByRef BDados As BancoDeDados, ByRef ComprovanteDeVendaEDIBO As ComprovanteDeVendaEDIBO) Implements IComprovanteDeVendaEDIDAL._alterar

		' The field-to-parameter mapping below repeats the one in Incluir, null and zero rules
		' included. A change to one usually has to be made in both, and in both command builders.
		Dim Cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

		With ComprovanteDeVendaEDIBO
			'DsAutorizacao
			If Not .DsAutorizacao Is Nothing Then
				Cmd.Parameters("@DsAutorizacao").Value = .DsAutorizacao
			Else
				Cmd.Parameters("@DsAutorizacao").Value = String.Empty
			End If

			'DsComprovanteVenda
			If Not .DsComprovanteVenda Is Nothing Then
				Cmd.Parameters("@DsComprovanteVenda").Value = .DsComprovanteVenda
			Else
				Cmd.Parameters("@DsComprovanteVenda").Value = String.Empty
			End If

			'DsNumeroCartao
			If Not .DsNumeroCartao Is Nothing Then
				Cmd.Parameters("@DsNumeroCartao").Value = .DsNumeroCartao
			Else
				Cmd.Parameters("@DsNumeroCartao").Value = String.Empty
			End If

			'DsTerminal
			If Not .DsTerminal Is Nothing Then
				Cmd.Parameters("@DsTerminal").Value = .DsTerminal
			Else
				Cmd.Parameters("@DsTerminal").Value = String.Empty
			End If

			'DtComprovanteVenda
			If Not .DtComprovanteVenda = Nothing Then
				Cmd.Parameters("@DtComprovanteVenda").Value = .DtComprovanteVenda
			Else
				Cmd.Parameters("@DtComprovanteVenda").Value = DBNull.Value
			End If

			'IdAdministradoraCartao
			If Not .IdAdministradoraCartao = Nothing Then
				Cmd.Parameters("@IdAdministradoraCartao").Value = .IdAdministradoraCartao
			Else
				Cmd.Parameters("@IdAdministradoraCartao").Value = DBNull.Value
			End If

			'IdArquivoEDI
			If Not .IdArquivoEDI = Nothing Then
				Cmd.Parameters("@IdArquivoEDI").Value = .IdArquivoEDI
			Else
				Cmd.Parameters("@IdArquivoEDI").Value = DBNull.Value
			End If

			'IdComprovanteVenda
			If Not IsDBNull(.IdComprovanteVenda) Then
				Cmd.Parameters("@IdComprovanteVenda").Value = .IdComprovanteVenda
			Else
				Cmd.Parameters("@IdComprovanteVenda").Value = DBNull.Value
			End If

			'IdMotivoRejeicao
			If Not .IdMotivoRejeicao = Nothing Then
				Cmd.Parameters("@IdMotivoRejeicao").Value = .IdMotivoRejeicao
			Else
				Cmd.Parameters("@IdMotivoRejeicao").Value = DBNull.Value
			End If

			'IdResumoDeVenda
			If Not .IdResumoDeVenda = Nothing Then
				Cmd.Parameters("@IdResumoDeVenda").Value = .IdResumoDeVenda
			Else
				Cmd.Parameters("@IdResumoDeVenda").Value = DBNull.Value
			End If

			'IdTipoCaptura
			If Not .IdTipoCaptura = Nothing Then
				Cmd.Parameters("@IdTipoCaptura").Value = .IdTipoCaptura
			Else
				Cmd.Parameters("@IdTipoCaptura").Value = DBNull.Value
			End If

			'NoEstabelecimento
			If Not .NoEstabelecimento = Nothing Then
				Cmd.Parameters("@NoEstabelecimento").Value = .NoEstabelecimento
			Else
				Cmd.Parameters("@NoEstabelecimento").Value = DBNull.Value
			End If

			'VlComprovanteVenda
			If Not IsDBNull(.VlComprovanteVenda) Then
				Cmd.Parameters("@VlComprovanteVenda").Value = .VlComprovanteVenda
			Else
				Cmd.Parameters("@VlComprovanteVenda").Value = DBNull.Value
			End If

			'VlDesconto
			If Not IsDBNull(.VlDesconto) Then
				Cmd.Parameters("@VlDesconto").Value = .VlDesconto
			Else
				Cmd.Parameters("@VlDesconto").Value = DBNull.Value
			End If

			'VlGorjeta
			If Not IsDBNull(.VlGorjeta) Then
				Cmd.Parameters("@VlGorjeta").Value = .VlGorjeta
			Else
				Cmd.Parameters("@VlGorjeta").Value = DBNull.Value
			End If

			'VlLiquido
			If Not IsDBNull(.VlLiquido) Then
				Cmd.Parameters("@VlLiquido").Value = .VlLiquido
			Else
				Cmd.Parameters("@VlLiquido").Value = DBNull.Value
			End If

		End With

		Try
			Cmd.ExecuteNonQuery()
		Catch sqle As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, sqle), sqle)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub
#End Region

#Region "Excluir"
	Private Sub IComprovanteDeVendaEDIDAL_Excluir(ByRef BDados As BancoDeDados) Implements IComprovanteDeVendaEDIDAL._excluir

		' The delete command carries no parameters, so the rows affected are whatever the SQL from
		' _consultarSQLDelete selects by itself.
		Dim Cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao)

		Try
			Cmd.ExecuteNonQuery()
		Catch sqle As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, sqle), sqle)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub
#End Region

#Region "Existe"
	Private Function IComprovanteDeVendaEDIDAL_Existe(ByRef BDados As BancoDeDados) As Boolean Implements IComprovanteDeVendaEDIDAL._existe

		Dim SQL As String = ComprovanteDeVendaEDIDALSQL._existeSQLSelect()
		Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)

		Try
			' ExecuteScalar reads the first column of the first row.
			Dim resultado As String = CType(Cmd.ExecuteScalar, String)

			' When no row comes back the scalar is Nothing. VB string comparison treats Nothing as
			' equal to String.Empty, so that case returns False, as does an empty string. Any
			' non-empty text returns True.
			If resultado <> String.Empty Then Return True

			Return False
		Catch sqle As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, sqle), sqle)
		Catch ex As Exception
			Throw ex
		End Try

	End Function
#End Region

#Region "SelectIdentificador"
	Private Function IComprovanteDeVendaEDIDAL_ConsultarIdentificador(ByRef BDados As BancoDeDados) As System.Int32 Implements IComprovanteDeVendaEDIDAL._consultarIdentificador

		Dim SQL As String = ComprovanteDeVendaEDIDALSQL._consultarSQLSelectIdentificador()
		Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)

		Try
			' The first column of the first row is converted to Int32 by CType, so a non-numeric
			' result raises a cast error rather than a SqlException.
			Return CType(Cmd.ExecuteScalar, Int32)
		Catch sqle As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, sqle), sqle)
		Catch ex As Exception
			Throw ex
		End Try

	End Function
#End Region

#Region "SelectJoinNoCheckSum"
	Private Function IComprovanteDeVendaEDIDAL_ObterNoCheckSum(ByRef BDados As BancoDeDados) As System.Int32 Implements IComprovanteDeVendaEDIDAL._obterNoCheckSum

		Dim SQL As String = ComprovanteDeVendaEDIDALSQL._obterNoCheckSumSQLSelect()
		Dim Cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)

		Try
			' A DBNull scalar, for instance from an aggregate over no rows, is mapped to 0 instead
			' of being cast.
			Dim resultado As Object = CType(Cmd.ExecuteScalar, Object)

			If IsDBNull(resultado) Then Return 0

			' Here the query is executed again and that second result is converted to Int32.
			Return CType(Cmd.ExecuteScalar, Int32)

		Catch sqle As SqlClient.SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, sqle), sqle)
		Catch ex As Exception
			Throw ex
		End Try

	End Function
#End Region

#Region "_consultarComandoIncluir"

	''' <summary>
	''' Declares every insert parameter with its type and size but no value; Incluir fills the
	''' values before executing. The fourth argument only sets SourceColumn, which a DataAdapter
	''' would use; the code shown assigns each Value directly.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

		Dim SQL As String = ComprovanteDeVendaEDIDALSQL._consultarSQLInsert()
		Dim Cmd As New SqlClient.SqlCommand(SQL, conexao)

		' For the VarChar parameters the size caps the text sent: 10 characters here, 20 for the
		' two following, 8 for DsTerminal. A longer string is cut to that length, so a
		' 12-character DsAutorizacao is sent as its first 10.
		Cmd.Parameters.Add("@DsAutorizacao", SqlDbType.VarChar, 10, "DsAutorizacao")
		Cmd.Parameters.Add("@DsComprovanteVenda", SqlDbType.VarChar, 20, "DsComprovanteVenda")
		Cmd.Parameters.Add("@DsNumeroCartao", SqlDbType.VarChar, 20, "DsNumeroCartao")
		Cmd.Parameters.Add("@DsTerminal", SqlDbType.VarChar, 8, "DsTerminal")
		Cmd.Parameters.Add("@DtComprovanteVenda", SqlDbType.DateTime, 10, "DtComprovanteVenda")
		Cmd.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
		Cmd.Parameters.Add("@IdArquivoEDI", SqlDbType.Int, 10, "IdArquivoEDI")
		' IdComprovanteVenda and IdResumoDeVenda are declared BigInt for insert and update, while
		' Consultar binds them as Int.
		Cmd.Parameters.Add("@IdComprovanteVenda", SqlDbType.BigInt, 15, "IdComprovanteVenda")
		Cmd.Parameters.Add("@IdMotivoRejeicao", SqlDbType.Int, 10, "IdMotivoRejeicao")
		Cmd.Parameters.Add("@IdResumoDeVenda", SqlDbType.BigInt, 15, "IdResumoDeVenda")
		Cmd.Parameters.Add("@IdTipoCaptura", SqlDbType.Int, 10, "IdTipoCaptura")
		Cmd.Parameters.Add("@NoEstabelecimento", SqlDbType.Int, 10, "NoEstabelecimento")
		' The four Vl amounts are declared Decimal without an explicit precision or scale, so
		' those come from the value being sent.
		Cmd.Parameters.Add("@VlComprovanteVenda", SqlDbType.Decimal, 15, "VlComprovanteVenda")
		Cmd.Parameters.Add("@VlDesconto", SqlDbType.Decimal, 15, "VlDesconto")
		Cmd.Parameters.Add("@VlGorjeta", SqlDbType.Decimal, 15, "VlGorjeta")
		Cmd.Parameters.Add("@VlLiquido", SqlDbType.Decimal, 15, "VlLiquido")

		' The command is returned as DbCommand, so callers set values through the base parameter
		' collection by name.
		Return Cmd
	End Function

#End Region

#Region "_consultarComandoAtualizar"
	''' <summary>
	''' Declares the same sixteen parameters as _consultarComandoIncluir over the update SQL. The
	''' declarations must stay aligned with the names Alterar assigns.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

		Dim SQL As String = ComprovanteDeVendaEDIDALSQL._consultarSQLUpdate()
		Dim Cmd As New SqlClient.SqlCommand(SQL, conexao)

		Cmd.Parameters.Add("@DsAutorizacao", SqlDbType.VarChar, 10, "DsAutorizacao")
		Cmd.Parameters.Add("@DsComprovanteVenda", SqlDbType.VarChar, 20, "DsComprovanteVenda")
		Cmd.Parameters.Add("@DsNumeroCartao", SqlDbType.VarChar, 20, "DsNumeroCartao")
		Cmd.Parameters.Add("@DsTerminal", SqlDbType.VarChar, 8, "DsTerminal")
		Cmd.Parameters.Add("@DtComprovanteVenda", SqlDbType.DateTime, 10, "DtComprovanteVenda")
		Cmd.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
		Cmd.Parameters.Add("@IdArquivoEDI", SqlDbType.Int, 10, "IdArquivoEDI")
		Cmd.Parameters.Add("@IdComprovanteVenda", SqlDbType.BigInt, 15, "IdComprovanteVenda")
		Cmd.Parameters.Add("@IdMotivoRejeicao", SqlDbType.Int, 10, "IdMotivoRejeicao")
		Cmd.Parameters.Add("@IdResumoDeVenda", SqlDbType.BigInt, 15, "IdResumoDeVenda")
		Cmd.Parameters.Add("@IdTipoCaptura", SqlDbType.Int, 10, "IdTipoCaptura")
		Cmd.Parameters.Add("@NoEstabelecimento", SqlDbType.Int, 10, "NoEstabelecimento")
		Cmd.Parameters.Add("@VlComprovanteVenda", SqlDbType.Decimal, 15, "VlComprovanteVenda")
		Cmd.Parameters.Add("@VlDesconto", SqlDbType.Decimal, 15, "VlDesconto")
		Cmd.Parameters.Add("@VlGorjeta", SqlDbType.Decimal, 15, "VlGorjeta")
		Cmd.Parameters.Add("@VlLiquido", SqlDbType.Decimal, 15, "VlLiquido")

		Return Cmd
	End Function
#End Region

#Region "_consultarComandoExcluir"
	''' <summary>
	''' Only the SQL text is attached; unlike the insert and update builders, no parameters are
	''' declared.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection) As DbCommand

		Dim SQL As String = ComprovanteDeVendaEDIDALSQL._consultarSQLDelete()
		Dim Cmd As New SqlClient.SqlCommand(SQL, conexao)

		Return Cmd
	End Function
#End Region

End Class
