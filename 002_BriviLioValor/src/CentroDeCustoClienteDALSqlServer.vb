' Reads and writes rows keyed by CdCentroDeCustoCliente, CdCliente and CdPessoaUsuaria on SQL
' Server. Each interface method gets its SQL text from CentroDeCustoClienteDALSQL, binds values to
' a SqlCommand on the connection held by the given BancoDeDados, and executes it. Read methods add
' a filter parameter only for nonzero codes and non-blank names. Insert and update bind every
' field, sending DBNull for zero codes or missing values. Insert, update and delete commands come
' from private builders that declare the parameter list before _incluir, _alterar and _excluir
' assign values, and SqlExceptions raised while executing are rethrown as ExecuteSqlException.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' The interface members are declared Private, so they can be called only through an
''' ICentroDeCustoClienteDAL reference, not through this class type.
''' </summary>
Public Class CentroDeCustoClienteDALSqlServer
    Implements ICentroDeCustoClienteDAL

    ''' <summary>
    ''' Returns an open reader over the rows that match the supplied filters; a zero or blank
    ''' argument means no filter for that field because its parameter is skipped. The reader stays
    ''' tied to BDados.Conexao, so the caller owns it and must close it. On a connection without
    ''' multiple active result sets, no other command can run until it is closed.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdCentroDeCustoCliente As Integer = 0, Optional CdCliente As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional NmCentroDeCustoCliente As String = "", Optional NoModoControleFornecimento As Integer = 0) As System.Data.Common.DbDataReader Implements ICentroDeCustoClienteDAL._consultar


        ' The same filter values go to the SQL builder, and the parameters below are added under
        ' matching conditions; if the builder's placeholders and these conditions fall out of
        ' step, the command fails for a missing parameter.
        Dim consulta As String = CentroDeCustoClienteDALSQL._consultarSQLSelect(CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria, NmCentroDeCustoCliente, NoModoControleFornecimento)

        Dim cmd As New SqlCommand(consulta, BDados.Conexao)

        ' For an Integer, comparing with Nothing compares with 0, so CdCentroDeCustoCliente = 0
        ' adds no parameter and a stored code of 0 cannot be filtered on through this method.
        If Not CdCentroDeCustoCliente = Nothing Then
            With cmd
                .Parameters.Add("@CdCentroDeCustoCliente", SqlDbType.Int)
                .Parameters("@CdCentroDeCustoCliente").Value = CdCentroDeCustoCliente
            End With
        End If

        If Not CdCliente = Nothing Then
            With cmd
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Trim is used only for the test: a name of "   " adds no parameter, while "  Loja" is
        ' bound with its spaces kept. Because Trim is called on the argument, callers must pass a
        ' string and not Nothing; the "" default satisfies this.
        If NmCentroDeCustoCliente.Trim <> "" Then
            With cmd
                .Parameters.Add("@NmCentroDeCustoCliente", SqlDbType.VarChar)
                .Parameters("@NmCentroDeCustoCliente").Value = NmCentroDeCustoCliente
            End With
        End If

        If Not NoModoControleFornecimento = Nothing Then
            With cmd
                .Parameters.Add("@NoModoControleFornecimento", SqlDbType.Int)
                .Parameters("@NoModoControleFornecimento").Value = NoModoControleFornecimento
            End With
        End If

        Try
            ' ExecuteReader sits inside the Try, so errors raised while starting the query are
            ' wrapped. Errors that occur later while the caller reads rows happen outside this
            ' method and are not wrapped here.
            Dim reader As SqlDataReader = cmd.ExecuteReader()

            Return reader

        Catch ex As SqlException
            ' The wrapped exception's message is built by ParaString.MergeSqlEParametro from the
            ' command and the SqlException, and the original exception is kept as InnerException.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Follows the same pattern as _consultar but is limited to the three key codes. A zero key is
    ''' left out of the command, so the query text built for that combination decides how many rows
    ''' match. The open reader is owned by the caller.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCentroDeCustoCliente As Integer, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements ICentroDeCustoClienteDAL._obter


        Dim consulta As String = CentroDeCustoClienteDALSQL._obterSQLSelect(CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria)

        Dim cmd As New SqlCommand(consulta, BDados.Conexao)

        If Not CdCentroDeCustoCliente = Nothing Then
            With cmd
                .Parameters.Add("@CdCentroDeCustoCliente", SqlDbType.Int)
                .Parameters("@CdCentroDeCustoCliente").Value = CdCentroDeCustoCliente
            End With
        End If

        If Not CdCliente = Nothing Then
            With cmd
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        Try
            Dim reader As SqlDataReader = cmd.ExecuteReader()

            Return reader

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The command with all six parameters is built first, then each BO field is mapped to a value
    ''' or DBNull, and the statement is executed once without checking the affected-row count.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef CentroDeCustoClienteBO As CentroDeCustoClienteBO) Implements ICentroDeCustoClienteDAL._incluir

        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With CentroDeCustoClienteBO

            ' Zero codes are stored as NULL: a BO with CdCentroDeCustoCliente = 0 binds DBNull,
            ' whereas a code of 7 binds 7.
            If Not .CdCentroDeCustoCliente = Nothing Then
                cmd.Parameters("@Cd_CentroDeCustoCliente").Value = .CdCentroDeCustoCliente
            Else
                cmd.Parameters("@Cd_CentroDeCustoCliente").Value = Convert.DBNull
            End If

            If Not .CdCliente = Nothing Then
                cmd.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                cmd.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If

            If Not .CdPessoaUsuaria = Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            ' IsDBNull takes the DBNull branch only when the property itself holds DBNull.Value.
            ' Unlike the codes, a zero IcSincronizado or NoModoControleFornecimento is sent as its
            ' value, not as NULL.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            ' Is Nothing tests the reference only, so an empty name is written as an empty string
            ' and only a Nothing name becomes NULL.
            If Not .NmCentroDeCustoCliente Is Nothing Then
                cmd.Parameters("@Nm_CentroDeCustoCliente").Value = .NmCentroDeCustoCliente
            Else
                cmd.Parameters("@Nm_CentroDeCustoCliente").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoModoControleFornecimento) Then
                cmd.Parameters("@No_ModoControleFornecimento").Value = .NoModoControleFornecimento
            Else
                cmd.Parameters("@No_ModoControleFornecimento").Value = Convert.DBNull
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Mirrors _incluir: the same six parameters and the same zero-to-DBNull and Nothing-to-DBNull
    ''' rules. Any change to the mapping rules should be made in both methods together.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef CentroDeCustoClienteBO As CentroDeCustoClienteBO) Implements ICentroDeCustoClienteDAL._alterar

        Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With CentroDeCustoClienteBO

            If Not .CdCentroDeCustoCliente = Nothing Then
                cmd.Parameters("@Cd_CentroDeCustoCliente").Value = .CdCentroDeCustoCliente
            Else
                cmd.Parameters("@Cd_CentroDeCustoCliente").Value = Convert.DBNull
            End If

            If Not .CdCliente = Nothing Then
                cmd.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                cmd.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If

            If Not .CdPessoaUsuaria = Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not .NmCentroDeCustoCliente Is Nothing Then
                cmd.Parameters("@Nm_CentroDeCustoCliente").Value = .NmCentroDeCustoCliente
            Else
                cmd.Parameters("@Nm_CentroDeCustoCliente").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoModoControleFornecimento) Then
                cmd.Parameters("@No_ModoControleFornecimento").Value = .NoModoControleFornecimento
            Else
                cmd.Parameters("@No_ModoControleFornecimento").Value = Convert.DBNull
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Every key is always bound here, unlike in the read methods. A zero code is therefore sent as
    ''' the value 0 rather than being omitted or turned into NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCentroDeCustoCliente As Integer, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer) Implements ICentroDeCustoClienteDAL._excluir

        ' The builder declares the three parameters; their values are assigned below after it
        ' returns.
        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria)

        cmd.Parameters("@Cd_CentroDeCustoCliente").Value = CdCentroDeCustoCliente
        cmd.Parameters("@Cd_Cliente").Value = CdCliente
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether the key combination finds a row. Zero keys are left out of the filter just
    ''' as in _obter, so fewer keys can match more rows.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCentroDeCustoCliente As Integer, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements ICentroDeCustoClienteDAL._existe

        Dim existe As String
        Dim consulta As String = CentroDeCustoClienteDALSQL._existeSQLSelect(CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria)
        Dim cmd As New SqlCommand(consulta, BDados.Conexao)

        If Not CdCentroDeCustoCliente = Nothing Then
            With cmd
                .Parameters.Add("@CdCentroDeCustoCliente", SqlDbType.Int)
                .Parameters("@CdCentroDeCustoCliente").Value = CdCentroDeCustoCliente
            End With
        End If

        If Not CdCliente = Nothing Then
            With cmd
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' ExecuteScalar's Object result is coerced to String; when no row is returned it is
            ' Nothing, and the String becomes Nothing.
            existe = cmd.ExecuteScalar
            ' VB's = treats Nothing and "" as equal, so the no-row case returns False. Any
            ' non-empty first value returns True, and a first column that converts to an empty
            ' string also reads as not found.
            If Not existe = String.Empty Then
                Return True
            End If
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the parameterless identifier query and converts its scalar result to Integer
    ''' implicitly; a Nothing result converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ICentroDeCustoClienteDAL._consultarIdentificador

        Dim consulta As String = CentroDeCustoClienteDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As New SqlCommand(consulta, BDados.Conexao)

        Try

            Return cmd.ExecuteScalar()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the checksum value for a key combination, or 0 when the query yields DBNull. Zero
    ''' keys are omitted from the filter as in the other read methods.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCentroDeCustoCliente As Integer, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements ICentroDeCustoClienteDAL._obterNoCheckSum

        Dim consulta As String = CentroDeCustoClienteDALSQL._obterNoCheckSumSQLSelect(CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria)

        Dim cmd As New SqlCommand(consulta, BDados.Conexao)

        If Not CdCentroDeCustoCliente = Nothing Then
            With cmd
                .Parameters.Add("@CdCentroDeCustoCliente", SqlDbType.Int)
                .Parameters("@CdCentroDeCustoCliente").Value = CdCentroDeCustoCliente
            End With
        End If

        If Not CdCliente = Nothing Then
            With cmd
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The query runs twice: once to test for DBNull and again to read the value, so the
            ' two results come from separate executions. If no row matches, ExecuteScalar returns
            ' Nothing, which is not DBNull, and the second execution's Nothing converts to 0.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return 0
            Else
                Dim valor As Integer
                valor = cmd.ExecuteScalar()
                Return valor
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Declares every parameter up front so _incluir can assign values by name. Any name used there
    ''' must exist here, or the collection's indexer throws.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim consulta As String = CentroDeCustoClienteDALSQL._consultarSQLInsert()

        Dim cmd As New SqlCommand(consulta, conexao)

        ' The fourth argument sets SourceColumn, which a data adapter uses to map DataRow columns;
        ' the methods here assign Value directly instead. The names use the underscored form,
        ' unlike the @CdCliente-style filters of the read methods.
        cmd.Parameters.Add("@Cd_CentroDeCustoCliente", SqlDbType.Int, 10, "Cd_CentroDeCustoCliente")
        cmd.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_CentroDeCustoCliente", SqlDbType.VarChar, 50, "Nm_CentroDeCustoCliente")
        cmd.Parameters.Add("@No_ModoControleFornecimento", SqlDbType.Int, 10, "No_ModoControleFornecimento")

        Return cmd

    End Function

    ''' <summary>
    ''' Declares the same six parameters as the insert builder; _alterar depends on these names
    ''' matching its assignments.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim consulta As String = CentroDeCustoClienteDALSQL._consultarSQLUpdate()

        Dim cmd As New SqlCommand(consulta, conexao)

        cmd.Parameters.Add("@Cd_CentroDeCustoCliente", SqlDbType.Int, 10, "Cd_CentroDeCustoCliente")
        cmd.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_CentroDeCustoCliente", SqlDbType.VarChar, 50, "Nm_CentroDeCustoCliente")
        cmd.Parameters.Add("@No_ModoControleFornecimento", SqlDbType.Int, 10, "No_ModoControleFornecimento")

        Return cmd

    End Function

    ''' <summary>
    ''' Declares only the three key parameters; _excluir sets their values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdCentroDeCustoCliente As Integer, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer) As DbCommand

        Dim consulta As String = CentroDeCustoClienteDALSQL._consultarSQLDelete()

        Dim cmd As New SqlCommand(consulta, conexao)

        cmd.Parameters.Add("@Cd_CentroDeCustoCliente", SqlDbType.Int, 10, "Cd_CentroDeCustoCliente")
        cmd.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return cmd

    End Function

End Class
