' Stores and reads product groups in SQL Server. Each method takes SQL text from
' GrupoProdutoDALSQL, wraps it in a SqlCommand on the connection held by BancoDeDados, binds
' values, and runs it as a reader, scalar or non-query. Insert, update, delete and the per-record
' checksum update get their commands from the private factories at the end, which declare the
' parameters up front so that the callers only assign values; the read methods add parameters
' inline. A SqlException from any execution is rethrown as ExecuteSqlException, with a message
' built by ParaString.MergeSqlEParametro from the failing command and the original kept as inner
' exception.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Text
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

Public Class GrupoProdutoDALSqlServer
    Implements IGrupoProdutoDAL

    ''' <summary>
    ''' Returns an open reader over product groups, filtered by code and/or name and ordered by the
    ''' given column. The caller must close it before running another command on the same connection
    ''' unless that connection allows multiple active result sets. The same three arguments go to
    ''' the SQL builder, so the text it returns and the parameters bound below must agree.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdGrupoProduto As Integer = 0, Optional ByVal NmGrupoProduto As String = "", Optional ByVal NmCampoParaOrdernar As String = "") As DbDataReader Implements IGrupoProdutoDAL._consultar
        Dim sql As String = GrupoProdutoDALSQL._consultarSQLSelect(CdGrupoProduto, NmGrupoProduto, NmCampoParaOrdernar)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        ' Zero means no code filter: @CdGrupoProduto is bound only for a nonzero code, so
        ' CdGrupoProduto = 5 binds Int 5 and 0 binds nothing.
        If CdGrupoProduto <> 0 Then
			With cmd
				.Parameters.Add("@CdGrupoProduto", SqlDbType.Int)
				.Parameters("@CdGrupoProduto").Value = CdGrupoProduto
			End With
		End If

        ' A blank or whitespace-only name adds no parameter. Trim is used only for this test, so
        ' the name is bound untrimmed, with the VarChar size taken from the value because none is
        ' given.
        If NmGrupoProduto.Trim <> String.Empty Then
            With cmd
                .Parameters.Add("@NmGrupoProduto", SqlDbType.VarChar)
                .Parameters("@NmGrupoProduto").Value = NmGrupoProduto
            End With
        End If

        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            ' Database errors leave as ExecuteSqlException carrying the command details, with the
            ' SqlException as inner exception; other exceptions are thrown again as they are.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch excecao As Exception
            Throw excecao
        End Try

    End Function
#Region "Membros de IGrupoProdutoDAL"

    ''' <summary>
    ''' Returns an open reader for one group by code, with the same zero rule and reader ownership
    ''' as _consultar.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdGrupoProduto As Integer) As DbDataReader Implements IGrupoProdutoDAL._obter
        Dim sql As String = GrupoProdutoDALSQL._obterSQLSelect(CdGrupoProduto)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdGrupoProduto <> 0 Then
			With cmd
				.Parameters.Add("@CdGrupoProduto", SqlDbType.Int)
				.Parameters("@CdGrupoProduto").Value = CdGrupoProduto
			End With
		End If

        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch excecao As Exception
            Throw excecao
        End Try

    End Function

    ''' <summary>
    ''' Inserts one group using the command from _consultarComandoIncluir, whose parameters already
    ''' exist, so each branch below only assigns a value. A code of 0 is sent as NULL rather than 0,
    ''' value properties holding DBNull are sent as NULL, and a Nothing name or image is also sent
    ''' as NULL.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef GrupoProdutoBO As GrupoProdutoBO) Implements IGrupoProdutoDAL._incluir
        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

		With GrupoProdutoBO
			If .CdGrupoProduto <> 0 Then
				cmd.Parameters("@Cd_GrupoProduto").Value = .CdGrupoProduto
			Else
				cmd.Parameters("@Cd_GrupoProduto").Value = System.Convert.DBNull
			End If
			If Not IsDBNull(.IcSincronizado) Then
				cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
			End If
			' The parameter was declared with size 30, so SqlClient sends at most 30 characters of
			' the name.
			If Not .NmGrupoProduto Is Nothing Then
				cmd.Parameters("@Nm_GrupoProduto").Value = .NmGrupoProduto
			Else
				cmd.Parameters("@Nm_GrupoProduto").Value = System.Convert.DBNull
			End If
			If Not IsDBNull(.TxDespesa) Then
				cmd.Parameters("@Tx_Despesa").Value = .TxDespesa
			Else
				cmd.Parameters("@Tx_Despesa").Value = System.Convert.DBNull
			End If
			If Not IsDBNull(.TxMargem) Then
				cmd.Parameters("@Tx_Margem").Value = .TxMargem
			Else
				cmd.Parameters("@Tx_Margem").Value = System.Convert.DBNull
			End If
			If Not IsDBNull(.VlDespesa) Then
				cmd.Parameters("@Vl_Despesa").Value = .VlDespesa
			Else
				cmd.Parameters("@Vl_Despesa").Value = System.Convert.DBNull
			End If
			' The image parameter was declared with a size of 3000000, which bounds the bytes
			' sent.
			If Not .ImGrupoProduto Is Nothing Then
				cmd.Parameters("@Im_GrupoProduto").Value = .ImGrupoProduto
			Else
				cmd.Parameters("@Im_GrupoProduto").Value = System.Convert.DBNull
			End If
		End With

		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch excecao As Exception
			Throw excecao
		End Try
	End Sub

	''' <summary>
	''' Binds the same seven values as _incluir, with the same NULL rules, to the update command.
	''' When a column changes, keep both blocks and both factories in step.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef GrupoProdutoBO As GrupoProdutoBO) Implements IGrupoProdutoDAL._alterar
		Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

		With GrupoProdutoBO
			If .CdGrupoProduto <> 0 Then
				cmd.Parameters("@Cd_GrupoProduto").Value = .CdGrupoProduto
			Else
				cmd.Parameters("@Cd_GrupoProduto").Value = System.Convert.DBNull
			End If
			If Not IsDBNull(.IcSincronizado) Then
				cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
			End If
			If Not .NmGrupoProduto Is Nothing Then
				cmd.Parameters("@Nm_GrupoProduto").Value = .NmGrupoProduto
			Else
				cmd.Parameters("@Nm_GrupoProduto").Value = System.Convert.DBNull
			End If
			If Not IsDBNull(.TxDespesa) Then
				cmd.Parameters("@Tx_Despesa").Value = .TxDespesa
			Else
				cmd.Parameters("@Tx_Despesa").Value = System.Convert.DBNull
			End If
			If Not IsDBNull(.TxMargem) Then
				cmd.Parameters("@Tx_Margem").Value = .TxMargem
			Else
				cmd.Parameters("@Tx_Margem").Value = System.Convert.DBNull
			End If
			If Not IsDBNull(.VlDespesa) Then
				cmd.Parameters("@Vl_Despesa").Value = .VlDespesa
			Else
				cmd.Parameters("@Vl_Despesa").Value = System.Convert.DBNull
			End If
			If Not .ImGrupoProduto Is Nothing Then
				cmd.Parameters("@Im_GrupoProduto").Value = .ImGrupoProduto
			Else
				cmd.Parameters("@Im_GrupoProduto").Value = System.Convert.DBNull
			End If
		End With

		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch excecao As Exception
			Throw excecao
		End Try
	End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdGrupoProduto As Integer) Implements IGrupoProdutoDAL._excluir
        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdGrupoProduto)
        cmd.Parameters("@Cd_GrupoProduto").Value = CdGrupoProduto

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub

	''' <summary>
	''' Reports whether the existence query yields a non-empty value for the code; a code of 0 binds
	''' no parameter.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdGrupoProduto As Integer) As Boolean Implements IGrupoProdutoDAL._existe
		Dim sql As String = GrupoProdutoDALSQL._existeSQLSelect(CdGrupoProduto)
		Dim cmd As New SqlCommand(sql, BDados.Conexao)

		If CdGrupoProduto <> 0 Then
			With cmd
				.Parameters.Add("@CdGrupoProduto", SqlDbType.Int)
				.Parameters("@CdGrupoProduto").Value = CdGrupoProduto
			End With
		End If


		Try
			' The scalar is converted to String. With no row it is Nothing, and VB compares
			' Nothing as equal to String.Empty, so both no row and an empty value give False; any
			' other text gives True.
			Dim nome As String = cmd.ExecuteScalar()
			If nome <> String.Empty Then
				Return True
			Else
				Return False
			End If
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch excecao As Exception
			Throw excecao
		End Try
	End Function
	''' <summary>
	''' Returns the identifier query's scalar converted to Integer; no parameters are bound.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IGrupoProdutoDAL._consultarIdentificador
		Dim sql As String = GrupoProdutoDALSQL._consultarSQLSelectIdentificador
		Dim cmd As New SqlCommand(sql, BDados.Conexao)

		Try
			Return cmd.ExecuteScalar()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch excecao As Exception
			Throw excecao
		End Try
	End Function
#End Region

    ''' <summary>
    ''' Reads the stored checksum of one group as an Integer, giving 0 when the query yields DBNull.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdGrupoProduto As Integer) As Integer Implements IGrupoProdutoDAL._obterNoCheckSum
        Dim sql As String = GrupoProdutoDALSQL._obterNoCheckSumSQLSelect(CdGrupoProduto)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdGrupoProduto <> 0 Then
            With cmd
                .Parameters.Add("@CdGrupoProduto", SqlDbType.Int)
                .Parameters("@CdGrupoProduto").Value = CdGrupoProduto
            End With
        End If


        Try
            ' The command runs once for the DBNull test and, when that test fails, again for the
            ' value returned.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return 0
            Else
                Return cmd.ExecuteScalar()
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-record checksum update for one group, binding only its code, which is sent as
    ''' NULL when it is 0.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoProdutoBO As GrupoProdutoBO) Implements IGrupoProdutoDAL._atualizarCheckSumDeRegistroPAF

        Dim cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

		With GrupoProdutoBO
			If .CdGrupoProduto <> 0 Then
				cmd.Parameters("@Cd_GrupoProduto").Value = .CdGrupoProduto
			Else
				cmd.Parameters("@Cd_GrupoProduto").Value = System.Convert.DBNull
			End If
		End With

		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch excecao As Exception
			Throw excecao
		End Try
	End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update; its command carries no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IGrupoProdutoDAL._atualizarCheckSumDeTabelaPAF

        Dim cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub


    ''' <summary>
    ''' Gives True only when the validation scalar equals 0: a result of 0 gives True, and 3 gives
    ''' False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IGrupoProdutoDAL._validarCheckSumDeTabelaPAF

        Dim sql As String = GrupoProdutoDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        Dim retorno As Boolean = False
        Try
            If cmd.ExecuteScalar() = 0 Then
                retorno = True
            End If
            Return retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Applies the same 0-means-True rule to a single group. retorno starts as False by default,
    ''' and the code is bound as NULL when it is 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoProdutoBO As GrupoProdutoBO) As Boolean Implements IGrupoProdutoDAL._validarCheckSumDeRegistroPAF
        Dim sql As String = GrupoProdutoDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        Dim retorno As Boolean
        ' Declared inline with the same name, type and source column as in the factories below, so
        ' the validation text must use @Cd_GrupoProduto.
        cmd.Parameters.Add("@Cd_GrupoProduto", SqlDbType.Int, 10, "Cd_GrupoProduto")
        With GrupoProdutoBO
            If .CdGrupoProduto <> 0 Then
                cmd.Parameters("@Cd_GrupoProduto").Value = .CdGrupoProduto
            Else
                cmd.Parameters("@Cd_GrupoProduto").Value = System.Convert.DBNull
            End If
        End With

        Try
            If cmd.ExecuteScalar() = 0 Then
                retorno = True
            End If
            Return retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

#Region "Métodos Private"

    ''' <summary>
    ''' Declares every insert parameter with its type, size and source column, and _incluir assigns
    ''' the values. The names here must match those in the insert text and those used in _incluir,
    ''' because looking up a missing name in Parameters throws.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = GrupoProdutoDALSQL._consultarSQLInsert()
        Dim cmd As SqlCommand = New SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_GrupoProduto", SqlDbType.Int, 10, "Cd_GrupoProduto")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_GrupoProduto", SqlDbType.VarChar, 30, "Nm_GrupoProduto")
        cmd.Parameters.Add("@Tx_Despesa", SqlDbType.Decimal, 15, "Tx_Despesa")
        cmd.Parameters.Add("@Tx_Margem", SqlDbType.Decimal, 15, "Tx_Margem")
        cmd.Parameters.Add("@Vl_Despesa", SqlDbType.Decimal, 15, "Vl_Despesa")
        cmd.Parameters.Add("@Im_GrupoProduto", SqlDbType.Image, 3000000, "Im_GrupoProduto")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same parameters as _consultarComandoIncluir, but for the update text used by
    ''' _alterar.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = GrupoProdutoDALSQL._consultarSQLUpdate()
        Dim cmd As SqlCommand = New SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_GrupoProduto", SqlDbType.Int, 10, "Cd_GrupoProduto")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_GrupoProduto", SqlDbType.VarChar, 30, "Nm_GrupoProduto")
        cmd.Parameters.Add("@Tx_Despesa", SqlDbType.Decimal, 15, "Tx_Despesa")
        cmd.Parameters.Add("@Tx_Margem", SqlDbType.Decimal, 15, "Tx_Margem")
        cmd.Parameters.Add("@Vl_Despesa", SqlDbType.Decimal, 15, "Vl_Despesa")
        cmd.Parameters.Add("@Im_GrupoProduto", SqlDbType.Image, 3000000, "Im_GrupoProduto")

        Return cmd
    End Function

	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdGrupoProduto As Integer) As DbCommand
		Dim sql As String = GrupoProdutoDALSQL._consultarSQLDelete()
		Dim cmd As SqlCommand = New SqlCommand(sql, conexao)

		cmd.Parameters.Add("@Cd_GrupoProduto", SqlDbType.Int, 10, "Cd_GrupoProduto")

		Return cmd
	End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = GrupoProdutoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmd As SqlCommand = New SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_GrupoProduto", SqlDbType.Int, 10, "Cd_GrupoProduto")

        Return cmd
    End Function

    ''' <summary>
    ''' The table-wide checksum update takes no parameters, so the command is returned as built.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        Dim sql As String = GrupoProdutoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Return New SqlCommand(sql, conexao)
    End Function


#End Region

End Class
