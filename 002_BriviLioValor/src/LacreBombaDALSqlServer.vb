' Implements ILacreBombaDAL against SQL Server. Each method takes its SQL text from
' LacreBombaDALSQL, creates a SqlCommand on BDados.Conexao, binds key and field values, and
' executes it once. The connection is used as given and is never opened or closed here, so the
' caller must open it first and must close the readers returned by _consultar and _obter. Zero
' keys mean "no filter" in the filtered selects but become DBNull in insert, update and the
' checksum commands. The validate methods return True only while the stored CheckSum equals what
' _atualizarCheckSumDeRegistroPAF would write, so that method must run after any insert or change
' to hashed columns.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Public Class LacreBombaDALSqlServer
    Implements ILacreBombaDAL

    ''' <summary>
    ''' Binds only the parameters whose arguments are non-zero or non-empty. This mirrors the test
    ''' _consultarSQLSelect uses to emit predicates, and both sides must keep the same test or the
    ''' SQL references an unbound parameter. The returned reader occupies the connection until the
    ''' caller closes it, unless multiple active result sets are enabled.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                      Optional ByVal CdBomba As Integer = 0,
                      Optional ByVal CdLacreBomba As Integer = 0,
                      Optional ByVal CdPessoaUsuaria As Integer = 0,
                      Optional ByVal DsLacreBomba As String = "") As System.Data.Common.DbDataReader Implements ILacreBombaDAL._consultar
        Dim sql As String = LacreBombaDALSQL._consultarSQLSelect(CdBomba, CdLacreBomba, CdPessoaUsuaria, DsLacreBomba)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        If CdBomba <> 0 Then
            With cmd
                .Parameters.Add("@CdBomba", SqlDbType.Int)
                .Parameters("@CdBomba").Value = CdBomba
            End With
        End If
        If CdLacreBomba <> 0 Then
            With cmd
                .Parameters.Add("@CdLacreBomba", SqlDbType.Int)
                .Parameters("@CdLacreBomba").Value = CdLacreBomba
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DsLacreBomba <> String.Empty Then
            With cmd
                ' The VarChar parameter has no explicit size, so SqlClient infers the length from
                ' the assigned value.
                .Parameters.Add("@DsLacreBomba", SqlDbType.VarChar)
                .Parameters("@DsLacreBomba").Value = DsLacreBomba
            End With
        End If
        ' A SqlException is rethrown as ExecuteSqlException, built by MergeSqlEParametro from the
        ' command and the error, with the original kept as the inner exception. Every method below
        ' repeats this pattern.
        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds the three keys with the same zero-means-omit rule as _consultar, over PAF_LacreBomba
    ''' alone; with all keys 0 the reader returns every row.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados,
                            ByRef CdBomba As Int32,
                            ByRef CdLacreBomba As Int32,
                            ByRef CdPessoaUsuaria As Int32) As DbDataReader Implements ILacreBombaDAL._obter
        Dim sql As String = LacreBombaDALSQL._obterSQLSelect(CdBomba, CdLacreBomba, CdPessoaUsuaria)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        If CdBomba <> 0 Then
            With cmd
                .Parameters.Add("@CdBomba", SqlDbType.Int)
                .Parameters("@CdBomba").Value = CdBomba
            End With
        End If
        If CdLacreBomba <> 0 Then
            With cmd
                .Parameters.Add("@CdLacreBomba", SqlDbType.Int)
                .Parameters("@CdLacreBomba").Value = CdLacreBomba
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fills the prepared insert command from LacreBombaBO. Zero keys and a Nothing description
    ''' become DBNull. CheckSum is not set, so _atualizarCheckSumDeRegistroPAF must be called
    ''' afterwards with the same object before _validarCheckSumDeRegistroPAF can return True.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados,
                         ByRef LacreBombaBO As LacreBombaBO) Implements ILacreBombaDAL._incluir
        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With LacreBombaBO
            If .CdBomba <> 0 Then
                cmd.Parameters("@Cd_Bomba").Value = .CdBomba
            Else
                cmd.Parameters("@Cd_Bomba").Value = DBNull.Value
            End If
            If .CdLacreBomba <> 0 Then
                cmd.Parameters("@Cd_LacreBomba").Value = .CdLacreBomba
            Else
                cmd.Parameters("@Cd_LacreBomba").Value = DBNull.Value
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            ' Ds_LacreBomba was declared with size 20 in _consultarComandoIncluir, so SqlClient
            ' sends at most 20 characters.
            If .DsLacreBomba IsNot Nothing Then
                cmd.Parameters("@Ds_LacreBomba").Value = .DsLacreBomba
            Else
                cmd.Parameters("@Ds_LacreBomba").Value = DBNull.Value
            End If
            ' Comparing with Nothing tests for the default value of the property's type; that
            ' default is sent as DBNull.
            If .DtAplicacaoLacreBomba <> Nothing Then
                cmd.Parameters("@Dt_AplicacaoLacreBomba").Value = .DtAplicacaoLacreBomba
            Else
                cmd.Parameters("@Dt_AplicacaoLacreBomba").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Binds values exactly as _incluir does, but the keys both locate and rewrite the row, so this
    ''' method cannot change a key. A zero key binds DBNull, which matches no row under standard
    ''' NULL comparison, so nothing is updated.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados,
                         ByRef LacreBombaBO As LacreBombaBO) Implements ILacreBombaDAL._alterar
        Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With LacreBombaBO
            If .CdBomba <> 0 Then
                cmd.Parameters("@Cd_Bomba").Value = .CdBomba
            Else
                cmd.Parameters("@Cd_Bomba").Value = DBNull.Value
            End If
            If .CdLacreBomba <> 0 Then
                cmd.Parameters("@Cd_LacreBomba").Value = .CdLacreBomba
            Else
                cmd.Parameters("@Cd_LacreBomba").Value = DBNull.Value
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            If .DsLacreBomba IsNot Nothing Then
                cmd.Parameters("@Ds_LacreBomba").Value = .DsLacreBomba
            Else
                cmd.Parameters("@Ds_LacreBomba").Value = DBNull.Value
            End If
            If .DtAplicacaoLacreBomba <> Nothing Then
                cmd.Parameters("@Dt_AplicacaoLacreBomba").Value = .DtAplicacaoLacreBomba
            Else
                cmd.Parameters("@Dt_AplicacaoLacreBomba").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The keys are bound as given, with no DBNull mapping for zero, so a key of 0 deletes only
    ''' rows that store 0 in that column.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados,
                         ByRef CdBomba As Integer,
                         ByRef CdLacreBomba As Integer,
                         ByRef CdPessoaUsuaria As Integer) Implements ILacreBombaDAL._excluir
        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdBomba, CdLacreBomba, CdPessoaUsuaria)
        cmd.Parameters("@Cd_Bomba").Value = CdBomba
        cmd.Parameters("@Cd_LacreBomba").Value = CdLacreBomba
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' ExecuteScalar yields the first matching row's Cd_Bomba. Example: 3 becomes "3", which
    ''' differs from String.Empty, so the result is True. With no row it yields Nothing, which VB
    ''' string comparison treats as equal to String.Empty, so the result is False. The SQL always
    ''' references all three parameters, so all three keys must be non-zero to be bound.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
                         ByRef CdBomba As Integer,
                         ByRef CdLacreBomba As Integer,
                         ByRef CdPessoaUsuaria As Integer) As Boolean Implements ILacreBombaDAL._existe
        Dim sql As String = LacreBombaDALSQL._existeSQLSelect(CdBomba, CdLacreBomba, CdPessoaUsuaria)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        Dim resultado As String
        If CdBomba <> 0 Then
            With cmd
                .Parameters.Add("@CdBomba", SqlDbType.Int)
                .Parameters("@CdBomba").Value = CdBomba
            End With
        End If
        If CdLacreBomba <> 0 Then
            With cmd
                .Parameters.Add("@CdLacreBomba", SqlDbType.Int)
                .Parameters("@CdLacreBomba").Value = CdLacreBomba
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            resultado = cmd.ExecuteScalar()
            If resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the table-wide MAX(Cd_LacreBomba), with the scalar Object converted implicitly to
    ''' Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILacreBombaDAL._consultarIdentificador
        Dim sql As String = LacreBombaDALSQL._consultarSQLSelectIdentificador
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        Dim resultado As Integer
        Try
            resultado = cmd.ExecuteScalar
            Return resultado
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds keys with the zero-means-omit rule and returns the seven-column checksum of the first
    ''' matching row. ExecuteScalar runs twice: first to test for DBNull, which yields 0, then to
    ''' produce the returned value.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBomba As Integer, ByRef CdLacreBomba As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements ILacreBombaDAL._obterNoCheckSum
        Dim sql As String = LacreBombaDALSQL._obterNoCheckSumSQLSelect(CdBomba, CdLacreBomba, CdPessoaUsuaria)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        If CdBomba <> 0 Then
            With cmd
                .Parameters.Add("@CdBomba", SqlDbType.Int)
                .Parameters("@CdBomba").Value = CdBomba
            End With
        End If
        If CdLacreBomba <> 0 Then
            With cmd
                .Parameters.Add("@CdLacreBomba", SqlDbType.Int)
                .Parameters("@CdLacreBomba").Value = CdLacreBomba
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            End If
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Only the three keys are read from LacreBombaBO; the hashed values come from the stored row.
    ''' A zero key binds DBNull, the lookup finds no row and no CheckSum is written.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LacreBombaBO As LacreBombaBO) Implements ILacreBombaDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With LacreBombaBO
            If .CdBomba <> 0 Then
                cmd.Parameters("@Cd_Bomba").Value = .CdBomba
            Else
                cmd.Parameters("@Cd_Bomba").Value = DBNull.Value
            End If
            If .CdLacreBomba <> 0 Then
                cmd.Parameters("@Cd_LacreBomba").Value = .CdLacreBomba
            Else
                cmd.Parameters("@Cd_LacreBomba").Value = DBNull.Value
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ILacreBombaDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' True when the scalar equals 0, meaning the aggregate of stored CheckSum values equals the
    ''' aggregate recomputed from the six hashed columns; any other number gives False. The
    ''' comparison is late-bound on the returned Object.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ILacreBombaDAL._validarCheckSumDeTabelaPAF
        Dim sql As String = LacreBombaDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        Dim validate As Boolean = False
        Try
            If cmd.ExecuteScalar = 0 Then
                validate = True
            End If
            Return validate
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LacreBombaBO As LacreBombaBO) As Boolean Implements ILacreBombaDAL._validarCheckSumDeRegistroPAF
        Dim sql As String = LacreBombaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        Dim validate As Boolean
        cmd.Parameters.Add("@Cd_Bomba", SqlDbType.Int, 10, "Cd_Bomba")
        cmd.Parameters.Add("@Cd_LacreBomba", SqlDbType.Int, 10, "Cd_LacreBomba")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        With LacreBombaBO
            If .CdBomba <> 0 Then
                cmd.Parameters("@Cd_Bomba").Value = .CdBomba
            Else
                cmd.Parameters("@Cd_Bomba").Value = DBNull.Value
            End If
            If .CdLacreBomba <> 0 Then
                cmd.Parameters("@Cd_LacreBomba").Value = .CdLacreBomba
            Else
                cmd.Parameters("@Cd_LacreBomba").Value = DBNull.Value
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
        End With
        Try
            If cmd.ExecuteScalar = 0 Then
                validate = True
            End If
            Return validate
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Declares all six parameters without values, so the caller must assign every value before
    ''' executing. Only the VarChar size of 20, matching Ds_LacreBomba, limits what is sent. The
    ''' source column names matter only to data adapters.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = LacreBombaDALSQL._consultarSQLInsert
        Dim cmd As New SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_Bomba", SqlDbType.Int, 10, "Cd_Bomba")
        cmd.Parameters.Add("@Cd_LacreBomba", SqlDbType.Int, 10, "Cd_LacreBomba")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ds_LacreBomba", SqlDbType.VarChar, 20, "Ds_LacreBomba")
        cmd.Parameters.Add("@Dt_AplicacaoLacreBomba", SqlDbType.DateTime, 10, "Dt_AplicacaoLacreBomba")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same six parameters as the insert command, because the update SQL references
    ''' all of them, keys included.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = LacreBombaDALSQL._consultarSQLUpdate
        Dim cmd As New SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_Bomba", SqlDbType.Int, 10, "Cd_Bomba")
        cmd.Parameters.Add("@Cd_LacreBomba", SqlDbType.Int, 10, "Cd_LacreBomba")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ds_LacreBomba", SqlDbType.VarChar, 20, "Ds_LacreBomba")
        cmd.Parameters.Add("@Dt_AplicacaoLacreBomba", SqlDbType.DateTime, 10, "Dt_AplicacaoLacreBomba")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares only the three key parameters; _excluir assigns their values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdBomba As Integer, ByRef CdLacreBomba As Integer, ByRef CdPessoaUsuaria As Integer) As DbCommand
        Dim sql As String = LacreBombaDALSQL._consultarSQLDelete
        Dim cmd As New SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_Bomba", SqlDbType.Int, 10, "Cd_Bomba")
        cmd.Parameters.Add("@Cd_LacreBomba", SqlDbType.Int, 10, "Cd_LacreBomba")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return cmd
    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = LacreBombaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_Bomba", SqlDbType.Int, 10, "Cd_Bomba")
        cmd.Parameters.Add("@Cd_LacreBomba", SqlDbType.Int, 10, "Cd_LacreBomba")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return cmd
    End Function

    ''' <summary>
    ''' The table script references no parameters, so the command is returned without any.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = LacreBombaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlCommand(sql, conexao)
        Return cmd
    End Function
End Class
