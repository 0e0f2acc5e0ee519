' Maps the calls of IAcumuloFidelidadeAdministradoraCupomFiscalDAL onto SQL Server commands whose
' text comes from AcumuloFidelidadeAdministradoraCupomFiscalDALSQL, and runs them on
' BDados.Conexao. The query methods take the five key values CdAcumuloFidelidadeAdministradora,
' CdPessoaUsuaria, DtEmissao, NoCupomFiscal and NoImpressora. They pass these both to the SQL
' builder and, when a value is non-zero, as command parameters, so the generated text and the
' parameter list have to agree. The write methods get a command with a fixed parameter set from a
' private factory, then fill it from an AcumuloFidelidadeAdministradoraCupomFiscalBO or from the
' key values. Each method that executes a command wraps SqlException in ExecuteSqlException. No
' connection is opened or closed here, so the caller must supply an open connection and must close
' any reader it receives.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class AcumuloFidelidadeAdministradoraCupomFiscalDALSqlServer
    Implements IAcumuloFidelidadeAdministradoraCupomFiscalDAL

    '----------dependo de consultarsql----------

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAcumuloFidelidadeAdministradora As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtEmissao As Date = Nothing, Optional ByVal NoCupomFiscal As Integer = 0, Optional ByVal NoImpressora As Byte = 0) As DbDataReader Implements IAcumuloFidelidadeAdministradoraCupomFiscalDAL._consultar

		' The SQL builder gets the same arguments and decides the text, so the parameters added
		' below must cover every placeholder that text uses, or SQL Server rejects the command.
		Dim sQL As String = AcumuloFidelidadeAdministradoraCupomFiscalDALSQL._consultarSQLSelect(CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)

		Dim dbCmd As New SqlCommand(sQL, BDados.Conexao)

		' Zero means "not given" here: a zero key adds no parameter, so this method cannot filter
		' on the value 0 itself.
		If CdAcumuloFidelidadeAdministradora <> 0 Then
			With dbCmd
				.Parameters.Add("@CdAcumuloFidelidadeAdministradora", SqlDbType.Int)
				.Parameters("@CdAcumuloFidelidadeAdministradora").Value = CdAcumuloFidelidadeAdministradora
			End With
		End If

		If CdPessoaUsuaria <> 0 Then
			With dbCmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		' Comparing a Date with Nothing tests for the default Date, DateTime.MinValue, which is
		' the date form of "not given".
		If DtEmissao <> Nothing Then
			With dbCmd
				.Parameters.Add("@DtEmissao", SqlDbType.DateTime)
				.Parameters("@DtEmissao").Value = DtEmissao
			End With
		End If

		If NoCupomFiscal <> 0 Then
			With dbCmd
				.Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
				.Parameters("@NoCupomFiscal").Value = NoCupomFiscal
			End With
		End If

		' NoImpressora is a Byte but is sent as SqlDbType.Int; widening keeps every value from 1
		' to 255 unchanged.
		If NoImpressora <> 0 Then
			With dbCmd
				.Parameters.Add("@NoImpressora", SqlDbType.Int)
				.Parameters("@NoImpressora").Value = NoImpressora
			End With
		End If

		Try
			' The reader stays open on BDados.Conexao after return, and the caller must close it
			' before running another command on that connection unless the connection allows
			' multiple active result sets.
			Return dbCmd.ExecuteReader()
		Catch ex As SqlException
			' SQL errors are rewrapped as ExecuteSqlException, which keeps the original as its
			' inner exception and takes a message that ParaString.MergeSqlEParametro builds from
			' the command and the error.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

    ''' <summary>
    ''' Handles parameters the same way as _consultar, but all five keys are required and the text
    ''' comes from _obterSQLSelect; a zero value or the default Date still adds no parameter.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As DbDataReader Implements IAcumuloFidelidadeAdministradoraCupomFiscalDAL._obter

		Dim sQL As String = AcumuloFidelidadeAdministradoraCupomFiscalDALSQL._obterSQLSelect(CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)

		Dim dbCmd As New SqlCommand(sQL, BDados.Conexao)

		If CdAcumuloFidelidadeAdministradora <> 0 Then
			With dbCmd
				.Parameters.Add("@CdAcumuloFidelidadeAdministradora", SqlDbType.Int)
				.Parameters("@CdAcumuloFidelidadeAdministradora").Value = CdAcumuloFidelidadeAdministradora
			End With
		End If

		If CdPessoaUsuaria <> 0 Then
			With dbCmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		If DtEmissao <> Nothing Then
			With dbCmd
				.Parameters.Add("@DtEmissao", SqlDbType.DateTime)
				.Parameters("@DtEmissao").Value = DtEmissao
			End With
		End If

		If NoCupomFiscal <> 0 Then
			With dbCmd
				.Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
				.Parameters("@NoCupomFiscal").Value = NoCupomFiscal
			End With
		End If

		If NoImpressora <> 0 Then
			With dbCmd
				.Parameters.Add("@NoImpressora", SqlDbType.Int)
				.Parameters("@NoImpressora").Value = NoImpressora
			End With
		End If

		Try
			' As in _consultar, the returned reader is left open for the caller to read and close.
			Return dbCmd.ExecuteReader()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef AcumuloFidelidadeAdministradoraCupomFiscalBO As AcumuloFidelidadeAdministradoraCupomFiscalBO) Implements IAcumuloFidelidadeAdministradoraCupomFiscalDAL._incluir

		' The factory returns a command with all seven parameters declared but no values, so each
		' one is assigned below before execution.
		Dim dbcmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

		With AcumuloFidelidadeAdministradoraCupomFiscalBO

			' A numeric field of 0, or the default Date, is written as DBNull, so a BO value of 0
			' is stored as NULL rather than 0.
			If .CdAcumuloFidelidadeAdministradora <> 0 Then
				dbcmd.Parameters("@Cd_AcumuloFidelidadeAdministradora").Value = .CdAcumuloFidelidadeAdministradora
			Else
				dbcmd.Parameters("@Cd_AcumuloFidelidadeAdministradora").Value = DBNull.Value
			End If
			If .CdPessoaUsuaria <> 0 Then
				dbcmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				dbcmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
			End If
			If .DtEmissao <> Nothing Then
				dbcmd.Parameters("@Dt_Emissao").Value = .DtEmissao
			Else
				dbcmd.Parameters("@Dt_Emissao").Value = DBNull.Value
			End If
			' These two fields are tested with IsDBNull instead of against zero, so any value that
			' is not DBNull, zero included, is sent unchanged.
			If Not IsDBNull(.IcSincronizado) Then
				dbcmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				dbcmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
			End If
			If Not IsDBNull(.NoBDFezAtualizacao) Then
				dbcmd.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
			Else
				dbcmd.Parameters("@No_BDFezAtualizacao").Value = DBNull.Value
			End If
			If .NoCupomFiscal <> 0 Then
				dbcmd.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal
			Else
				dbcmd.Parameters("@No_CupomFiscal").Value = DBNull.Value
			End If
			If .NoImpressora <> 0 Then
				dbcmd.Parameters("@No_Impressora").Value = .NoImpressora
			Else
				dbcmd.Parameters("@No_Impressora").Value = DBNull.Value
			End If

		End With

		Try
			' The affected-row count from ExecuteNonQuery is discarded, so an insert that writes
			' no row does not raise an error here.
			dbcmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbcmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef AcumuloFidelidadeAdministradoraCupomFiscalBO As AcumuloFidelidadeAdministradoraCupomFiscalBO) Implements IAcumuloFidelidadeAdministradoraCupomFiscalDAL._alterar

		' Uses the update command, which has the same seven parameters as the insert; the SQL from
		' _consultarSQLUpdate decides which of them act as the row key.
		Dim dbcmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

		With AcumuloFidelidadeAdministradoraCupomFiscalBO

			' Uses the same zero-to-DBNull mapping as _incluir, so a key field left at zero
			' becomes NULL in the statement.
			If .CdAcumuloFidelidadeAdministradora <> 0 Then
				dbcmd.Parameters("@Cd_AcumuloFidelidadeAdministradora").Value = .CdAcumuloFidelidadeAdministradora
			Else
				dbcmd.Parameters("@Cd_AcumuloFidelidadeAdministradora").Value = DBNull.Value
			End If
			If .CdPessoaUsuaria <> 0 Then
				dbcmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				dbcmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
			End If
			If .DtEmissao <> Nothing Then
				dbcmd.Parameters("@Dt_Emissao").Value = .DtEmissao
			Else
				dbcmd.Parameters("@Dt_Emissao").Value = DBNull.Value
			End If
			If Not IsDBNull(.IcSincronizado) Then
				dbcmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				dbcmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
			End If
			If Not IsDBNull(.NoBDFezAtualizacao) Then
				dbcmd.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
			Else
				dbcmd.Parameters("@No_BDFezAtualizacao").Value = DBNull.Value
			End If
			If .NoCupomFiscal <> 0 Then
				dbcmd.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal
			Else
				dbcmd.Parameters("@No_CupomFiscal").Value = DBNull.Value
			End If
			If .NoImpressora <> 0 Then
				dbcmd.Parameters("@No_Impressora").Value = .NoImpressora
			Else
				dbcmd.Parameters("@No_Impressora").Value = DBNull.Value
			End If

		End With

		Try
			' As with the insert, an update that matches no row completes here without error.
			dbcmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbcmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) Implements IAcumuloFidelidadeAdministradoraCupomFiscalDAL._excluir

		' The factory only declares the five key parameters; their values are assigned in the With
		' block below.
		Dim dbCmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)

		' Unlike insert and update, every key is assigned as it is, with no DBNull mapping, so
		' zero and the default Date reach the database as real values.
		With dbCmd
			.Parameters("@Cd_AcumuloFidelidadeAdministradora").Value = CdAcumuloFidelidadeAdministradora
			.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
			.Parameters("@Dt_Emissao").Value = DtEmissao
			.Parameters("@No_CupomFiscal").Value = NoCupomFiscal
			.Parameters("@No_Impressora").Value = NoImpressora
		End With

		Try
			dbCmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try


	End Sub

	Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As Boolean Implements IAcumuloFidelidadeAdministradoraCupomFiscalDAL._existe

		' Built the same way as in _consultar: a zero value or the default Date leaves its
		' parameter out.
		Dim sQL As String = AcumuloFidelidadeAdministradoraCupomFiscalDALSQL._existeSQLSelect(CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)

        Dim dbCmd As New SqlCommand(sQL, BDados.Conexao)

        If CdAcumuloFidelidadeAdministradora <> 0 Then
            With dbCmd
                .Parameters.Add( "@CdAcumuloFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdAcumuloFidelidadeAdministradora").Value = CdAcumuloFidelidadeAdministradora
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With dbCmd
                .Parameters.Add( "@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DtEmissao <> Nothing Then
            With dbCmd
                .Parameters.Add( "@DtEmissao", SqlDbType.DateTime)
                .Parameters("@DtEmissao").Value = DtEmissao
            End With
        End If

        If NoCupomFiscal <> 0 Then
            With dbCmd
                .Parameters.Add( "@NoCupomFiscal", SqlDbType.Int)
                .Parameters("@NoCupomFiscal").Value = NoCupomFiscal
            End With
        End If

        If NoImpressora <> 0 Then
            With dbCmd
                .Parameters.Add( "@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If

        Dim existe As String

        Try
            ' ExecuteScalar returns the first column of the first row, or Nothing when no row
            ' comes back; CStr keeps Nothing, and VB string comparison treats Nothing as equal to
            ' String.Empty, so no row gives False.
            existe = CStr(dbCmd.ExecuteScalar())
            ' Any non-empty first value counts as found, while a row whose first value is an empty
            ' string also gives False.
            If existe <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCmd, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

	''' <summary>
	''' Takes no key and returns the scalar from _consultarSQLSelectIdentificador, converted with
	''' CInt.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IAcumuloFidelidadeAdministradoraCupomFiscalDAL._consultarIdentificador

		Dim sQL As String = AcumuloFidelidadeAdministradoraCupomFiscalDALSQL._consultarSQLSelectIdentificador()

		Dim dbCmd As New SqlCommand(sQL, BDados.Conexao)

		Try
			Return CInt(dbCmd.ExecuteScalar())
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try


	End Function

	''' <summary>
	''' Builds its parameters exactly as _consultar does, using the text from
	''' _obterNoCheckSumSQLSelect.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As Integer Implements IAcumuloFidelidadeAdministradoraCupomFiscalDAL._obterNoCheckSum

		Dim sQL As String = AcumuloFidelidadeAdministradoraCupomFiscalDALSQL._obterNoCheckSumSQLSelect(CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)

		Dim dbCmd As New SqlCommand(sQL, BDados.Conexao)

		If CdAcumuloFidelidadeAdministradora <> 0 Then
			With dbCmd
				.Parameters.Add("@CdAcumuloFidelidadeAdministradora", SqlDbType.Int)
				.Parameters("@CdAcumuloFidelidadeAdministradora").Value = CdAcumuloFidelidadeAdministradora
			End With
		End If

		If CdPessoaUsuaria <> 0 Then
			With dbCmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		If DtEmissao <> Nothing Then
			With dbCmd
				.Parameters.Add("@DtEmissao", SqlDbType.DateTime)
				.Parameters("@DtEmissao").Value = DtEmissao
			End With
		End If

		If NoCupomFiscal <> 0 Then
			With dbCmd
				.Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
				.Parameters("@NoCupomFiscal").Value = NoCupomFiscal
			End With
		End If

		If NoImpressora <> 0 Then
			With dbCmd
				.Parameters.Add("@NoImpressora", SqlDbType.Int)
				.Parameters("@NoImpressora").Value = NoImpressora
			End With
		End If

		Try
			' A DBNull scalar returns 0. Otherwise the command is executed a second time, and the
			' value returned is that second result converted with CInt.
			If IsDBNull(dbCmd.ExecuteScalar()) Then
				Return 0
			Else
				Return CInt(dbCmd.ExecuteScalar())
			End If
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	Private Function _consultarComandoIncluir(ByRef conexao as DbConnection) As DbCommand

		Dim sql As String = AcumuloFidelidadeAdministradoraCupomFiscalDALSQL._consultarSQLInsert()
		Dim dbcmd As SqlCommand = New SqlCommand(sql, conexao)
		With dbcmd
			.Parameters.Add("@Cd_AcumuloFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_AcumuloFidelidadeAdministradora")
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
			.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
			.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
			.Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
			.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
		End With
		return dbcmd
	End Function

	''' <summary>
	''' Declares the same seven parameters as the insert factory, bound to the text from
	''' _consultarSQLUpdate.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao as DbConnection) As DbCommand

		Dim sql As String = AcumuloFidelidadeAdministradoraCupomFiscalDALSQL._consultarSQLUpdate()
		Dim dbcmd As SqlCommand = New SqlCommand(sql, conexao)
		With dbcmd
			.Parameters.Add("@Cd_AcumuloFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_AcumuloFidelidadeAdministradora")
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
			.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
			.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
			.Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
			.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
		End With
		return dbcmd
	End Function

	''' <summary>
	''' Declares only the five key parameters, without Ic_Sincronizado or No_BDFezAtualizacao, and
	''' leaves their values for _excluir to set.
	''' </summary>
	Private Function _consultarComandoExcluir(  ByRef conexao as DbConnection,  ByRef CdAcumuloFidelidadeAdministradora as Integer,  ByRef CdPessoaUsuaria as Integer,  ByRef DtEmissao as Date,  ByRef NoCupomFiscal as Integer,  ByRef NoImpressora as Byte) as DbCommand

		Dim sql As String = AcumuloFidelidadeAdministradoraCupomFiscalDALSQL._consultarSQLDelete()
		Dim dbcmd As SqlCommand = New SqlCommand(sql, conexao)
		With dbcmd
			.Parameters.Add("@Cd_AcumuloFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_AcumuloFidelidadeAdministradora")
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
			.Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
			.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
		End With
		return dbcmd
	End Function

End Class
