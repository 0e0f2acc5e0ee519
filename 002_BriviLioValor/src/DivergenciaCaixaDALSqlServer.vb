' Reads and writes cash divergence records in SQL Server, each identified by a cash code and a
' divergence type code, through the IDivergenciaCaixaDAL contract. Every method takes the
' BancoDeDados wrapper, builds a SqlCommand on its connection from SQL text supplied by
' DivergenciaCaixaDALSQL, binds parameters and runs it. Reads return an open DbDataReader or a
' scalar. Insert, update, delete and the checksum updates run as non-queries through builders in
' the Comandos region, which declare parameters that the callers then fill. A SqlException is
' rethrown as ExecuteSqlException, built from MergeSqlEParametro of the failing command and the
' exception, with the original kept as inner exception.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common

Public Class DivergenciaCaixaDALSqlServer
    Implements IDivergenciaCaixaDAL

    ''' <summary>
    ''' Returns a reader over the rows matching the given codes, where 0 means the code was not
    ''' given. The reader stays open on the shared connection, so the caller must close it before
    ''' running another command on that connection unless the connection allows multiple active
    ''' result sets.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdCaixa As Integer = 0, Optional CdTipoDivergenciaCaixa As Integer = 0) As System.Data.Common.DbDataReader Implements IDivergenciaCaixaDAL._consultar

        ' The same codes go to the SQL builder and to the parameter checks below, so the text and
        ' the bound parameters must agree: a placeholder left in the text without a parameter
        ' makes SQL Server reject the command.
        Dim SQL As String = DivergenciaCaixaDALSQL._consultarSQLSelect(CdCaixa, CdTipoDivergenciaCaixa)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        ' A code of 0 gets no parameter; for example CdCaixa 5 and CdTipoDivergenciaCaixa 0 binds
        ' only @CdCaixa = 5.
        If CdCaixa <> 0 Then
            With cmd
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters.Item("@CdCaixa").Value = CdCaixa
            End With
        End If

        If CdTipoDivergenciaCaixa <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoDivergenciaCaixa", SqlDbType.Int)
                .Parameters.Item("@CdTipoDivergenciaCaixa").Value = CdTipoDivergenciaCaixa
            End With
        End If
        ' ExecuteReader sits inside the Try so SQL errors are rewrapped with the command's
        ' details; any other exception is thrown again as it is.
        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds the codes exactly as _consultar does but uses the text from _obterSQLSelect; the codes
    ''' are taken ByRef but only read, and the open reader is again the caller's to close.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCaixa As Integer, ByRef CdTipoDivergenciaCaixa As Integer) As System.Data.Common.DbDataReader Implements IDivergenciaCaixaDAL._obter

        Dim SQL As String = DivergenciaCaixaDALSQL._obterSQLSelect(CdCaixa, CdTipoDivergenciaCaixa)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        If CdCaixa <> 0 Then
            With cmd
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters.Item("@CdCaixa").Value = CdCaixa
            End With
        End If

        If CdTipoDivergenciaCaixa <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoDivergenciaCaixa", SqlDbType.Int)
                .Parameters.Item("@CdTipoDivergenciaCaixa").Value = CdTipoDivergenciaCaixa
            End With
        End If
        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the business object, mapping each field to a value or DBNull: integer
    ''' codes of 0 and a Nothing description become NULL, while the flag and the amount are sent
    ''' unless they hold DBNull.Value.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef DivergenciaCaixaBO As DivergenciaCaixaBO) Implements IDivergenciaCaixaDAL._incluir

        Dim CommandBase As System.Data.Common.DbCommand
        ' The builder declares all six parameters with their types and sizes, so only values are
        ' set here; indexing a name the builder did not declare would throw.
        CommandBase = _consultarComandoIncluir(BDados.Conexao)

        With DivergenciaCaixaBO
            ' Zero is read as no value, so a row inserted with CdCaixa 0 gets NULL in Cd_Caixa,
            ' not 0.
            If .CdCaixa <> 0 Then
                CommandBase.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                CommandBase.Parameters("@Cd_Caixa").Value = Convert.DBNull
            End If
            If .CdTipoDivergenciaCaixa <> 0 Then
                CommandBase.Parameters("@Cd_TipoDivergenciaCaixa").Value = .CdTipoDivergenciaCaixa
            Else
                CommandBase.Parameters("@Cd_TipoDivergenciaCaixa").Value = Convert.DBNull
            End If
            ' An empty string is not Nothing, so it is stored as an empty description rather than
            ' NULL.
            If .DsDivergencia IsNot Nothing Then
                CommandBase.Parameters("@Ds_Divergencia").Value = .DsDivergencia
            Else
                CommandBase.Parameters("@Ds_Divergencia").Value = Convert.DBNull
            End If
            ' IsDBNull matches only DBNull.Value, so a value such as False or 0 is still sent as
            ' it is.
            If Not IsDBNull(.IcSincronizado) Then
                CommandBase.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                CommandBase.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlDivergencia) Then
                CommandBase.Parameters("@Vl_Divergencia").Value = .VlDivergencia
            Else
                CommandBase.Parameters("@Vl_Divergencia").Value = Convert.DBNull
            End If
            If .CdCaixaOrigem <> 0 Then
                CommandBase.Parameters("@Cd_CaixaOrigem").Value = .CdCaixaOrigem
            Else
                CommandBase.Parameters("@Cd_CaixaOrigem").Value = Convert.DBNull
            End If
        End With
        Try
            CommandBase.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(CommandBase, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef DivergenciaCaixaBO As DivergenciaCaixaBO) Implements IDivergenciaCaixaDAL._alterar

        Dim CommandBase As System.Data.Common.DbCommand
        CommandBase = _consultarComandoAtualizar(BDados.Conexao)

        With DivergenciaCaixaBO
            If .CdCaixa <> 0 Then
                CommandBase.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                CommandBase.Parameters("@Cd_Caixa").Value = Convert.DBNull
            End If
            If .CdTipoDivergenciaCaixa <> 0 Then
                CommandBase.Parameters("@Cd_TipoDivergenciaCaixa").Value = .CdTipoDivergenciaCaixa
            Else
                CommandBase.Parameters("@Cd_TipoDivergenciaCaixa").Value = Convert.DBNull
            End If
            If .DsDivergencia IsNot Nothing Then
                CommandBase.Parameters("@Ds_Divergencia").Value = .DsDivergencia
            Else
                CommandBase.Parameters("@Ds_Divergencia").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                CommandBase.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                CommandBase.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlDivergencia) Then
                CommandBase.Parameters("@Vl_Divergencia").Value = .VlDivergencia
            Else
                CommandBase.Parameters("@Vl_Divergencia").Value = Convert.DBNull
            End If
            If .CdCaixaOrigem <> 0 Then
                CommandBase.Parameters("@Cd_CaixaOrigem").Value = .CdCaixaOrigem
            Else
                CommandBase.Parameters("@Cd_CaixaOrigem").Value = Convert.DBNull
            End If
        End With
        ' The affected-row count from ExecuteNonQuery is ignored, so updating codes that have no
        ' row completes without error.
        Try
            CommandBase.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(CommandBase, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the two codes bound as given: unlike _incluir and _alterar, a 0 is sent as 0, not
    ''' NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCaixa As Integer, ByRef CdTipoDivergenciaCaixa As Integer) Implements IDivergenciaCaixaDAL._excluir
        Dim CommandBase As System.Data.Common.DbCommand
        CommandBase = _consultarComandoExcluir(BDados.Conexao, CdCaixa, CdTipoDivergenciaCaixa)
        CommandBase.Parameters("@Cd_Caixa").Value = CdCaixa
        CommandBase.Parameters("@Cd_TipoDivergenciaCaixa").Value = CdTipoDivergenciaCaixa
        Try
            CommandBase.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(CommandBase, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the existence query returns a non-empty first value, binding the codes under
    ''' the same zero rule as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCaixa As Integer, ByRef CdTipoDivergenciaCaixa As Integer) As Boolean Implements IDivergenciaCaixaDAL._existe
        Dim SQL As String = DivergenciaCaixaDALSQL._existeSQLSelect(CdCaixa, CdTipoDivergenciaCaixa)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        ' Receives ExecuteScalar's Object result converted to String by late binding.
        Dim value As String


        If CdCaixa <> 0 Then

            With cmd
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters.Item("@CdCaixa").Value = CdCaixa
            End With

        End If

        If CdTipoDivergenciaCaixa <> 0 Then

            With cmd
                .Parameters.Add("@CdTipoDivergenciaCaixa", SqlDbType.Int)
                .Parameters.Item("@CdTipoDivergenciaCaixa").Value = CdTipoDivergenciaCaixa
            End With

        End If

        Try
            value = cmd.ExecuteScalar
            ' When no row comes back ExecuteScalar gives Nothing, which Visual Basic string
            ' comparison treats as equal to String.Empty, so the result is False; a non-empty
            ' first column such as "1" gives True.
            If value <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the single value of the identifier query converted implicitly to Integer; it takes
    ''' no codes, only the connection.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IDivergenciaCaixaDAL._consultarIdentificador
        Dim SQL As String = DivergenciaCaixaDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar from _obterNoCheckSumSQLSelect for the two codes as an Integer, with 0
    ''' standing for a DBNull result; codes follow the same zero rule as _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCaixa As Integer, ByRef CdTipoDivergenciaCaixa As Integer) As Integer Implements IDivergenciaCaixaDAL._obterNoCheckSum
        Dim SQL As String = DivergenciaCaixaDALSQL._obterNoCheckSumSQLSelect(CdCaixa, CdTipoDivergenciaCaixa)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        If CdCaixa <> 0 Then
            With cmd
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters.Item("@CdCaixa").Value = CdCaixa
            End With
        End If

        If CdTipoDivergenciaCaixa <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoDivergenciaCaixa", SqlDbType.Int)
                .Parameters.Item("@CdTipoDivergenciaCaixa").Value = CdTipoDivergenciaCaixa
            End With
        End If
        Try
            ' The query runs once to test for DBNull and, when the result is not DBNull, runs
            ' again to produce the returned value, so that path executes it twice.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            End If
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-record checksum update for one row, binding only its two codes with 0 sent as
    ''' NULL as in _incluir; the object's other fields are not read.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef DivergenciaCaixaBO As DivergenciaCaixaBO) Implements IDivergenciaCaixaDAL._atualizarCheckSumDeRegistroPAF

        Dim CommandBase As System.Data.Common.DbCommand
        CommandBase = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With DivergenciaCaixaBO
            If .CdCaixa <> 0 Then
                CommandBase.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                CommandBase.Parameters("@Cd_Caixa").Value = Convert.DBNull
            End If

            If .CdTipoDivergenciaCaixa <> 0 Then
                CommandBase.Parameters("@Cd_TipoDivergenciaCaixa").Value = .CdTipoDivergenciaCaixa
            Else
                CommandBase.Parameters("@Cd_TipoDivergenciaCaixa").Value = Convert.DBNull
            End If
        End With

        Try
            CommandBase.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(CommandBase, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update with no parameters, so its SQL text must hold no
    ''' placeholders.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IDivergenciaCaixaDAL._atualizarCheckSumDeTabelaPAF

        Dim CommandBase As System.Data.Common.DbCommand
        CommandBase = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            CommandBase.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(CommandBase, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0, compared late-bound on
    ''' Object: a result of 0 gives True and 2 gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IDivergenciaCaixaDAL._validarCheckSumDeTabelaPAF

        Dim SQL As String = DivergenciaCaixaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        Dim Retorno As Boolean = False
        Try
            If cmd.ExecuteScalar() = 0 Then
                Retorno = True
            End If
            Return Retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Checks one row using the two codes from the object; the parameters are declared inline here
    ''' rather than by a Comandos builder, and codes of 0 are bound as NULL.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef DivergenciaCaixaBO As DivergenciaCaixaBO) As Boolean Implements IDivergenciaCaixaDAL._validarCheckSumDeRegistroPAF
        Dim SQL As String = DivergenciaCaixaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        cmd.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
        cmd.Parameters.Add("@Cd_TipoDivergenciaCaixa", SqlDbType.Int, 10, "Cd_TipoDivergenciaCaixa")

        ' Defaults to False, so only a scalar equal to 0 sets it to True.
        Dim Retorno As Boolean
        With DivergenciaCaixaBO
            If .CdCaixa <> 0 Then
                cmd.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                cmd.Parameters("@Cd_Caixa").Value = Convert.DBNull
            End If
            If .CdTipoDivergenciaCaixa <> 0 Then
                cmd.Parameters("@Cd_TipoDivergenciaCaixa").Value = .CdTipoDivergenciaCaixa
            Else
                cmd.Parameters("@Cd_TipoDivergenciaCaixa").Value = Convert.DBNull
            End If
        End With

        Try
            If cmd.ExecuteScalar() = 0 Then
                Retorno = True
            End If
            Return Retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region "Comandos"
    ''' <summary>
    ''' Builds the insert command and declares its six parameters with types, sizes and source
    ''' column names; values stay unset for _incluir to fill, so the names here must match both
    ''' _incluir and the SQL text.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = DivergenciaCaixaDALSQL._consultarSQLInsert()
        Dim cmd As New SqlCommand(SQL, conexao)
        cmd.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
        cmd.Parameters.Add("@Cd_TipoDivergenciaCaixa", SqlDbType.Int, 10, "Cd_TipoDivergenciaCaixa")
        ' A size of 200 caps the description: SqlClient sends a longer string truncated to that
        ' length.
        cmd.Parameters.Add("@Ds_Divergencia", SqlDbType.VarChar, 200, "Ds_Divergencia")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Vl_Divergencia", SqlDbType.Decimal, 15, "Vl_Divergencia")
        cmd.Parameters.Add("@Cd_CaixaOrigem", SqlDbType.Int, 10, "Cd_CaixaOrigem")
        Return cmd

    End Function

    ''' <summary>
    ''' Mirrors _consultarComandoIncluir with the update text and the same six parameters, so
    ''' _alterar can reuse the insert's field mapping unchanged.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = DivergenciaCaixaDALSQL._consultarSQLUpdate()
        Dim cmd As New SqlCommand(SQL, conexao)
        cmd.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
        cmd.Parameters.Add("@Cd_TipoDivergenciaCaixa", SqlDbType.Int, 10, "Cd_TipoDivergenciaCaixa")
        cmd.Parameters.Add("@Ds_Divergencia", SqlDbType.VarChar, 200, "Ds_Divergencia")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Vl_Divergencia", SqlDbType.Decimal, 15, "Vl_Divergencia")
        cmd.Parameters.Add("@Cd_CaixaOrigem", SqlDbType.Int, 10, "Cd_CaixaOrigem")
        Return cmd

    End Function

    ''' <summary>
    ''' Declares only the two key parameters for the delete text; _excluir sets their values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdCaixa As Integer, ByRef CdTipoDivergenciaCaixa As Integer) As DbCommand

        Dim SQL As String = DivergenciaCaixaDALSQL._consultarSQLDelete()
        Dim cmd As New SqlCommand(SQL, conexao)
        cmd.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
        cmd.Parameters.Add("@Cd_TipoDivergenciaCaixa", SqlDbType.Int, 10, "Cd_TipoDivergenciaCaixa")
        Return cmd

    End Function
    ''' <summary>
    ''' The DirectCast requires the connection to be a SqlConnection and throws InvalidCastException
    ''' for any other DbConnection.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As DbCommand
        Dim SQL As String = DivergenciaCaixaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim cmd As New SqlCommand(SQL, DirectCast(conexao, SqlConnection))
        cmd.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
        cmd.Parameters.Add("@Cd_TipoDivergenciaCaixa", SqlDbType.Int, 10, "Cd_TipoDivergenciaCaixa")
        Return cmd
    End Function

    ''' <summary>
    ''' Builds the table-level checksum command under the same SqlConnection cast, with no
    ''' parameters declared.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As DbCommand
        Dim SQL As String = DivergenciaCaixaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim cmd As New SqlCommand(SQL, DirectCast(conexao, SqlConnection))
        Return cmd
    End Function
#End Region

End Class
