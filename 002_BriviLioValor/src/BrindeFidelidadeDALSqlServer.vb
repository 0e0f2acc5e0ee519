' Runs the SQL Server commands behind IBrindeFidelidadeDAL. The query methods take SQL text from
' BrindeFidelidadeDALSQL, bind only the filter parameters that hold a non-default value, and
' return a reader or a scalar. Insert and update bind every column of a BrindeFidelidadeBO onto a
' command built by one of the local factory methods, and delete binds only the key. All commands
' run on the connection held by the caller's BancoDeDados, which must be an open SqlConnection;
' nothing here opens, closes or disposes connections or commands. Every SqlException is rethrown
' as ExecuteSqlException, with a message merged from the command and the error.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient
Imports System.Data.Common

''' <summary>
''' Classe de acesso a dados utilizando banco SQL Server
''' </summary>
Public Class BrindeFidelidadeDALSqlServer
    Implements IBrindeFidelidadeDAL

#Region " IBrindeFidelidadeDAL "

#Region " _consultar "

    ''' <summary>
    ''' Consultar
    ''' </summary>
    ''' <returns>Datareader</returns>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdBrindeFidelidade As Integer = 0, Optional ByVal NmBrinde As String = "", Optional ByVal NoTipoBrindeFidelidade As Integer = 0, Optional ByVal IcDisponivelParaResgate As Integer = -1) As System.Data.Common.DbDataReader Implements IBrindeFidelidadeDAL._consultar
        ' In _consultar, each filter argument left at its default (0, blank text, or -1 for
        ' IcDisponivelParaResgate) means "no filter". The same four values go to the SQL builder,
        ' so the text it returns must reference each @ parameter exactly when the checks below add
        ' it.
        Dim sql As String = _
            BrindeFidelidadeDALSQL._consultarSQLSelect(CdBrindeFidelidade, NmBrinde, NoTipoBrindeFidelidade, IcDisponivelParaResgate)

        ' The cast throws InvalidCastException if BDados.Conexao is not a SqlConnection, and the
        ' connection must already be open for ExecuteReader to run.
        Dim cmd As SqlCommand = New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        If Not CdBrindeFidelidade = 0 Then
            With cmd
                .Parameters.Add("@CdBrindeFidelidade", SqlDbType.Int)
                .Parameters("@CdBrindeFidelidade").Value = CdBrindeFidelidade
            End With
        End If

        ' The test uses the trimmed name but binds the untrimmed value, so " ab " sends " ab "
        ' while "   " adds no parameter. A Nothing name fails here with NullReferenceException
        ' because Trim is called on it.
        If NmBrinde.Trim <> "" Then
            With cmd
                .Parameters.Add("@NmBrinde", SqlDbType.VarChar)
                .Parameters("@NmBrinde").Value = NmBrinde
            End With
        End If

        If Not NoTipoBrindeFidelidade = 0 Then
            With cmd
                .Parameters.Add("@NoTipoBrindeFidelidade", SqlDbType.Int)
                .Parameters("@NoTipoBrindeFidelidade").Value = NoTipoBrindeFidelidade
            End With
        End If

        ' Here -1 is the "any" marker, so both 0 and 1 act as filters: passing 0 binds
        ' @IcDisponivelParaResgate = 0 and restricts the result to rows with that flag value.
        If Not IcDisponivelParaResgate = -1 Then
            With cmd
                .Parameters.Add("@IcDisponivelParaResgate", SqlDbType.Int)
                .Parameters("@IcDisponivelParaResgate").Value = IcDisponivelParaResgate
            End With
        End If

        Try
            ' The reader is returned open and belongs to the caller, who must close it. On a
            ' connection without multiple active result sets, no other command can run until then.
            Return cmd.ExecuteReader
        Catch ex As SqlException
            ' The original SqlException is kept as the inner exception; other exceptions are
            ' rethrown with their type unchanged.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region " _obter "

    ''' <summary>
    ''' Obter
    ''' </summary>
    ''' <returns>Datareader</returns>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdBrindeFidelidade As Integer) As System.Data.Common.DbDataReader Implements IBrindeFidelidadeDAL._obter
        ' _obter follows the same pattern as _consultar with a single key. A code of 0 binds no
        ' parameter, so the SQL from _obterSQLSelect must not reference @CdBrindeFidelidade in
        ' that case.
        Dim sql As String = _
            BrindeFidelidadeDALSQL._obterSQLSelect(CdBrindeFidelidade)

        Dim cmd As SqlCommand = New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        If Not CdBrindeFidelidade = 0 Then
            With cmd
                .Parameters.Add("@CdBrindeFidelidade", SqlDbType.Int)
                .Parameters("@CdBrindeFidelidade").Value = CdBrindeFidelidade
            End With
        End If

        Try
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region " _incluir "

    ''' <summary>
    ''' Incluir
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef BrindeFidelidadeBO As BrindeFidelidadeBO) Implements IBrindeFidelidadeDAL._incluir
        ' _incluir gets a fresh command with all eight parameters already declared, fills each one
        ' from the business object, then runs a single ExecuteNonQuery.
        Dim icm As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With icm
            With BrindeFidelidadeBO
                ' A code of 0 is treated as "no code" and sent as SQL NULL, leaving the insert SQL
                ' to decide how a missing key is handled.
                If Not .CdBrindeFidelidade = 0 Then
                    icm.Parameters("@Cd_BrindeFidelidade").Value = .CdBrindeFidelidade
                Else
                    icm.Parameters("@Cd_BrindeFidelidade").Value = Convert.DBNull
                End If
                ' IsDBNull is true only when the property holds DBNull.Value; any other value,
                ' including False or 0, is bound as is.
                If Not IsDBNull(.IcDisponivelParaResgate) Then
                    icm.Parameters("@Ic_DisponivelParaResgate").Value = .IcDisponivelParaResgate
                Else
                    icm.Parameters("@Ic_DisponivelParaResgate").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    icm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    icm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                ' The image and name are tested for Nothing rather than DBNull, and Nothing
                ' becomes SQL NULL.
                If .ImBrinde IsNot Nothing Then
                    icm.Parameters("@Im_Brinde").Value = .ImBrinde
                Else
                    icm.Parameters("@Im_Brinde").Value = Convert.DBNull
                End If
                If .NmBrinde IsNot Nothing Then
                    ' The parameter was declared with size 50, so SqlParameter sends at most 50
                    ' characters of a longer name.
                    icm.Parameters("@Nm_Brinde").Value = .NmBrinde
                Else
                    icm.Parameters("@Nm_Brinde").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoTipoBrindeFidelidade) Then
                    icm.Parameters("@No_TipoBrindeFidelidade").Value = .NoTipoBrindeFidelidade
                Else
                    icm.Parameters("@No_TipoBrindeFidelidade").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtPonto) Then
                    icm.Parameters("@Qt_Ponto").Value = .QtPonto
                Else
                    icm.Parameters("@Qt_Ponto").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlDesconto) Then
                    icm.Parameters("@Vl_Desconto").Value = .VlDesconto
                Else
                    icm.Parameters("@Vl_Desconto").Value = Convert.DBNull
                End If
            End With
            Try
                ' The affected-row count from ExecuteNonQuery is discarded, so an insert that
                ' affects zero rows is not reported.
                .ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(icm, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

#End Region

#Region " _alterar "

    ''' <summary>
    ''' Atualizar
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef BrindeFidelidadeBO As BrindeFidelidadeBO) Implements IBrindeFidelidadeDAL._alterar
        ' _alterar binds exactly the same eight values as _incluir and differs only in the SQL
        ' text from _consultarSQLUpdate. Keep the two blocks in step when a column is added.
        Dim ucm As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With ucm
            With BrindeFidelidadeBO
                ' Here too a code of 0 becomes NULL, so @Cd_BrindeFidelidade in the update SQL
                ' receives NULL.
                If Not .CdBrindeFidelidade = 0 Then
                    ucm.Parameters("@Cd_BrindeFidelidade").Value = .CdBrindeFidelidade
                Else
                    ucm.Parameters("@Cd_BrindeFidelidade").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcDisponivelParaResgate) Then
                    ucm.Parameters("@Ic_DisponivelParaResgate").Value = .IcDisponivelParaResgate
                Else
                    ucm.Parameters("@Ic_DisponivelParaResgate").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    ucm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    ucm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                If .ImBrinde IsNot Nothing Then
                    ucm.Parameters("@Im_Brinde").Value = .ImBrinde
                Else
                    ucm.Parameters("@Im_Brinde").Value = Convert.DBNull
                End If
                If .NmBrinde IsNot Nothing Then
                    ucm.Parameters("@Nm_Brinde").Value = .NmBrinde
                Else
                    ucm.Parameters("@Nm_Brinde").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoTipoBrindeFidelidade) Then
                    ucm.Parameters("@No_TipoBrindeFidelidade").Value = .NoTipoBrindeFidelidade
                Else
                    ucm.Parameters("@No_TipoBrindeFidelidade").Value = Convert.DBNull
                End If
                If Not IsDBNull(.QtPonto) Then
                    ucm.Parameters("@Qt_Ponto").Value = .QtPonto
                Else
                    ucm.Parameters("@Qt_Ponto").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlDesconto) Then
                    ucm.Parameters("@Vl_Desconto").Value = .VlDesconto
                Else
                    ucm.Parameters("@Vl_Desconto").Value = Convert.DBNull
                End If
            End With
            Try
                ' The affected-row count is discarded, so an update whose key matches no row
                ' completes without error.
                .ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(ucm, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

#End Region

#Region " _excluir "

    ''' <summary>
    ''' Excluir
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBrindeFidelidade As Integer) Implements IBrindeFidelidadeDAL._excluir
        ' The factory in _excluir only declares @Cd_BrindeFidelidade, and its value is set on the
        ' next line. Unlike the query methods, the key is bound even when it is 0.
        Dim dcm As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdBrindeFidelidade)
        With dcm
            .Parameters("@Cd_BrindeFidelidade").Value = CdBrindeFidelidade
            Try
                ' The affected-row count is discarded, so deleting a code that does not exist
                ' raises no error.
                .ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dcm, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

#End Region

#Region " _existe "

    ''' <summary>
    ''' Existe
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdBrindeFidelidade As Integer) As Boolean Implements IBrindeFidelidadeDAL._existe
        ' _existe decides its result only by whether the first column of the first row reads as a
        ' non-empty string.
        Dim sql As String = _
            BrindeFidelidadeDALSQL._existeSQLSelect(CdBrindeFidelidade)

        Dim cmd As SqlCommand = New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        Dim strResultado As String

        If Not CdBrindeFidelidade = 0 Then
            With cmd
                .Parameters.Add("@CdBrindeFidelidade", SqlDbType.Int)
                .Parameters("@CdBrindeFidelidade").Value = CdBrindeFidelidade
            End With
        End If

        Try
            ' With no rows, ExecuteScalar returns Nothing and CStr keeps it Nothing; VB compares
            ' Nothing as equal to String.Empty, so the method returns False. A DBNull first column
            ' makes CStr throw InvalidCastException, which the general Catch rethrows.
            strResultado = CStr(cmd.ExecuteScalar())

            If strResultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region " _consultarIdentificador "

    ''' <summary>
    ''' Consultar Identificador
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IBrindeFidelidadeDAL._consultarIdentificador
        ' _consultarIdentificador reads one integer from the query built by
        ' _consultarSQLSelectIdentificador and binds no parameters.
        Dim sql As String = _
            BrindeFidelidadeDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As SqlCommand = New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        Try
            ' CInt(Nothing) yields 0 when the query returns no rows, while a DBNull value throws
            ' InvalidCastException.
            Return CInt(cmd.ExecuteScalar)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region " _obterNoCheckSum "

    ''' <summary>
    ''' Obter Nº CheckSum
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBrindeFidelidade As Integer) As Integer Implements IBrindeFidelidadeDAL._obterNoCheckSum
        ' _obterNoCheckSum uses the same single-key binding as _obter and returns the checksum as
        ' an integer.
        Dim sql As String = BrindeFidelidadeDALSQL._obterNoCheckSumSQLSelect(CdBrindeFidelidade)
        Dim cmd As SqlCommand = New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        If Not CdBrindeFidelidade = 0 Then
            With cmd
                .Parameters.Add("@CdBrindeFidelidade", SqlDbType.Int)
                .Parameters("@CdBrindeFidelidade").Value = CdBrindeFidelidade
            End With
        End If
        Try
            ' A DBNull result maps to 0. Otherwise the statement runs again and its result goes
            ' through CInt, where Nothing from an empty result also gives 0.
            If IsDBNull(cmd.ExecuteScalar()) Then Return 0
            Return CInt(cmd.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region " *** LOCAL "

#Region " _consultarComandoIncluir "

    ''' <summary>
    ''' Builds an insert command on the given connection with all eight parameters declared but no
    ''' values, so callers must set every value before executing. The fourth argument names a source
    ''' column, which only matters when a data adapter uses the command.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = BrindeFidelidadeDALSQL._consultarSQLInsert
        Dim cmd As New SqlCommand(sql, CType(conexao, SqlConnection))
        With cmd
            .Parameters.Add("@Cd_BrindeFidelidade", SqlDbType.Int, 10, "Cd_BrindeFidelidade")
            ' Size is ignored for the fixed-size Bit, Int and Decimal types; only the Image and
            ' VarChar sizes limit what is sent.
            .Parameters.Add("@Ic_DisponivelParaResgate", SqlDbType.Bit, 6, "Ic_DisponivelParaResgate")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            ' The Image parameter is sized at 3000000 bytes, which caps how much of ImBrinde is
            ' transmitted.
            .Parameters.Add("@Im_Brinde", SqlDbType.Image, 3000000, "Im_Brinde")
            .Parameters.Add("@Nm_Brinde", SqlDbType.VarChar, 50, "Nm_Brinde")
            .Parameters.Add("@No_TipoBrindeFidelidade", SqlDbType.Int, 10, "No_TipoBrindeFidelidade")
            ' No precision or scale is set for the Decimal parameters, so SqlParameter infers them
            ' from each assigned value.
            .Parameters.Add("@Qt_Ponto", SqlDbType.Decimal, 15, "Qt_Ponto")
            .Parameters.Add("@Vl_Desconto", SqlDbType.Decimal, 15, "Vl_Desconto")
        End With
        Return cmd
    End Function

#End Region

#Region " _consultarComandoAtualizar "

    ''' <summary>
    ''' The parameter list mirrors _consultarComandoIncluir name for name, and _alterar depends on
    ''' these exact names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = BrindeFidelidadeDALSQL._consultarSQLUpdate
        Dim cmd As New SqlCommand(sql, CType(conexao, SqlConnection))
        With cmd
            .Parameters.Add("@Cd_BrindeFidelidade", SqlDbType.Int, 10, "Cd_BrindeFidelidade")
            .Parameters.Add("@Ic_DisponivelParaResgate", SqlDbType.Bit, 6, "Ic_DisponivelParaResgate")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Im_Brinde", SqlDbType.Image, 3000000, "Im_Brinde")
            .Parameters.Add("@Nm_Brinde", SqlDbType.VarChar, 50, "Nm_Brinde")
            .Parameters.Add("@No_TipoBrindeFidelidade", SqlDbType.Int, 10, "No_TipoBrindeFidelidade")
            .Parameters.Add("@Qt_Ponto", SqlDbType.Decimal, 15, "Qt_Ponto")
            .Parameters.Add("@Vl_Desconto", SqlDbType.Decimal, 15, "Vl_Desconto")
        End With
        Return cmd
    End Function

#End Region

#Region " _consultarComandoExcluir "

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdBrindeFidelidade As Integer) As DbCommand
        Dim sql As String = BrindeFidelidadeDALSQL._consultarSQLDelete
        Dim cmd As New SqlCommand(sql, CType(conexao, SqlConnection))
        With cmd
            .Parameters.Add("@Cd_BrindeFidelidade", SqlDbType.Int, 10, "Cd_BrindeFidelidade")
        End With
        Return cmd
    End Function

#End Region

#End Region

#End Region

End Class
