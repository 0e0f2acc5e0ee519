' Implements the EDI file data-access contract against SQL Server. Each method takes SQL text from
' ArquivoEDIDALSQL, or a stored procedure name, builds a SqlCommand on the connection held by the
' BancoDeDados argument, binds parameters and runs it as a reader, a scalar or a non-query.
' Optional filters follow one convention: an argument equal to its type's default (0 for numbers,
' Date.MinValue for dates, an empty string for names) is treated as absent and gets no parameter.
' Insert and update share a fixed 20-parameter layout that private helpers build and ArquivoEDIBO
' fills. Each method that executes a command rewraps any SqlException in ExecuteSqlException, with
' a message that ParaString.MergeSqlEParametro builds from the command and the error.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Conversor

Public Class ArquivoEDIDALSqlServer
	Implements IArquivoEDIDAL

#Region "Implementação de IArquivoEDIDAL"

	''' <summary>
	''' Returns an open reader over rows filtered by whichever arguments are set. The same values go
	''' to the SQL builder and decide here which parameters are bound, so the builder's conditions
	''' and these If tests must agree: a parameter referenced in the text but not bound makes SQL
	''' Server raise an error. Because Nothing is the default, a real value of 0 (for example
	''' NoEstabelecimento = 0) cannot act as a filter and is treated as unset. The caller owns the
	''' reader and must close it.
	''' </summary>
	Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal DtEmissao As Date = Nothing, Optional ByVal IdAdministradoraCartao As Integer = Nothing, Optional ByVal IdArquivoEDI As Integer = Nothing, Optional ByVal NmEmpresa As String = "", Optional ByVal NoEstabelecimento As Integer = Nothing, Optional ByVal NoSequenciaArquivo As Integer = Nothing, Optional ByVal NoTipoArquivoEDI As Integer = Nothing, Optional ByVal NoTipoMovimento As Integer = Nothing) As DbDataReader Implements IArquivoEDIDAL._consultar
		Dim strSQL As String = ArquivoEDIDALSQL._consultarSQLSelect(DtEmissao, IdAdministradoraCartao, IdArquivoEDI, NmEmpresa, NoEstabelecimento, NoSequenciaArquivo, NoTipoArquivoEDI, NoTipoMovimento)
		Dim cmd As New SqlCommand(strSQL, BDados.Conexao)
		' For a Date, Nothing is Date.MinValue, so only a real emission date binds @DtEmissao,
		' which is sent as DateTime.
		If DtEmissao <> Nothing Then
			With cmd
				.Parameters.Add("@DtEmissao", SqlDbType.DateTime)
				.Parameters("@DtEmissao").Value = DtEmissao
			End With
		End If
		If IdAdministradoraCartao <> Nothing Then
			With cmd
				.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
				.Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
			End With
		End If
		If IdArquivoEDI <> Nothing Then
			With cmd
				.Parameters.Add("@IdArquivoEDI", SqlDbType.Int)
				.Parameters("@IdArquivoEDI").Value = IdArquivoEDI
			End With
		End If
		' Because of the Trim, a name made only of spaces counts as no filter, while a non-blank
		' name is bound untrimmed. A Nothing name would throw at Trim, so callers pass an empty
		' string to skip this filter.
		If NmEmpresa.Trim() <> "" Then
			With cmd
				.Parameters.Add("@NmEmpresa", SqlDbType.VarChar)
				.Parameters("@NmEmpresa").Value = NmEmpresa
			End With
		End If
		If NoEstabelecimento <> Nothing Then
			With cmd
				.Parameters.Add("@NoEstabelecimento", SqlDbType.Int)
				.Parameters("@NoEstabelecimento").Value = NoEstabelecimento
			End With
		End If
		If NoSequenciaArquivo <> Nothing Then
			With cmd
				.Parameters.Add("@NoSequenciaArquivo", SqlDbType.Int)
				.Parameters("@NoSequenciaArquivo").Value = NoSequenciaArquivo
			End With
		End If
		If NoTipoArquivoEDI <> Nothing Then
			With cmd
				.Parameters.Add("@NoTipoArquivoEDI", SqlDbType.Int)
				.Parameters("@NoTipoArquivoEDI").Value = NoTipoArquivoEDI
			End With
		End If
		If NoTipoMovimento <> Nothing Then
			With cmd
				.Parameters.Add("@NoTipoMovimento", SqlDbType.Int)
				.Parameters("@NoTipoMovimento").Value = NoTipoMovimento
			End With
		End If
		Try
			' ExecuteReader needs the connection to be open already, because nothing here opens or
			' closes it. The reader keeps the connection busy until the caller closes it.
			Return cmd.ExecuteReader()
		Catch sqlEx As SqlException
			' MergeSqlEParametro receives the command, so its bound parameters are available for
			' the message; the original SqlException stays as the inner exception.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
		Catch Ex As Exception
			Throw Ex
		End Try
	End Function

	''' <summary>
	''' Runs the fixed select from _obterSQLSelect with no parameters, so the rows returned depend
	''' only on that SQL text. The caller must close the returned reader.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados) As DbDataReader Implements IArquivoEDIDAL._obter
		Dim strSQL As String = ArquivoEDIDALSQL._obterSQLSelect()
		Dim cmd As New SqlCommand(strSQL, BDados.Conexao)
		Try
			Return cmd.ExecuteReader()
		Catch sqlEx As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
		Catch Ex As Exception
			Throw Ex
		End Try
	End Function

	''' <summary>
	''' Inserts one row. The command arrives with all 20 named parameters declared, and each one is
	''' looked up by name here, so a name present on one side and not the other raises an exception
	''' at the lookup. When Nothing, the three optional strings become empty strings instead of
	''' NULL.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ArquivoEDIBO As ArquivoEDIBO) Implements IArquivoEDIDAL._incluir
		Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)
		With ArquivoEDIBO
			If .DsCodigoEstabelecimento IsNot Nothing Then
				cmd.Parameters("@DsCodigoEstabelecimento").Value = .DsCodigoEstabelecimento
			Else
				cmd.Parameters("@DsCodigoEstabelecimento").Value = String.Empty
			End If
			If .DsUsoAdministradoraCartao IsNot Nothing Then
				cmd.Parameters("@DsUsoAdministradoraCartao").Value = .DsUsoAdministradoraCartao
			Else
				cmd.Parameters("@DsUsoAdministradoraCartao").Value = String.Empty
			End If
			' These three fields follow the default-means-absent rule: a value equal to its type's
			' default (Date.MinValue for a date, 0 for a number) is stored as NULL.
			If .DtEmissao <> Nothing Then
				cmd.Parameters("@DtEmissao").Value = .DtEmissao
			Else
				cmd.Parameters("@DtEmissao").Value = (DBNull.Value)
			End If
			If .IdAdministradoraCartao <> Nothing Then
				cmd.Parameters("@IdAdministradoraCartao").Value = .IdAdministradoraCartao
			Else
				cmd.Parameters("@IdAdministradoraCartao").Value = (DBNull.Value)
			End If
			' From here on the test is IsDBNull, which is true only when the property holds
			' DBNull.Value. A numeric 0 passes the test and is stored as 0, not NULL. Example:
			' QtRegistros = 0 inserts 0, whereas NoEstabelecimento = 0 above inserts NULL.
			If Not IsDBNull(.IdArquivoEDI) Then
				cmd.Parameters("@IdArquivoEDI").Value = .IdArquivoEDI
			Else
				cmd.Parameters("@IdArquivoEDI").Value = (DBNull.Value)
			End If
			If .NmEmpresa IsNot Nothing Then
				cmd.Parameters("@NmEmpresa").Value = .NmEmpresa
			Else
				cmd.Parameters("@NmEmpresa").Value = String.Empty
			End If
			If .NoEstabelecimento <> Nothing Then
				cmd.Parameters("@NoEstabelecimento").Value = .NoEstabelecimento
			Else
				cmd.Parameters("@NoEstabelecimento").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.NoSequenciaArquivo) Then
				cmd.Parameters("@NoSequenciaArquivo").Value = .NoSequenciaArquivo
			Else
				cmd.Parameters("@NoSequenciaArquivo").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.NoTipoArquivoEDI) Then
				cmd.Parameters("@NoTipoArquivoEDI").Value = .NoTipoArquivoEDI
			Else
				cmd.Parameters("@NoTipoArquivoEDI").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.NoTipoMovimento) Then
				cmd.Parameters("@NoTipoMovimento").Value = .NoTipoMovimento
			Else
				cmd.Parameters("@NoTipoMovimento").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.QtComprovanteVendaAcatado) Then
				cmd.Parameters("@QtComprovanteVendaAcatado").Value = .QtComprovanteVendaAcatado
			Else
				cmd.Parameters("@QtComprovanteVendaAcatado").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.QtComprovanteVendaRejeitado) Then
				cmd.Parameters("@QtComprovanteVendaRejeitado").Value = .QtComprovanteVendaRejeitado
			Else
				cmd.Parameters("@QtComprovanteVendaRejeitado").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.QtRegistros) Then
				cmd.Parameters("@QtRegistros").Value = .QtRegistros
			Else
				cmd.Parameters("@QtRegistros").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.VlTotalBruto) Then
				cmd.Parameters("@VlTotalBruto").Value = .VlTotalBruto
			Else
				cmd.Parameters("@VlTotalBruto").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.VlTotalDesconto) Then
				cmd.Parameters("@VlTotalDesconto").Value = .VlTotalDesconto
			Else
				cmd.Parameters("@VlTotalDesconto").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.VlTotalGorjeta) Then
				cmd.Parameters("@VlTotalGorjeta").Value = .VlTotalGorjeta
			Else
				cmd.Parameters("@VlTotalGorjeta").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.VlTotalLiquido) Then
				cmd.Parameters("@VlTotalLiquido").Value = .VlTotalLiquido
			Else
				cmd.Parameters("@VlTotalLiquido").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.VlTotalParceladoSemJuros) Then
				cmd.Parameters("@VlTotalParceladoSemJuros").Value = .VlTotalParceladoSemJuros
			Else
				cmd.Parameters("@VlTotalParceladoSemJuros").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.VlTotalRejeitado) Then
				cmd.Parameters("@VlTotalRejeitado").Value = .VlTotalRejeitado
			Else
				cmd.Parameters("@VlTotalRejeitado").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.VlTotalRotativo) Then
				cmd.Parameters("@VlTotalRotativo").Value = .VlTotalRotativo
			Else
				cmd.Parameters("@VlTotalRotativo").Value = (DBNull.Value)
			End If
		End With
		Try
			' The affected-row count is discarded, so a statement that touches no rows still
			' returns normally.
			cmd.ExecuteNonQuery()
		Catch sqlEx As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
		Catch Ex As Exception
			Throw Ex
		End Try
	End Sub

	''' <summary>
	''' Updates a row using the same field-to-parameter mapping as _incluir, with the same NULL and
	''' empty-string substitutions. IdArquivoEDI is bound like any other field, so the update text
	''' from _consultarSQLUpdate decides which row changes. Keep both mappings in step when adding a
	''' column.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ArquivoEDIBO As ArquivoEDIBO) Implements IArquivoEDIDAL._alterar
		Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
		With ArquivoEDIBO
			If .DsCodigoEstabelecimento IsNot Nothing Then
				cmd.Parameters("@DsCodigoEstabelecimento").Value = .DsCodigoEstabelecimento
			Else
				cmd.Parameters("@DsCodigoEstabelecimento").Value = String.Empty
			End If
			If .DsUsoAdministradoraCartao IsNot Nothing Then
				cmd.Parameters("@DsUsoAdministradoraCartao").Value = .DsUsoAdministradoraCartao
			Else
				cmd.Parameters("@DsUsoAdministradoraCartao").Value = String.Empty
			End If
			If .DtEmissao <> Nothing Then
				cmd.Parameters("@DtEmissao").Value = .DtEmissao
			Else
				cmd.Parameters("@DtEmissao").Value = (DBNull.Value)
			End If
			If .IdAdministradoraCartao <> Nothing Then
				cmd.Parameters("@IdAdministradoraCartao").Value = .IdAdministradoraCartao
			Else
				cmd.Parameters("@IdAdministradoraCartao").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.IdArquivoEDI) Then
				cmd.Parameters("@IdArquivoEDI").Value = .IdArquivoEDI
			Else
				cmd.Parameters("@IdArquivoEDI").Value = (DBNull.Value)
			End If
			If .NmEmpresa IsNot Nothing Then
				cmd.Parameters("@NmEmpresa").Value = .NmEmpresa
			Else
				cmd.Parameters("@NmEmpresa").Value = String.Empty
			End If
			If .NoEstabelecimento <> Nothing Then
				cmd.Parameters("@NoEstabelecimento").Value = .NoEstabelecimento
			Else
				cmd.Parameters("@NoEstabelecimento").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.NoSequenciaArquivo) Then
				cmd.Parameters("@NoSequenciaArquivo").Value = .NoSequenciaArquivo
			Else
				cmd.Parameters("@NoSequenciaArquivo").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.NoTipoArquivoEDI) Then
				cmd.Parameters("@NoTipoArquivoEDI").Value = .NoTipoArquivoEDI
			Else
				cmd.Parameters("@NoTipoArquivoEDI").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.NoTipoMovimento) Then
				cmd.Parameters("@NoTipoMovimento").Value = .NoTipoMovimento
			Else
				cmd.Parameters("@NoTipoMovimento").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.QtComprovanteVendaAcatado) Then
				cmd.Parameters("@QtComprovanteVendaAcatado").Value = .QtComprovanteVendaAcatado
			Else
				cmd.Parameters("@QtComprovanteVendaAcatado").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.QtComprovanteVendaRejeitado) Then
				cmd.Parameters("@QtComprovanteVendaRejeitado").Value = .QtComprovanteVendaRejeitado
			Else
				cmd.Parameters("@QtComprovanteVendaRejeitado").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.QtRegistros) Then
				cmd.Parameters("@QtRegistros").Value = .QtRegistros
			Else
				cmd.Parameters("@QtRegistros").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.VlTotalBruto) Then
				cmd.Parameters("@VlTotalBruto").Value = .VlTotalBruto
			Else
				cmd.Parameters("@VlTotalBruto").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.VlTotalDesconto) Then
				cmd.Parameters("@VlTotalDesconto").Value = .VlTotalDesconto
			Else
				cmd.Parameters("@VlTotalDesconto").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.VlTotalGorjeta) Then
				cmd.Parameters("@VlTotalGorjeta").Value = .VlTotalGorjeta
			Else
				cmd.Parameters("@VlTotalGorjeta").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.VlTotalLiquido) Then
				cmd.Parameters("@VlTotalLiquido").Value = .VlTotalLiquido
			Else
				cmd.Parameters("@VlTotalLiquido").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.VlTotalParceladoSemJuros) Then
				cmd.Parameters("@VlTotalParceladoSemJuros").Value = .VlTotalParceladoSemJuros
			Else
				cmd.Parameters("@VlTotalParceladoSemJuros").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.VlTotalRejeitado) Then
				cmd.Parameters("@VlTotalRejeitado").Value = .VlTotalRejeitado
			Else
				cmd.Parameters("@VlTotalRejeitado").Value = (DBNull.Value)
			End If
			If Not IsDBNull(.VlTotalRotativo) Then
				cmd.Parameters("@VlTotalRotativo").Value = .VlTotalRotativo
			Else
				cmd.Parameters("@VlTotalRotativo").Value = (DBNull.Value)
			End If
		End With
		Try
			cmd.ExecuteNonQuery()
		Catch sqlEx As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
		Catch Ex As Exception
			Throw Ex
		End Try
	End Sub

	''' <summary>
	''' Runs the delete text from _consultarSQLDelete with no parameters bound, so that text alone
	''' fixes which rows are removed. If the text referenced a parameter, execution would fail with
	''' a wrapped SqlException.
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados) Implements IArquivoEDIDAL._excluir
		Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao)
		Try
			cmd.ExecuteNonQuery()
		Catch sqlEx As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
		Catch Ex As Exception
			Throw Ex
		End Try
	End Sub

	''' <summary>
	''' Reports existence from the first column of the first row returned by _existeSQLSelect.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados) As Boolean Implements IArquivoEDIDAL._existe
		Dim strSQL As String = ArquivoEDIDALSQL._existeSQLSelect()
		Dim cmd As New SqlCommand(strSQL, BDados.Conexao)
		Try
			' The scalar is converted to String implicitly. With no rows, ExecuteScalar yields
			' Nothing, and VB compares Nothing as equal to String.Empty, so the result is False. A
			' row whose first column is, say, "1" gives True.
			Dim strRetorno As String = cmd.ExecuteScalar
			If strRetorno <> String.Empty Then
				Return True
			Else
				Return False
			End If
		Catch sqlEx As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
		Catch Ex As Exception
			Throw Ex
		End Try
	End Function

	''' <summary>
	''' Returns the first column of the first row from _consultarSQLSelectIdentificador, converted
	''' implicitly to Integer. With no rows the scalar is Nothing, which converts to 0.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IArquivoEDIDAL._consultarIdentificador
		Dim strSQL As String = ArquivoEDIDALSQL._consultarSQLSelectIdentificador()
		Dim cmd As New SqlCommand(strSQL, BDados.Conexao)
		Try
			Return cmd.ExecuteScalar()
		Catch sqlEx As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
		Catch Ex As Exception
			Throw Ex
		End Try
	End Function

	''' <summary>
	''' Returns the value from _obterNoCheckSumSQLSelect, or 0 when the query yields SQL NULL, since
	''' Nothing as an Integer is 0.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer Implements IArquivoEDIDAL._obterNoCheckSum
		Dim strSQL As String = ArquivoEDIDALSQL._obterNoCheckSumSQLSelect()
		Dim cmd As New SqlCommand(strSQL, BDados.Conexao)
		Try
			' The query executes twice. The first result is only tested for DBNull, and the value
			' returned comes from the second run. With no rows the first scalar is Nothing rather
			' than DBNull, so the Else branch runs, and its Nothing also converts to 0.
			If IsDBNull(cmd.ExecuteScalar) Then
				Return Nothing
			Else
				Return cmd.ExecuteScalar
			End If
		Catch sqlEx As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
		Catch Ex As Exception
			Throw Ex
		End Try
	End Function

	''' <summary>
	''' Deletes EDI records for the given administrator, establishment and file. Any key equal to 0
	''' is left unbound, following the default-means-absent rule.
	''' </summary>
	Private Sub _excluirAquivosEDI(ByRef BDados As BancoDeDados, ByVal IdAdministradoraCartao As Integer, ByVal NoEstabelecimento As Integer, ByVal IdArquivoEDI As Integer) Implements IArquivoEDIDAL._excluirAquivosEDI
		' The builder takes IdArquivoEDI before NoEstabelecimento, the reverse of this method's
		' signature, so keep that order when editing the call.
		Dim strSQL As String = ArquivoEDIDALSQL._excluirRegistrosEDISQL(IdAdministradoraCartao, IdArquivoEDI, NoEstabelecimento)
		Dim cmd As New SqlCommand(strSQL, BDados.Conexao)
		If IdAdministradoraCartao <> Nothing Then
			With cmd
				.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
				.Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
			End With
		End If
		If IdArquivoEDI <> Nothing Then
			With cmd
				.Parameters.Add("@IdArquivoEDI", SqlDbType.Int)
				.Parameters("@IdArquivoEDI").Value = IdArquivoEDI
			End With
		End If
		If NoEstabelecimento <> Nothing Then
			With cmd
				.Parameters.Add("@NoEstabelecimento", SqlDbType.Int)
				.Parameters("@NoEstabelecimento").Value = NoEstabelecimento
			End With
		End If
		Try
			cmd.ExecuteNonQuery()
		Catch sqlEx As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
		Catch Ex As Exception
			Throw Ex
		End Try
	End Sub

	''' <summary>
	''' Updates selected columns of a file record. The SQL builder receives every argument, and each
	''' If below binds a parameter only for a non-default value. A count or total of 0, an empty
	''' name or Date.MinValue is therefore never bound.
	''' </summary>
	Private Sub _atualizarArquivoEDI(ByRef BDados As BancoDeDados, ByVal IdAdministradoraCartao As Integer, ByVal NoEstabelecimento As Integer, ByVal IdArquivoEDI As Integer, Optional ByVal NmEmpresa As String = "", Optional ByVal NoTipoMovimento As Integer = Nothing, Optional ByVal QtRegistros As Decimal = Nothing, Optional ByVal VlTotalRotativo As Decimal = Nothing, Optional ByVal VlTotalParceladoSemJuros As Decimal = Nothing, Optional ByVal HrFinalImportacao As Date = Nothing) Implements IArquivoEDIDAL._atualizarArquivoEDI
		Dim strSQL As String = ArquivoEDIDALSQL.__atualizarArquivoEDISQL(IdAdministradoraCartao, NoEstabelecimento, IdArquivoEDI, NmEmpresa, NoTipoMovimento, QtRegistros, VlTotalRotativo, VlTotalParceladoSemJuros, HrFinalImportacao)
		Dim cmd As New SqlCommand(strSQL, BDados.Conexao)
		If IdAdministradoraCartao <> Nothing Then
			With cmd
				.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
				.Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
			End With
		End If
		If NoEstabelecimento <> Nothing Then
			With cmd
				.Parameters.Add("@NoEstabelecimento", SqlDbType.Int)
				.Parameters("@NoEstabelecimento").Value = NoEstabelecimento
			End With
		End If
		If IdArquivoEDI <> Nothing Then
			With cmd
				.Parameters.Add("@IdArquivoEDI", SqlDbType.Int)
				.Parameters("@IdArquivoEDI").Value = IdArquivoEDI
			End With
		End If
		' Without a Trim here, a name of spaces is bound. A Nothing name compares equal to
		' String.Empty in VB, so it is skipped rather than throwing.
		If NmEmpresa <> String.Empty Then
			With cmd
				.Parameters.Add("@NmEmpresa", SqlDbType.VarChar)
				.Parameters("@NmEmpresa").Value = NmEmpresa
			End With
		End If
		If NoTipoMovimento <> Nothing Then
			With cmd
				.Parameters.Add("@NoTipoMovimento", SqlDbType.Int)
				.Parameters("@NoTipoMovimento").Value = NoTipoMovimento
			End With
		End If
		' QtRegistros arrives as a Decimal but its parameter is declared SqlDbType.Int.
		If QtRegistros <> Nothing Then
			With cmd
				.Parameters.Add("@QtRegistros", SqlDbType.Int)
				.Parameters("@QtRegistros").Value = QtRegistros
			End With
		End If
		If VlTotalRotativo <> Nothing Then
			With cmd
				.Parameters.Add("@VlTotalRotativo", SqlDbType.Decimal)
				.Parameters("@VlTotalRotativo").Value = VlTotalRotativo
			End With
		End If
		If VlTotalParceladoSemJuros <> Nothing Then
			With cmd
				.Parameters.Add("@VlTotalParceladoSemJuros", SqlDbType.Decimal)
				.Parameters("@VlTotalParceladoSemJuros").Value = VlTotalParceladoSemJuros
			End With
		End If
		' Date.MinValue, the default, leaves @HrFinalImportacao unbound.
		If HrFinalImportacao <> Nothing Then
			With cmd
				.Parameters.Add("@HrFinalImportacao", SqlDbType.DateTime)
				.Parameters("@HrFinalImportacao").Value = HrFinalImportacao
			End With
		End If
		Try
			cmd.ExecuteNonQuery()
		Catch sqlEx As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
		Catch Ex As Exception
			Throw Ex
		End Try
	End Sub

	''' <summary>
	''' Runs the query from _obterSQLSelectValidacoesCriticas for one file, binding only
	''' IdArquivoEDI, and hands the open reader to the caller, who must close it.
	''' </summary>
	Private Function _ValidarCriticas(ByRef BDados As BancoDeDados, ArquivoEDIBO As ArquivoEDIBO) As DbDataReader Implements IArquivoEDIDAL._ValidarCriticas
		Dim cmd As DbCommand = _obterSQLSelectValidacoesCriticas(BDados.Conexao)
		With ArquivoEDIBO
			' The helper declared this parameter as BigInt, unlike the Int used for @IdArquivoEDI
			' elsewhere. The property's value is assigned as it stands, with no default-value
			' check.
			cmd.Parameters("@IdArquivoEDI").Value = .IdArquivoEDI
		End With
		Try
			Dim dataReader As SqlDataReader = cmd.ExecuteReader()
			Return dataReader
		Catch sqlEx As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
		Catch Ex As Exception
			Throw Ex
		End Try
	End Function

	''' <summary>
	''' Runs the insert from _obterSQLInsertComprovantesGeradosDeVendas for one file and returns
	''' ExecuteNonQuery's count of affected rows. If the SQL sets NOCOUNT ON, that count is -1.
	''' </summary>
	Private Function _gerarComprovantesGeradosDeVendas(ByRef BDados As BancoDeDados, ArquivoEDIBO As ArquivoEDIBO) As Integer Implements IArquivoEDIDAL._gerarComprovantesGeradosDeVendas
		Dim cmd As DbCommand = _obterSQLInsertComprovantesGeradosDeVendas(BDados.Conexao)
		With ArquivoEDIBO
			cmd.Parameters("@IdArquivoEDI").Value = .IdArquivoEDI
		End With
		Try
			Return cmd.ExecuteNonQuery()
		Catch sqlEx As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
		Catch Ex As Exception
			Throw Ex
		End Try
	End Function

	''' <summary>
	''' Calls ProcAssociaRecebimentoAVenda, passing no inputs. The procedure reports its outcome
	''' through two output parameters: a numeric code and an error text of up to 300 characters.
	''' </summary>
	Private Sub _AssociarRecebimentoAVenda(ByRef BDados As BancoDeDados) Implements IArquivoEDIDAL._AssociarRecebimentoAVenda
		Dim cmd As New SqlCommand("ProcAssociaRecebimentoAVenda", BDados.Conexao)
		cmd.CommandType = CommandType.StoredProcedure
		Dim pInt As SqlParameter = cmd.Parameters.Add("@No_Retorno", SqlDbType.Int)
		pInt.Direction = ParameterDirection.Output
		Dim pString As SqlParameter = cmd.Parameters.Add("@Ds_Erro", SqlDbType.VarChar, 300)
		pString.Direction = ParameterDirection.Output
		Try
			' A timeout of 0 lets the procedure run with no time limit. It takes effect only
			' because it is set before execution.
			cmd.CommandTimeout = 0
			' The scalar result is ignored. The call only runs the procedure, so that the output
			' parameters are filled once it completes.
			cmd.ExecuteScalar()
			' A code above 0 becomes a plain Exception carrying the procedure's error text. The
			' general handler below catches it and rethrows it without wrapping it as
			' ExecuteSqlException. A code of 0 or less counts as success.
			If cmd.Parameters("@No_Retorno").Value > 0 Then
				Throw New Exception(cmd.Parameters("@Ds_Erro").Value.ToString)
			End If
		Catch sqlEx As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
		Catch Ex As Exception
			Throw Ex
		End Try
	End Sub

	''' <summary>
	''' Returns a reader from _obterBDEe38ResumoEletronicoCartaoEDISQLSelect for the given CdCgcCpf
	''' and summary id. IcConsultaRegistroEspecifico only shapes the SQL text and is never bound as
	''' a parameter.
	''' </summary>
	Private Function _obterResumoEletronicoCartaoEDI(ByRef BDados As BancoDeDados, ByVal CdCgcCpf As String, ByVal IdResumoEletronicoCartaoEDI As Integer, Optional ByVal IcConsultaRegistroEspecifico As Boolean = False) As DbDataReader Implements IArquivoEDIDAL._obterResumoEletronicoCartaoEDI
		Dim strSQL As String = ArquivoEDIDALSQL._obterBDEe38ResumoEletronicoCartaoEDISQLSelect(CdCgcCpf, IdResumoEletronicoCartaoEDI, IcConsultaRegistroEspecifico)
		Dim comando As New SqlCommand(strSQL, BDados.Conexao)
		' Unlike in _consultar, both parameters are always bound, even when the id is 0. A Nothing
		' CdCgcCpf leaves the parameter without a value, and SqlClient reports it as not supplied
		' if the SQL references it; SQL NULL requires DBNull.Value.
		With comando
			.Parameters.Add("@CdCgcCpf", SqlDbType.VarChar)
			.Parameters("@CdCgcCpf").Value = CdCgcCpf
		End With
		With comando
			.Parameters.Add("@IdResumoEletronicoCartaoEDI", SqlDbType.Int)
			.Parameters("@IdResumoEletronicoCartaoEDI").Value = IdResumoEletronicoCartaoEDI
		End With
		Try
			Return comando.ExecuteReader()
		Catch sqlEx As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, sqlEx), sqlEx)
		Catch Ex As Exception
			Throw Ex
		End Try
	End Function

	''' <summary>
	''' Follows the same pattern as _obterResumoEletronicoCartaoEDI over the text from
	''' _obterBDEe38ExtratoEletronicoVendaCartaoEDISQLSelect. Both parameters are always bound, and
	''' the flag only affects the text.
	''' </summary>
	Private Function _obterExtratoEletronicoVendaCartaoEDI(ByRef BDados As BancoDeDados, ByVal CdCgcCpf As String, ByVal IdResumoEletronicoCartaoEDI As Integer, Optional ByVal IcConsultaRegistroEspecifico As Boolean = False) As DbDataReader Implements IArquivoEDIDAL._obterExtratoEletronicoVendaCartaoEDI
		Dim strSQL As String = ArquivoEDIDALSQL._obterBDEe38ExtratoEletronicoVendaCartaoEDISQLSelect(CdCgcCpf, IdResumoEletronicoCartaoEDI, IcConsultaRegistroEspecifico)
		Dim comando As New SqlCommand(strSQL, BDados.Conexao)
		With comando
			.Parameters.Add("@CdCgcCpf", SqlDbType.VarChar)
			.Parameters("@CdCgcCpf").Value = CdCgcCpf
		End With
		With comando
			.Parameters.Add("@IdResumoEletronicoCartaoEDI", SqlDbType.Int)
			.Parameters("@IdResumoEletronicoCartaoEDI").Value = IdResumoEletronicoCartaoEDI
		End With
		Try
			Return comando.ExecuteReader()
		Catch sqlEx As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, sqlEx), sqlEx)
		Catch Ex As Exception
			Throw Ex
		End Try
	End Function

	''' <summary>
	''' This variant has no specific-record flag. The builder receives just the two values, and both
	''' are always bound.
	''' </summary>
	Private Function _obterExtratoEletronicoVendaCartaoEDIDepoisDaPesquisa(ByRef BDados As BancoDeDados, ByVal CdCgcCpf As String, ByVal IdResumoEletronicoCartaoEDI As Integer) As DbDataReader Implements IArquivoEDIDAL._obterExtratoEletronicoVendaCartaoEDIDepoisDaPesquisa
		Dim strSQL As String = ArquivoEDIDALSQL._obterBDEe38ExtratoEletronicoVendaCartaoEDIDepoisDaPesquisaSQLSelect(CdCgcCpf, IdResumoEletronicoCartaoEDI)
		Dim comando As New SqlCommand(strSQL, BDados.Conexao)
		With comando
			.Parameters.Add("@CdCgcCpf", SqlDbType.VarChar)
			.Parameters("@CdCgcCpf").Value = CdCgcCpf
		End With
		With comando
			.Parameters.Add("@IdResumoEletronicoCartaoEDI", SqlDbType.Int)
			.Parameters("@IdResumoEletronicoCartaoEDI").Value = IdResumoEletronicoCartaoEDI
		End With
		Try
			Return comando.ExecuteReader()
		Catch sqlEx As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, sqlEx), sqlEx)
		Catch Ex As Exception
			Throw Ex
		End Try
	End Function

	''' <summary>
	''' Returns a reader from _obterBDEe38AjusteEDISQLSelect. All four keys are bound
	''' unconditionally, so 0 is sent as a real value here, unlike the default-means-absent filters
	''' of _consultar.
	''' </summary>
	Private Function _obterAjusteEDI(ByRef BDados As BancoDeDados, ByVal IdAdministradoraCartao As Integer, ByVal NoEstabelecimento As Integer, ByVal IdArquivoEDI As Integer, ByVal IdResumoDeVenda As Integer) As DbDataReader Implements IArquivoEDIDAL._obterAjusteEDI
		Dim strSQL As String = ArquivoEDIDALSQL._obterBDEe38AjusteEDISQLSelect(IdAdministradoraCartao, NoEstabelecimento, IdArquivoEDI, IdResumoDeVenda)
		Dim comando As New SqlCommand(strSQL, BDados.Conexao)
		With comando
			.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
			.Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
		End With
		With comando
			.Parameters.Add("@NoEstabelecimento", SqlDbType.Int)
			.Parameters("@NoEstabelecimento").Value = NoEstabelecimento
		End With
		With comando
			.Parameters.Add("@IdArquivoEDI", SqlDbType.Int)
			.Parameters("@IdArquivoEDI").Value = IdArquivoEDI
		End With
		With comando
			.Parameters.Add("@IdResumoDeVenda", SqlDbType.Int)
			.Parameters("@IdResumoDeVenda").Value = IdResumoDeVenda
		End With
		Try
			Return comando.ExecuteReader()
		Catch sqlEx As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, sqlEx), sqlEx)
		Catch Ex As Exception
			Throw Ex
		End Try
	End Function

	''' <summary>
	''' Runs the purge text from _excluirRegistrosComMaisDe180DiasSQL with no parameters.
	''' </summary>
	Private Sub _excluirRegistrosComMaisDe180Dias(ByRef BDados As BancoDeDados) Implements IArquivoEDIDAL._excluirRegistrosComMaisDe180Dias
		Dim strSql As String = ArquivoEDIDALSQL._excluirRegistrosComMaisDe180DiasSQL()
		Dim cmd As New SqlCommand(strSql, BDados.Conexao)
		Try
			' 180 seconds replaces SqlClient's 30-second default and gives the bulk delete more
			' time. If it still runs over, the timeout SqlException is wrapped like any other.
			cmd.CommandTimeout = 180
			cmd.ExecuteNonQuery()
		Catch sqlEx As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
		Catch Ex As Exception
			Throw Ex
		End Try
	End Sub

#End Region

#Region "Métodos Privados"

	''' <summary>
	''' Builds the insert command with all 20 parameters declared but no values; _incluir fills them
	''' by name. The connection is typed DbConnection but SqlCommand needs a SqlConnection, so
	''' anything else fails at the implicit conversion with InvalidCastException.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
		Dim strSQL As String = ArquivoEDIDALSQL._consultarSQLInsert()
		Dim cmd As New SqlCommand(strSQL, conexao)

		With cmd
			' Each Add supplies a type, a size and a source column. The source column matters only
			' when a data adapter uses the command, and the size is ignored for fixed-length types
			' such as Int and DateTime. The VarChar sizes 20, 255 and 30 cap the length of the
			' string values sent.
			.Parameters.Add("@DsCodigoEstabelecimento", SqlDbType.VarChar, 20, "DsCodigoEstabelecimento")
			.Parameters.Add("@DsUsoAdministradoraCartao", SqlDbType.VarChar, 255, "DsUsoAdministradoraCartao")
			.Parameters.Add("@DtEmissao", SqlDbType.DateTime, 10, "DtEmissao")
			.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
			.Parameters.Add("@IdArquivoEDI", SqlDbType.Int, 10, "IdArquivoEDI")
			.Parameters.Add("@NmEmpresa", SqlDbType.VarChar, 30, "NmEmpresa")
			.Parameters.Add("@NoEstabelecimento", SqlDbType.Int, 10, "NoEstabelecimento")
			.Parameters.Add("@NoSequenciaArquivo", SqlDbType.Int, 10, "NoSequenciaArquivo")
			.Parameters.Add("@NoTipoArquivoEDI", SqlDbType.Int, 10, "NoTipoArquivoEDI")
			.Parameters.Add("@NoTipoMovimento", SqlDbType.Int, 10, "NoTipoMovimento")
			.Parameters.Add("@QtComprovanteVendaAcatado", SqlDbType.Int, 10, "QtComprovanteVendaAcatado")
			.Parameters.Add("@QtComprovanteVendaRejeitado", SqlDbType.Int, 10, "QtComprovanteVendaRejeitado")
			.Parameters.Add("@QtRegistros", SqlDbType.Int, 10, "QtRegistros")
			.Parameters.Add("@VlTotalBruto", SqlDbType.Decimal, 15, "VlTotalBruto")
			' @VlTotalDesconto is declared Int, while the other value totals are Decimal. The
			' update helper mirrors this list, so a change to one list belongs in the other.
			.Parameters.Add("@VlTotalDesconto", SqlDbType.Int, 10, "VlTotalDesconto")
			.Parameters.Add("@VlTotalGorjeta", SqlDbType.Decimal, 15, "VlTotalGorjeta")
			.Parameters.Add("@VlTotalLiquido", SqlDbType.Decimal, 15, "VlTotalLiquido")
			.Parameters.Add("@VlTotalParceladoSemJuros", SqlDbType.Decimal, 15, "VlTotalParceladoSemJuros")
			.Parameters.Add("@VlTotalRejeitado", SqlDbType.Decimal, 15, "VlTotalRejeitado")
			.Parameters.Add("@VlTotalRotativo", SqlDbType.Decimal, 15, "VlTotalRotativo")
		End With

		Return cmd
	End Function

	''' <summary>
	''' Declares the same 20 parameters as _consultarComandoIncluir, over the update text; _alterar
	''' fills them by name.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
		Dim strSQL As String = ArquivoEDIDALSQL._consultarSQLUpdate()
		Dim cmd As New SqlCommand(strSQL, conexao)

		With cmd
			.Parameters.Add("@DsCodigoEstabelecimento", SqlDbType.VarChar, 20, "DsCodigoEstabelecimento")
			.Parameters.Add("@DsUsoAdministradoraCartao", SqlDbType.VarChar, 255, "DsUsoAdministradoraCartao")
			.Parameters.Add("@DtEmissao", SqlDbType.DateTime, 10, "DtEmissao")
			.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
			.Parameters.Add("@IdArquivoEDI", SqlDbType.Int, 10, "IdArquivoEDI")
			.Parameters.Add("@NmEmpresa", SqlDbType.VarChar, 30, "NmEmpresa")
			.Parameters.Add("@NoEstabelecimento", SqlDbType.Int, 10, "NoEstabelecimento")
			.Parameters.Add("@NoSequenciaArquivo", SqlDbType.Int, 10, "NoSequenciaArquivo")
			.Parameters.Add("@NoTipoArquivoEDI", SqlDbType.Int, 10, "NoTipoArquivoEDI")
			.Parameters.Add("@NoTipoMovimento", SqlDbType.Int, 10, "NoTipoMovimento")
			.Parameters.Add("@QtComprovanteVendaAcatado", SqlDbType.Int, 10, "QtComprovanteVendaAcatado")
			.Parameters.Add("@QtComprovanteVendaRejeitado", SqlDbType.Int, 10, "QtComprovanteVendaRejeitado")
			.Parameters.Add("@QtRegistros", SqlDbType.Int, 10, "QtRegistros")
			.Parameters.Add("@VlTotalBruto", SqlDbType.Decimal, 15, "VlTotalBruto")
			.Parameters.Add("@VlTotalDesconto", SqlDbType.Int, 10, "VlTotalDesconto")
			.Parameters.Add("@VlTotalGorjeta", SqlDbType.Decimal, 15, "VlTotalGorjeta")
			.Parameters.Add("@VlTotalLiquido", SqlDbType.Decimal, 15, "VlTotalLiquido")
			.Parameters.Add("@VlTotalParceladoSemJuros", SqlDbType.Decimal, 15, "VlTotalParceladoSemJuros")
			.Parameters.Add("@VlTotalRejeitado", SqlDbType.Decimal, 15, "VlTotalRejeitado")
			.Parameters.Add("@VlTotalRotativo", SqlDbType.Decimal, 15, "VlTotalRotativo")
		End With
		Return cmd
	End Function

	''' <summary>
	''' Wraps the delete text with no parameters; _excluir runs it as it stands.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection) As DbCommand
		Dim strSQL As String = ArquivoEDIDALSQL._consultarSQLDelete()
		Dim cmd As New SqlCommand(strSQL, conexao)
		Return cmd
	End Function

	Private Function _obterSQLSelectValidacoesCriticas(ByRef conexao As DbConnection) As DbCommand
		Dim strSQL As String = ArquivoEDIDALSQL._obterSQLSelectValidacoesCriticas()
		Dim cmd As New SqlCommand(strSQL, conexao)
		With cmd
			.Parameters.Add("@IdArquivoEDI", SqlDbType.BigInt, 15, "IdArquivoEDI")
		End With
		Return cmd
	End Function

	''' <summary>
	''' Declares the same single BigInt parameter as the validation helper, over the text from
	''' _obterSQLInsertComprovantesGeradosDeVendas. _gerarComprovantesGeradosDeVendas sets its value
	''' and executes the command.
	''' </summary>
	Private Function _obterSQLInsertComprovantesGeradosDeVendas(ByRef conexao As DbConnection) As DbCommand
		Dim strSQL As String = ArquivoEDIDALSQL._obterSQLInsertComprovantesGeradosDeVendas()
		Dim cmd As New SqlCommand(strSQL, conexao)
		With cmd
			.Parameters.Add("@IdArquivoEDI", SqlDbType.BigInt, 15, "IdArquivoEDI")
		End With
		Return cmd
	End Function

#End Region

End Class
