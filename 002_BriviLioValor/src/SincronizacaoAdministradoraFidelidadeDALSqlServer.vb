' Runs the SQL Server data access for SincronizacaoAdministradoraFidelidade records over the
' connection held by a BancoDeDados object. Each operation takes its SQL text from
' SincronizacaoAdministradoraFidelidadeDALSQL, builds a SqlCommand on BDados.Conexao, binds values
' and then executes it. Reads hand back an open reader or a scalar. Writes use parameter sets
' declared by the private _consultarComando factories and filled from a BO by _incluir and
' _alterar. A SqlException raised by any executed command is rethrown as ExecuteSqlException,
' built from the command and the original exception.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Public Class SincronizacaoAdministradoraFidelidadeDALSqlServer
    Implements ISincronizacaoAdministradoraFidelidadeDAL

    ''' <summary>
    ''' Returns an open reader, which the caller must read and close. BDados.Conexao must be an open
    ''' SqlConnection, or the DirectCast or ExecuteReader fails.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados,
               Optional ByVal IdSincronizacaoAdministradoraFidelidade As Integer = 0) _
                   As System.Data.Common.DbDataReader Implements ISincronizacaoAdministradoraFidelidadeDAL._consultar
        Dim SQL As String
        SQL = SincronizacaoAdministradoraFidelidadeDALSQL._consultarSQLSelect(
            IdSincronizacaoAdministradoraFidelidade)
        Dim cmd As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        ' An id of 0 binds no parameter, so the command runs the text returned for 0 with no
        ' values.
        If (IdSincronizacaoAdministradoraFidelidade <> 0) Then
            With cmd
                .Parameters.Add("@IdSincronizacaoAdministradoraFidelidade", SqlDbType.Int)
                .Parameters("@IdSincronizacaoAdministradoraFidelidade").Value =
                    IdSincronizacaoAdministradoraFidelidade
            End With
        End If
        Try
            Return cmd.ExecuteReader
        Catch exp As SqlException
            ' MergeSqlEParametro gets both the command and the exception, and the original
            ' SqlException is passed along as the second argument, so a caller catching
            ' ExecuteSqlException can reach both.
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as _consultar, with SQL text from _obterSQLSelect. Here the id is
    ''' required, not optional.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef IdSincronizacaoAdministradoraFidelidade As Integer) _
                As System.Data.Common.DbDataReader Implements ISincronizacaoAdministradoraFidelidadeDAL._obter
        Dim SQL As String
        SQL = SincronizacaoAdministradoraFidelidadeDALSQL._obterSQLSelect(IdSincronizacaoAdministradoraFidelidade)
        Dim cmd As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        If (IdSincronizacaoAdministradoraFidelidade <> 0) Then
            With cmd
                .Parameters.Add("@IdSincronizacaoAdministradoraFidelidade", SqlDbType.Int)
                .Parameters("@IdSincronizacaoAdministradoraFidelidade").Value =
                IdSincronizacaoAdministradoraFidelidade
            End With
        End If
        Try
            Return cmd.ExecuteReader
        Catch exp As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _incluir(ByRef BDados As BancoDeDados,
            ByRef SincronizacaoAdministradoraFidelidadeBO _
        As SincronizacaoAdministradoraFidelidadeBO) Implements ISincronizacaoAdministradoraFidelidadeDAL._incluir
        ' The factory only declares the four parameters and sets no values. Each one is filled
        ' below before execution.
        Dim cmd As DbCommand
        cmd = _consultarComandoIncluir(BDados.Conexao)
        With SincronizacaoAdministradoraFidelidadeBO

            ' Null strings are sent as empty strings rather than DBNull, so the VarChar columns
            ' receive '' instead of NULL.
            If (.DsChave IsNot Nothing) Then
                cmd.Parameters("@Ds_Chave").Value = .DsChave
            Else
                cmd.Parameters("@Ds_Chave").Value = String.Empty
            End If

            ' If HrSincronizacao is a Date, comparing it with Nothing tests for its default value
            ' (Date.MinValue). An unset time is therefore stored as DBNull, not as that minimum
            ' date.
            If (.HrSincronizacao <> Nothing) Then
                cmd.Parameters("@Hr_Sincronizacao").Value = .HrSincronizacao
            Else
                cmd.Parameters("@Hr_Sincronizacao").Value = Convert.DBNull
            End If

            ' An id of 0 is sent as DBNull, so whether the insert succeeds depends on how the
            ' column accepts NULL.
            If (.IdSincronizacaoAdministradoraFidelidade <> 0) Then
                cmd.Parameters("@Id_SincronizacaoAdministradoraFidelidade").Value =
                    .IdSincronizacaoAdministradoraFidelidade
            Else
                cmd.Parameters("@Id_SincronizacaoAdministradoraFidelidade").Value = Convert.DBNull
            End If

            If (.NmTabela IsNot Nothing) Then
                cmd.Parameters("@Nm_Tabela").Value = .NmTabela
            Else
                cmd.Parameters("@Nm_Tabela").Value = String.Empty
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch exp As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Maps the BO exactly as _incluir does but runs the update text. Any change to one mapping
    ''' should be mirrored in the other.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados,
            ByRef SincronizacaoAdministradoraFidelidadeBO _
        As SincronizacaoAdministradoraFidelidadeBO) Implements ISincronizacaoAdministradoraFidelidadeDAL._alterar
        Dim cmd As DbCommand
        cmd = _consultarComandoAtualizar(BDados.Conexao)
        With SincronizacaoAdministradoraFidelidadeBO

            If (.DsChave IsNot Nothing) Then
                cmd.Parameters("@Ds_Chave").Value = .DsChave
            Else
                cmd.Parameters("@Ds_Chave").Value = String.Empty
            End If

            If (.HrSincronizacao <> Nothing) Then
                cmd.Parameters("@Hr_Sincronizacao").Value = .HrSincronizacao
            Else
                cmd.Parameters("@Hr_Sincronizacao").Value = Convert.DBNull
            End If

            ' With an id of 0 the update receives DBNull for the key, so no row filtered by that
            ' id can match.
            If (.IdSincronizacaoAdministradoraFidelidade <> 0) Then
                cmd.Parameters("@Id_SincronizacaoAdministradoraFidelidade").Value =
                    .IdSincronizacaoAdministradoraFidelidade
            Else
                cmd.Parameters("@Id_SincronizacaoAdministradoraFidelidade").Value = Convert.DBNull
            End If

            If (.NmTabela IsNot Nothing) Then
                cmd.Parameters("@Nm_Tabela").Value = .NmTabela
            Else
                cmd.Parameters("@Nm_Tabela").Value = String.Empty
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch exp As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdSincronizacaoAdministradoraFidelidade As Integer) _
        Implements ISincronizacaoAdministradoraFidelidadeDAL._excluir
        Dim cmd As DbCommand
        ' The factory declares the parameter, and the value is assigned on the next line. A 0 id
        ' is bound as 0, not DBNull, unlike in the insert and update paths.
        cmd = _consultarComandoExcluir(BDados.Conexao, IdSincronizacaoAdministradoraFidelidade)
        cmd.Parameters("@Id_SincronizacaoAdministradoraFidelidade").Value = IdSincronizacaoAdministradoraFidelidade
        Try
            cmd.ExecuteNonQuery()
        Catch exp As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns whether the query from _existeSQLSelect yields at least one row.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
                ByRef IdSincronizacaoAdministradoraFidelidade As Integer) As Boolean _
                Implements ISincronizacaoAdministradoraFidelidadeDAL._existe
        Dim SQL As String
        SQL = SincronizacaoAdministradoraFidelidadeDALSQL._existeSQLSelect(IdSincronizacaoAdministradoraFidelidade)
        Dim cmd As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        If (IdSincronizacaoAdministradoraFidelidade <> 0) Then
            With cmd
                .Parameters.Add("@IdSincronizacaoAdministradoraFidelidade", SqlDbType.Int)
                .Parameters("@IdSincronizacaoAdministradoraFidelidade").Value =
                IdSincronizacaoAdministradoraFidelidade
            End With
        End If
        Dim strReturn As String
        Try
            ' For example, a row whose first column is NULL gives DBNull, which is not Nothing, so
            ' the method returns True.
            Dim objReturn As Object = cmd.ExecuteScalar()
            ' ExecuteScalar gives Nothing only when no row is found. An empty or NULL first
            ' column still means the row exists.
            If objReturn IsNot Nothing Then
                Return True
            Else
                Return False
            End If
        Catch exp As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Takes no parameters and returns the single scalar from _consultarSQLSelectIdentificador.
    ''' </summary>
    Private Function _consultarIdentificador(
                        ByRef BDados As _
                            BriviLio.Valor.Comum.BancoDeDados) As Integer Implements ISincronizacaoAdministradoraFidelidadeDAL._consultarIdentificador
        Dim SQL As String
        SQL = SincronizacaoAdministradoraFidelidadeDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        Try
            ' CInt turns Nothing (no rows) into 0, but a DBNull result throws
            ' InvalidCastException, which the generic catch rethrows.
            Return CInt(cmd.ExecuteScalar())
        Catch exp As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar from _obterNoCheckSumSQLSelect as an Integer, with 0 when it is NULL or
    ''' when there are no rows.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdSincronizacaoAdministradoraFidelidade As Integer) As Integer _
        Implements ISincronizacaoAdministradoraFidelidadeDAL._obterNoCheckSum
        Dim SQL As String = SincronizacaoAdministradoraFidelidadeDALSQL._obterNoCheckSumSQLSelect(IdSincronizacaoAdministradoraFidelidade)
        Dim cmd As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        If (IdSincronizacaoAdministradoraFidelidade <> 0) Then
            With cmd
                .Parameters.Add("@IdSincronizacaoAdministradoraFidelidade", SqlDbType.Int)
                .Parameters("@IdSincronizacaoAdministradoraFidelidade").Value = IdSincronizacaoAdministradoraFidelidade
            End With
        End If
        Try
            ' The query executes here to test for DBNull and again on the next branch to read the
            ' value. A DBNull result returns 0. No row returns Nothing, which is not DBNull, so
            ' CInt(Nothing) also yields 0.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return 0
            Else
                Return CInt(cmd.ExecuteScalar())
            End If
        Catch exp As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Declares the insert parameters without values. Names must match those used in _incluir,
    ''' since Parameters("...") lookups fail for a missing name.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String
        SQL = SincronizacaoAdministradoraFidelidadeDALSQL._consultarSQLInsert()
        Dim cmd As New SqlCommand(SQL, DirectCast(conexao, SqlConnection))

        ' With an explicit size of 50, SqlClient truncates longer strings to that length when
        ' sending. The source-column argument only matters when a DataAdapter maps rows, which
        ' this class never does.
        cmd.Parameters.Add("@Ds_Chave", SqlDbType.VarChar, 50, "Ds_Chave")
        cmd.Parameters.Add("@Hr_Sincronizacao", SqlDbType.DateTime, 10, "Hr_Sincronizacao")
        cmd.Parameters.Add("@Id_SincronizacaoAdministradoraFidelidade", SqlDbType.Int, 10, "Id_SincronizacaoAdministradoraFidelidade")
        cmd.Parameters.Add("@Nm_Tabela", SqlDbType.VarChar, 100, "Nm_Tabela")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same four parameters as the insert factory, for the update text used by
    ''' _alterar.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String
        SQL = SincronizacaoAdministradoraFidelidadeDALSQL._consultarSQLUpdate()
        Dim cmd As New SqlCommand(SQL, DirectCast(conexao, SqlConnection))

        cmd.Parameters.Add("@Ds_Chave", SqlDbType.VarChar, 50, "Ds_Chave")
        cmd.Parameters.Add("@Hr_Sincronizacao", SqlDbType.DateTime, 10, "Hr_Sincronizacao")
        cmd.Parameters.Add("@Id_SincronizacaoAdministradoraFidelidade", SqlDbType.Int, 10, "Id_SincronizacaoAdministradoraFidelidade")
        cmd.Parameters.Add("@Nm_Tabela", SqlDbType.VarChar, 100, "Nm_Tabela")

        Return cmd
    End Function

    ''' <summary>
    ''' The id argument is not read here. Only the parameter is declared, and _excluir sets its
    ''' value.
    ''' </summary>
    Private Function _consultarComandoExcluir(
                      ByRef conexao As DbConnection,
                      ByRef IdSincronizacaoAdministradoraFidelidade As Integer) As DbCommand
        Dim SQL As String
        SQL = SincronizacaoAdministradoraFidelidadeDALSQL._consultarSQLDelete()
        Dim cmd As New SqlCommand(SQL, DirectCast(conexao, SqlConnection))

        cmd.Parameters.Add("@Id_SincronizacaoAdministradoraFidelidade", SqlDbType.Int, 10,
                           "Id_SincronizacaoAdministradoraFidelidade")

        Return cmd
    End Function
End Class
