' Reads and writes rows keyed by a CEST code, an NCM chapter and an NCM position through SQL
' Server, for callers that use the INCMPosicaoCESTDAL interface. Each operation takes its SQL text
' from NCMPosicaoCESTDALSQL, builds a SqlCommand on the shared BDados.Conexao, binds the key
' values and runs the command. An empty CEST or a -1 chapter or position means "not given":
' queries leave that parameter out, while writes send it as SQL NULL. Writes fill commands
' prepared by the private factories at the end of the class, which declare each parameter's type
' and source column. A SqlException becomes an ExecuteSqlException whose message merges the
' command text with its parameters, and the original exception is kept as the inner one.
#Region " Imports "

Imports sqlClient = System.Data.SqlClient
Imports BriviLio.Valor.Comum

#End Region

''' <summary>
''' Each interface member is implemented through a Private method, so callers reach this class only
''' through an INCMPosicaoCESTDAL reference.
''' </summary>
Public Class NCMPosicaoCESTDALSqlServer
	Implements INCMPosicaoCESTDAL

#Region " Métodos Privados "

#Region " Consultar "

    ''' <summary>
    ''' The SQL text and the parameter set are built from the same three sentinel tests, so any
    ''' placeholder the text uses gets a bound value. The reader is returned open, so the caller
    ''' owns it and must close it before the connection runs another command.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCEST As String = "", Optional ByVal CdNCMCapitulo As Integer = -1, Optional ByVal CdNCMPosicao As Integer = -1) As System.Data.Common.DbDataReader Implements INCMPosicaoCESTDAL._consultar

        Dim SQL As String
        SQL = NCMPosicaoCESTDALSQL._consultarSQLSelect(CdCEST, CdNCMCapitulo, CdNCMPosicao)

        Dim cmm As New sqlClient.SqlCommand(SQL, BDados.Conexao)

        ' Trim makes a whitespace-only code count as absent: "   " adds no parameter. A Nothing
        ' code throws at this call.
        If CdCEST.Trim() <> "" Then
            With cmm
				.Parameters.Add("@CdCEST", SqlDbType.VarChar)
				.Parameters("@CdCEST").Value = CdCEST
            End With
        End If

        If CdNCMCapitulo <> -1 Then
            With cmm
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If

        If CdNCMPosicao <> -1 Then
            With cmm
                .Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
                .Parameters("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If

        Try
            Return cmm.ExecuteReader
        Catch ex As sqlClient.SqlException
            ' MergeSqlEParametro puts the SQL and its parameter values into the message, which
            ' makes a failing statement easier to reproduce.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Binds the same filters as _consultar, but the caller must supply all three keys; the -1 and
    ''' empty-string sentinels still drop the matching parameter.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer) As System.Data.Common.DbDataReader Implements INCMPosicaoCESTDAL._obter

        Dim SQL As String
        SQL = NCMPosicaoCESTDALSQL._obterSQLSelect(CdCEST, CdNCMCapitulo, CdNCMPosicao)

        Dim cmm As New sqlClient.SqlCommand(SQL, BDados.Conexao)

		If CdCEST.Trim() <> "" Then
			With cmm
				.Parameters.Add("@CdCEST", SqlDbType.VarChar)
				.Parameters("@CdCEST").Value = CdCEST
			End With
		End If

		If CdNCMCapitulo <> -1 Then
			With cmm
				.Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
				.Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
			End With
		End If

		If CdNCMPosicao <> -1 Then
			With cmm
				.Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
				.Parameters("@CdNCMPosicao").Value = CdNCMPosicao
			End With
		End If

		Try
            Return cmm.ExecuteReader
        Catch ex As sqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region " Incluir "

    ''' <summary>
    ''' Fills the prepared insert command from the business object. Any key left at its sentinel is
    ''' stored as SQL NULL, not as -1 or an empty string.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef NCMPosicaoCESTBO As NCMPosicaoCESTBO) Implements INCMPosicaoCESTDAL._incluir

        Dim Incluir As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With NCMPosicaoCESTBO
					' VB string comparison treats Nothing as equal to String.Empty, so both become
					' DBNull. A code of " " is not empty and is stored as it is, unlike in the
					' query methods, which trim it away.
					If .CdCEST <> String.Empty Then
						Incluir.Parameters("@Cd_CEST").Value = .CdCEST
					Else
						Incluir.Parameters("@Cd_CEST").Value = DBNull.Value
					End If

					If .CdNCMCapitulo <> -1 Then
						Incluir.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
					Else
						Incluir.Parameters("@Cd_NCMCapitulo").Value = DBNull.Value
					End If

					If .CdNCMPosicao <> -1 Then
						Incluir.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao
					Else
						Incluir.Parameters("@Cd_NCMPosicao").Value = DBNull.Value
					End If

					' A DBNull flag goes to the database as NULL, and any other value is bound
					' unchanged to the Bit parameter.
					If Not IsDBNull(.IcSincronizado) Then
						Incluir.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
					Else
						Incluir.Parameters("@Ic_Sincronizado").Value = DBNull.Value
					End If

        End With

        Try
            Incluir.ExecuteNonQuery()
        Catch ex As sqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Incluir, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region " Alterar "

    ''' <summary>
    ''' Uses the same value mapping as _incluir on the update command, so a sentinel key or a DBNull
    ''' flag is written as NULL.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef NCMPosicaoCESTBO As NCMPosicaoCESTBO) Implements INCMPosicaoCESTDAL._alterar

        Dim Atualizar As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With NCMPosicaoCESTBO
					If .CdCEST <> String.Empty Then
						Atualizar.Parameters("@Cd_CEST").Value = .CdCEST
					Else
						Atualizar.Parameters("@Cd_CEST").Value = DBNull.Value
					End If

					If .CdNCMCapitulo <> -1 Then
						Atualizar.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
					Else
						Atualizar.Parameters("@Cd_NCMCapitulo").Value = DBNull.Value
					End If

					If .CdNCMPosicao <> -1 Then
						Atualizar.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao
					Else
						Atualizar.Parameters("@Cd_NCMPosicao").Value = DBNull.Value
					End If

					If Not IsDBNull(.IcSincronizado) Then
						Atualizar.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
					Else
						Atualizar.Parameters("@Ic_Sincronizado").Value = DBNull.Value
					End If

        End With

        Try
            Atualizar.ExecuteNonQuery()
        Catch ex As sqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Atualizar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region " Excluir "

    ''' <summary>
    ''' The key values are bound as given, with no sentinel mapping, so a -1 or an empty CEST is
    ''' sent literally instead of as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer) Implements INCMPosicaoCESTDAL._excluir

        Dim Excluir As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdCEST, CdNCMCapitulo, CdNCMPosicao)

				Excluir.Parameters("@Cd_CEST").Value = CdCEST
				Excluir.Parameters("@Cd_NCMCapitulo").Value = CdNCMCapitulo
				Excluir.Parameters("@Cd_NCMPosicao").Value = CdNCMPosicao

				Try
            Excluir.ExecuteNonQuery()
        Catch ex As sqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Excluir, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region " Existe "

    ''' <summary>
    ''' Returns whether the existence query finds a first value. ExecuteScalar gives Nothing when
    ''' there is no row, CStr turns that into "", and the method returns False. A row whose first
    ''' column holds 1 gives "1" and True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer) As Boolean Implements INCMPosicaoCESTDAL._existe

        Dim SQL As String
        SQL = NCMPosicaoCESTDALSQL._existeSQLSelect(CdCEST, CdNCMCapitulo, CdNCMPosicao)

        Dim cmm As New sqlClient.SqlCommand(SQL, BDados.Conexao)

		' These are the same optional filters as in _consultar, so a filter left at its sentinel
		' is never bound.
		If CdCEST.Trim() <> "" Then
			With cmm
				.Parameters.Add("@CdCEST", SqlDbType.VarChar)
				.Parameters("@CdCEST").Value = CdCEST
			End With
		End If

		If CdNCMCapitulo <> -1 Then
			With cmm
				.Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
				.Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
			End With
		End If

		If CdNCMPosicao <> -1 Then
			With cmm
				.Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
				.Parameters("@CdNCMPosicao").Value = CdNCMPosicao
			End With
		End If

        Dim existe As String
        Try
            existe = CStr(cmm.ExecuteScalar)
            If existe <> String.Empty Then Return True Else Return False
        Catch ex As sqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region " Consultar Identificador "

    ''' <summary>
    ''' Reads a single integer from the identifier query. With no row, ExecuteScalar yields Nothing
    ''' and CInt turns it into 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements INCMPosicaoCESTDAL._consultarIdentificador

        Dim SQL As String
        SQL = NCMPosicaoCESTDALSQL._consultarSQLSelectIdentificador()

        Dim cmm As New sqlClient.SqlCommand(SQL, BDados.Conexao)

        Try
            Return CInt(cmm.ExecuteScalar)
        Catch ex As sqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region " Obter CheckSum "

    ''' <summary>
    ''' Returns the checksum stored for one key. A NULL value gives 0, and so does no row at all,
    ''' because CInt(Nothing) is 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer) As Integer Implements INCMPosicaoCESTDAL._obterNoCheckSum

        Dim SQL As String
        SQL = NCMPosicaoCESTDALSQL._obterNoCheckSumSQLSelect(CdCEST, CdNCMCapitulo, CdNCMPosicao)

        Dim cmm As New sqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdCEST.Trim() <> "" Then
            With cmm
                .Parameters.Add("@CdCEST", SqlDbType.VarChar)
                .Parameters("@CdCEST").Value = CdCEST
            End With
        End If

        If CdNCMCapitulo <> -1 Then
            With cmm
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If

        If CdNCMPosicao <> -1 Then
            With cmm
                .Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
                .Parameters("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If

        Try
            ' When the first result is not NULL the query runs a second time, and the value
            ' returned is the one from that second run.
            If IsDBNull(cmm.ExecuteScalar) Then Return 0 Else Return CInt(cmm.ExecuteScalar)
        Catch ex As sqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Binds only the three keys on the per-row checksum update command. A sentinel key becomes
    ''' NULL, the same way _alterar maps it.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMPosicaoCESTBO As NCMPosicaoCESTBO) Implements INCMPosicaoCESTDAL._atualizarCheckSumDeRegistroPAF

        Dim Atualizar As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With NCMPosicaoCESTBO
					If .CdCEST <> String.Empty Then
						Atualizar.Parameters("@Cd_CEST").Value = .CdCEST
					Else
						Atualizar.Parameters("@Cd_CEST").Value = DBNull.Value
					End If

					If .CdNCMCapitulo <> -1 Then
						Atualizar.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
					Else
						Atualizar.Parameters("@Cd_NCMCapitulo").Value = DBNull.Value
					End If

					If .CdNCMPosicao <> -1 Then
						Atualizar.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao
					Else
						Atualizar.Parameters("@Cd_NCMPosicao").Value = DBNull.Value
					End If

        End With

        Try
            Atualizar.ExecuteNonQuery()
        Catch ex As sqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Atualizar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update, which takes no parameters, so it always covers the
    ''' whole table the SQL text names.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements INCMPosicaoCESTDAL._atualizarCheckSumDeTabelaPAF

        Dim Atualizar As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            Atualizar.ExecuteNonQuery()
        Catch ex As sqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Atualizar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region " Validar CheckSum "

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0; any other value leaves
    ''' confere False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements INCMPosicaoCESTDAL._validarCheckSumDeTabelaPAF

        Dim SQL As String
        SQL = NCMPosicaoCESTDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim cmm As New sqlClient.SqlCommand(SQL, BDados.Conexao)

        Dim confere As Boolean = False
        Try
            ' ExecuteScalar returns Object, so this comparison with 0 is made at run time on
            ' whatever numeric type the query returns.
            If cmm.ExecuteScalar = 0 Then confere = True
            Return confere
        Catch ex As sqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Checks one row's checksum. A zero scalar counts as a match, and anything else returns the
    ''' Boolean default of False.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMPosicaoCESTBO As NCMPosicaoCESTBO) As Boolean Implements INCMPosicaoCESTDAL._validarCheckSumDeRegistroPAF

        Dim SQL As String
        SQL = NCMPosicaoCESTDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim cmm As New sqlClient.SqlCommand(SQL, BDados.Conexao)
        ' Unlike the write methods, a key left at its sentinel is omitted here instead of bound as
        ' DBNull, and AddWithValue infers each parameter's type from the value.
        With NCMPosicaoCESTBO
					If .CdCEST <> String.Empty Then
						cmm.Parameters.AddWithValue("@Cd_CEST", .CdCEST)
					End If

					If .CdNCMCapitulo <> -1 Then
						cmm.Parameters.AddWithValue("@Cd_NCMCapitulo", .CdNCMCapitulo)
					End If

					If .CdNCMPosicao <> -1 Then
						cmm.Parameters.AddWithValue("@Cd_NCMPosicao", .CdNCMPosicao)
					End If

        End With

        Dim confere As Boolean
        Try
            If cmm.ExecuteScalar = 0 Then confere = True
            Return confere
        Catch ex As sqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#End Region

#Region " Consultar Comando "

#Region " Incluir "

    ''' <summary>
    ''' Declares the insert parameters with fixed types and source column names but no values;
    ''' _incluir fills every one of them before it executes.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQL As String = NCMPosicaoCESTDALSQL._consultarSQLInsert()
        Dim cmm As New sqlClient.SqlCommand(SQL, conexao)
        cmm.Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
						cmm.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
						cmm.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
						cmm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return cmm

    End Function

#End Region

#Region " Atualizar "

    ''' <summary>
    ''' Declares the same four parameters as the insert factory, so _alterar can share the value
    ''' mapping used by _incluir.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQL As String = NCMPosicaoCESTDALSQL._consultarSQLUpdate()
        Dim cmm As New sqlClient.SqlCommand(SQL, conexao)
        cmm.Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
						cmm.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
						cmm.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
						cmm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return cmm

    End Function

#End Region

#Region " Excluir "

    ''' <summary>
    ''' Declares only the three key parameters; _excluir sets their values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer) As System.Data.Common.DbCommand

        Dim SQL As String = NCMPosicaoCESTDALSQL._consultarSQLDelete()
        Dim cmm As New sqlClient.SqlCommand(SQL, conexao)
        cmm.Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
						cmm.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
						cmm.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")


        Return cmm

    End Function

#End Region

#Region " Atualizar CheckSum "

    ''' <summary>
    ''' Declares the three key parameters for the per-row checksum update;
    ''' _atualizarCheckSumDeRegistroPAF fills them.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQL As String = NCMPosicaoCESTDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmm As New sqlClient.SqlCommand(SQL, conexao)
        cmm.Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
						cmm.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
						cmm.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")

        Return cmm

    End Function

    ''' <summary>
    ''' Returns the table-wide checksum update as a command with no parameters, ready to run on the
    ''' given connection.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQL As String = NCMPosicaoCESTDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmm As New sqlClient.SqlCommand(SQL, conexao)

        Return cmm

    End Function


#End Region

#End Region

End Class
