' Reads and writes fuel-adjustment records (identified by a person-user code plus a record number)
' on SQL Server through ADO.NET SqlCommand objects. Every method takes its SQL text from
' AcertoAbastecimentoDALSQL and runs it on the connection held by the caller's BancoDeDados, so
' any transaction or connection state belongs to the caller. Query methods bind only the filters
' that carry a non-default value; the SQL builder receives the same arguments. Write methods first
' get a command with all parameters declared from a private builder, then fill values, mapping
' zero or unset fields to DBNull. Any SqlException becomes an ExecuteSqlException whose message is
' built from the failing command and the error.
Imports BriviLio.Valor.BO
Imports BriviLio.Valor.DAL
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports Npgsql
Imports FirebirdSql.Data.FirebirdClient

''' <summary>
''' All members are Private, so they can only be reached through an IAcertoAbastecimentoDAL
''' reference, never through a variable typed as this class.
''' </summary>
Public Class AcertoAbastecimentoDALSqlServer
    Implements IAcertoAbastecimentoDAL


    ''' <summary>
    ''' Omitted optional arguments default to Nothing, which for Integer is 0 and for DateTime is
    ''' DateTime.MinValue, so a caller cannot filter on code 0 or on the minimum date.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                                Optional CdFuncionario As Integer = Nothing,
                                Optional CdPessoaUsuaria As Integer = Nothing,
                                Optional HrAcertoAbastecimentoInicial As DateTime = Nothing,
                                Optional HrAcertoAbastecimentoFinal As DateTime = Nothing,
                                Optional ByVal NoAcertoAbastecimento As Integer = Nothing) As Common.DbDataReader Implements IAcertoAbastecimentoDAL._consultar

        ' The SQL builder gets the same arguments, so it can emit exactly the WHERE clauses whose
        ' parameters are added below; the two must stay in step or the command fails with an
        ' undeclared or unused parameter.
        Dim SQL As String = AcertoAbastecimentoDALSQL._consultarSQLSelect(CdFuncionario, CdPessoaUsuaria, HrAcertoAbastecimentoInicial, HrAcertoAbastecimentoFinal, NoAcertoAbastecimento)
        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

        ' Filter parameter names have no underscore (@CdFuncionario), unlike the write commands
        ' (@Cd_Funcionario); the SQL text has to use the matching form.
        If CdFuncionario <> Nothing Then
            With Cmd
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' The date range is bound only when both bounds are set; with only one bound, e.g. an
        ' initial date and a MinValue final date, neither parameter is added. Both sides of And
        ' are always evaluated.
        If HrAcertoAbastecimentoInicial <> Nothing And
            HrAcertoAbastecimentoFinal <> Nothing Then
            With Cmd
                .Parameters.Add("@HrAcertoAbastecimentoInicial", SqlDbType.DateTime)
                .Parameters.Add("@HrAcertoAbastecimentoFinal", SqlDbType.DateTime)
                .Parameters("@HrAcertoAbastecimentoInicial").Value = HrAcertoAbastecimentoInicial
                .Parameters("@HrAcertoAbastecimentoFinal").Value = HrAcertoAbastecimentoFinal
            End With
        End If

        If NoAcertoAbastecimento <> Nothing Then
            With Cmd
                .Parameters.Add("@NoAcertoAbastecimento", SqlDbType.Int)
                .Parameters("@NoAcertoAbastecimento").Value = NoAcertoAbastecimento
            End With
        End If

        Dim Rs As SqlDataReader

        Try
            ' The reader is returned open, so the caller must read and close it; until then the
            ' connection is busy with this reader.
            Rs = Cmd.ExecuteReader
        Catch ex As SqlException
            ' Wrapping keeps the original SqlException as the inner exception and adds text built
            ' from the command and the error.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        Return Rs

    End Function

    ''' <summary>
    ''' Same pattern as _consultar but keyed on the two identifying fields; a 0 key leaves its
    ''' parameter out, so the builder must also leave out that clause.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAcertoAbastecimento As Integer) As Common.DbDataReader Implements IAcertoAbastecimentoDAL._obter

        Dim SQL As String = AcertoAbastecimentoDALSQL._obterSQLSelect(CdPessoaUsuaria, NoAcertoAbastecimento)
        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoAcertoAbastecimento <> Nothing Then
            With Cmd
                .Parameters.Add("@NoAcertoAbastecimento", SqlDbType.Int)
                .Parameters("@NoAcertoAbastecimento").Value = NoAcertoAbastecimento
            End With
        End If

        Dim Rs As SqlDataReader

        Try
            Rs = Cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        Return Rs

    End Function

    ''' <summary>
    ''' Inserts one record from the business object; the command returned by
    ''' _consultarComandoIncluir already declares all six parameters, so only their values are set
    ''' here.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef AcertoAbastecimentoBO As AcertoAbastecimentoBO) Implements IAcertoAbastecimentoDAL._incluir

        Dim Cmd As Common.DbCommand = Me._consultarComandoIncluir(BDados.Conexao)
        Dim BO As AcertoAbastecimentoBO = AcertoAbastecimentoBO

        With BO
            ' Integer fields use 0 to mean "no value" and are stored as NULL, so a real code of 0
            ' can't be saved.
            If .CdFuncionario <> 0 Then
                Cmd.Parameters("@Cd_Funcionario").Value = .CdFuncionario
            Else
                Cmd.Parameters("@Cd_Funcionario").Value = DBNull.Value
            End If

            If .CdPessoaUsuaria <> 0 Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            ' An unset DateTime equals Nothing (DateTime.MinValue) and is written as NULL rather
            ' than as that date.
            If .HrAcertoAbastecimento <> Nothing Then
                Cmd.Parameters("@Hr_AcertoAbastecimento").Value = .HrAcertoAbastecimento
            Else
                Cmd.Parameters("@Hr_AcertoAbastecimento").Value = DBNull.Value
            End If

            ' These two fields are tested with IsDBNull rather than against 0, so a false flag or
            ' a zero value is still written as a value, not NULL.
            If Not IsDBNull(.IcSincronizado) Then
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            If .NoAcertoAbastecimento <> 0 Then
                Cmd.Parameters("@No_AcertoAbastecimento").Value = .NoAcertoAbastecimento
            Else
                Cmd.Parameters("@No_AcertoAbastecimento").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlAcertoAbastecimento) Then
                Cmd.Parameters("@Vl_AcertoAbastecimento").Value = .VlAcertoAbastecimento
            Else
                Cmd.Parameters("@Vl_AcertoAbastecimento").Value = DBNull.Value
            End If
        End With

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors _incluir field by field with the UPDATE text; the record to change is chosen by the
    ''' key values placed in the same parameters, so the business object must carry its keys.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef AcertoAbastecimentoBO As AcertoAbastecimentoBO) Implements IAcertoAbastecimentoDAL._alterar

        Dim Cmd As Common.DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)
        Dim BO As AcertoAbastecimentoBO = AcertoAbastecimentoBO

        With BO
            If .CdFuncionario <> 0 Then
                Cmd.Parameters("@Cd_Funcionario").Value = .CdFuncionario
            Else
                Cmd.Parameters("@Cd_Funcionario").Value = DBNull.Value
            End If

            If .CdPessoaUsuaria <> 0 Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            If .HrAcertoAbastecimento <> Nothing Then
                Cmd.Parameters("@Hr_AcertoAbastecimento").Value = .HrAcertoAbastecimento
            Else
                Cmd.Parameters("@Hr_AcertoAbastecimento").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcSincronizado) Then
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            If .NoAcertoAbastecimento <> 0 Then
                Cmd.Parameters("@No_AcertoAbastecimento").Value = .NoAcertoAbastecimento
            Else
                Cmd.Parameters("@No_AcertoAbastecimento").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlAcertoAbastecimento) Then
                Cmd.Parameters("@Vl_AcertoAbastecimento").Value = .VlAcertoAbastecimento
            Else
                Cmd.Parameters("@Vl_AcertoAbastecimento").Value = DBNull.Value
            End If
        End With

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the record with the given key pair; both values are bound as given, with no
    ''' zero-to-NULL mapping.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAcertoAbastecimento As Integer) Implements IAcertoAbastecimentoDAL._excluir

        ' The key arguments are passed to the builder, but the values are set here after the
        ' command comes back.
        Dim Cmd As Common.DbCommand = Me._consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoAcertoAbastecimento)

        With Cmd
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@No_AcertoAbastecimento").Value = NoAcertoAbastecimento
        End With

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the lookup yields a non-empty first column of its first row.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAcertoAbastecimento As Integer) As Boolean Implements IAcertoAbastecimentoDAL._existe

        Dim SQL As String = AcertoAbastecimentoDALSQL._existeSQLSelect(CdPessoaUsuaria, NoAcertoAbastecimento)
        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoAcertoAbastecimento <> Nothing Then
            With Cmd
                .Parameters.Add("@NoAcertoAbastecimento", SqlDbType.Int)
                .Parameters("@NoAcertoAbastecimento").Value = NoAcertoAbastecimento
            End With
        End If

        Dim txt As String

        Try
            ' ExecuteScalar returns Nothing when no row matches; converted to String that is
            ' Nothing, and VB string comparison treats Nothing as equal to String.Empty, so no row
            ' gives False.
            txt = Cmd.ExecuteScalar()
            If txt <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the scalar produced by the identifier query, converted implicitly to Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IAcertoAbastecimentoDAL._consultarIdentificador

        Dim SQL As String = AcertoAbastecimentoDALSQL._consultarSQLSelectIdentificador()
        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

        Try
            Return Cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the stored checksum number for one record, or 0 when the column is NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAcertoAbastecimento As Integer) As Integer Implements IAcertoAbastecimentoDAL._obterNoCheckSum

        Dim SQL As String = AcertoAbastecimentoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoAcertoAbastecimento)
        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoAcertoAbastecimento <> Nothing Then
            With Cmd
                .Parameters.Add("@NoAcertoAbastecimento", SqlDbType.Int)
                .Parameters("@NoAcertoAbastecimento").Value = NoAcertoAbastecimento
            End With
        End If

        Try
            ' The scalar query is run once to test for DBNull and again to fetch the value; with
            ' no matching row the second result is Nothing, which converts to 0.
            If IsDBNull(Cmd.ExecuteScalar()) Then
                Return 0
            Else
                Return Cmd.ExecuteScalar()
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the per-record checksum update for the record named by the object's two keys; a zero
    ''' key is sent as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AcertoAbastecimentoBO As AcertoAbastecimentoBO) Implements IAcertoAbastecimentoDAL._atualizarCheckSumDeRegistroPAF

        Dim Cmd As Common.DbCommand = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        Dim BO As AcertoAbastecimentoBO = AcertoAbastecimentoBO

        With BO
            If .CdPessoaUsuaria <> 0 Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            If .NoAcertoAbastecimento <> 0 Then
                Cmd.Parameters("@No_AcertoAbastecimento").Value = .NoAcertoAbastecimento
            Else
                Cmd.Parameters("@No_AcertoAbastecimento").Value = DBNull.Value
            End If

        End With

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update; it takes no parameters, so it acts on whatever the SQL
    ''' text selects.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IAcertoAbastecimentoDAL._atualizarCheckSumDeTabelaPAF

        Dim Cmd As Common.DbCommand = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' True only when the validation query returns 0; any other result, e.g. 3, leaves the flag
    ''' False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IAcertoAbastecimentoDAL._validarCheckSumDeTabelaPAF

        Dim SQL As String = AcertoAbastecimentoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)
        Dim Flg As Boolean = False

        Try
            If Cmd.ExecuteScalar = 0 Then
                Flg = True
            End If

            Return Flg
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Per-record counterpart of _validarCheckSumDeTabelaPAF: the keys come from the business
    ''' object and are bound only when non-zero.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AcertoAbastecimentoBO As AcertoAbastecimentoBO) As Boolean Implements IAcertoAbastecimentoDAL._validarCheckSumDeRegistroPAF

        Dim SQL As String = AcertoAbastecimentoDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)
        ' Flg starts as False by default, so any non-zero scalar yields False.
        Dim Flg As Boolean

        With AcertoAbastecimentoBO
            If .CdPessoaUsuaria <> 0 Then
                ' These parameters use the underscore form (@Cd_PessoaUsuaria), unlike the filter
                ' queries, to match this SQL text.
                Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If

            If .NoAcertoAbastecimento <> 0 Then
                Cmd.Parameters.Add("@No_AcertoAbastecimento", SqlDbType.Int)
                Cmd.Parameters("@No_AcertoAbastecimento").Value = .NoAcertoAbastecimento
            End If
        End With

        Try
            If Cmd.ExecuteScalar = 0 Then
                Flg = True
            End If

            Return Flg
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Builds the INSERT command with every column parameter declared; each declaration names its
    ''' type, size and source column, and callers look parameters up by these exact names.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim SQL As String = AcertoAbastecimentoDALSQL._consultarSQLInsert()
        Dim Cmd As New SqlCommand(SQL, conexao)

        Cmd.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@Hr_AcertoAbastecimento", SqlDbType.DateTime, 10, "Hr_AcertoAbastecimento")
        Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Cmd.Parameters.Add("@No_AcertoAbastecimento", SqlDbType.Int, 10, "No_AcertoAbastecimento")
        Cmd.Parameters.Add("@Vl_AcertoAbastecimento", SqlDbType.Decimal, 15, "Vl_AcertoAbastecimento")

        Return Cmd

    End Function

    ''' <summary>
    ''' Same parameter set as the insert command, bound to the UPDATE text, so _alterar can fill
    ''' both commands with the same code.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim SQL As String = AcertoAbastecimentoDALSQL._consultarSQLUpdate()
        Dim Cmd As New SqlCommand(SQL, conexao)

        Cmd.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@Hr_AcertoAbastecimento", SqlDbType.DateTime, 10, "Hr_AcertoAbastecimento")
        Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Cmd.Parameters.Add("@No_AcertoAbastecimento", SqlDbType.Int, 10, "No_AcertoAbastecimento")
        Cmd.Parameters.Add("@Vl_AcertoAbastecimento", SqlDbType.Decimal, 15, "Vl_AcertoAbastecimento")
        Return Cmd

    End Function

    ''' <summary>
    ''' Declares only the two key parameters of the DELETE text; the key arguments are not used in
    ''' building it.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoAcertoAbastecimento As Integer) As Common.DbCommand

        Dim SQL As String = AcertoAbastecimentoDALSQL._consultarSQLDelete
        Dim Cmd As New SqlCommand(SQL, conexao)

        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@No_AcertoAbastecimento", SqlDbType.Int, 10, "No_AcertoAbastecimento")

        Return Cmd

    End Function

    ''' <summary>
    ''' Declares the two key parameters needed by the per-record checksum update.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim SQL As String = AcertoAbastecimentoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim Cmd As New SqlCommand(SQL, conexao)

        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@No_AcertoAbastecimento", SqlDbType.Int, 10, "No_AcertoAbastecimento")

        Return Cmd

    End Function

    ''' <summary>
    ''' Returns the table-wide checksum command with no parameters declared.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim SQL As String = AcertoAbastecimentoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim Cmd As New SqlCommand(SQL, conexao)

        Return Cmd

    End Function

End Class
