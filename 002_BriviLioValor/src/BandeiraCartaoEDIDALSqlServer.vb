' Carries out SQL Server data access for card-brand EDI records behind the IBandeiraCartaoEDIDAL
' interface. Each method takes SQL text from BandeiraCartaoEDIDALSQL, binds typed parameters on a
' SqlCommand over the connection held by BancoDeDados, and runs it as a reader, a scalar or a
' non-query. Queries bind @CdBandeiraCartaoEDI-style names only when a filter is given. Insert,
' update and delete instead get commands from the private factories at the end, which declare
' underscored parameters that the callers then fill. Every SqlException is rewrapped as
' ExecuteSqlException, and the connection is never opened or closed here, so callers must pass it
' already open and manage its lifetime.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Convert

''' <summary>
''' Its members are Private and reachable only through an IBandeiraCartaoEDIDAL reference, so
''' callers must hold the object as that interface.
''' </summary>
Public Class BandeiraCartaoEDIDALSqlServer
    Implements IBandeiraCartaoEDIDAL

    Private Function _consultar(ByRef BDados As BancoDeDados,
                               Optional ByVal CdBandeiraCartaoEDI As Integer = -1,
                               Optional ByVal NmBandeiraCartaoEDI As String = ""
                               ) As Common.DbDataReader Implements IBandeiraCartaoEDIDAL._consultar
        ' A code of -1 and a blank name mean no filter. The same arguments go to the SQL builder,
        ' and the parameters below are added under the same conditions, so they must match the
        ' placeholders the builder produces.
        Dim Sql As String = BandeiraCartaoEDIDALSQL._consultarSQLSelect(
                                                        CdBandeiraCartaoEDI,
                                                        NmBandeiraCartaoEDI)
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        If CdBandeiraCartaoEDI <> -1 Then
            With Cmd
                .Parameters.Add("@CdBandeiraCartaoEDI", SqlDbType.Int)
                .Parameters("@CdBandeiraCartaoEDI").Value = CdBandeiraCartaoEDI
            End With
        End If
        ' Trim only decides whether to filter: a name of spaces adds no parameter, while " ABC "
        ' is bound untrimmed, spaces included.
        If NmBandeiraCartaoEDI.Trim <> "" Then
            With Cmd
                .Parameters.Add("@NmBandeiraCartaoEDI", SqlDbType.VarChar)
                .Parameters("@NmBandeiraCartaoEDI").Value = NmBandeiraCartaoEDI
            End With
        End If
        Try
            ' The open reader is handed to the caller, who must read and close it; with SqlClient
            ' the connection cannot run another command while the reader stays open unless
            ' multiple active result sets are enabled.
            _consultar = Cmd.ExecuteReader
        Catch Ex As SqlClient.SqlException
            ' Cmd is wrapped in parentheses, so it is passed as a copy of the reference and this
            ' variable stays untouched even if the callee takes it ByRef; the message is built
            ' from the command and the exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro((Cmd), Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

    Private Function _obter(ByRef BDados As BancoDeDados,
                           ByRef CdBandeiraCartaoEDI As Integer
                           ) As Common.DbDataReader Implements IBandeiraCartaoEDIDAL._obter
        Dim Sql As String = BandeiraCartaoEDIDALSQL._obterSQLSelect(
                                                        CdBandeiraCartaoEDI)
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        ' A -1 code skips the binding, matching the code handed to _obterSQLSelect above.
        If CdBandeiraCartaoEDI <> -1 Then
            With Cmd
                .Parameters.Add("@CdBandeiraCartaoEDI", SqlDbType.Int)
                .Parameters("@CdBandeiraCartaoEDI").Value = CdBandeiraCartaoEDI
            End With
        End If
        Try
            _obter = Cmd.ExecuteReader
        Catch Ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro((Cmd), Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

    Private Sub _incluir(ByRef BDados As BancoDeDados,
                        ByRef BandeiraCartaoEDIBO As BandeiraCartaoEDIBO
                        ) Implements IBandeiraCartaoEDIDAL._incluir
        With BDados
            ' The factory returns a command with all three parameters declared but empty; each one
            ' gets a value, either the field or database null, before execution.
            Dim Cmd As Common.DbCommand = _consultarComandoIncluir(.Conexao)
            With BandeiraCartaoEDIBO
                If .CdBandeiraCartaoEDI <> -1 Then
                    Cmd.Parameters("@Cd_BandeiraCartaoEDI").Value = .CdBandeiraCartaoEDI
                Else
                    ' DBNull here is Convert.DBNull, reached through the System.Convert import, so
                    ' a code of -1 is stored as a database null.
                    Cmd.Parameters("@Cd_BandeiraCartaoEDI").Value = DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    Cmd.Parameters("@Ic_Sincronizado").Value = DBNull
                End If
                ' Only Nothing becomes null; an empty name is written as an empty string.
                If Not .NmBandeiraCartaoEDI Is Nothing Then
                    Cmd.Parameters("@Nm_BandeiraCartaoEDI").Value = .NmBandeiraCartaoEDI
                Else
                    Cmd.Parameters("@Nm_BandeiraCartaoEDI").Value = DBNull
                End If
            End With
            Try
                Cmd.ExecuteNonQuery()
            Catch Ex As SqlClient.SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro((Cmd), Ex), Ex)
            Catch Ex As Exception
                Throw Ex
            End Try
        End With
    End Sub

    Private Sub _alterar(ByRef BDados As BancoDeDados,
                        ByRef BandeiraCartaoEDIBO As BandeiraCartaoEDIBO
                        ) Implements IBandeiraCartaoEDIDAL._alterar
        With BDados
            ' As in _incluir, every column gets a value, so an update always overwrites the flag
            ' and the name too, writing null where the object holds none.
            Dim Cmd As Common.DbCommand = _consultarComandoAtualizar(.Conexao)
            With BandeiraCartaoEDIBO
                If .CdBandeiraCartaoEDI <> -1 Then
                    Cmd.Parameters("@Cd_BandeiraCartaoEDI").Value = .CdBandeiraCartaoEDI
                Else
                    Cmd.Parameters("@Cd_BandeiraCartaoEDI").Value = DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    Cmd.Parameters("@Ic_Sincronizado").Value = DBNull
                End If
                If Not .NmBandeiraCartaoEDI Is Nothing Then
                    Cmd.Parameters("@Nm_BandeiraCartaoEDI").Value = .NmBandeiraCartaoEDI
                Else
                    Cmd.Parameters("@Nm_BandeiraCartaoEDI").Value = DBNull
                End If
            End With
            Try
                Cmd.ExecuteNonQuery()
            Catch Ex As SqlClient.SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro((Cmd), Ex), Ex)
            Catch Ex As Exception
                Throw Ex
            End Try
        End With
    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados,
                        ByRef CdBandeiraCartaoEDI As Integer
                        ) Implements IBandeiraCartaoEDIDAL._excluir
        With BDados
            ' The code is assigned here with no -1 check, so -1 is sent as a literal key.
            Dim Cmd As Common.DbCommand = _consultarComandoExcluir(.Conexao, CdBandeiraCartaoEDI)
            Cmd.Parameters("@Cd_BandeiraCartaoEDI").Value = CdBandeiraCartaoEDI
            Try
                Cmd.ExecuteNonQuery()
            Catch Ex As SqlClient.SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro((Cmd), Ex), Ex)
            Catch Ex As Exception
                Throw Ex
            End Try
        End With
    End Sub

    Private Function _existe(ByRef BDados As BancoDeDados,
                            ByRef CdBandeiraCartaoEDI As Integer
                            ) As Boolean Implements IBandeiraCartaoEDIDAL._existe
        Dim Sql As String = BandeiraCartaoEDIDALSQL._existeSQLSelect(CdBandeiraCartaoEDI)
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        If CdBandeiraCartaoEDI <> -1 Then
            With Cmd
                .Parameters.Add("@CdBandeiraCartaoEDI", SqlDbType.Int)
                .Parameters("@CdBandeiraCartaoEDI").Value = CdBandeiraCartaoEDI
            End With
        End If
        Try
            ' ExecuteScalar yields the first column of the first row, or Nothing when no row comes
            ' back. CStr turns Nothing into an empty string, so no row gives False, and so does a
            ' row whose first value is empty text.
            Dim Resultado As String = CStr(Cmd.ExecuteScalar)
            If Resultado <> String.Empty Then _existe = True _
            Else _existe = False
        Catch Ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro((Cmd), Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IBandeiraCartaoEDIDAL._consultarIdentificador
        Dim Sql As String = BandeiraCartaoEDIDALSQL._consultarSQLSelectIdentificador()
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        Try
            ' With no row, ExecuteScalar gives Nothing and CInt turns it into 0. Otherwise the
            ' first column is converted, and a non-numeric value raises an exception that the
            ' second Catch passes on.
            Return CInt(Cmd.ExecuteScalar)
        Catch Ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro((Cmd), Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                                     ByRef CdBandeiraCartaoEDI As Integer) As Integer Implements IBandeiraCartaoEDIDAL._obterNoCheckSum
        Dim Sql As String = BandeiraCartaoEDIDALSQL._obterNoCheckSumSQLSelect(CdBandeiraCartaoEDI)
        Dim Cmd As New SqlClient.SqlCommand(Sql, BDados.Conexao)
        If CdBandeiraCartaoEDI <> -1 Then
            With Cmd
                .Parameters.Add("@CdBandeiraCartaoEDI", SqlDbType.Int)
                .Parameters("@CdBandeiraCartaoEDI").Value = CdBandeiraCartaoEDI
            End With
        End If
        Try
            ' The statement runs twice: once to test for a database null and once to read the
            ' value. A null gives 0, and no row also gives 0, because IsDBNull(Nothing) is False
            ' and CInt(Nothing) is 0.
            If IsDBNull(Cmd.ExecuteScalar) Then
                Return 0
            Else
                Return CInt(Cmd.ExecuteScalar)
            End If
        Catch Ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro((Cmd), Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection
                                             ) As Common.DbCommand
        Dim Sql As String = BandeiraCartaoEDIDALSQL._consultarSQLInsert()
        Dim Cmd As New SqlClient.SqlCommand(Sql, conexao)
        With Cmd
            ' The fourth argument names the source column each parameter maps to. The VarChar size
            ' of 20 makes SqlClient send at most 20 characters, so a 25-character name arrives cut
            ' to its first 20.
            .Parameters.Add("@Cd_BandeiraCartaoEDI", SqlDbType.Int, 10, "Cd_BandeiraCartaoEDI")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_BandeiraCartaoEDI", SqlDbType.VarChar, 20, "Nm_BandeiraCartaoEDI")
        End With
        Return Cmd
    End Function

    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection
                                               ) As Common.DbCommand
        Dim Sql As String = BandeiraCartaoEDIDALSQL._consultarSQLUpdate()
        Dim Cmd As New SqlClient.SqlCommand(Sql, conexao)
        With Cmd
            ' Declares the same three parameters as the insert command, so _alterar fills them by
            ' the same names.
            .Parameters.Add("@Cd_BandeiraCartaoEDI", SqlDbType.Int, 10, "Cd_BandeiraCartaoEDI")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_BandeiraCartaoEDI", SqlDbType.VarChar, 20, "Nm_BandeiraCartaoEDI")
        End With
        Return Cmd
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection,
                                             ByRef CdBandeiraCartaoEDI As Integer
                                             ) As Common.DbCommand
        Dim Sql As String = BandeiraCartaoEDIDALSQL._consultarSQLDelete()
        Dim Cmd As New SqlClient.SqlCommand(Sql, conexao)
        With Cmd
            ' Only the key parameter is declared; _excluir sets its value after this returns.
            .Parameters.Add("@Cd_BandeiraCartaoEDI", SqlDbType.Int, 10, "Cd_BandeiraCartaoEDI")
        End With
        Return Cmd
    End Function

End Class
