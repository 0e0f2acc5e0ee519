' Runs SQL Server data access for centro de resultado records on the connection held by a
' BancoDeDados, with the SQL text taken from CentroDeResultadoDALSQL. Query methods bind
' parameters straight onto a SqlCommand. Insert, update, delete and checksum methods take an
' unexecuted command with named parameters from the private factories at the bottom, then fill
' those parameters from the BO or from the keys. Every method wraps a SqlException in
' ExecuteSqlException, whose message ParaString.MergeSqlEParametro builds from the command and the
' error, so callers see the SQL and its parameter values.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class CentroDeResultadoDALSqlServer
    Implements ICentroDeResultadoDAL

#Region "Private Functions do CRUD(Create Read Update Delete)"
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCentroDeResultado As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As DbDataReader Implements ICentroDeResultadoDAL._consultar

        Dim SQL As String = CentroDeResultadoDALSQL._consultarSQLSelect(CdCentroDeResultado, CdPessoaUsuaria)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        ' The query parameters are named without underscores, unlike the @Cd_ names used by the
        ' command factories below.
        If CdCentroDeResultado <> 0 Then
            With Comando
                .Parameters.Add("@CdCentroDeResultado", SqlDbType.Int)
                .Parameters("@CdCentroDeResultado").Value = CdCentroDeResultado
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Dim dr As SqlDataReader = Comando.ExecuteReader()


            Return dr

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Same binding rules as _consultar, with SQL from _obterSQLSelect. A zero key leaves its
    ''' parameter unbound, and the open reader goes back to the caller.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCentroDeResultado As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader Implements ICentroDeResultadoDAL._obter

        Dim SQL As String = CentroDeResultadoDALSQL._obterSQLSelect(CdCentroDeResultado, CdPessoaUsuaria)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        If CdCentroDeResultado <> 0 Then
            With Comando
                .Parameters.Add("@CdCentroDeResultado", SqlDbType.Int)
                .Parameters("@CdCentroDeResultado").Value = CdCentroDeResultado
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Dim dr As SqlDataReader = Comando.ExecuteReader()


            Return dr

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' The command comes from _consultarComandoIncluir with its four parameters declared. This
    ''' method only assigns values by those exact names, so a renamed parameter in the factory makes
    ''' these lookups fail.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef CentroDeResultadoBO As CentroDeResultadoBO) Implements ICentroDeResultadoDAL._incluir

        With BDados
            Dim cmd As DbCommand = _consultarComandoIncluir(.Conexao)
            With CentroDeResultadoBO
                ' For an Integer, Nothing is 0, so a key of 0 is sent as SQL NULL rather than 0.
                ' For example, CdPessoaUsuaria = 0 goes in as NULL.
                If .CdCentroDeResultado <> Nothing Then
                    cmd.Parameters("@Cd_CentroDeResultado").Value = .CdCentroDeResultado
                Else
                    cmd.Parameters("@Cd_CentroDeResultado").Value = Convert.DBNull
                End If

                If .CdPessoaUsuaria <> Nothing Then
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

                ' Only a value that is DBNull itself is sent as NULL. Any other value is passed
                ' through as is.
                If Not IsDBNull(.IcSincronizado) Then
                    cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If

                ' A Nothing name becomes NULL. Any other string is bound to a VarChar(30)
                ' parameter, and SqlClient trims it to the declared size when sent.
                If .NmCentroDeResultado IsNot Nothing Then
                    cmd.Parameters("@Nm_CentroDeResultado").Value = .NmCentroDeResultado
                Else
                    cmd.Parameters("@Nm_CentroDeResultado").Value = Convert.DBNull
                End If

            End With

            Try
                cmd.ExecuteNonQuery()

            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)

            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Binds the same four values with the same zero-to-NULL and Nothing-to-NULL rules as _incluir,
    ''' but against the update text. The key columns therefore reach the UPDATE as parameters, and a
    ''' zero key is compared as NULL.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef CentroDeResultadoBO As CentroDeResultadoBO) Implements ICentroDeResultadoDAL._alterar

        With BDados
            Dim cmd As DbCommand = _consultarComandoAtualizar(.Conexao)
            With CentroDeResultadoBO
                If .CdCentroDeResultado <> Nothing Then
                    cmd.Parameters("@Cd_CentroDeResultado").Value = .CdCentroDeResultado
                Else
                    cmd.Parameters("@Cd_CentroDeResultado").Value = Convert.DBNull
                End If

                If .CdPessoaUsuaria <> Nothing Then
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

                If Not IsDBNull(.IcSincronizado) Then
                    cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If

                If .NmCentroDeResultado IsNot Nothing Then
                    cmd.Parameters("@Nm_CentroDeResultado").Value = .NmCentroDeResultado
                Else
                    cmd.Parameters("@Nm_CentroDeResultado").Value = Convert.DBNull
                End If
            End With

            Try
                cmd.ExecuteNonQuery()

            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)

            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' The keys are handed to the factory, but only their values assigned below reach the database.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCentroDeResultado As Integer, ByRef CdPessoaUsuaria As Integer) Implements ICentroDeResultadoDAL._excluir

        With BDados
            Dim cmd As DbCommand = _consultarComandoExcluir(.Conexao, CdCentroDeResultado, CdPessoaUsuaria)

            ' Unlike _incluir, the keys are assigned without the Nothing test, so a zero key is
            ' sent as 0, not NULL.
            cmd.Parameters("@Cd_CentroDeResultado").Value = CdCentroDeResultado
            cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

            Try
                cmd.ExecuteNonQuery()

            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)

            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Binds the keys like _consultar and treats any non-empty first column of the first row as
    ''' existence.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCentroDeResultado As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements ICentroDeResultadoDAL._existe

        Dim strExiste As String
        Dim SQL As String = CentroDeResultadoDALSQL._existeSQLSelect(CdCentroDeResultado, CdPessoaUsuaria)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        If CdCentroDeResultado <> 0 Then
            With Comando
                .Parameters.Add("@CdCentroDeResultado", SqlDbType.Int)
                .Parameters("@CdCentroDeResultado").Value = CdCentroDeResultado
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        Try
            ' ExecuteScalar returns Nothing when no row comes back. Nothing stored in a String
            ' compares equal to String.Empty in Visual Basic, so an empty result gives False. A
            ' result of 5 becomes "5" and gives True.
            strExiste = Comando.ExecuteScalar
            If strExiste <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region "Private Functions especificas"
    ''' <summary>
    ''' Runs a parameterless scalar query and converts its Object result to Integer implicitly on
    ''' return.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ICentroDeResultadoDAL._consultarIdentificador
        Dim SQL As String = CentroDeResultadoDALSQL._consultarSQLSelectIdentificador()
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        Try
            Return Comando.ExecuteScalar

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the checksum value for one record, chosen by the same conditional key binding as
    ''' _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCentroDeResultado As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements ICentroDeResultadoDAL._obterNoCheckSum
        Dim SQL As String = CentroDeResultadoDALSQL._obterNoCheckSumSQLSelect(CdCentroDeResultado, CdPessoaUsuaria)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        If CdCentroDeResultado <> 0 Then
            With Comando
                .Parameters.Add("@CdCentroDeResultado", SqlDbType.Int)
                .Parameters("@CdCentroDeResultado").Value = CdCentroDeResultado
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The query executes twice: once to test for DBNull and again for the value returned.
            ' Returning Nothing from an Integer function yields 0, so a NULL checksum is reported
            ' as 0.
            If IsDBNull(Comando.ExecuteScalar) Then
                Return Nothing
            Else
                Return Comando.ExecuteScalar()
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Binds only the two keys, with 0 sent as NULL, onto the command from
    ''' _obterComandoCheckSumDeRegistroPAF, then runs the checksum update for that record. No rows
    ''' are read back.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CentroDeResultadoBO As CentroDeResultadoBO) Implements ICentroDeResultadoDAL._atualizarCheckSumDeRegistroPAF

        With BDados
            Dim cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(.Conexao)
            With CentroDeResultadoBO
                If .CdCentroDeResultado <> Nothing Then
                    cmd.Parameters("@Cd_CentroDeResultado").Value = .CdCentroDeResultado
                Else
                    cmd.Parameters("@Cd_CentroDeResultado").Value = Convert.DBNull
                End If

                If .CdPessoaUsuaria <> Nothing Then
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
            End With

            Try
                cmd.ExecuteNonQuery()

            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)

            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update, which takes no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ICentroDeResultadoDAL._atualizarCheckSumDeTabelaPAF

        With BDados
            Dim cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)


            Try
                cmd.ExecuteNonQuery()

            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)

            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Only a scalar equal to 0 gives True, and any other number gives False. For example, a result
    ''' of 3 gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ICentroDeResultadoDAL._validarCheckSumDeTabelaPAF
        Dim SQL As String = CentroDeResultadoDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Dim bRazSoc As Boolean = False

        Try
            If Comando.ExecuteScalar = 0 Then bRazSoc = True
            Return bRazSoc

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CentroDeResultadoBO As CentroDeResultadoBO) As Boolean Implements ICentroDeResultadoDAL._validarCheckSumDeRegistroPAF
        Dim SQL As String = CentroDeResultadoDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Dim bRazSoc As Boolean
        Comando.Parameters.Add("@Cd_CentroDeResultado", SqlDbType.Int, 10, "Cd_CentroDeResultado")
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        With CentroDeResultadoBO

            ' A key of 0 is bound as NULL, the same rule as in _incluir.
            If .CdCentroDeResultado <> Nothing Then
                Comando.Parameters("@Cd_CentroDeResultado").Value = .CdCentroDeResultado
            Else
                Comando.Parameters("@Cd_CentroDeResultado").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
        End With

        Try
            ' The same rule as the table check applies: a scalar of 0 means the record checksum is
            ' valid.
            If Comando.ExecuteScalar = 0 Then bRazSoc = True
            Return bRazSoc

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Comandos Para CRUD"
    ''' <summary>
    ''' Builds, but does not run, the insert command with typed parameter slots whose values are
    ''' still empty. The fourth argument is a source column name, used only when a data adapter
    ''' fills values. Here callers assign values directly by parameter name.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = CentroDeResultadoDALSQL._consultarSQLInsert()
        Dim Comando As New SqlCommand(SQL, conexao)

        With Comando.Parameters
            .Add("@Cd_CentroDeResultado", SqlDbType.Int, 10, "Cd_CentroDeResultado")
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            ' The Bit parameter carries a size of 6, but that size does not change how a bit value
            ' is sent.
            .Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Add("@Nm_CentroDeResultado", SqlDbType.VarChar, 30, "Nm_CentroDeResultado")
        End With

        Return Comando
    End Function

    ''' <summary>
    ''' Declares the same four slots as the insert command, so _alterar can fill both commands with
    ''' identical code.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = CentroDeResultadoDALSQL._consultarSQLUpdate()
        Dim Comando As New SqlCommand(SQL, conexao)
        With Comando.Parameters
            .Add("@Cd_CentroDeResultado", SqlDbType.Int, 10, "Cd_CentroDeResultado")
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Add("@Nm_CentroDeResultado", SqlDbType.VarChar, 30, "Nm_CentroDeResultado")

        End With
        Return Comando
    End Function

    ''' <summary>
    ''' The key arguments are accepted but not used here. Only the two parameter slots are declared,
    ''' and _excluir fills them afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdCentroDeResultado As Integer, ByRef CdPessoaUsuaria As Integer) As DbCommand
        Dim SQL As String = CentroDeResultadoDALSQL._consultarSQLDelete()
        Dim Comando As New SqlCommand(SQL, conexao)

        With Comando.Parameters
            .Add("@Cd_CentroDeResultado", SqlDbType.Int, 10, "Cd_CentroDeResultado")
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        End With
        Return Comando
    End Function

    ''' <summary>
    ''' Declares the two key slots for the per-record checksum update, which
    ''' _atualizarCheckSumDeRegistroPAF fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = CentroDeResultadoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim Comando As New SqlCommand(SQL, conexao)

        With Comando.Parameters
            .Add("@Cd_CentroDeResultado", SqlDbType.Int, 10, "Cd_CentroDeResultado")
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With

        Return Comando
    End Function

    ''' <summary>
    ''' Returns the table-wide checksum update command with no parameters to bind.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = CentroDeResultadoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim Comando As New SqlCommand(SQL, conexao)

        Return Comando
    End Function

#End Region

End Class
