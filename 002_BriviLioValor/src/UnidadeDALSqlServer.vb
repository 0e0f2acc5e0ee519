' Reads and writes unit-of-measure rows on SQL Server through the connection held by BancoDeDados,
' using SQL text supplied by UnidadeDALSQL. Each public method builds a SqlCommand, binds its
' parameters, runs it, and wraps any SqlException in ExecuteSqlException, whose message merges the
' command's text and parameters with the error. Insert, update, delete and the checksum updates
' get their commands from the private builders at the end; the builders declare typed parameters
' and the public methods fill in the values. The query methods return an open reader, and the
' caller owns it and must close it before running another command on the same connection.
Imports System.Data.SqlClient
Imports vb = Microsoft.VisualBasic
Imports System.Data.Common

Public Class UnidadeDALSqlServer
    Implements IUnidadeDAL

    ''' <summary>
    ''' The filters are optional: a parameter is added only when its argument is non-blank after
    ''' trimming, so the generated SELECT text must use each placeholder under the same condition.
    ''' Passing Nothing explicitly, instead of relying on the empty defaults, makes Trim throw
    ''' NullReferenceException before any SQL runs.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdUnidade As String = "", Optional ByVal DsUnidadeMedida As String = "") As System.Data.Common.DbDataReader Implements IUnidadeDAL._consultar
        Dim sqlParaEstaOperacao As String = UnidadeDALSQL._consultarSQLSelect(CdUnidade, DsUnidadeMedida)

        Dim cmdParaEstaOperacao As New SqlCommand(sqlParaEstaOperacao, BDados.Conexao)
        Dim dataReader As SqlDataReader

        If CdUnidade.Trim() <> "" Then
            With cmdParaEstaOperacao
                .Parameters.Add("@CdUnidade", SqlDbType.VarChar)
                .Parameters("@CdUnidade").Value = CdUnidade
            End With
        End If
        If DsUnidadeMedida.Trim() <> "" Then
            With cmdParaEstaOperacao
                .Parameters.Add("@DsUnidadeMedida", SqlDbType.VarChar)
                .Parameters("@DsUnidadeMedida").Value = DsUnidadeMedida
            End With
        End If

        Try
            ' The reader is returned open and is not disposed here; closing it is left to the
            ' caller.
            dataReader = cmdParaEstaOperacao.ExecuteReader()
            Return dataReader
        Catch ex As SqlException
            ' Only SqlException is wrapped, so the merged command text reaches the caller. Any
            ' other exception is thrown again unchanged.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdParaEstaOperacao, ex), ex)
        Catch exGeral As Exception
            Throw exGeral
        End Try

    End Function

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdUnidade As String) As System.Data.Common.DbDataReader Implements IUnidadeDAL._obter
        Dim sqlParaEstaOperacao As String = UnidadeDALSQL._obterSQLSelect(CdUnidade)

        Dim cmdParaEstaOperacao As New SqlCommand(sqlParaEstaOperacao, BDados.Conexao)
        Dim dataReader As SqlDataReader

        If CdUnidade.Trim() <> "" Then
            With cmdParaEstaOperacao
                .Parameters.Add("@CdUnidade", SqlDbType.VarChar)
                .Parameters("@CdUnidade").Value = CdUnidade
            End With
        End If

        Try
            dataReader = cmdParaEstaOperacao.ExecuteReader()
            Return dataReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdParaEstaOperacao, ex), ex)
        Catch exGeral As Exception
            Throw exGeral
        End Try
    End Function

    ''' <summary>
    ''' Copies the business object's fields into the insert command's three declared parameters. VB
    ''' treats Nothing as equal to String.Empty, so both an empty and a Nothing CdUnidade become
    ''' DBNull. DsUnidadeMedida becomes DBNull only when it is Nothing, so an empty description is
    ''' stored as an empty string.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef UnidadeBO As UnidadeBO) Implements IUnidadeDAL._incluir
        Dim cmd As DbCommand = Me._consultarComandoIncluir(BDados.Conexao)

        With UnidadeBO
            If (.CdUnidade <> String.Empty) Then
                cmd.Parameters("@Cd_Unidade").Value = .CdUnidade
            Else
                cmd.Parameters("@Cd_Unidade").Value = Convert.DBNull
            End If

            If (Not .DsUnidadeMedida Is Nothing) Then
                cmd.Parameters("@Ds_UnidadeMedida").Value = .DsUnidadeMedida
            Else
                cmd.Parameters("@Ds_UnidadeMedida").Value = Convert.DBNull
            End If

            ' IcSincronizado is sent as is, unless it holds DBNull.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch exSql As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exSql), exSql)
        Catch exGeral As Exception
            Throw exGeral
        End Try
    End Sub

    ''' <summary>
    ''' Binds the same three parameters with the same null rules as _incluir. Which row changes is
    ''' decided entirely by the UPDATE text from UnidadeDALSQL.
    ''' </summary>
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef UnidadeBO As UnidadeBO) Implements IUnidadeDAL._alterar
        Dim cmd As DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)

        With UnidadeBO
            If (.CdUnidade <> String.Empty) Then
                cmd.Parameters("@Cd_Unidade").Value = .CdUnidade
            Else
                cmd.Parameters("@Cd_Unidade").Value = Convert.DBNull
            End If

            If (Not .DsUnidadeMedida Is Nothing) Then
                cmd.Parameters("@Ds_UnidadeMedida").Value = .DsUnidadeMedida
            Else
                cmd.Parameters("@Ds_UnidadeMedida").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch exSql As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exSql), exSql)
        Catch exGeral As Exception
            Throw exGeral
        End Try
    End Sub

    ''' <summary>
    ''' Any command error is wrapped in ExecuteSqlException, as in the other methods.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdUnidade As String) Implements IUnidadeDAL._excluir
        Dim cmd As DbCommand = Me._consultarComandoExcluir(BDados.Conexao, CdUnidade)

        ' The value is set here because the builder only declares @Cd_Unidade, as VarChar with
        ' size 2. With that size, a longer code such as "KGS" is sent as "KG".
        cmd.Parameters("@Cd_Unidade").Value = CdUnidade

        Try
            cmd.ExecuteNonQuery()
        Catch exSql As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exSql), exSql)
        Catch exGeral As Exception
            Throw exGeral
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the scalar query yields a non-empty string.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdUnidade As String) As Boolean Implements IUnidadeDAL._existe
        Dim sqlParaEstaOperacao As String = UnidadeDALSQL._existeSQLSelect(CdUnidade)

        Dim cmdParaEstaOperacao As New SqlCommand(sqlParaEstaOperacao, BDados.Conexao)
        Dim CdUnidadeDb As String

        If CdUnidade.Trim() <> "" Then
            With cmdParaEstaOperacao
                .Parameters.Add("@CdUnidade", SqlDbType.VarChar)
                .Parameters("@CdUnidade").Value = CdUnidade
            End With
        End If

        Try
            ' ExecuteScalar returns Nothing when no row matches, and VB converts that to a Nothing
            ' string.
            CdUnidadeDb = cmdParaEstaOperacao.ExecuteScalar()

            ' A Nothing string compares equal to String.Empty in VB, so "no row" yields False. A
            ' found code such as "KG" yields True.
            If CdUnidadeDb <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdParaEstaOperacao, ex), ex)
        Catch exGeral As Exception
            Throw exGeral
        End Try
    End Function

    ''' <summary>
    ''' Runs a parameterless scalar query and converts the first column of the first row to Integer.
    ''' If there is no row, Nothing converts to 0.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IUnidadeDAL._consultarIdentificador
        Dim sqlParaEstaOperacao As String = UnidadeDALSQL._consultarSQLSelectIdentificador()

        Dim cmdParaEstaOperacao As New SqlCommand(sqlParaEstaOperacao, BDados.Conexao)

        Try
            Return cmdParaEstaOperacao.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdParaEstaOperacao, ex), ex)
        Catch exGeral As Exception
            Throw exGeral
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum value for one unit as an Integer, with 0 standing for a DBNull
    ''' result.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdUnidade As String) As Integer Implements IUnidadeDAL._obterNoCheckSum
        Dim sqlParaEstaOperacao As String = UnidadeDALSQL._obterNoCheckSumSQLSelect(CdUnidade)

        Dim cmdParaEstaOperacao As New SqlCommand(sqlParaEstaOperacao, BDados.Conexao)

        If CdUnidade.Trim() <> "" Then
            With cmdParaEstaOperacao
                .Parameters.Add("@CdUnidade", SqlDbType.VarChar)
                .Parameters("@CdUnidade").Value = CdUnidade
            End With
        End If

        Try

            ' The query runs twice: once to test for DBNull and a second time to fetch the value
            ' that is returned.
            If IsDBNull(cmdParaEstaOperacao.ExecuteScalar()) Then
                Return 0
            Else
                Return cmdParaEstaOperacao.ExecuteScalar()
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdParaEstaOperacao, ex), ex)
        Catch exGeral As Exception
            Throw exGeral
        End Try
    End Function

    ''' <summary>
    ''' Unlike _incluir, only Nothing maps to DBNull here, so an empty CdUnidade is sent as an empty
    ''' string.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef UnidadeBO As UnidadeBO) Implements IUnidadeDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As DbCommand = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With UnidadeBO
            If (Not .CdUnidade Is Nothing) Then
                cmd.Parameters("@Cd_Unidade").Value = .CdUnidade
            Else
                cmd.Parameters("@Cd_Unidade").Value = Convert.DBNull
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch exGeral As Exception
            Throw exGeral
        End Try

    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update. It has no parameters, so its scope is set entirely by
    ''' the SQL text.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IUnidadeDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As DbCommand = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch exGeral As Exception
            Throw exGeral
        End Try
    End Sub

    ''' <summary>
    ''' Treats a scalar result of 0 as a valid table. For example, a result of 3 leaves retorno
    ''' False.
    ''' </summary>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IUnidadeDAL._validarCheckSumDeTabelaPAF
        Dim sqlParaEstaOperacao As String = UnidadeDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim retorno As Boolean = False
        Dim cmdParaEstaOperacao As New SqlCommand(sqlParaEstaOperacao, BDados.Conexao)
        Try

            ' The scalar is compared late-bound with the integer 0.
            If cmdParaEstaOperacao.ExecuteScalar = 0 Then
                retorno = True
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdParaEstaOperacao, ex), ex)
        Catch exGeral As Exception
            Throw exGeral
        End Try
        Return retorno
    End Function

    ''' <summary>
    ''' Validates the checksum for one unit. The parameter is declared here, VarChar with size 2,
    ''' instead of through a builder.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef UnidadeBO As UnidadeBO) As Boolean Implements IUnidadeDAL._validarCheckSumDeRegistroPAF
        Dim sqlParaEstaOperacao As String = UnidadeDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        ' Starts as False by default, so any non-zero scalar returns False.
        Dim retorno As Boolean

        Dim cmdParaEstaOperacao As New SqlCommand(sqlParaEstaOperacao, BDados.Conexao)
        cmdParaEstaOperacao.Parameters.Add("@Cd_Unidade", SqlDbType.VarChar, 2, "Cd_Unidade")

        With UnidadeBO
            If (Not .CdUnidade Is Nothing) Then
                cmdParaEstaOperacao.Parameters("@Cd_Unidade").Value = .CdUnidade
            Else
                cmdParaEstaOperacao.Parameters("@Cd_Unidade").Value = Convert.DBNull
            End If
        End With

        Try

            If cmdParaEstaOperacao.ExecuteScalar = 0 Then
                retorno = True
            End If

            Return retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmdParaEstaOperacao, ex), ex)
        Catch exGeral As Exception
            Throw exGeral
        End Try
    End Function

#Region "Método em Sql Específicos para essa tabela"


    ''' <summary>
    ''' Declares the insert parameters without values: a code of up to 2 characters, a description
    ''' of up to 20, and a bit flag. The fourth argument names the source column, which is used only
    ''' when the command runs through a data adapter. _incluir must set every value before
    ''' execution.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sqlParaEstaOperacao As String = UnidadeDALSQL._consultarSQLInsert()

        Dim cmd As New SqlCommand(sqlParaEstaOperacao, conexao)

        cmd.Parameters.Add("@Cd_Unidade", SqlDbType.VarChar, 2, "Cd_Unidade")
        cmd.Parameters.Add("@Ds_UnidadeMedida", SqlDbType.VarChar, 20, "Ds_UnidadeMedida")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return cmd
    End Function

    ''' <summary>
    ''' Builds the same parameter set as the insert builder, so _alterar can share the binding rules
    ''' of _incluir.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sqlParaEstaOperacao As String = UnidadeDALSQL._consultarSQLUpdate()

        Dim cmd As New SqlCommand(sqlParaEstaOperacao, conexao)

        cmd.Parameters.Add("@Cd_Unidade", SqlDbType.VarChar, 2, "Cd_Unidade")
        cmd.Parameters.Add("@Ds_UnidadeMedida", SqlDbType.VarChar, 20, "Ds_UnidadeMedida")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return cmd
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdUnidade As String) As System.Data.Common.DbCommand
        Dim sqlParaEstaOperacao As String = UnidadeDALSQL._consultarSQLDelete()

        Dim cmd As New SqlCommand(sqlParaEstaOperacao, conexao)

        cmd.Parameters.Add("@Cd_Unidade", SqlDbType.VarChar, 2, "Cd_Unidade")
        Return cmd
    End Function

    ''' <summary>
    ''' Builds the per-record checksum update with a single code parameter, which
    ''' _atualizarCheckSumDeRegistroPAF fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sqlParaEstaOperacao As String = UnidadeDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim cmd As New SqlCommand(sqlParaEstaOperacao, conexao)
        cmd.Parameters.Add("@Cd_Unidade", SqlDbType.VarChar, 2, "Cd_Unidade")
        Return cmd
    End Function

    ''' <summary>
    ''' Builds the table-wide checksum update. It needs no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sqlParaEstaOperacao As String = UnidadeDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim cmd As New SqlCommand(sqlParaEstaOperacao, conexao)
        Return cmd
    End Function

#End Region

End Class
