' Reads, inserts, updates, deletes and checks records keyed by a person-user code and an
' electronic-slip number, each carrying a synchronization bit, on SQL Server. Every interface
' method takes its SQL text from ComandaEletronicaDALSQL, binds it to the connection held in
' BancoDeDados, attaches Int or Bit parameters and executes it. Read-style methods treat a zero
' key as absent and leave its parameter off. Write methods get their parameters pre-declared by
' the three private command builders at the end and only fill in values. Nothing here opens,
' closes or disposes anything, so BDados.Conexao must already be open before any call.
Imports System.Data
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient
Imports System.Data.Common
Public Class ComandaEletronicaDALSqlServer
    Implements IComandaEletronicaDAL

    ''' <summary>
    ''' Builds a filtered SELECT and returns an open reader. Either key may be left at its default,
    ''' and Nothing for an Integer is 0.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NoComandaEletronica As Integer = Nothing) As DbDataReader Implements IComandaEletronicaDAL._consultar
        ' The SQL builder gets the same two values that decide below which parameters are added,
        ' so the text and the parameter set come from the same inputs.
        Dim strConsultarSQLSelect = ComandaEletronicaDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoComandaEletronica)
        Dim cmdConsultarSQLSelect As New SqlCommand(strConsultarSQLSelect, BDados.Conexao)
        With cmdConsultarSQLSelect
            ' The check against Nothing is a check against 0. For example, CdPessoaUsuaria = 5 and
            ' NoComandaEletronica = 0 adds only @CdPessoaUsuaria, so 0 can never be used as a real
            ' key value here.
            If CdPessoaUsuaria <> Nothing Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If NoComandaEletronica <> Nothing Then
                .Parameters.Add("@NoComandaEletronica", SqlDbType.Int)
                .Parameters("@NoComandaEletronica").Value = NoComandaEletronica
            End If
        End With
        Try
            ' The reader is returned still open on the shared connection, so the caller must
            ' finish reading and close it.
            _consultar = cmdConsultarSQLSelect.ExecuteReader()
        Catch ex As SqlException
            ' The failing command and the SQL error are merged into one message, and the original
            ' SqlException is kept as the inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdConsultarSQLSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same parameter rules as _consultar, but both keys are required by the signature. A zero key
    ''' is still skipped rather than sent.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoComandaEletronica As Integer) As DbDataReader Implements IComandaEletronicaDAL._obter
        Dim sSQLSelect = ComandaEletronicaDALSQL._obterSQLSelect(CdPessoaUsuaria, NoComandaEletronica)
        Dim cmdObter As New SqlCommand(sSQLSelect, BDados.Conexao)
        With cmdObter
            If CdPessoaUsuaria <> Nothing Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If NoComandaEletronica <> Nothing Then
                .Parameters.Add("@NoComandaEletronica", SqlDbType.Int)
                .Parameters("@NoComandaEletronica").Value = NoComandaEletronica
            End If
        End With
        Try
            _obter = cmdObter.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdObter, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fills the parameters pre-declared by _consultarComandoIncluir from the business object and
    ''' runs the INSERT.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ComandaEletronicaBO As ComandaEletronicaBO) Implements IComandaEletronicaDAL._incluir
        Dim cmdIncluir As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With ComandaEletronicaBO
            ' A zero user code or slip number is stored as SQL NULL rather than 0. The same rule
            ' applies to the slip number below.
            If .CdPessoaUsuaria <> Nothing Then
                cmdIncluir.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else : cmdIncluir.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' The sync flag is passed through unless it already holds DBNull, in which case NULL
            ' is written explicitly.
            If Not IsDBNull(.IcSincronizado) Then
                cmdIncluir.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else : cmdIncluir.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoComandaEletronica <> Nothing Then
                cmdIncluir.Parameters("@No_ComandaEletronica").Value = .NoComandaEletronica
            Else : cmdIncluir.Parameters("@No_ComandaEletronica").Value = Convert.DBNull
            End If
        End With
        Try
            cmdIncluir.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdIncluir, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same value mapping as _incluir, applied to the UPDATE built by _consultarComandoAtualizar.
    ''' The update therefore also writes NULL for zero keys.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ComandaEletronicaBO As ComandaEletronicaBO) Implements IComandaEletronicaDAL._alterar
        Dim cmdAlterar As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With ComandaEletronicaBO
            If .CdPessoaUsuaria <> Nothing Then
                cmdAlterar.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else : cmdAlterar.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmdAlterar.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else : cmdAlterar.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoComandaEletronica <> Nothing Then
                cmdAlterar.Parameters("@No_ComandaEletronica").Value = .NoComandaEletronica
            Else : cmdAlterar.Parameters("@No_ComandaEletronica").Value = Convert.DBNull
            End If
        End With
        Try
            cmdAlterar.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdAlterar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the read methods, both key values are always assigned, so a zero key is sent as 0
    ''' rather than NULL or omitted.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoComandaEletronica As Integer) Implements IComandaEletronicaDAL._excluir
        ' The keys are passed to the builder but it only declares the parameters. Their values are
        ' set on the next two lines.
        Dim cmdExcluir As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoComandaEletronica)
        cmdExcluir.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmdExcluir.Parameters("@No_ComandaEletronica").Value = NoComandaEletronica
        Try
            cmdExcluir.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdExcluir, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same zero-means-absent parameter rule as the reads.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoComandaEletronica As Integer) As Boolean Implements IComandaEletronicaDAL._existe
        Dim strExistirSQLSelect = ComandaEletronicaDALSQL._existeSQLSelect(CdPessoaUsuaria, NoComandaEletronica)
        Dim cmdExistirSQLSelect As New SqlCommand(strExistirSQLSelect, BDados.Conexao)
        With cmdExistirSQLSelect
            If CdPessoaUsuaria <> Nothing Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If NoComandaEletronica <> Nothing Then
                .Parameters.Add("@NoComandaEletronica", SqlDbType.Int)
                .Parameters("@NoComandaEletronica").Value = NoComandaEletronica
            End If
        End With
        Try
            ' ExecuteScalar returns the first column of the first row, or Nothing when no row
            ' matches.
            Dim Retorno As String = cmdExistirSQLSelect.ExecuteScalar()
            ' In VB a Nothing string compares equal to String.Empty, so no matching row gives
            ' False, and any non-empty first value gives True.
            If Retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdExistirSQLSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs a parameterless SELECT and returns its single scalar value, implicitly converted to
    ''' Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IComandaEletronicaDAL._consultarIdentificador
        Dim strConsultarIdentificadorSQLSelect = ComandaEletronicaDALSQL._consultarSQLSelectIdentificador()
        Dim cmdConsultarIdentificadorSQLSelect As New SqlCommand(strConsultarIdentificadorSQLSelect, BDados.Conexao)
        Try
            Return cmdConsultarIdentificadorSQLSelect.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdConsultarIdentificadorSQLSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Returns a checksum-style scalar for the given keys, with zero keys omitted as in the other
    ''' reads.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoComandaEletronica As Integer) As Integer Implements IComandaEletronicaDAL._obterNoCheckSum
        Dim sSQLSelect = ComandaEletronicaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoComandaEletronica)
        Dim cmdObter As New SqlCommand(sSQLSelect, BDados.Conexao)
        With cmdObter
            If CdPessoaUsuaria <> Nothing Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
            If NoComandaEletronica <> Nothing Then
                .Parameters.Add("@NoComandaEletronica", SqlDbType.Int)
                .Parameters("@NoComandaEletronica").Value = NoComandaEletronica
            End If
        End With
        Try
            ' A DBNull result, for example from an aggregate over no rows, is reported as 0.
            ' Otherwise the scalar value is returned as an Integer.
            If IsDBNull(cmdObter.ExecuteScalar()) Then
                Return 0
            Else : Return cmdObter.ExecuteScalar()
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdObter, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Creates the INSERT command with its three parameters typed but unvalued. The fourth argument
    ''' of each Add names the source column for each parameter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim strIncluirSQLInsert = ComandaEletronicaDALSQL._consultarSQLInsert()
        Dim cmdIncluirSQLInsert As New SqlCommand(strIncluirSQLInsert, conexao)

        ' The write commands use underscored parameter names, unlike the read queries, and
        ' _incluir and _alterar look them up by exactly these names.
        cmdIncluirSQLInsert.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdIncluirSQLInsert.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmdIncluirSQLInsert.Parameters.Add("@No_ComandaEletronica", SqlDbType.Int, 10, "No_ComandaEletronica")
        Return cmdIncluirSQLInsert
    End Function

    ''' <summary>
    ''' Mirror of _consultarComandoIncluir for the UPDATE text. _alterar depends on these same three
    ''' parameter names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim strAlterarSQLUpdate = ComandaEletronicaDALSQL._consultarSQLUpdate()
        Dim cmdAlterarSQLUpdate As New SqlCommand(strAlterarSQLUpdate, conexao)

        cmdAlterarSQLUpdate.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdAlterarSQLUpdate.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmdAlterarSQLUpdate.Parameters.Add("@No_ComandaEletronica", SqlDbType.Int, 10, "No_ComandaEletronica")
        Return cmdAlterarSQLUpdate
    End Function

    ''' <summary>
    ''' Declares only the two key parameters of the DELETE. The CdPessoaUsuaria and
    ''' NoComandaEletronica arguments are not read here.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoComandaEletronica As Integer) As DbCommand
        Dim strExcluirSQLDelete = ComandaEletronicaDALSQL._consultarSQLDelete()
        Dim cmdExcluirSQLDelete As New SqlCommand(strExcluirSQLDelete, conexao)

        cmdExcluirSQLDelete.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdExcluirSQLDelete.Parameters.Add("@No_ComandaEletronica", SqlDbType.Int, 10, "No_ComandaEletronica")
        Return cmdExcluirSQLDelete
    End Function

End Class
