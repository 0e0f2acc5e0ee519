' Gives SQL Server data access for UF records: queries that return open readers, insert, update
' and delete, an existence check, an identifier lookup, and PAF checksum update and validation at
' record and table level. Each public method takes its SQL text from UFDALSQL, builds a fresh
' SqlCommand on BDados.Conexao, binds parameters and runs it. Insert, update, delete and the
' checksum updates get commands with declared parameters from the private builders at the end,
' then fill in the values. Every SqlException is rethrown as ExecuteSqlException, with
' MergeSqlEParametro building its message from the command and the error. The class holds no
' state, so calls can come in any order.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class UFDALSqlServer

    Implements IUFDAL

#Region "Select"

    ''' <summary>
    ''' Returns an open reader over UF rows, filtered only by the arguments that are set. An Integer
    ''' left at Nothing is 0, so a zero code means no filter for that field.
    ''' </summary>
    Function consultar(ByRef BDados As BancoDeDados, _
                  Optional ByVal CdUF As Integer = Nothing, _
                  Optional ByVal CdUfIBGE As Integer = Nothing, _
                  Optional ByVal DsSiglaUF As String = "", _
                  Optional ByVal NmUF As String = "") As Data.Common.DbDataReader Implements IUFDAL._consultar

        Dim SQL As String

        ' The SQL builder gets the same four arguments as the checks below. A placeholder in its
        ' text with no matching parameter added here makes ExecuteReader fail with a SqlException.
        SQL = UFDALSQL._consultarSQLSelect(CdUF, CdUfIBGE, DsSiglaUF, NmUF)

        Dim comandoSql As New SqlCommand(SQL, BDados.Conexao)

        ' For an Integer, "= Nothing" is the same as "= 0", so CdUF 0 adds no @CdUF parameter.
        If Not (CdUF = Nothing) Then
            With comandoSql
                .Parameters.Add("@CdUF", SqlDbType.Int)
                .Parameters("@CdUF").Value = CdUF
            End With
        End If

        If Not (CdUfIBGE = Nothing) Then
            With comandoSql
                .Parameters.Add("@CdUfIBGE", SqlDbType.Int)
                .Parameters("@CdUfIBGE").Value = CdUfIBGE
            End With
        End If

        ' A blank or whitespace-only string adds no filter. A non-blank value is sent untrimmed,
        ' so " SP" is bound with its leading space. Passing Nothing explicitly raises
        ' NullReferenceException at Trim.
        If Not DsSiglaUF.Trim = "" Then
            With comandoSql
                .Parameters.Add("@DsSiglaUF", SqlDbType.VarChar)
                .Parameters("@DsSiglaUF").Value = DsSiglaUF
            End With
        End If

        If Not NmUF.Trim = "" Then
            With comandoSql
                .Parameters.Add("@NmUF", SqlDbType.VarChar)
                .Parameters("@NmUF").Value = NmUF
            End With
        End If

        Try
            Dim drTabela As SqlDataReader
            ' The reader is returned still open on the shared connection. The caller has to close
            ' it before running another command on that connection.
            drTabela = comandoSql.ExecuteReader()

            Return drTabela
        Catch ex As SqlException
            ' Only SqlException is wrapped. Any other exception is thrown again unchanged.
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Function obter(ByRef BDados As BancoDeDados, ByRef CdUF As Integer) As Data.Common.DbDataReader Implements IUFDAL._obter

        Dim SQL As String

        SQL = UFDALSQL._obterSQLSelect(CdUF)

        Dim comandoSql As New SqlCommand(SQL, BDados.Conexao)

        If Not (CdUF = Nothing) Then
            With comandoSql
                .Parameters.Add("@CdUF", SqlDbType.Int)
                .Parameters("@CdUF").Value = CdUF
            End With
        End If

        Try
            Dim drTabela As SqlDataReader
            drTabela = comandoSql.ExecuteReader()

            Return drTabela
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Update, Insert, Delete"

    ''' <summary>
    ''' Inserts one UF row from UFBO using the command that _consultarComandoIncluir declares.
    ''' </summary>
    Sub incluir(ByRef BDados As BancoDeDados, ByRef UFBO As UFBO) Implements IUFDAL._incluir

        Dim comandoSql As Data.Common.DbCommand
        comandoSql = _consultarComandoIncluir(BDados.Conexao)

        With UFBO

            ' A CdUF of 0 is stored as NULL, not as 0.
            If Not .CdUF = Nothing Then
                comandoSql.Parameters("@Cd_UF").Value = .CdUF
            Else
                comandoSql.Parameters("@Cd_UF").Value = Convert.DBNull
            End If

            ' These two fields count as missing only when they hold DBNull. The string fields
            ' below count as missing only when they are Nothing, so an empty string is stored as
            ' an empty value, not NULL.
            If Not IsDBNull(.CdUfIBGE) Then
                comandoSql.Parameters("@Cd_UfIBGE").Value = .CdUfIBGE
            Else
                comandoSql.Parameters("@Cd_UfIBGE").Value = Convert.DBNull
            End If

            If Not .DsPerfilPAF Is Nothing Then
                comandoSql.Parameters("@Ds_PerfilPAF").Value = .DsPerfilPAF
            Else
                comandoSql.Parameters("@Ds_PerfilPAF").Value = Convert.DBNull
            End If

            If Not .DsSiglaUF Is Nothing Then
                comandoSql.Parameters("@Ds_SiglaUF").Value = .DsSiglaUF
            Else
                comandoSql.Parameters("@Ds_SiglaUF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                comandoSql.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comandoSql.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not .NmUF Is Nothing Then
                comandoSql.Parameters("@Nm_UF").Value = .NmUF
            Else
                comandoSql.Parameters("@Nm_UF").Value = Convert.DBNull
            End If

        End With
        
        Try
            comandoSql.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Updates a UF row from UFBO, mapping fields to parameters exactly as incluir does. A CdUF of
    ''' 0 is therefore bound as NULL.
    ''' </summary>
    Sub alterar(ByRef BDados As BancoDeDados, ByRef UFBO As UFBO) Implements IUFDAL._alterar

        Dim comandoSql As Data.Common.DbCommand
        comandoSql = _consultarComandoAtualizar(BDados.Conexao)

        With UFBO

            If Not .CdUF = Nothing Then
                comandoSql.Parameters("@Cd_UF").Value = .CdUF
            Else
                comandoSql.Parameters("@Cd_UF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.CdUfIBGE) Then
                comandoSql.Parameters("@Cd_UfIBGE").Value = .CdUfIBGE
            Else
                comandoSql.Parameters("@Cd_UfIBGE").Value = Convert.DBNull
            End If

            If Not .DsPerfilPAF Is Nothing Then
                comandoSql.Parameters("@Ds_PerfilPAF").Value = .DsPerfilPAF
            Else
                comandoSql.Parameters("@Ds_PerfilPAF").Value = Convert.DBNull
            End If

            If Not .DsSiglaUF Is Nothing Then
                comandoSql.Parameters("@Ds_SiglaUF").Value = .DsSiglaUF
            Else
                comandoSql.Parameters("@Ds_SiglaUF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                comandoSql.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comandoSql.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not .NmUF Is Nothing Then
                comandoSql.Parameters("@Nm_UF").Value = .NmUF
            Else
                comandoSql.Parameters("@Nm_UF").Value = Convert.DBNull
            End If

        End With

        Try
            comandoSql.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Sub excluir(ByRef BDados As BancoDeDados, ByRef CdUF As Integer) Implements IUFDAL._excluir

        Dim comandoSql As Data.Common.DbCommand
        comandoSql = _consultarComandoExcluir(BDados.Conexao, CdUF)

        ' Unlike the other methods, this one has no zero check, so a CdUF of 0 is sent as 0 and
        ' not as NULL.
        comandoSql.Parameters("@Cd_UF").Value = CdUF

        Try
            comandoSql.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Reports whether the existence query returns a non-empty first column for CdUF.
    ''' </summary>
    Function existe(ByRef BDados As BancoDeDados, _
                         ByRef CdUF As Integer) As Boolean Implements IUFDAL._existe

        Dim SQL As String

        SQL = UFDALSQL._existeSQLSelect(CdUF)

        Dim comandoSql As New SqlCommand(SQL, BDados.Conexao)

        If Not (CdUF = Nothing) Then
            With comandoSql
                .Parameters.Add("@CdUF", SqlDbType.Int)
                .Parameters("@CdUF").Value = CdUF
            End With
        End If

        Dim resposta As String

        Try
            ' The scalar is converted to String. With no row, ExecuteScalar gives Nothing, and VB
            ' compares Nothing as equal to "", so the result is False. A value such as 27 becomes
            ' "27", which gives True.
            resposta = comandoSql.ExecuteScalar

            If resposta <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the scalar from the identifier query, converted to Integer.
    ''' </summary>
    Function consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IUFDAL._consultarIdentificador

        Dim SQL As String = UFDALSQL._consultarSQLSelectIdentificador

        Dim comandoSql As New SqlCommand(SQL, BDados.Conexao)

        Try
            ' The implicit conversion turns Nothing, returned when there is no row, into 0.
            Return comandoSql.ExecuteScalar

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Returns the stored checksum number for one UF, or 0 when the query yields no value.
    ''' </summary>
    Function obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdUF As Integer) As Integer Implements IUFDAL._obterNoCheckSum

        Dim SQL As String

        SQL = UFDALSQL._obterNoCheckSumSQLSelect(CdUF)

        Dim comandoSql As New SqlCommand(SQL, BDados.Conexao)

        If Not (CdUF = Nothing) Then
            With comandoSql
                .Parameters.Add("@CdUF", SqlDbType.Int)
                .Parameters("@CdUF").Value = CdUF
            End With
        End If

        Try

            ' The query runs twice, and the first result is used only for the DBNull check. A NULL
            ' result returns 0. With no row, both calls give Nothing, which also converts to 0.
            If IsDBNull(comandoSql.ExecuteScalar()) Then
                Return 0
            Else
                Return comandoSql.ExecuteScalar()
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Runs the record-level PAF checksum update for the UF in UFBO. Only CdUF is read from UFBO,
    ''' and 0 is bound as NULL.
    ''' </summary>
    Sub atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef UFBO As UFBO) Implements IUFDAL._atualizarCheckSumDeRegistroPAF

        Dim comandoSql As Data.Common.DbCommand
        comandoSql = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With UFBO

            If Not .CdUF = Nothing Then
                comandoSql.Parameters("@Cd_UF").Value = .CdUF
            Else
                comandoSql.Parameters("@Cd_UF").Value = Convert.DBNull
            End If

        End With

        Try
            comandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs the table-level PAF checksum update. The command has no parameters.
    ''' </summary>
    Sub atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IUFDAL._atualizarCheckSumDeTabelaPAF

        Dim comandoSql As Data.Common.DbCommand
        comandoSql = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            comandoSql.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Validates the table-level PAF checksum. The result is True only when the scalar equals 0.
    ''' </summary>
    Function validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IUFDAL._validarCheckSumDeTabelaPAF

        Dim SQL As String

        SQL = UFDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim comandoSql As New SqlCommand(SQL, BDados.Conexao)
        Dim retorno As Boolean = False

        Try
            ' The scalar is compared to 0 through late binding. A result of 3, for example, leaves
            ' retorno False.
            If comandoSql.ExecuteScalar = 0 Then
                retorno = True
            End If
            Return retorno

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Validates the PAF checksum of one UF record, using the same rule as the table version: a
    ''' scalar of 0 gives True.
    ''' </summary>
    Function validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef UFBO As UFBO) As Boolean Implements IUFDAL._validarCheckSumDeRegistroPAF

        Dim SQL As String

        SQL = UFDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim comandoSql As New SqlCommand(SQL, BDados.Conexao)
        ' retorno starts as False by default, so any non-zero scalar returns False.
        Dim retorno As Boolean

        ' This command has no builder, so @Cd_UF is declared here before the value is bound from
        ' UFBO.
        comandoSql.Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")

        With UFBO

            If Not .CdUF = Nothing Then
                comandoSql.Parameters("@Cd_UF").Value = .CdUF
            Else
                comandoSql.Parameters("@Cd_UF").Value = Convert.DBNull
            End If

        End With

        Try
            If comandoSql.ExecuteScalar = 0 Then
                retorno = True
            End If
            Return retorno

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSql, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#Region "DbCommands"

    ''' <summary>
    ''' Builds the insert command with every parameter declared and no values. The caller must set
    ''' all six values before executing it.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        Dim SQL As String
        SQL = UFDALSQL._consultarSQLInsert()

        Dim comandoSql As SqlCommand

        comandoSql = New SqlCommand(SQL, conexao)
        comandoSql.Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
        comandoSql.Parameters.Add("@Cd_UfIBGE", SqlDbType.Int, 10, "Cd_UfIBGE")
        ' The declared sizes cap string values: a value longer than 2 characters for the profile
        ' or state abbreviation, or longer than 25 for the name, is cut to that size when sent.
        comandoSql.Parameters.Add("@Ds_PerfilPAF", SqlDbType.VarChar, 2, "Ds_PerfilPAF")
        comandoSql.Parameters.Add("@Ds_SiglaUF", SqlDbType.VarChar, 2, "Ds_SiglaUF")
        comandoSql.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comandoSql.Parameters.Add("@Nm_UF", SqlDbType.VarChar, 25, "Nm_UF")

        Return comandoSql

    End Function

    ''' <summary>
    ''' Builds the update command with the same six parameter declarations as the insert builder.
    ''' Values are left for alterar to fill.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        Dim SQL As String
        SQL = UFDALSQL._consultarSQLUpdate()

        Dim comandoSql As SqlCommand

        comandoSql = New SqlCommand(SQL, conexao)
        comandoSql.Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
        comandoSql.Parameters.Add("@Cd_UfIBGE", SqlDbType.Int, 10, "Cd_UfIBGE")
        comandoSql.Parameters.Add("@Ds_PerfilPAF", SqlDbType.VarChar, 2, "Ds_PerfilPAF")
        comandoSql.Parameters.Add("@Ds_SiglaUF", SqlDbType.VarChar, 2, "Ds_SiglaUF")
        comandoSql.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comandoSql.Parameters.Add("@Nm_UF", SqlDbType.VarChar, 25, "Nm_UF")

        Return comandoSql

    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdUF As Integer) As Data.Common.DbCommand

        Dim SQL As String
        SQL = UFDALSQL._consultarSQLDelete()

        Dim comandoSql As SqlCommand

        comandoSql = New SqlCommand(SQL, conexao)

        comandoSql.Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")

        Return comandoSql

    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        Dim SQL As String
        SQL = UFDALSQL._selectUpDateCheckSumDeRegistroPAFSQL

        Dim comandoSql As SqlCommand
        comandoSql = New SqlCommand(SQL, conexao)
        comandoSql.Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")

        Return comandoSql

    End Function

    ''' <summary>
    ''' Builds the table-level checksum update command, which takes no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        Dim SQL As String
        SQL = UFDALSQL._selectUpDateCheckSumDeTabelaPAFSQL

        Dim comandoSql As SqlCommand
        comandoSql = New SqlCommand(SQL, conexao)

        Return comandoSql

    End Function

#End Region


End Class
