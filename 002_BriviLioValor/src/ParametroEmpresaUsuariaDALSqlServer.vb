' Implements the SQL Server data access for "ParametroEmpresaUsuaria" records behind
' IParametroEmpresaUsuariaDAL, running SqlCommands on the open connection held by the caller's
' BancoDeDados. Each method gets its SQL text from ParametroEmpresaUsuariaDALSQL, then binds
' parameters here, so the placeholders in that text and the parameters added here must agree in
' name and in when they are present. Read methods add a parameter only when its argument is
' non-default, and write methods get a pre-built command from the private generator functions and
' fill its values. Every SqlException is rethrown as an ExecuteSqlException whose message is built
' from the command and the error.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Excecoes
Imports BriviLio.Valor.Comum.Conversor

Public Class ParametroEmpresaUsuariaDALSqlServer
    Implements IParametroEmpresaUsuariaDAL

#Region "Métodos de Consulta"
    ''' <summary>
    ''' Returns an open reader over the rows matching the given filters; the caller must close it,
    ''' and the connection must already be open for ExecuteReader to run. Int32 filters use Nothing,
    ''' which is 0, as "no filter", so a real code of 0 can't be searched for; dates use Nothing,
    ''' which is Date.MinValue, the same way. DsParametroEmpresaUsuaria and IcAtivo go only to the
    ''' SQL builder; no parameter is added for them here.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                    Optional ByVal CdParametroEmpresaUsuaria As Int32 = Nothing, Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal CdTipoParametroEmpresaUsuaria As Int32 = Nothing, Optional ByVal DsValorParametroEmpresaUsuaria As String = "", Optional ByVal DtFinalVigencia As Date = Nothing, Optional ByVal DtInicioVigencia As Date = Nothing, Optional ByVal DsParametroEmpresaUsuaria As String = "", Optional ByVal IcAtivo As Int32 = -1) As System.Data.Common.DbDataReader Implements IParametroEmpresaUsuariaDAL._consultar
        Dim sqlStmt As String
        ' All eight filters reach the builder, so it can leave out a condition for each filter
        ' that holds its default value; a parameter is then added below only for the conditions it
        ' kept.
        sqlStmt = ParametroEmpresaUsuariaDALSQL._consultarSQLSelect(CdParametroEmpresaUsuaria, CdPessoaUsuaria, CdTipoParametroEmpresaUsuaria, DsValorParametroEmpresaUsuaria, DtFinalVigencia, DtInicioVigencia, DsParametroEmpresaUsuaria, IcAtivo)
        Dim cmd As New SqlCommand(sqlStmt, CType(BDados.Conexao, SqlConnection))
        ' Example: CdParametroEmpresaUsuaria = 0 adds no @CdParametroEmpresaUsuaria, while 15
        ' binds 15 as an Int.
        If Not CdParametroEmpresaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdParametroEmpresaUsuaria", SqlDbType.Int)
                .Parameters("@CdParametroEmpresaUsuaria").Value = CdParametroEmpresaUsuaria
            End With
        End If
        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not CdTipoParametroEmpresaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdTipoParametroEmpresaUsuaria", SqlDbType.Int)
                .Parameters("@CdTipoParametroEmpresaUsuaria").Value = CdTipoParametroEmpresaUsuaria
            End With
        End If
        ' A value of only spaces counts as empty and adds no parameter, but a non-blank value is
        ' sent untrimmed.
        If Not DsValorParametroEmpresaUsuaria.Trim = "" Then
            With cmd
                .Parameters.Add("@DsValorParametroEmpresaUsuaria", SqlDbType.VarChar)
                .Parameters("@DsValorParametroEmpresaUsuaria").Value = DsValorParametroEmpresaUsuaria
            End With
        End If
        If Not DtFinalVigencia = Nothing Then
            With cmd
                .Parameters.Add("@DtFinalVigencia", SqlDbType.DateTime)
                .Parameters("@DtFinalVigencia").Value = DtFinalVigencia
            End With
        End If
        If Not DtInicioVigencia = Nothing Then
            With cmd
                .Parameters.Add("@DtInicioVigencia", SqlDbType.DateTime)
                .Parameters("@DtInicioVigencia").Value = DtInicioVigencia
            End With
        End If
        Try
            Return cmd.ExecuteReader
        Catch excecao As System.Data.SqlClient.SqlException
            ' The wrapped exception carries the SqlException as its inner exception, so the
            ' original SQL error stays available to callers.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Reads one record by its code and returns an open reader that the caller must close; a code
    ''' of 0 adds no parameter to the command.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdParametroEmpresaUsuaria As Int32) As System.Data.Common.DbDataReader Implements IParametroEmpresaUsuariaDAL._obter
        Dim sqlStmt As String
        sqlStmt = ParametroEmpresaUsuariaDALSQL._obterSQLSelect(CdParametroEmpresaUsuaria)
        Dim cmd As New SqlCommand(sqlStmt, CType(BDados.Conexao, SqlConnection))
        If Not CdParametroEmpresaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdParametroEmpresaUsuaria", SqlDbType.Int)
                .Parameters("@CdParametroEmpresaUsuaria").Value = CdParametroEmpresaUsuaria
            End With
        End If
        Try
            Return cmd.ExecuteReader
        Catch excecao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function
#End Region

#Region "Métodos de Manutenção"
    ''' <summary>
    ''' Inserts the record held in the BO through the command from _consultarComandoIncluir. Each
    ''' numeric or date property at its default (0 or Date.MinValue) is written as SQL NULL, so a BO
    ''' with CdPessoaUsuaria = 0 stores NULL in that column.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados,
                  ByRef ParametroEmpresaUsuariaBO As ParametroEmpresaUsuariaBO) Implements IParametroEmpresaUsuariaDAL._incluir
        Dim comando As System.Data.Common.DbCommand
        comando = _consultarComandoIncluir(BDados.Conexao)
        With ParametroEmpresaUsuariaBO
            ' The record's own code is supplied by the caller here, not generated by this insert;
            ' _consultarIdentificador is the only method here that reads an identifier from the
            ' database.
            If Not .CdParametroEmpresaUsuaria = Nothing Then
                comando.Parameters("@Cd_ParametroEmpresaUsuaria").Value = .CdParametroEmpresaUsuaria
            Else
                comando.Parameters("@Cd_ParametroEmpresaUsuaria").Value = DBNull.Value
            End If
            If Not .CdPessoaUsuaria = Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            If Not .CdTipoParametroEmpresaUsuaria = Nothing Then
                comando.Parameters("@Cd_TipoParametroEmpresaUsuaria").Value = .CdTipoParametroEmpresaUsuaria
            Else
                comando.Parameters("@Cd_TipoParametroEmpresaUsuaria").Value = DBNull.Value
            End If
            ' A missing value text is written as an empty string rather than NULL, unlike the
            ' numeric and date columns.
            If Not .DsValorParametroEmpresaUsuaria Is Nothing Then
                comando.Parameters("@Ds_ValorParametroEmpresaUsuaria").Value = .DsValorParametroEmpresaUsuaria
            Else
                comando.Parameters("@Ds_ValorParametroEmpresaUsuaria").Value = String.Empty
            End If
            If Not .DtFinalVigencia = Nothing Then
                comando.Parameters("@Dt_FinalVigencia").Value = .DtFinalVigencia
            Else
                comando.Parameters("@Dt_FinalVigencia").Value = DBNull.Value
            End If
            If Not .DtInicioVigencia = Nothing Then
                comando.Parameters("@Dt_InicioVigencia").Value = .DtInicioVigencia
            Else
                comando.Parameters("@Dt_InicioVigencia").Value = DBNull.Value
            End If
        End With
        Try
            comando.ExecuteNonQuery()
        Catch excecao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub

    ''' <summary>
    ''' Same value mapping as _incluir, but through the update command, so a zero code or a MinValue
    ''' date overwrites the stored column with NULL instead of leaving it unchanged.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados,
                  ByRef ParametroEmpresaUsuariaBO As ParametroEmpresaUsuariaBO) Implements IParametroEmpresaUsuariaDAL._alterar
        Dim comando As System.Data.Common.DbCommand
        comando = _consultarComandoAtualizar(BDados.Conexao)
        With ParametroEmpresaUsuariaBO
            ' The record code is bound like the other fields; the update SQL from the builder
            ' decides how it selects the row to change.
            If Not .CdParametroEmpresaUsuaria = Nothing Then
                comando.Parameters("@Cd_ParametroEmpresaUsuaria").Value = .CdParametroEmpresaUsuaria
            Else
                comando.Parameters("@Cd_ParametroEmpresaUsuaria").Value = DBNull.Value
            End If
            If Not .CdPessoaUsuaria = Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            If Not .CdTipoParametroEmpresaUsuaria = Nothing Then
                comando.Parameters("@Cd_TipoParametroEmpresaUsuaria").Value = .CdTipoParametroEmpresaUsuaria
            Else
                comando.Parameters("@Cd_TipoParametroEmpresaUsuaria").Value = DBNull.Value
            End If
            If Not .DsValorParametroEmpresaUsuaria Is Nothing Then
                comando.Parameters("@Ds_ValorParametroEmpresaUsuaria").Value = .DsValorParametroEmpresaUsuaria
            Else
                comando.Parameters("@Ds_ValorParametroEmpresaUsuaria").Value = String.Empty
            End If
            If Not .DtFinalVigencia = Nothing Then
                comando.Parameters("@Dt_FinalVigencia").Value = .DtFinalVigencia
            Else
                comando.Parameters("@Dt_FinalVigencia").Value = DBNull.Value
            End If
            If Not .DtInicioVigencia = Nothing Then
                comando.Parameters("@Dt_InicioVigencia").Value = .DtInicioVigencia
            Else
                comando.Parameters("@Dt_InicioVigencia").Value = DBNull.Value
            End If
        End With
        Try
            comando.ExecuteNonQuery()
        Catch excecao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by code; the value is set here after the command is built, and a code of 0 is bound
    ''' as the value 0, not skipped.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados,
                        ByRef CdParametroEmpresaUsuaria As Int32) Implements IParametroEmpresaUsuariaDAL._excluir
        Dim comando As System.Data.Common.DbCommand
        comando = _consultarComandoExcluir(BDados.Conexao, CdParametroEmpresaUsuaria)
        comando.Parameters("@Cd_ParametroEmpresaUsuaria").Value = CdParametroEmpresaUsuaria

        Try
            comando.ExecuteNonQuery()
        Catch excecao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub
#End Region

#Region "Métodos utilitários"
    ''' <summary>
    ''' Runs the builder's existence query and reports True when the first column of the first row
    ''' converts to a non-empty string.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
                   ByRef CdParametroEmpresaUsuaria As Int32) As Boolean Implements IParametroEmpresaUsuariaDAL._existe
        Dim sqlStmt As String
        sqlStmt = ParametroEmpresaUsuariaDALSQL._existeSQLSelect(CdParametroEmpresaUsuaria)

        Dim cmd As New SqlCommand(sqlStmt, CType(BDados.Conexao, SqlConnection))
        ' With a code of 0 no parameter is added, so the builder's SQL must not need
        ' @CdParametroEmpresaUsuaria in that case.
        If Not CdParametroEmpresaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdParametroEmpresaUsuaria", SqlDbType.Int)
                .Parameters("@CdParametroEmpresaUsuaria").Value = CdParametroEmpresaUsuaria
            End With
        End If

        Dim qtde As String
        Try
            ' With no rows ExecuteScalar returns Nothing, and in Visual Basic a Nothing string
            ' compares equal to String.Empty, so that case returns False.
            qtde = cmd.ExecuteScalar()
            If Not qtde = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch excecao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Runs the builder's identifier query with no parameters and converts its single scalar result
    ''' to Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IParametroEmpresaUsuariaDAL._consultarIdentificador
        Dim stmt As String
        stmt = ParametroEmpresaUsuariaDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As New SqlCommand(stmt, CType(BDados.Conexao, SqlConnection))
        Try
            Return CType(cmd.ExecuteScalar(), Integer)
        Catch excecao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar of the builder's checksum query for one record, with 0 when the result is
    ''' DBNull. If no row matches, ExecuteScalar gives Nothing, which is not DBNull and converts to
    ''' 0 on return, so both cases yield 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                ByRef CdParametroEmpresaUsuaria As Int32) As Int32 Implements IParametroEmpresaUsuariaDAL._obterNoCheckSum
        Dim sqlStmt As String
        sqlStmt = ParametroEmpresaUsuariaDALSQL._obterNoCheckSumSQLSelect(CdParametroEmpresaUsuaria)
        Dim cmd As New SqlCommand(sqlStmt, CType(BDados.Conexao, SqlConnection))
        If Not CdParametroEmpresaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdParametroEmpresaUsuaria", SqlDbType.Int)
                .Parameters("@CdParametroEmpresaUsuaria").Value = CdParametroEmpresaUsuaria
            End With
        End If
        Try
            ' The query is executed once for the DBNull test and again on the next branch to get
            ' the value, so each non-null call runs it twice.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return 0
            Else
                Return cmd.ExecuteScalar()
            End If
        Catch excecao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Looks up the stored value text for one person, one parameter type and a reference date; the
    ''' SQL text takes no arguments, so its placeholders are fixed and are filled only by the
    ''' parameters added below.
    ''' </summary>
    Private Function _obterValorEmParametroEmpresaUsuaria(ByRef BDados As BancoDeDados, CdPessoaUsuaria As String, CdTipoParametroEmpresaUsuaria As Integer, DtReferencia As Date) As String Implements IParametroEmpresaUsuariaDAL._obterValorEmParametroEmpresaUsuaria
        Dim sqlStmt As String
        sqlStmt = ParametroEmpresaUsuariaDALSQL._obterValorEmParametroEmpresaUsuariaSQL()
        Dim cmd As New SqlCommand(sqlStmt, CType(BDados.Conexao, SqlConnection))
        ' CdPessoaUsuaria is a String compared with a number, so Visual Basic converts it to a
        ' number first; "0" skips the parameter and a non-numeric text raises a conversion error.
        If Not CdPessoaUsuaria = 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoParametroEmpresaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdTipoParametroEmpresaUsuaria", SqlDbType.Int)
                .Parameters("@CdTipoParametroEmpresaUsuaria").Value = CdTipoParametroEmpresaUsuaria
            End With
        End If
        ' DtReferencia is bound as SqlDbType.Date, which carries only the date part, so any time
        ' of day is not sent.
        If DtReferencia <> Nothing Then
            With cmd
                .Parameters.Add("@DtReferencia", SqlDbType.Date)
                .Parameters("@DtReferencia").Value = DtReferencia
            End With
        End If

        Try
            ' The scalar is converted to the String return type; with no matching row the result
            ' is Nothing.
            Return cmd.ExecuteScalar()
        Catch excecao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

#End Region

#Region "Métodos geradores de command"
    ''' <summary>
    ''' Builds the insert command with all six parameters declared but no values; _incluir must set
    ''' every one before executing. The last argument of each Add names the source column, and the
    ''' size 50 bounds the value text sent.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim cmd As System.Data.SqlClient.SqlCommand
        Dim sqlStmt As String
        sqlStmt = ParametroEmpresaUsuariaDALSQL._consultarSQLInsert()
        cmd = New SqlCommand(sqlStmt, CType(conexao, SqlConnection))

        With cmd
            .Parameters.Add("@Cd_ParametroEmpresaUsuaria", SqlDbType.Int, 10, "Cd_ParametroEmpresaUsuaria")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TipoParametroEmpresaUsuaria", SqlDbType.Int, 10, "Cd_TipoParametroEmpresaUsuaria")
            .Parameters.Add("@Ds_ValorParametroEmpresaUsuaria", SqlDbType.VarChar, 50, "Ds_ValorParametroEmpresaUsuaria")
            .Parameters.Add("@Dt_FinalVigencia", SqlDbType.DateTime, 10, "Dt_FinalVigencia")
            .Parameters.Add("@Dt_InicioVigencia", SqlDbType.DateTime, 10, "Dt_InicioVigencia")
        End With
        Return cmd
    End Function
    ''' <summary>
    ''' Declares the same six parameters as the insert command, over the builder's update SQL, and
    ''' _alterar fills them with the same rules.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim cmd As System.Data.SqlClient.SqlCommand
        Dim sqlStmt As String
        sqlStmt = ParametroEmpresaUsuariaDALSQL._consultarSQLUpdate()
        cmd = New SqlCommand(sqlStmt, CType(conexao, SqlConnection))

        With cmd
            .Parameters.Add("@Cd_ParametroEmpresaUsuaria", SqlDbType.Int, 10, "Cd_ParametroEmpresaUsuaria")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TipoParametroEmpresaUsuaria", SqlDbType.Int, 10, "Cd_TipoParametroEmpresaUsuaria")
            .Parameters.Add("@Ds_ValorParametroEmpresaUsuaria", SqlDbType.VarChar, 50, "Ds_ValorParametroEmpresaUsuaria")
            .Parameters.Add("@Dt_FinalVigencia", SqlDbType.DateTime, 10, "Dt_FinalVigencia")
            .Parameters.Add("@Dt_InicioVigencia", SqlDbType.DateTime, 10, "Dt_InicioVigencia")
        End With
        Return cmd
    End Function
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdParametroEmpresaUsuaria As Int32) As Data.Common.DbCommand
        Dim cmd As System.Data.SqlClient.SqlCommand
        Dim sqlStmt As String

        sqlStmt = ParametroEmpresaUsuariaDALSQL._consultarSQLDelete()
        cmd = New SqlCommand(sqlStmt, CType(conexao, SqlConnection))

        With cmd
            .Parameters.Add("@Cd_ParametroEmpresaUsuaria", SqlDbType.Int, 10, "Cd_ParametroEmpresaUsuaria")
        End With
        Return cmd
    End Function
#End Region

End Class
