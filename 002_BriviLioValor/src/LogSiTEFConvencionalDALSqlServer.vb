' Reads, inserts, updates and deletes log rows for conventional SiTef transactions in SQL Server,
' using SqlCommand objects bound to the connection held in a BancoDeDados. The read methods take
' their SQL text from LogSiTefConvencionalDALSQL and add an Int parameter for each key that is
' nonzero. They then return an open reader, a Boolean or an Integer. The write methods take a
' command pre-built by one of the three private factories at the end of the class, fill its
' declared parameters from a LogSiTefConvencionalBO or from the keys, and execute it. Each
' interface method wraps a SqlException in ExecuteSqlException, and the connection must already be
' an open SqlConnection, because every command is cast to it and executed without opening it.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Implements ILogSiTefConvencionalDAL with Private members, so callers reach them only through an
''' ILogSiTefConvencionalDAL reference and never through this class type. The class holds no fields,
''' so calls share no state beyond the connection passed in.
''' </summary>
Public Class LogSiTefConvencionalDALSqlServer
	Implements ILogSiTefConvencionalDAL

	''' <summary>
	''' Returns an open DbDataReader over the rows selected by the SQL that _consultarSQLSelect
	''' builds for the two filters. Both filters are Integers that default to Nothing, which for
	''' Integer means 0, so omitting a filter and passing 0 behave the same. The caller owns the
	''' reader and must close it. While it is open, the same connection cannot run another command
	''' unless multiple active result sets are enabled on it.
	''' </summary>
	Private Function ILogSiTEFConvencionalDAL_Consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = Nothing, Optional NoLogSitefConvencional As Integer = Nothing) As System.Data.Common.DbDataReader Implements ILogSiTefConvencionalDAL._consultar

		' The same two values go to the SQL builder and to the checks below. The returned text and
		' the parameters added must therefore agree: if the text names @CdPessoaUsuaria or
		' @NoLogSitefConvencional and no such parameter is added, SQL Server rejects the command
		' as using an undeclared variable.
		Dim strSQLSelect As String = LogSiTefConvencionalDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoLogSitefConvencional)
		' CType throws InvalidCastException if Conexao is not a SqlConnection. The connection is
		' used as it stands, so it must already be open before ExecuteReader runs.
		Dim cmm As New SqlCommand(strSQLSelect, CType(BDados.Conexao, SqlConnection))
	
		' Comparing an Integer with Nothing compares it with 0, so a key of 0 adds no parameter.
		' Example: CdPessoaUsuaria = 0 and NoLogSitefConvencional = 7 adds only
		' @NoLogSitefConvencional, with value 7.
		If CdPessoaUsuaria <> Nothing Then
			With cmm
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		' The second key follows the same zero rule. The read-side names have no underscore,
		' unlike the @Cd_PessoaUsuaria and @No_LogSitefConvencional used by the insert, update and
		' delete commands, so each name must match the SQL text it is used with.
		If NoLogSitefConvencional <> Nothing Then
			With cmm
				.Parameters.Add("@NoLogSitefConvencional", SqlDbType.Int)
				.Parameters.Item("@NoLogSitefConvencional").Value = NoLogSitefConvencional
			End With
		End If
	   
		' Only execution sits inside the Try, so errors raised while the parameters are built are
		' not wrapped with the command details.
		Try
			' The reader is returned still open and still tied to cmm and the connection. Closing
			' it is the caller's job.
			Return cmm.ExecuteReader
		Catch ex As SqlException
			' The new ExecuteSqlException carries a message built by ParaString.MergeSqlEParametro
			' from the failing command and the SqlException. It keeps the SqlException as its
			' inner exception, so callers can still read the server error numbers.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
		Catch ex As Exception
			' Failures that are not SQL errors, such as InvalidOperationException for a closed
			' connection, propagate with their original type.
			Throw ex
		End Try

	End Function

	''' <summary>
	''' Follows the same flow as Consultar but uses the SQL from _obterSQLSelect, and the signature
	''' requires both keys. A key of 0 still adds no parameter, so the builder and this method must
	''' treat 0 the same way. The caller reads whatever rows come back from the open reader and must
	''' close it.
	''' </summary>
	Private Function ILogSiTEFConvencionalDAL_Obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogSitefConvencional As Integer) As System.Data.Common.DbDataReader Implements ILogSiTefConvencionalDAL._obter

		' Both keys go to the builder, as in Consultar, so the text and the parameters added below
		' stay consistent.
		Dim strSQLSelect As String = LogSiTefConvencionalDALSQL._obterSQLSelect(CdPessoaUsuaria, NoLogSitefConvencional)
		Dim cmm As New SqlCommand(strSQLSelect, CType(BDados.Conexao, SqlConnection))
	
		' Zero rule again: CdPessoaUsuaria = 0 leaves @CdPessoaUsuaria undeclared, so the SQL text
		' must not reference it in that case.
		If CdPessoaUsuaria <> Nothing Then
			With cmm
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If NoLogSitefConvencional <> Nothing Then
			With cmm
				.Parameters.Add("@NoLogSitefConvencional", SqlDbType.Int)
				.Parameters.Item("@NoLogSitefConvencional").Value = NoLogSitefConvencional
			End With
		End If
	   
		' Errors are handled as in Consultar: only SqlException is wrapped, and the returned
		' reader stays open for the caller.
		Try
			Return cmm.ExecuteReader
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' Inserts one log row built from the business object. The insert command comes with its
	''' parameters declared but empty, and each one is filled from the object's matching property.
	''' This method generates no key values; it stores whatever keys the object holds. It returns
	''' nothing, and the affected-row count from ExecuteNonQuery is discarded.
	''' </summary>
	Private Sub ILogSiTEFConvencionalDAL_Incluir(ByRef BDados As BancoDeDados, ByRef LogSiTefConvencionalBO As LogSiTefConvencionalBO) Implements ILogSiTefConvencionalDAL._incluir

		' Parameters.Item looks parameters up by name and throws IndexOutOfRangeException for a
		' name the factory did not declare. Every name used below must therefore match
		' _consultarComandoIncluir exactly.
		Dim Cmm As Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
		' Each field below follows one of three rules: text fields send an empty string for
		' Nothing, other fields send DBNull only when they hold DBNull, and the three integer keys
		' send NULL for 0.
		With LogSiTefConvencionalBO

			' Text rule: the value is converted to String, and if that gives Nothing an empty
			' string is sent instead. A missing text value is therefore stored as '' and not as
			' NULL. Example: C000Header = Nothing stores ''.
			If Not CType(.C000Header, String) Is Nothing Then
				Cmm.Parameters.Item("@C000_Header").Value = .C000Header
			Else
				' VB is case-insensitive, so the lowercase value here sets the same Value
				' property.
				Cmm.Parameters.Item("@C000_Header").value = String.Empty
			End If
			' DBNull rule: NULL is sent only when the property itself holds DBNull.Value.
			' IsDBNull(Nothing) is False, so a property holding Nothing is assigned as Nothing and
			' is not converted to DBNull here.
			If Not IsDBNull(.C001Identificacao) Then
				Cmm.Parameters.Item("@C001_Identificacao").Value = .C001Identificacao
			Else
				' System.Convert.DBNull is the same object as DBNull.Value, so the column receives
				' SQL NULL.
				Cmm.Parameters.Item("@C001_Identificacao").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C002RegistroFiscalVinculado) Then
				Cmm.Parameters.Item("@C002_RegistroFiscalVinculado").Value = .C002RegistroFiscalVinculado
			Else
				Cmm.Parameters.Item("@C002_RegistroFiscalVinculado").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C003Valor) Then
				Cmm.Parameters.Item("@C003_Valor").Value = .C003Valor
			Else
				Cmm.Parameters.Item("@C003_Valor").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C004Moeda) Then
				Cmm.Parameters.Item("@C004_Moeda").Value = .C004Moeda
			Else
				Cmm.Parameters.Item("@C004_Moeda").value = System.Convert.DBNull
			End If
			' Text rule again. The value stays a String, and VarChar size 30 in the factory caps
			' what is transmitted.
			If Not CType(.C005Cmc7, String) Is Nothing Then
				Cmm.Parameters.Item("@C005_Cmc7").Value = .C005Cmc7
			Else
				Cmm.Parameters.Item("@C005_Cmc7").value = String.Empty
			End If
			If Not CType(.C006TipoPessoa, String) Is Nothing Then
				Cmm.Parameters.Item("@C006_TipoPessoa").Value = .C006TipoPessoa
			Else
				Cmm.Parameters.Item("@C006_TipoPessoa").value = String.Empty
			End If
			If Not CType(.C007DocumentoPessoa, String) Is Nothing Then
				Cmm.Parameters.Item("@C007_DocumentoPessoa").Value = .C007DocumentoPessoa
			Else
				Cmm.Parameters.Item("@C007_DocumentoPessoa").value = String.Empty
			End If
			If Not CType(.C008DataDoCheque, String) Is Nothing Then
				Cmm.Parameters.Item("@C008_DataDoCheque").Value = .C008DataDoCheque
			Else
				Cmm.Parameters.Item("@C008_DataDoCheque").value = String.Empty
			End If
			If Not CType(.C009StatusTransacao, String) Is Nothing Then
				Cmm.Parameters.Item("@C009_StatusTransacao").Value = .C009StatusTransacao
			Else
				Cmm.Parameters.Item("@C009_StatusTransacao").value = String.Empty
			End If
			' DBNull rule again, although the factory declares this parameter as Int; the assigned
			' value must convert to an integer or execution fails.
			If Not IsDBNull(.C010BinCartao) Then
				Cmm.Parameters.Item("@C010_BinCartao").Value = .C010BinCartao
			Else
				Cmm.Parameters.Item("@C010_BinCartao").value = System.Convert.DBNull
			End If
			' Text rule; the factory limits this parameter to 5 characters.
			If Not CType(.C010CodBandeira, String) Is Nothing Then
				Cmm.Parameters.Item("@C010_CodBandeira").Value = .C010CodBandeira
			Else
				Cmm.Parameters.Item("@C010_CodBandeira").value = String.Empty
			End If
			If Not CType(.C010CodRedeAutorizadora, String) Is Nothing Then
				Cmm.Parameters.Item("@C010_CodRedeAutorizadora").Value = .C010CodRedeAutorizadora
			Else
				Cmm.Parameters.Item("@C010_CodRedeAutorizadora").value = String.Empty
			End If
			If Not CType(.C010Rede, String) Is Nothing Then
				Cmm.Parameters.Item("@C010_Rede").Value = .C010Rede
			Else
				Cmm.Parameters.Item("@C010_Rede").value = String.Empty
			End If
			If Not IsDBNull(.C011TipoTransacao) Then
				Cmm.Parameters.Item("@C011_TipoTransacao").Value = .C011TipoTransacao
			Else
				Cmm.Parameters.Item("@C011_TipoTransacao").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C012NumeroTransacao) Then
				Cmm.Parameters.Item("@C012_NumeroTransacao").Value = .C012NumeroTransacao
			Else
				Cmm.Parameters.Item("@C012_NumeroTransacao").value = System.Convert.DBNull
			End If
			If Not CType(.C013CodigoAutorizacao, String) Is Nothing Then
				Cmm.Parameters.Item("@C013_CodigoAutorizacao").Value = .C013CodigoAutorizacao
			Else
				Cmm.Parameters.Item("@C013_CodigoAutorizacao").value = String.Empty
			End If
			If Not CType(.C015DataTransacaoHost, String) Is Nothing Then
				Cmm.Parameters.Item("@C015_DataTransacaoHost").Value = .C015DataTransacaoHost
			Else
				Cmm.Parameters.Item("@C015_DataTransacaoHost").value = String.Empty
			End If
			If Not IsDBNull(.C017TipoParcelamento) Then
				Cmm.Parameters.Item("@C017_TipoParcelamento").Value = .C017TipoParcelamento
			Else
				Cmm.Parameters.Item("@C017_TipoParcelamento").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C018QuantidadeParcelas) Then
				Cmm.Parameters.Item("@C018_QuantidadeParcelas").Value = .C018QuantidadeParcelas
			Else
				Cmm.Parameters.Item("@C018_QuantidadeParcelas").value = System.Convert.DBNull
			End If
			If Not CType(.C019DataParcelaTransacao, String) Is Nothing Then
				Cmm.Parameters.Item("@C019_DataParcelaTransacao").Value = .C019DataParcelaTransacao
			Else
				Cmm.Parameters.Item("@C019_DataParcelaTransacao").value = String.Empty
			End If
			If Not CType(.C020ValorParcela, String) Is Nothing Then
				Cmm.Parameters.Item("@C020_ValorParcela").Value = .C020ValorParcela
			Else
				Cmm.Parameters.Item("@C020_ValorParcela").value = String.Empty
			End If
			If Not CType(.C022DataTransacao, String) Is Nothing Then
				Cmm.Parameters.Item("@C022_DataTransacao").Value = .C022DataTransacao
			Else
				Cmm.Parameters.Item("@C022_DataTransacao").value = String.Empty
			End If
			If Not CType(.C023HoraTransacao, String) Is Nothing Then
				Cmm.Parameters.Item("@C023_HoraTransacao").Value = .C023HoraTransacao
			Else
				Cmm.Parameters.Item("@C023_HoraTransacao").value = String.Empty
			End If
			If Not CType(.C025NumeroTransacaoCancelada, String) Is Nothing Then
				Cmm.Parameters.Item("@C025_NumeroTransacaoCancelada").Value = .C025NumeroTransacaoCancelada
			Else
				Cmm.Parameters.Item("@C025_NumeroTransacaoCancelada").value = String.Empty
			End If
			If Not CType(.C026DataHoraTransacaoCancelada, String) Is Nothing Then
				Cmm.Parameters.Item("@C026_DataHoraTransacaoCancelada").Value = .C026DataHoraTransacaoCancelada
			Else
				Cmm.Parameters.Item("@C026_DataHoraTransacaoCancelada").value = String.Empty
			End If
			If Not CType(.C027Finalizacao, String) Is Nothing Then
				Cmm.Parameters.Item("@C027_Finalizacao").Value = .C027Finalizacao
			Else
				Cmm.Parameters.Item("@C027_Finalizacao").value = String.Empty
			End If
			If Not CType(.C030TextoEspecialOperador, String) Is Nothing Then
				Cmm.Parameters.Item("@C030_TextoEspecialOperador").Value = .C030TextoEspecialOperador
			Else
				Cmm.Parameters.Item("@C030_TextoEspecialOperador").value = String.Empty
			End If
			If Not CType(.C032Autenticacao, String) Is Nothing Then
				Cmm.Parameters.Item("@C032_Autenticacao").Value = .C032Autenticacao
			Else
				Cmm.Parameters.Item("@C032_Autenticacao").value = String.Empty
			End If
			If Not CType(.C033Banco, String) Is Nothing Then
				Cmm.Parameters.Item("@C033_Banco").Value = .C033Banco
			Else
				Cmm.Parameters.Item("@C033_Banco").value = String.Empty
			End If
			If Not IsDBNull(.C034Agencia) Then
				Cmm.Parameters.Item("@C034_Agencia").Value = .C034Agencia
			Else
				Cmm.Parameters.Item("@C034_Agencia").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C035AgenciaDC) Then
				Cmm.Parameters.Item("@C035_AgenciaDC").Value = .C035AgenciaDC
			Else
				Cmm.Parameters.Item("@C035_AgenciaDC").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C036ContaCorrente) Then
				Cmm.Parameters.Item("@C036_ContaCorrente").Value = .C036ContaCorrente
			Else
				Cmm.Parameters.Item("@C036_ContaCorrente").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C037ContaCorrenteDC) Then
				Cmm.Parameters.Item("@C037_ContaCorrenteDC").Value = .C037ContaCorrenteDC
			Else
				Cmm.Parameters.Item("@C037_ContaCorrenteDC").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C038NumeroDoCheque) Then
				Cmm.Parameters.Item("@C038_NumeroDoCheque").Value = .C038NumeroDoCheque
			Else
				Cmm.Parameters.Item("@C038_NumeroDoCheque").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C039NumeroDoChequeDC) Then
				Cmm.Parameters.Item("@C039_NumeroDoChequeDC").Value = .C039NumeroDoChequeDC
			Else
				Cmm.Parameters.Item("@C039_NumeroDoChequeDC").value = System.Convert.DBNull
			End If
			If Not CType(.C040DataExpiraPreAutorizacao, String) Is Nothing Then
				Cmm.Parameters.Item("@C040_DataExpiraPreAutorizacao").Value = .C040DataExpiraPreAutorizacao
			Else
				Cmm.Parameters.Item("@C040_DataExpiraPreAutorizacao").value = String.Empty
			End If
			If Not CType(.C042CodCompensacao, String) Is Nothing Then
				Cmm.Parameters.Item("@C042_CodCompensacao").Value = .C042CodCompensacao
			Else
				Cmm.Parameters.Item("@C042_CodCompensacao").value = String.Empty
			End If
			If Not IsDBNull(.C043NumeroTransacaoSitef) Then
				Cmm.Parameters.Item("@C043_NumeroTransacaoSitef").Value = .C043NumeroTransacaoSitef
			Else
				Cmm.Parameters.Item("@C043_NumeroTransacaoSitef").value = System.Convert.DBNull
			End If
			If Not CType(.C047CodResposta, String) Is Nothing Then
				Cmm.Parameters.Item("@C047_CodResposta").Value = .C047CodResposta
			Else
				Cmm.Parameters.Item("@C047_CodResposta").value = String.Empty
			End If
			If Not CType(.C051CodRespostaExtendido, String) Is Nothing Then
				Cmm.Parameters.Item("@C051_CodRespostaExtendido").Value = .C051CodRespostaExtendido
			Else
				Cmm.Parameters.Item("@C051_CodRespostaExtendido").value = String.Empty
			End If
			If Not IsDBNull(.C150CodEstabelecimento) Then
				Cmm.Parameters.Item("@C150_CodEstabelecimento").Value = .C150CodEstabelecimento
			Else
				Cmm.Parameters.Item("@C150_CodEstabelecimento").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C170NumeroTransacaoHost) Then
				Cmm.Parameters.Item("@C170_NumeroTransacaoHost").Value = .C170NumeroTransacaoHost
			Else
				Cmm.Parameters.Item("@C170_NumeroTransacaoHost").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C171NumeroTransacaoSitef) Then
				Cmm.Parameters.Item("@C171_NumeroTransacaoSitef").Value = .C171NumeroTransacaoSitef
			Else
				Cmm.Parameters.Item("@C171_NumeroTransacaoSitef").value = System.Convert.DBNull
			End If
			If Not CType(.C172CodAutorizacaoHost, String) Is Nothing Then
				Cmm.Parameters.Item("@C172_CodAutorizacaoHost").Value = .C172CodAutorizacaoHost
			Else
				Cmm.Parameters.Item("@C172_CodAutorizacaoHost").value = String.Empty
			End If
			If Not CType(.C173NomeProdutoRede, String) Is Nothing Then
				Cmm.Parameters.Item("@C173_NomeProdutoRede").Value = .C173NomeProdutoRede
			Else
				Cmm.Parameters.Item("@C173_NomeProdutoRede").value = String.Empty
			End If
			If Not CType(.C174CodRedeAutorizadora, String) Is Nothing Then
				Cmm.Parameters.Item("@C174_CodRedeAutorizadora").Value = .C174CodRedeAutorizadora
			Else
				Cmm.Parameters.Item("@C174_CodRedeAutorizadora").value = String.Empty
			End If
			If Not CType(.C204DataEmissaoCupom, String) Is Nothing Then
				Cmm.Parameters.Item("@C204_DataEmissaoCupom").Value = .C204DataEmissaoCupom
			Else
				Cmm.Parameters.Item("@C204_DataEmissaoCupom").value = String.Empty
			End If
			If Not IsDBNull(.C204NumeroCupom) Then
				Cmm.Parameters.Item("@C204_NumeroCupom").Value = .C204NumeroCupom
			Else
				Cmm.Parameters.Item("@C204_NumeroCupom").value = System.Convert.DBNull
			End If
			If Not CType(.C210HoraCupomFiscal, String) Is Nothing Then
				Cmm.Parameters.Item("@C210_HoraCupomFiscal").Value = .C210HoraCupomFiscal
			Else
				Cmm.Parameters.Item("@C210_HoraCupomFiscal").value = String.Empty
			End If
			If Not IsDBNull(.C250CodProduto) Then
				Cmm.Parameters.Item("@C250_CodProduto").Value = .C250CodProduto
			Else
				Cmm.Parameters.Item("@C250_CodProduto").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C250LitrosCombustivel) Then
				Cmm.Parameters.Item("@C250_LitrosCombustivel").Value = .C250LitrosCombustivel
			Else
				Cmm.Parameters.Item("@C250_LitrosCombustivel").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C250MatriculaMotorista) Then
				Cmm.Parameters.Item("@C250_MatriculaMotorista").Value = .C250MatriculaMotorista
			Else
				Cmm.Parameters.Item("@C250_MatriculaMotorista").value = System.Convert.DBNull
			End If
			If Not CType(.C250Placa, String) Is Nothing Then
				Cmm.Parameters.Item("@C250_Placa").Value = .C250Placa
			Else
				Cmm.Parameters.Item("@C250_Placa").value = String.Empty
			End If
			If Not IsDBNull(.C250Quilometragem) Then
				Cmm.Parameters.Item("@C250_Quilometragem").Value = .C250Quilometragem
			Else
				Cmm.Parameters.Item("@C250_Quilometragem").value = System.Convert.DBNull
			End If
			If Not CType(.C400ChaveDeAcesso, String) Is Nothing Then
				Cmm.Parameters.Item("@C400_ChaveDeAcesso").Value = .C400ChaveDeAcesso
			Else
				Cmm.Parameters.Item("@C400_ChaveDeAcesso").value = String.Empty
			End If
			If Not IsDBNull(.C806IcPermiteParcelamento) Then
				Cmm.Parameters.Item("@C806_IcPermiteParcelamento").Value = .C806IcPermiteParcelamento
			Else
				Cmm.Parameters.Item("@C806_IcPermiteParcelamento").value = System.Convert.DBNull
			End If
			' Key rule: the property is compared with Nothing, which for a numeric property means
			' 0, and 0 is sent as NULL. Example: CdPessoaUsuaria = 0 stores NULL, and 15 stores
			' 15.
			If .CdPessoaUsuaria <> Nothing Then
				Cmm.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				Cmm.Parameters.Item("@Cd_PessoaUsuaria").value = System.Convert.DBNull
			End If
			' DBNull rule for the Bit column. Only a DBNull value becomes NULL.
			If Not IsDBNull(.IcSincronizado) Then
				Cmm.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				Cmm.Parameters.Item("@Ic_Sincronizado").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.NoBDFezAtualizacao) Then
				Cmm.Parameters.Item("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
			Else
				Cmm.Parameters.Item("@No_BDFezAtualizacao").value = System.Convert.DBNull
			End If
			' Key rule: a log number of 0 is stored as NULL, so a row inserted with 0 cannot later
			' be matched by the read methods, which skip a 0 key entirely.
			If .NoLogSitefConvencional <> Nothing Then
				Cmm.Parameters.Item("@No_LogSitefConvencional").Value = .NoLogSitefConvencional
			Else
				Cmm.Parameters.Item("@No_LogSitefConvencional").value = System.Convert.DBNull
			End If
			' Key rule applied to the TEF transaction number as well: 0 becomes NULL.
			If .NoTransacaoTEF <> Nothing Then
				Cmm.Parameters.Item("@No_TransacaoTEF").Value = .NoTransacaoTEF
			Else
				Cmm.Parameters.Item("@No_TransacaoTEF").value = System.Convert.DBNull
			End If
		End With

		' Runs only after every value has been set. A server-side failure, such as a constraint
		' violation, surfaces as ExecuteSqlException with the command details.
		Try
			Cmm.ExecuteNonQuery()
		Catch ex As SqlException
			' The command and its parameter values go to MergeSqlEParametro, so the exception
			' message reflects the exact values that were sent.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmm, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	''' <summary>
	''' Updates a log row with the same value mapping as Incluir, applied to the command from
	''' _consultarComandoAtualizar. The two key parameters are filled from the object in the same
	''' way as the data columns. A change to how a field is mapped in one method needs the same
	''' change in the other, so inserted and updated rows store '' and NULL alike.
	''' </summary>
	Private Sub ILogSiTEFConvencionalDAL_Alterar(ByRef BDados As BancoDeDados, ByRef LogSiTefConvencionalBO As LogSiTefConvencionalBO) Implements ILogSiTefConvencionalDAL._alterar

		' The update factory declares the same parameter names as the insert factory, so every
		' Parameters.Item lookup below resolves.
		Dim Cmm As Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
		With LogSiTefConvencionalBO

			' Text rule: Nothing becomes '', so an update overwrites an existing value with ''
			' rather than leaving it untouched.
			If Not CType(.C000Header, String) Is Nothing Then
				Cmm.Parameters.Item("@C000_Header").Value = .C000Header
			Else
				Cmm.Parameters.Item("@C000_Header").value = String.Empty
			End If
			' DBNull rule: a property holding DBNull.Value sets the column to NULL in the updated
			' row.
			If Not IsDBNull(.C001Identificacao) Then
				Cmm.Parameters.Item("@C001_Identificacao").Value = .C001Identificacao
			Else
				Cmm.Parameters.Item("@C001_Identificacao").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C002RegistroFiscalVinculado) Then
				Cmm.Parameters.Item("@C002_RegistroFiscalVinculado").Value = .C002RegistroFiscalVinculado
			Else
				Cmm.Parameters.Item("@C002_RegistroFiscalVinculado").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C003Valor) Then
				Cmm.Parameters.Item("@C003_Valor").Value = .C003Valor
			Else
				Cmm.Parameters.Item("@C003_Valor").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C004Moeda) Then
				Cmm.Parameters.Item("@C004_Moeda").Value = .C004Moeda
			Else
				Cmm.Parameters.Item("@C004_Moeda").value = System.Convert.DBNull
			End If
			If Not CType(.C005Cmc7, String) Is Nothing Then
				Cmm.Parameters.Item("@C005_Cmc7").Value = .C005Cmc7
			Else
				Cmm.Parameters.Item("@C005_Cmc7").value = String.Empty
			End If
			If Not CType(.C006TipoPessoa, String) Is Nothing Then
				Cmm.Parameters.Item("@C006_TipoPessoa").Value = .C006TipoPessoa
			Else
				Cmm.Parameters.Item("@C006_TipoPessoa").value = String.Empty
			End If
			If Not CType(.C007DocumentoPessoa, String) Is Nothing Then
				Cmm.Parameters.Item("@C007_DocumentoPessoa").Value = .C007DocumentoPessoa
			Else
				Cmm.Parameters.Item("@C007_DocumentoPessoa").value = String.Empty
			End If
			If Not CType(.C008DataDoCheque, String) Is Nothing Then
				Cmm.Parameters.Item("@C008_DataDoCheque").Value = .C008DataDoCheque
			Else
				Cmm.Parameters.Item("@C008_DataDoCheque").value = String.Empty
			End If
			If Not CType(.C009StatusTransacao, String) Is Nothing Then
				Cmm.Parameters.Item("@C009_StatusTransacao").Value = .C009StatusTransacao
			Else
				Cmm.Parameters.Item("@C009_StatusTransacao").value = String.Empty
			End If
			If Not IsDBNull(.C010BinCartao) Then
				Cmm.Parameters.Item("@C010_BinCartao").Value = .C010BinCartao
			Else
				Cmm.Parameters.Item("@C010_BinCartao").value = System.Convert.DBNull
			End If
			If Not CType(.C010CodBandeira, String) Is Nothing Then
				Cmm.Parameters.Item("@C010_CodBandeira").Value = .C010CodBandeira
			Else
				Cmm.Parameters.Item("@C010_CodBandeira").value = String.Empty
			End If
			If Not CType(.C010CodRedeAutorizadora, String) Is Nothing Then
				Cmm.Parameters.Item("@C010_CodRedeAutorizadora").Value = .C010CodRedeAutorizadora
			Else
				Cmm.Parameters.Item("@C010_CodRedeAutorizadora").value = String.Empty
			End If
			If Not CType(.C010Rede, String) Is Nothing Then
				Cmm.Parameters.Item("@C010_Rede").Value = .C010Rede
			Else
				Cmm.Parameters.Item("@C010_Rede").value = String.Empty
			End If
			If Not IsDBNull(.C011TipoTransacao) Then
				Cmm.Parameters.Item("@C011_TipoTransacao").Value = .C011TipoTransacao
			Else
				Cmm.Parameters.Item("@C011_TipoTransacao").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C012NumeroTransacao) Then
				Cmm.Parameters.Item("@C012_NumeroTransacao").Value = .C012NumeroTransacao
			Else
				Cmm.Parameters.Item("@C012_NumeroTransacao").value = System.Convert.DBNull
			End If
			If Not CType(.C013CodigoAutorizacao, String) Is Nothing Then
				Cmm.Parameters.Item("@C013_CodigoAutorizacao").Value = .C013CodigoAutorizacao
			Else
				Cmm.Parameters.Item("@C013_CodigoAutorizacao").value = String.Empty
			End If
			If Not CType(.C015DataTransacaoHost, String) Is Nothing Then
				Cmm.Parameters.Item("@C015_DataTransacaoHost").Value = .C015DataTransacaoHost
			Else
				Cmm.Parameters.Item("@C015_DataTransacaoHost").value = String.Empty
			End If
			If Not IsDBNull(.C017TipoParcelamento) Then
				Cmm.Parameters.Item("@C017_TipoParcelamento").Value = .C017TipoParcelamento
			Else
				Cmm.Parameters.Item("@C017_TipoParcelamento").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C018QuantidadeParcelas) Then
				Cmm.Parameters.Item("@C018_QuantidadeParcelas").Value = .C018QuantidadeParcelas
			Else
				Cmm.Parameters.Item("@C018_QuantidadeParcelas").value = System.Convert.DBNull
			End If
			If Not CType(.C019DataParcelaTransacao, String) Is Nothing Then
				Cmm.Parameters.Item("@C019_DataParcelaTransacao").Value = .C019DataParcelaTransacao
			Else
				Cmm.Parameters.Item("@C019_DataParcelaTransacao").value = String.Empty
			End If
			If Not CType(.C020ValorParcela, String) Is Nothing Then
				Cmm.Parameters.Item("@C020_ValorParcela").Value = .C020ValorParcela
			Else
				Cmm.Parameters.Item("@C020_ValorParcela").value = String.Empty
			End If
			If Not CType(.C022DataTransacao, String) Is Nothing Then
				Cmm.Parameters.Item("@C022_DataTransacao").Value = .C022DataTransacao
			Else
				Cmm.Parameters.Item("@C022_DataTransacao").value = String.Empty
			End If
			If Not CType(.C023HoraTransacao, String) Is Nothing Then
				Cmm.Parameters.Item("@C023_HoraTransacao").Value = .C023HoraTransacao
			Else
				Cmm.Parameters.Item("@C023_HoraTransacao").value = String.Empty
			End If
			If Not CType(.C025NumeroTransacaoCancelada, String) Is Nothing Then
				Cmm.Parameters.Item("@C025_NumeroTransacaoCancelada").Value = .C025NumeroTransacaoCancelada
			Else
				Cmm.Parameters.Item("@C025_NumeroTransacaoCancelada").value = String.Empty
			End If
			If Not CType(.C026DataHoraTransacaoCancelada, String) Is Nothing Then
				Cmm.Parameters.Item("@C026_DataHoraTransacaoCancelada").Value = .C026DataHoraTransacaoCancelada
			Else
				Cmm.Parameters.Item("@C026_DataHoraTransacaoCancelada").value = String.Empty
			End If
			If Not CType(.C027Finalizacao, String) Is Nothing Then
				Cmm.Parameters.Item("@C027_Finalizacao").Value = .C027Finalizacao
			Else
				Cmm.Parameters.Item("@C027_Finalizacao").value = String.Empty
			End If
			If Not CType(.C030TextoEspecialOperador, String) Is Nothing Then
				Cmm.Parameters.Item("@C030_TextoEspecialOperador").Value = .C030TextoEspecialOperador
			Else
				Cmm.Parameters.Item("@C030_TextoEspecialOperador").value = String.Empty
			End If
			If Not CType(.C032Autenticacao, String) Is Nothing Then
				Cmm.Parameters.Item("@C032_Autenticacao").Value = .C032Autenticacao
			Else
				Cmm.Parameters.Item("@C032_Autenticacao").value = String.Empty
			End If
			If Not CType(.C033Banco, String) Is Nothing Then
				Cmm.Parameters.Item("@C033_Banco").Value = .C033Banco
			Else
				Cmm.Parameters.Item("@C033_Banco").value = String.Empty
			End If
			If Not IsDBNull(.C034Agencia) Then
				Cmm.Parameters.Item("@C034_Agencia").Value = .C034Agencia
			Else
				Cmm.Parameters.Item("@C034_Agencia").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C035AgenciaDC) Then
				Cmm.Parameters.Item("@C035_AgenciaDC").Value = .C035AgenciaDC
			Else
				Cmm.Parameters.Item("@C035_AgenciaDC").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C036ContaCorrente) Then
				Cmm.Parameters.Item("@C036_ContaCorrente").Value = .C036ContaCorrente
			Else
				Cmm.Parameters.Item("@C036_ContaCorrente").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C037ContaCorrenteDC) Then
				Cmm.Parameters.Item("@C037_ContaCorrenteDC").Value = .C037ContaCorrenteDC
			Else
				Cmm.Parameters.Item("@C037_ContaCorrenteDC").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C038NumeroDoCheque) Then
				Cmm.Parameters.Item("@C038_NumeroDoCheque").Value = .C038NumeroDoCheque
			Else
				Cmm.Parameters.Item("@C038_NumeroDoCheque").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C039NumeroDoChequeDC) Then
				Cmm.Parameters.Item("@C039_NumeroDoChequeDC").Value = .C039NumeroDoChequeDC
			Else
				Cmm.Parameters.Item("@C039_NumeroDoChequeDC").value = System.Convert.DBNull
			End If
			If Not CType(.C040DataExpiraPreAutorizacao, String) Is Nothing Then
				Cmm.Parameters.Item("@C040_DataExpiraPreAutorizacao").Value = .C040DataExpiraPreAutorizacao
			Else
				Cmm.Parameters.Item("@C040_DataExpiraPreAutorizacao").value = String.Empty
			End If
			If Not CType(.C042CodCompensacao, String) Is Nothing Then
				Cmm.Parameters.Item("@C042_CodCompensacao").Value = .C042CodCompensacao
			Else
				Cmm.Parameters.Item("@C042_CodCompensacao").value = String.Empty
			End If
			If Not IsDBNull(.C043NumeroTransacaoSitef) Then
				Cmm.Parameters.Item("@C043_NumeroTransacaoSitef").Value = .C043NumeroTransacaoSitef
			Else
				Cmm.Parameters.Item("@C043_NumeroTransacaoSitef").value = System.Convert.DBNull
			End If
			If Not CType(.C047CodResposta, String) Is Nothing Then
				Cmm.Parameters.Item("@C047_CodResposta").Value = .C047CodResposta
			Else
				Cmm.Parameters.Item("@C047_CodResposta").value = String.Empty
			End If
			If Not CType(.C051CodRespostaExtendido, String) Is Nothing Then
				Cmm.Parameters.Item("@C051_CodRespostaExtendido").Value = .C051CodRespostaExtendido
			Else
				Cmm.Parameters.Item("@C051_CodRespostaExtendido").value = String.Empty
			End If
			If Not IsDBNull(.C150CodEstabelecimento) Then
				Cmm.Parameters.Item("@C150_CodEstabelecimento").Value = .C150CodEstabelecimento
			Else
				Cmm.Parameters.Item("@C150_CodEstabelecimento").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C170NumeroTransacaoHost) Then
				Cmm.Parameters.Item("@C170_NumeroTransacaoHost").Value = .C170NumeroTransacaoHost
			Else
				Cmm.Parameters.Item("@C170_NumeroTransacaoHost").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C171NumeroTransacaoSitef) Then
				Cmm.Parameters.Item("@C171_NumeroTransacaoSitef").Value = .C171NumeroTransacaoSitef
			Else
				Cmm.Parameters.Item("@C171_NumeroTransacaoSitef").value = System.Convert.DBNull
			End If
			If Not CType(.C172CodAutorizacaoHost, String) Is Nothing Then
				Cmm.Parameters.Item("@C172_CodAutorizacaoHost").Value = .C172CodAutorizacaoHost
			Else
				Cmm.Parameters.Item("@C172_CodAutorizacaoHost").value = String.Empty
			End If
			If Not CType(.C173NomeProdutoRede, String) Is Nothing Then
				Cmm.Parameters.Item("@C173_NomeProdutoRede").Value = .C173NomeProdutoRede
			Else
				Cmm.Parameters.Item("@C173_NomeProdutoRede").value = String.Empty
			End If
			If Not CType(.C174CodRedeAutorizadora, String) Is Nothing Then
				Cmm.Parameters.Item("@C174_CodRedeAutorizadora").Value = .C174CodRedeAutorizadora
			Else
				Cmm.Parameters.Item("@C174_CodRedeAutorizadora").value = String.Empty
			End If
			If Not CType(.C204DataEmissaoCupom, String) Is Nothing Then
				Cmm.Parameters.Item("@C204_DataEmissaoCupom").Value = .C204DataEmissaoCupom
			Else
				Cmm.Parameters.Item("@C204_DataEmissaoCupom").value = String.Empty
			End If
			If Not IsDBNull(.C204NumeroCupom) Then
				Cmm.Parameters.Item("@C204_NumeroCupom").Value = .C204NumeroCupom
			Else
				Cmm.Parameters.Item("@C204_NumeroCupom").value = System.Convert.DBNull
			End If
			If Not CType(.C210HoraCupomFiscal, String) Is Nothing Then
				Cmm.Parameters.Item("@C210_HoraCupomFiscal").Value = .C210HoraCupomFiscal
			Else
				Cmm.Parameters.Item("@C210_HoraCupomFiscal").value = String.Empty
			End If
			If Not IsDBNull(.C250CodProduto) Then
				Cmm.Parameters.Item("@C250_CodProduto").Value = .C250CodProduto
			Else
				Cmm.Parameters.Item("@C250_CodProduto").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C250LitrosCombustivel) Then
				Cmm.Parameters.Item("@C250_LitrosCombustivel").Value = .C250LitrosCombustivel
			Else
				Cmm.Parameters.Item("@C250_LitrosCombustivel").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.C250MatriculaMotorista) Then
				Cmm.Parameters.Item("@C250_MatriculaMotorista").Value = .C250MatriculaMotorista
			Else
				Cmm.Parameters.Item("@C250_MatriculaMotorista").value = System.Convert.DBNull
			End If
			If Not CType(.C250Placa, String) Is Nothing Then
				Cmm.Parameters.Item("@C250_Placa").Value = .C250Placa
			Else
				Cmm.Parameters.Item("@C250_Placa").value = String.Empty
			End If
			If Not IsDBNull(.C250Quilometragem) Then
				Cmm.Parameters.Item("@C250_Quilometragem").Value = .C250Quilometragem
			Else
				Cmm.Parameters.Item("@C250_Quilometragem").value = System.Convert.DBNull
			End If
			If Not CType(.C400ChaveDeAcesso, String) Is Nothing Then
				Cmm.Parameters.Item("@C400_ChaveDeAcesso").Value = .C400ChaveDeAcesso
			Else
				Cmm.Parameters.Item("@C400_ChaveDeAcesso").value = String.Empty
			End If
			If Not IsDBNull(.C806IcPermiteParcelamento) Then
				Cmm.Parameters.Item("@C806_IcPermiteParcelamento").Value = .C806IcPermiteParcelamento
			Else
				Cmm.Parameters.Item("@C806_IcPermiteParcelamento").value = System.Convert.DBNull
			End If
			' Key rule: a CdPessoaUsuaria of 0 is sent as NULL. An update whose SQL uses this
			' parameter to find the row then compares against NULL.
			If .CdPessoaUsuaria <> Nothing Then
				Cmm.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				Cmm.Parameters.Item("@Cd_PessoaUsuaria").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.IcSincronizado) Then
				Cmm.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				Cmm.Parameters.Item("@Ic_Sincronizado").value = System.Convert.DBNull
			End If
			If Not IsDBNull(.NoBDFezAtualizacao) Then
				Cmm.Parameters.Item("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
			Else
				Cmm.Parameters.Item("@No_BDFezAtualizacao").value = System.Convert.DBNull
			End If
			' Key rule for the log number, the same as in Incluir.
			If .NoLogSitefConvencional <> Nothing Then
				Cmm.Parameters.Item("@No_LogSitefConvencional").Value = .NoLogSitefConvencional
			Else
				Cmm.Parameters.Item("@No_LogSitefConvencional").value = System.Convert.DBNull
			End If
			' Key rule for the TEF transaction number: 0 becomes NULL.
			If .NoTransacaoTEF <> Nothing Then
				Cmm.Parameters.Item("@No_TransacaoTEF").Value = .NoTransacaoTEF
			Else
				Cmm.Parameters.Item("@No_TransacaoTEF").value = System.Convert.DBNull
			End If
		End With

		' The affected-row count is discarded, so an update that matches no row finishes without
		' error and the caller is not told.
		Try
			Cmm.ExecuteNonQuery()
		Catch ex As SqlException
			' Wrapped exactly as in Incluir, with the failing command's values in the message.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmm, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	''' <summary>
	''' Deletes by the two keys. Unlike the read methods, a key of 0 is not skipped here: both
	''' parameters are always declared and always receive the given values, including 0.
	''' </summary>
	Private Sub ILogSiTEFConvencionalDAL_Excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogSitefConvencional As Integer) Implements ILogSiTefConvencionalDAL._excluir

		' The factory returns the delete command with both key parameters declared and no values
		' yet.
		Dim Cmm As Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoLogSitefConvencional)
		With Cmm
			' Plain assignment with no zero or NULL check. Example: NoLogSitefConvencional = 0 is
			' sent as 0, not as NULL, unlike in Incluir.
			.Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
			.Parameters.Item("@No_LogSitefConvencional").Value = NoLogSitefConvencional
		End With

		' As with the update, the affected-row count is discarded, so deleting a row that does not
		' exist is not an error.
		Try
			Cmm.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmm, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	''' <summary>
	''' Reports whether the query from _existeSQLSelect returns a first column of the first row that
	''' is not empty once converted to text. Keys follow the read-side zero rule, so a key of 0 adds
	''' no parameter.
	''' </summary>
	Private Function ILogSiTEFConvencionalDAL_Existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogSitefConvencional As Integer) As Boolean Implements ILogSiTefConvencionalDAL._existe

		' The builder receives the same keys that decide which parameters are added below, so the
		' two must agree.
		Dim strSQLSelect As String = LogSiTefConvencionalDALSQL._existeSQLSelect(CdPessoaUsuaria, NoLogSitefConvencional)
		Dim cmm As New SqlCommand(strSQLSelect, CType(BDados.Conexao, SqlConnection))
		' Zero rule: CdPessoaUsuaria = 0 adds no @CdPessoaUsuaria parameter.
		If CdPessoaUsuaria <> Nothing Then
			With cmm
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If NoLogSitefConvencional <> Nothing Then
			With cmm
				.Parameters.Add("@NoLogSitefConvencional", SqlDbType.Int)
				.Parameters.Item("@NoLogSitefConvencional").Value = NoLogSitefConvencional
			End With
		End If

		' Holds the scalar converted to text. Only its emptiness matters to the result.
		Dim strRetorno As String
		Try
			' ExecuteScalar returns Nothing when the query yields no rows, and CType(Nothing,
			' String) is Nothing.
			strRetorno = CType(cmm.ExecuteScalar, String)
			' VB string comparison treats Nothing as equal to String.Empty, so both no rows and an
			' empty string give False. Example: a first column holding 1 becomes "1" and returns
			' True.
			If strRetorno <> String.Empty Then
				Return True
			End If
			' Reached when the scalar text is Nothing or empty.
			Return False
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' Returns the first column of the first row of the parameterless query from
	''' _consultarSQLSelectIdentificador, converted to Integer. The method adds no parameters, so
	''' the SQL text must not reference any.
	''' </summary>
	Private Function ILogSiTEFConvencionalDAL_ConsultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILogSiTefConvencionalDAL._consultarIdentificador

		' Unlike the other builders, this one takes no keys.
		Dim strSQLSelect As String = LogSiTefConvencionalDALSQL._consultarSQLSelectIdentificador()
		Dim cmm As New SqlCommand(strSQLSelect, CType(BDados.Conexao, SqlConnection))
		Try
			' If the query yields no rows, ExecuteScalar returns Nothing and CType turns it into
			' 0. A numeric value such as 12 is returned as 12.
			Return CType(cmm.ExecuteScalar, Integer)
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' Returns the Integer scalar from _obterNoCheckSumSQLSelect for the given keys, or 0 when the
	''' value is NULL or no row exists. Keys follow the read-side zero rule.
	''' </summary>
	Private Function ILogSiTEFConvencionalDAL_ObterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogSitefConvencional As Integer) As Integer Implements ILogSiTefConvencionalDAL._obterNoCheckSum

		' The keys go to the builder and decide which parameters are added, exactly as in the
		' other read methods.
		Dim strSQLSelect As String = LogSiTefConvencionalDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoLogSitefConvencional)
		Dim cmm As New SqlCommand(strSQLSelect, CType(BDados.Conexao, SqlConnection))
		If CdPessoaUsuaria <> Nothing Then
			With cmm
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If NoLogSitefConvencional <> Nothing Then
			With cmm
				.Parameters.Add("@NoLogSitefConvencional", SqlDbType.Int)
				.Parameters.Item("@NoLogSitefConvencional").Value = NoLogSitefConvencional
			End With
		End If

		' The query runs twice, once to test for DBNull and once to read the value, so the number
		' returned comes from the second run.
		Try
			' A NULL scalar returns 0 straight away. A missing row gives Nothing, which IsDBNull
			' does not match, so control falls through.
			If IsDBNull(cmm.ExecuteScalar) Then
				Return 0
			End If
			' CType turns a Nothing from an empty result into 0. A numeric result converts to
			' Integer, and a value outside the Integer range raises OverflowException.
			Return CType(cmm.ExecuteScalar, Integer)
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' Builds an insert command that has not been executed, with each parameter declared by name,
	''' SQL type, size and source column but given no value; Incluir fills in the values afterwards.
	''' The connection is cast to SqlConnection here, so a connection of another provider fails at
	''' this point.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

		' Parameter names declared below must match the placeholders in this SQL text, or
		' execution fails with an undeclared-variable error.
		Dim strSQLInsert As String = LogSiTefConvencionalDALSQL._consultarSQLInsert()
		Dim Cmm As New SqlCommand(strSQLInsert, CType(conexao, SqlConnection))
		With Cmm
			' For VarChar parameters the size caps how many characters are transmitted, and
			' SqlClient cuts a longer string to that size instead of failing. Example: a
			' 10-character header is sent as its first 8.
			.Parameters.Add("@C000_Header", SqlDbType.VarChar, 8, "C000_Header")
			' The fourth argument names a source column for data-adapter binding. Incluir sets
			' Value directly, so what gets stored is decided by that assignment.
			.Parameters.Add("@C001_Identificacao", SqlDbType.Int, 10, "C001_Identificacao")
			.Parameters.Add("@C002_RegistroFiscalVinculado", SqlDbType.Int, 10, "C002_RegistroFiscalVinculado")
			.Parameters.Add("@C003_Valor", SqlDbType.Decimal, 15, "C003_Valor")
			.Parameters.Add("@C004_Moeda", SqlDbType.Int, 10, "C004_Moeda")
			.Parameters.Add("@C005_Cmc7", SqlDbType.VarChar, 30, "C005_Cmc7")
			.Parameters.Add("@C006_TipoPessoa", SqlDbType.VarChar, 1, "C006_TipoPessoa")
			.Parameters.Add("@C007_DocumentoPessoa", SqlDbType.VarChar, 16, "C007_DocumentoPessoa")
			.Parameters.Add("@C008_DataDoCheque", SqlDbType.VarChar, 8, "C008_DataDoCheque")
			.Parameters.Add("@C009_StatusTransacao", SqlDbType.VarChar, 30, "C009_StatusTransacao")
			.Parameters.Add("@C010_BinCartao", SqlDbType.Int, 10, "C010_BinCartao")
			.Parameters.Add("@C010_CodBandeira", SqlDbType.VarChar, 5, "C010_CodBandeira")
			.Parameters.Add("@C010_CodRedeAutorizadora", SqlDbType.VarChar, 3, "C010_CodRedeAutorizadora")
			.Parameters.Add("@C010_Rede", SqlDbType.VarChar, 16, "C010_Rede")
			.Parameters.Add("@C011_TipoTransacao", SqlDbType.Int, 10, "C011_TipoTransacao")
			.Parameters.Add("@C012_NumeroTransacao", SqlDbType.Int, 10, "C012_NumeroTransacao")
			.Parameters.Add("@C013_CodigoAutorizacao", SqlDbType.VarChar, 6, "C013_CodigoAutorizacao")
			.Parameters.Add("@C015_DataTransacaoHost", SqlDbType.VarChar, 10, "C015_DataTransacaoHost")
			.Parameters.Add("@C017_TipoParcelamento", SqlDbType.Int, 10, "C017_TipoParcelamento")
			.Parameters.Add("@C018_QuantidadeParcelas", SqlDbType.Int, 10, "C018_QuantidadeParcelas")
			.Parameters.Add("@C019_DataParcelaTransacao", SqlDbType.VarChar, 8, "C019_DataParcelaTransacao")
			.Parameters.Add("@C020_ValorParcela", SqlDbType.VarChar, 12, "C020_ValorParcela")
			.Parameters.Add("@C022_DataTransacao", SqlDbType.VarChar, 8, "C022_DataTransacao")
			.Parameters.Add("@C023_HoraTransacao", SqlDbType.VarChar, 6, "C023_HoraTransacao")
			.Parameters.Add("@C025_NumeroTransacaoCancelada", SqlDbType.VarChar, 12, "C025_NumeroTransacaoCancelada")
			.Parameters.Add("@C026_DataHoraTransacaoCancelada", SqlDbType.VarChar, 10, "C026_DataHoraTransacaoCancelada")
			.Parameters.Add("@C027_Finalizacao", SqlDbType.VarChar, 30, "C027_Finalizacao")
			.Parameters.Add("@C030_TextoEspecialOperador", SqlDbType.VarChar, 40, "C030_TextoEspecialOperador")
			.Parameters.Add("@C032_Autenticacao", SqlDbType.VarChar, 39, "C032_Autenticacao")
			.Parameters.Add("@C033_Banco", SqlDbType.VarChar, 4, "C033_Banco")
			.Parameters.Add("@C034_Agencia", SqlDbType.VarChar, 1, "C034_Agencia")
			.Parameters.Add("@C035_AgenciaDC", SqlDbType.VarChar, 1, "C035_AgenciaDC")
			.Parameters.Add("@C036_ContaCorrente", SqlDbType.VarChar, 1, "C036_ContaCorrente")
			.Parameters.Add("@C037_ContaCorrenteDC", SqlDbType.VarChar, 1, "C037_ContaCorrenteDC")
			.Parameters.Add("@C038_NumeroDoCheque", SqlDbType.VarChar, 1, "C038_NumeroDoCheque")
			.Parameters.Add("@C039_NumeroDoChequeDC", SqlDbType.VarChar, 1, "C039_NumeroDoChequeDC")
			.Parameters.Add("@C040_DataExpiraPreAutorizacao", SqlDbType.VarChar, 8, "C040_DataExpiraPreAutorizacao")
			.Parameters.Add("@C042_CodCompensacao", SqlDbType.VarChar, 3, "C042_CodCompensacao")
			.Parameters.Add("@C043_NumeroTransacaoSitef", SqlDbType.Int, 10, "C043_NumeroTransacaoSitef")
			.Parameters.Add("@C047_CodResposta", SqlDbType.VarChar, 2, "C047_CodResposta")
			.Parameters.Add("@C051_CodRespostaExtendido", SqlDbType.VarChar, 11, "C051_CodRespostaExtendido")
			.Parameters.Add("@C150_CodEstabelecimento", SqlDbType.VarChar, 1, "C150_CodEstabelecimento")
			.Parameters.Add("@C170_NumeroTransacaoHost", SqlDbType.Int, 10, "C170_NumeroTransacaoHost")
			.Parameters.Add("@C171_NumeroTransacaoSitef", SqlDbType.Int, 10, "C171_NumeroTransacaoSitef")
			.Parameters.Add("@C172_CodAutorizacaoHost", SqlDbType.VarChar, 6, "C172_CodAutorizacaoHost")
			.Parameters.Add("@C173_NomeProdutoRede", SqlDbType.VarChar, 16, "C173_NomeProdutoRede")
			.Parameters.Add("@C174_CodRedeAutorizadora", SqlDbType.VarChar, 2, "C174_CodRedeAutorizadora")
			.Parameters.Add("@C204_DataEmissaoCupom", SqlDbType.VarChar, 8, "C204_DataEmissaoCupom")
			.Parameters.Add("@C204_NumeroCupom", SqlDbType.Int, 10, "C204_NumeroCupom")
			.Parameters.Add("@C210_HoraCupomFiscal", SqlDbType.VarChar, 6, "C210_HoraCupomFiscal")
			.Parameters.Add("@C250_CodProduto", SqlDbType.Int, 10, "C250_CodProduto")
			.Parameters.Add("@C250_LitrosCombustivel", SqlDbType.VarChar, 1, "C250_LitrosCombustivel")
			.Parameters.Add("@C250_MatriculaMotorista", SqlDbType.Int, 10, "C250_MatriculaMotorista")
			.Parameters.Add("@C250_Placa", SqlDbType.VarChar, 8, "C250_Placa")
			.Parameters.Add("@C250_Quilometragem", SqlDbType.Int, 10, "C250_Quilometragem")
			.Parameters.Add("@C400_ChaveDeAcesso", SqlDbType.VarChar, 20, "C400_ChaveDeAcesso")
			.Parameters.Add("@C806_IcPermiteParcelamento", SqlDbType.VarChar, 1, "C806_IcPermiteParcelamento")
			' The key and bookkeeping parameters use underscored names that match the insert SQL,
			' unlike the @CdPessoaUsuaria form used by the read queries.
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			' Bit parameter for the synchronised flag. Size is ignored for fixed-length types such
			' as Bit and Int.
			.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
			.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
			' The log number is an ordinary insert parameter, so its value comes from the object
			' and the database does not assign it here.
			.Parameters.Add("@No_LogSitefConvencional", SqlDbType.Int, 10, "No_LogSitefConvencional")
			.Parameters.Add("@No_TransacaoTEF", SqlDbType.Int, 10, "No_TransacaoTEF")
		End With
		' The command is returned unexecuted and is not disposed here; it stays bound to the
		' connection.
		Return Cmm
	End Function

	''' <summary>
	''' Declares the same parameters, names, types and sizes as _consultarComandoIncluir around the
	''' SQL from _consultarSQLUpdate. The two lists are kept in step by hand: a column added to one
	''' must be added to the other and to both Incluir and Alterar.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

		' The update text must reference only names declared below, including @Cd_PessoaUsuaria
		' and @No_LogSitefConvencional if it selects the row by them.
		Dim strSQLUpdate As String = LogSiTefConvencionalDALSQL._consultarSQLUpdate()
		Dim Cmm As New SqlCommand(strSQLUpdate, CType(conexao, SqlConnection))
		With Cmm
			' Sizes match the insert factory, so a text value is truncated the same way on insert
			' and on update.
			.Parameters.Add("@C000_Header", SqlDbType.VarChar, 8, "C000_Header")
			.Parameters.Add("@C001_Identificacao", SqlDbType.Int, 10, "C001_Identificacao")
			.Parameters.Add("@C002_RegistroFiscalVinculado", SqlDbType.Int, 10, "C002_RegistroFiscalVinculado")
			.Parameters.Add("@C003_Valor", SqlDbType.Decimal, 15, "C003_Valor")
			.Parameters.Add("@C004_Moeda", SqlDbType.Int, 10, "C004_Moeda")
			.Parameters.Add("@C005_Cmc7", SqlDbType.VarChar, 30, "C005_Cmc7")
			.Parameters.Add("@C006_TipoPessoa", SqlDbType.VarChar, 1, "C006_TipoPessoa")
			.Parameters.Add("@C007_DocumentoPessoa", SqlDbType.VarChar, 16, "C007_DocumentoPessoa")
			.Parameters.Add("@C008_DataDoCheque", SqlDbType.VarChar, 8, "C008_DataDoCheque")
			.Parameters.Add("@C009_StatusTransacao", SqlDbType.VarChar, 30, "C009_StatusTransacao")
			.Parameters.Add("@C010_BinCartao", SqlDbType.Int, 10, "C010_BinCartao")
			.Parameters.Add("@C010_CodBandeira", SqlDbType.VarChar, 5, "C010_CodBandeira")
			.Parameters.Add("@C010_CodRedeAutorizadora", SqlDbType.VarChar, 3, "C010_CodRedeAutorizadora")
			.Parameters.Add("@C010_Rede", SqlDbType.VarChar, 16, "C010_Rede")
			.Parameters.Add("@C011_TipoTransacao", SqlDbType.Int, 10, "C011_TipoTransacao")
			.Parameters.Add("@C012_NumeroTransacao", SqlDbType.Int, 10, "C012_NumeroTransacao")
			.Parameters.Add("@C013_CodigoAutorizacao", SqlDbType.VarChar, 6, "C013_CodigoAutorizacao")
			.Parameters.Add("@C015_DataTransacaoHost", SqlDbType.VarChar, 10, "C015_DataTransacaoHost")
			.Parameters.Add("@C017_TipoParcelamento", SqlDbType.Int, 10, "C017_TipoParcelamento")
			.Parameters.Add("@C018_QuantidadeParcelas", SqlDbType.Int, 10, "C018_QuantidadeParcelas")
			.Parameters.Add("@C019_DataParcelaTransacao", SqlDbType.VarChar, 8, "C019_DataParcelaTransacao")
			.Parameters.Add("@C020_ValorParcela", SqlDbType.VarChar, 12, "C020_ValorParcela")
			.Parameters.Add("@C022_DataTransacao", SqlDbType.VarChar, 8, "C022_DataTransacao")
			.Parameters.Add("@C023_HoraTransacao", SqlDbType.VarChar, 6, "C023_HoraTransacao")
			.Parameters.Add("@C025_NumeroTransacaoCancelada", SqlDbType.VarChar, 12, "C025_NumeroTransacaoCancelada")
			.Parameters.Add("@C026_DataHoraTransacaoCancelada", SqlDbType.VarChar, 10, "C026_DataHoraTransacaoCancelada")
			.Parameters.Add("@C027_Finalizacao", SqlDbType.VarChar, 30, "C027_Finalizacao")
			.Parameters.Add("@C030_TextoEspecialOperador", SqlDbType.VarChar, 40, "C030_TextoEspecialOperador")
			.Parameters.Add("@C032_Autenticacao", SqlDbType.VarChar, 39, "C032_Autenticacao")
			.Parameters.Add("@C033_Banco", SqlDbType.VarChar, 4, "C033_Banco")
			.Parameters.Add("@C034_Agencia", SqlDbType.VarChar, 1, "C034_Agencia")
			.Parameters.Add("@C035_AgenciaDC", SqlDbType.VarChar, 1, "C035_AgenciaDC")
			.Parameters.Add("@C036_ContaCorrente", SqlDbType.VarChar, 1, "C036_ContaCorrente")
			.Parameters.Add("@C037_ContaCorrenteDC", SqlDbType.VarChar, 1, "C037_ContaCorrenteDC")
			.Parameters.Add("@C038_NumeroDoCheque", SqlDbType.VarChar, 1, "C038_NumeroDoCheque")
			.Parameters.Add("@C039_NumeroDoChequeDC", SqlDbType.VarChar, 1, "C039_NumeroDoChequeDC")
			.Parameters.Add("@C040_DataExpiraPreAutorizacao", SqlDbType.VarChar, 8, "C040_DataExpiraPreAutorizacao")
			.Parameters.Add("@C042_CodCompensacao", SqlDbType.VarChar, 3, "C042_CodCompensacao")
			.Parameters.Add("@C043_NumeroTransacaoSitef", SqlDbType.Int, 10, "C043_NumeroTransacaoSitef")
			.Parameters.Add("@C047_CodResposta", SqlDbType.VarChar, 2, "C047_CodResposta")
			.Parameters.Add("@C051_CodRespostaExtendido", SqlDbType.VarChar, 11, "C051_CodRespostaExtendido")
			.Parameters.Add("@C150_CodEstabelecimento", SqlDbType.VarChar, 1, "C150_CodEstabelecimento")
			.Parameters.Add("@C170_NumeroTransacaoHost", SqlDbType.Int, 10, "C170_NumeroTransacaoHost")
			.Parameters.Add("@C171_NumeroTransacaoSitef", SqlDbType.Int, 10, "C171_NumeroTransacaoSitef")
			.Parameters.Add("@C172_CodAutorizacaoHost", SqlDbType.VarChar, 6, "C172_CodAutorizacaoHost")
			.Parameters.Add("@C173_NomeProdutoRede", SqlDbType.VarChar, 16, "C173_NomeProdutoRede")
			.Parameters.Add("@C174_CodRedeAutorizadora", SqlDbType.VarChar, 2, "C174_CodRedeAutorizadora")
			.Parameters.Add("@C204_DataEmissaoCupom", SqlDbType.VarChar, 8, "C204_DataEmissaoCupom")
			.Parameters.Add("@C204_NumeroCupom", SqlDbType.Int, 10, "C204_NumeroCupom")
			.Parameters.Add("@C210_HoraCupomFiscal", SqlDbType.VarChar, 6, "C210_HoraCupomFiscal")
			.Parameters.Add("@C250_CodProduto", SqlDbType.Int, 10, "C250_CodProduto")
			.Parameters.Add("@C250_LitrosCombustivel", SqlDbType.VarChar, 1, "C250_LitrosCombustivel")
			.Parameters.Add("@C250_MatriculaMotorista", SqlDbType.Int, 10, "C250_MatriculaMotorista")
			.Parameters.Add("@C250_Placa", SqlDbType.VarChar, 8, "C250_Placa")
			.Parameters.Add("@C250_Quilometragem", SqlDbType.Int, 10, "C250_Quilometragem")
			.Parameters.Add("@C400_ChaveDeAcesso", SqlDbType.VarChar, 20, "C400_ChaveDeAcesso")
			.Parameters.Add("@C806_IcPermiteParcelamento", SqlDbType.VarChar, 1, "C806_IcPermiteParcelamento")
			' Key parameters are declared like the data columns; Alterar sets their values from
			' the object under the zero-to-NULL rule.
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
			.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
			.Parameters.Add("@No_LogSitefConvencional", SqlDbType.Int, 10, "No_LogSitefConvencional")
			.Parameters.Add("@No_TransacaoTEF", SqlDbType.Int, 10, "No_TransacaoTEF")
		End With
		Return Cmm
	End Function

	''' <summary>
	''' Builds the delete command with only the two key parameters declared; Excluir assigns their
	''' values. The key arguments do not affect the command built here.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoLogSitefConvencional As Integer) As Data.Common.DbCommand

		' The delete SQL must use the underscored names declared below.
		Dim strSQLDelete As String = LogSiTefConvencionalDALSQL._consultarSQLDelete()
		Dim Cmm As New SqlCommand(strSQLDelete, CType(conexao, SqlConnection))
		With Cmm
			' Both keys are declared as Int, so Excluir's plain assignment sends 0 as an ordinary
			' value.
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@No_LogSitefConvencional", SqlDbType.Int, 10, "No_LogSitefConvencional")
		End With
		' Returned unexecuted, still bound to the given connection.
		Return Cmm
	End Function

End Class
