' Stores and reads bank transfer records in SQL Server. It covers filtered and by-key reads,
' insert, update, delete, an existence test, the next identifier, and upkeep and checks of row and
' table checksums. The SQL text comes from TransferenciaBancoDALSQL, and each method here wraps it
' in a SqlCommand on the connection held by BancoDeDados, binds typed parameters and executes it.
' A zero integer or an unset date counts as "no value": filters leave it out and writes send NULL.
' A SqlException raised on execution is rethrown as ExecuteSqlException, with a message built from
' the command and the original error kept as the inner exception.
Imports System.Data.Common
Imports System.Data.SqlClient

Imports BriviLio.Valor.Comum

''' <summary>
''' SQL Server version of ITransferenciaBancoDAL. Its members are private, so callers reach them
''' only through the interface.
''' </summary>
Public Class TransferenciaBancoDALSqlServer
    Implements ITransferenciaBancoDAL


    ''' <summary>
    ''' Returns an open reader over the transfers that match the given filters. An argument left at
    ''' zero or Nothing adds no filter. The caller owns the reader and must close it before running
    ''' another command on the same connection.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTransferenciaBanco As Integer = 0, Optional ByVal DtTransferenciaBancoInicial As Date = Nothing, Optional ByVal DtTransferenciaBancoFinal As Date = Nothing, Optional ByVal NoLanCcBancariaDestino As Integer = 0, Optional ByVal NoLanCcBancariaOrigem As Integer = 0) As DbDataReader Implements ITransferenciaBancoDAL._consultar

        Dim sql As String
        ' The same arguments go to the SQL builder and to the binding below. Each placeholder in
        ' the built text needs a parameter added here, or execution fails because the parameter is
        ' not supplied.
        sql = TransferenciaBancoDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdTransferenciaBanco, DtTransferenciaBancoInicial, DtTransferenciaBancoFinal, NoLanCcBancariaDestino, NoLanCcBancariaOrigem)

        Dim comando As New SqlCommand(sql, BDados.Conexao)

        If (CdPessoaUsuaria <> 0) Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (CdTransferenciaBanco <> 0) Then
            With comando
                .Parameters.Add("@CdTransferenciaBanco", SqlDbType.Int)
                .Parameters("@CdTransferenciaBanco").Value = CdTransferenciaBanco
            End With
        End If

        ' A date range is bound only when both ends are set. For example, a start date with a
        ' default end date binds neither, so the query is not limited by date.
        If ((DtTransferenciaBancoInicial <> Nothing) And (DtTransferenciaBancoFinal <> Nothing)) Then
            With comando
                .Parameters.Add("@DtTransferenciaBancoInicial", SqlDbType.Date)
                .Parameters("@DtTransferenciaBancoInicial").Value = DtTransferenciaBancoInicial
                .Parameters.Add("@DtTransferenciaBancoFinal", SqlDbType.Date)
                .Parameters("@DtTransferenciaBancoFinal").Value = DtTransferenciaBancoFinal
            End With
        End If

        If NoLanCcBancariaDestino <> 0 Then
            With comando
                .Parameters.Add("@NoLanCcBancariaDestino", SqlDbType.Int)
                .Parameters("@NoLanCcBancariaDestino").Value = NoLanCcBancariaDestino
            End With
        End If

        If NoLanCcBancariaOrigem <> 0 Then
            With comando
                .Parameters.Add("@NoLanCcBancariaOrigem", SqlDbType.Int)
                .Parameters("@NoLanCcBancariaOrigem").Value = NoLanCcBancariaOrigem
            End With
        End If

        ' The reader is returned without being consumed. Any error raised while rows are later
        ' read surfaces in the caller, outside this handler.
        Try
            Dim resultado As SqlDataReader
            resultado = comando.ExecuteReader()
            Return resultado
        Catch ex As SqlException
            ' The message is built from the command and the error, so the failing SQL can be
            ' traced. The SqlException stays as the inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Function

    ''' <summary>
    ''' Reads one transfer by user code and transfer code and returns an open reader that the caller
    ''' must close. Either key left at zero adds no parameter.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaBanco As Integer) As DbDataReader Implements ITransferenciaBancoDAL._obter

        Dim sql As String
        sql = TransferenciaBancoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdTransferenciaBanco)

        Dim comando As New SqlCommand(sql, BDados.Conexao)

        If (CdPessoaUsuaria <> 0) Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (CdTransferenciaBanco <> 0) Then
            With comando
                .Parameters.Add("@CdTransferenciaBanco", SqlDbType.Int)
                .Parameters("@CdTransferenciaBanco").Value = CdTransferenciaBanco
            End With
        End If

        Try
            Dim resultado As SqlDataReader
            resultado = comando.ExecuteReader()
            Return resultado
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Function

    ''' <summary>
    ''' Inserts the record held in TransferenciaBancoBO. Every column of the prepared insert command
    ''' gets a value: the property itself, or DBNull when the property is zero or unset.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TransferenciaBancoBO As TransferenciaBancoBO) Implements ITransferenciaBancoDAL._incluir
        Dim comando As DbCommand
        comando = _consultarComandoIncluir(BDados.Conexao)
        With TransferenciaBancoBO
            ' Zero maps to NULL, so a zero code is never written as 0. For example, a
            ' CdPessoaUsuaria of 0 inserts NULL into that column.
            If .CdPessoaUsuaria <> 0 Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            If .CdTransferenciaBanco <> 0 Then
                comando.Parameters("@Cd_TransferenciaBanco").Value = .CdTransferenciaBanco
            Else
                comando.Parameters("@Cd_TransferenciaBanco").Value = DBNull.Value
            End If

            ' An unset Date is compared with Nothing, that is the default date, and is sent as
            ' NULL rather than as year 1.
            If .DtTransferenciaBanco <> Nothing Then
                comando.Parameters("@Dt_TransferenciaBanco").Value = .DtTransferenciaBanco
            Else
                comando.Parameters("@Dt_TransferenciaBanco").Value = DBNull.Value
            End If

            ' Only a DBNull value of IcSincronizado writes NULL here, so False is stored as a bit
            ' 0.
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            If .NoLanCcBancariaDestino <> 0 Then
                comando.Parameters("@No_LanCcBancariaDestino").Value = .NoLanCcBancariaDestino
            Else
                comando.Parameters("@No_LanCcBancariaDestino").Value = DBNull.Value
            End If

            If .NoLanCcBancariaOrigem <> 0 Then
                comando.Parameters("@No_LanCcBancariaOrigem").Value = .NoLanCcBancariaOrigem
            Else
                comando.Parameters("@No_LanCcBancariaOrigem").Value = DBNull.Value
            End If
        End With
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Sub

    ''' <summary>
    ''' Updates the record from TransferenciaBancoBO. It uses the same zero or unset to NULL mapping
    ''' as the insert, so that both commands write the columns the same way.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TransferenciaBancoBO As TransferenciaBancoBO) Implements ITransferenciaBancoDAL._alterar
        Dim comando As DbCommand
        comando = _consultarComandoAtualizar(BDados.Conexao)
        With TransferenciaBancoBO
            If .CdPessoaUsuaria <> 0 Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            If .CdTransferenciaBanco <> 0 Then
                comando.Parameters("@Cd_TransferenciaBanco").Value = .CdTransferenciaBanco
            Else
                comando.Parameters("@Cd_TransferenciaBanco").Value = DBNull.Value
            End If

            If .DtTransferenciaBanco <> Nothing Then
                comando.Parameters("@Dt_TransferenciaBanco").Value = .DtTransferenciaBanco
            Else
                comando.Parameters("@Dt_TransferenciaBanco").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            If .NoLanCcBancariaDestino <> 0 Then
                comando.Parameters("@No_LanCcBancariaDestino").Value = .NoLanCcBancariaDestino
            Else
                comando.Parameters("@No_LanCcBancariaDestino").Value = DBNull.Value
            End If

            If .NoLanCcBancariaOrigem <> 0 Then
                comando.Parameters("@No_LanCcBancariaOrigem").Value = .NoLanCcBancariaOrigem
            Else
                comando.Parameters("@No_LanCcBancariaOrigem").Value = DBNull.Value
            End If
        End With
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Sub

    ''' <summary>
    ''' Deletes one transfer by its two keys. Unlike the other methods, it binds both keys as given,
    ''' so a zero is sent as 0 rather than NULL or omitted.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaBanco As Integer) Implements ITransferenciaBancoDAL._excluir
        Dim comando As DbCommand
        comando = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdTransferenciaBanco)

        comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        comando.Parameters("@Cd_TransferenciaBanco").Value = CdTransferenciaBanco

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether the existence query yields a value for the given keys. A key left at zero
    ''' adds no parameter.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaBanco As Integer) As Boolean Implements ITransferenciaBancoDAL._existe

        Dim sql As String
        sql = TransferenciaBancoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdTransferenciaBanco)

        Dim comando As New SqlCommand(sql, BDados.Conexao)

        If (CdPessoaUsuaria <> 0) Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (CdTransferenciaBanco <> 0) Then
            With comando
                .Parameters.Add("@CdTransferenciaBanco", SqlDbType.Int)
                .Parameters("@CdTransferenciaBanco").Value = CdTransferenciaBanco
            End With
        End If

        Try
            Dim resultado As String
            ' The scalar result is converted to String. When no row comes back the result is
            ' Nothing, and VB treats a Nothing string as equal to String.Empty, so the method
            ' returns False. A row with a value such as 5 becomes "5" and returns True.
            resultado = comando.ExecuteScalar
            If (resultado <> String.Empty) Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Function

    ''' <summary>
    ''' Returns the scalar result of the identifier query, converted to Integer. It takes no
    ''' parameters, so the SQL text alone decides the value.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITransferenciaBancoDAL._consultarIdentificador
        Dim sql As String
        sql = TransferenciaBancoDALSQL._consultarSQLSelectIdentificador()

        Dim comando As New SqlCommand(sql, BDados.Conexao)

        Try
            Return comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum for one transfer. A database NULL returns 0, so a caller cannot
    ''' tell a missing checksum from a zero one.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaBanco As Integer) As Integer Implements ITransferenciaBancoDAL._obterNoCheckSum

        Dim sql As String
        sql = TransferenciaBancoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdTransferenciaBanco)

        Dim comando As New SqlCommand(sql, BDados.Conexao)

        If (CdPessoaUsuaria <> 0) Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (CdTransferenciaBanco <> 0) Then
            With comando
                .Parameters.Add("@CdTransferenciaBanco", SqlDbType.Int)
                .Parameters("@CdTransferenciaBanco").Value = CdTransferenciaBanco
            End With
        End If

        Try

            If IsDBNull(comando.ExecuteScalar) Then
                Return 0
            Else
                Return comando.ExecuteScalar
            End If


        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try


    End Function

    ''' <summary>
    ''' Recomputes the checksum of the single row identified by CdTransferenciaBanco. A zero code is
    ''' bound as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TransferenciaBancoBO As TransferenciaBancoBO) Implements ITransferenciaBancoDAL._atualizarCheckSumDeRegistroPAF
        Dim comando As DbCommand
        comando = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With TransferenciaBancoBO
            ' Only the transfer code is bound. The user code in the business object plays no part
            ' in which row is updated.
            If .CdTransferenciaBanco <> 0 Then
                comando.Parameters("@Cd_TransferenciaBanco").Value = .CdTransferenciaBanco
            Else
                comando.Parameters("@Cd_TransferenciaBanco").Value = DBNull.Value
            End If
        End With
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the table-wide checksum with a parameterless command and returns nothing from it.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITransferenciaBancoDAL._atualizarCheckSumDeTabelaPAF
        Dim comando As DbCommand
        comando = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)


        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table checksum check and treats a scalar of 0 as intact. For example, 0 returns
    ''' True and 3 returns False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITransferenciaBancoDAL._validarCheckSumDeTabelaPAF

        Dim sql As String
        sql = TransferenciaBancoDALSQL._selectValidarCheckSumDeTabelaPAFSQL

        Dim comando As New SqlCommand(sql, BDados.Conexao)
        Dim checkSumIntegro As Boolean = False

        Try
            ' ExecuteScalar returns Object, and the comparison with 0 is resolved at run time
            ' against whatever numeric type the query returns.
            If comando.ExecuteScalar = 0 Then
                checkSumIntegro = True
            End If
            Return checkSumIntegro

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try
    End Function

    ''' <summary>
    ''' Checks the checksum of one row, keyed only by CdTransferenciaBanco. The result is True only
    ''' when the query returns 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TransferenciaBancoBO As TransferenciaBancoBO) As Boolean Implements ITransferenciaBancoDAL._validarCheckSumDeRegistroPAF
        Dim sql As String
        sql = TransferenciaBancoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim comando As New SqlCommand(sql, BDados.Conexao)
        ' With no initial value this is False, so any scalar other than 0 leaves the method
        ' returning False.
        Dim checkSumIntegro As Boolean

        ' The parameter is added before the With block so that the indexer below finds it
        ' whichever branch runs.
        comando.Parameters.Add("@Cd_TransferenciaBanco", SqlDbType.Int)

        With TransferenciaBancoBO
            If .CdTransferenciaBanco <> 0 Then
                comando.Parameters("@Cd_TransferenciaBanco").Value = .CdTransferenciaBanco
            Else
                comando.Parameters("@Cd_TransferenciaBanco").Value = DBNull.Value
            End If
        End With

        Try
            If comando.ExecuteScalar = 0 Then
                checkSumIntegro = True
            End If
            Return checkSumIntegro
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with all six column parameters declared but left without values.
    ''' _incluir fills them in by name, so each name here must match the placeholders in the insert
    ''' SQL text.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String

        sql = TransferenciaBancoDALSQL._consultarSQLInsert()

        Dim comando As SqlCommand
        comando = New SqlCommand(sql, conexao)

        ' The fourth argument names a source column, which matters only when a data adapter runs
        ' the command. Here values are set directly by _incluir.
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TransferenciaBanco", SqlDbType.Int, 10, "Cd_TransferenciaBanco")
        comando.Parameters.Add("@Dt_TransferenciaBanco", SqlDbType.DateTime, 10, "Dt_TransferenciaBanco")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@No_LanCcBancariaDestino", SqlDbType.Int, 10, "No_LanCcBancariaDestino")
        comando.Parameters.Add("@No_LanCcBancariaOrigem", SqlDbType.Int, 10, "No_LanCcBancariaOrigem")

        _consultarComandoIncluir = comando
    End Function

    ''' <summary>
    ''' Builds the update command with the same six parameters as the insert. _alterar relies on
    ''' these exact names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String

        sql = TransferenciaBancoDALSQL._consultarSQLUpdate()

        Dim comando As SqlCommand
        comando = New SqlCommand(sql, conexao)

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TransferenciaBanco", SqlDbType.Int, 10, "Cd_TransferenciaBanco")
        comando.Parameters.Add("@Dt_TransferenciaBanco", SqlDbType.DateTime, 10, "Dt_TransferenciaBanco")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@No_LanCcBancariaDestino", SqlDbType.Int, 10, "No_LanCcBancariaDestino")
        comando.Parameters.Add("@No_LanCcBancariaOrigem", SqlDbType.Int, 10, "No_LanCcBancariaOrigem")

        _consultarComandoAtualizar = comando
    End Function

    ''' <summary>
    ''' Builds the delete command with the two key parameters, which _excluir then sets.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaBanco As Integer) As DbCommand
        Dim sql As String

        sql = TransferenciaBancoDALSQL._consultarSQLDelete()

        Dim comando As SqlCommand
        comando = New SqlCommand(sql, conexao)

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TransferenciaBanco", SqlDbType.Int, 10, "Cd_TransferenciaBanco")

        _consultarComandoExcluir = comando
    End Function

    ''' <summary>
    ''' Builds the row checksum update command with only the transfer code parameter, which
    ''' _atualizarCheckSumDeRegistroPAF sets.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String

        sql = TransferenciaBancoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim comando As SqlCommand
        comando = New SqlCommand(sql, conexao)

        comando.Parameters.Add("@Cd_TransferenciaBanco", SqlDbType.Int, 10, "Cd_TransferenciaBanco")

        _obterComandoCheckSumDeRegistroPAF = comando
    End Function

    ''' <summary>
    ''' Builds the table checksum update command. It adds no parameters because the SQL text needs
    ''' none.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String

        sql = TransferenciaBancoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim comando As DbCommand
        comando = New SqlCommand(sql, conexao)

        _obterComandoAtualizarCheckSumDeTabelaPAF = comando
    End Function

End Class
