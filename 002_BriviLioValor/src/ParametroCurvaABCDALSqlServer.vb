' Reads and writes ParametroCurvaABC rows on SQL Server through the IParametroCurvaABCDAL
' contract. Each row is identified by the pair Cd_ParametroCurvaABC and Cd_PessoaUsuaria. Every
' public method takes its SQL text from ParametroCurvaABCDALSQL and builds a SqlCommand on
' BDados.Conexao. It binds the key or business-object values, executes the command once, and wraps
' any SqlException in an ExecuteSqlException whose message merges the command and its parameters
' with the error. The private builders near the top create parameter shells; the public methods
' fill their values just before executing. A second group of methods computes, stores and checks
' record-level and table-level checksums.
Imports System.Data.Common
Imports System.Data
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Holds no fields, so every call works only on the connection passed in through BancoDeDados.
''' Opening the connection and any transaction are the caller's responsibility, since no command
''' here opens one or sets one.
''' </summary>
Public Class ParametroCurvaABCDALSqlServer
    Implements IParametroCurvaABCDAL

#Region "Métodos Privados"
    ''' <summary>
    ''' Returns an insert command whose six parameters have no values yet; _incluir assigns them
    ''' before executing. The parameter names must match the placeholders in the SQL text returned
    ''' by _consultarSQLInsert.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = ParametroCurvaABCDALSQL._consultarSQLInsert
        Dim cmdInsert = New SqlCommand(SQL, conexao)
        ' The fourth argument is the source column name, which only a DataAdapter would use; here
        ' every value is set explicitly by the caller.
        cmdInsert.Parameters.Add("@Cd_ParametroCurvaABC", SqlDbType.Int, 10, "Cd_ParametroCurvaABC")
        cmdInsert.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdInsert.Parameters.Add("@Ds_ParametroCurvaABC", SqlDbType.VarChar, 30, "Ds_ParametroCurvaABC")
        cmdInsert.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmdInsert.Parameters.Add("@Tx_AcumuladoA", SqlDbType.Int, 10, "Tx_AcumuladoA")
        cmdInsert.Parameters.Add("@Tx_AcumuladoB", SqlDbType.Int, 10, "Tx_AcumuladoB")
        Return cmdInsert
    End Function

    ''' <summary>
    ''' Declares the same six parameters as the insert builder. Which columns form the WHERE clause
    ''' and which are written is decided solely by _consultarSQLUpdate.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = ParametroCurvaABCDALSQL._consultarSQLUpdate
        Dim cmdUpdate = New SqlCommand(SQL, conexao)
        cmdUpdate.Parameters.Add("@Cd_ParametroCurvaABC", SqlDbType.Int, 10, "Cd_ParametroCurvaABC")
        cmdUpdate.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdUpdate.Parameters.Add("@Ds_ParametroCurvaABC", SqlDbType.VarChar, 30, "Ds_ParametroCurvaABC")
        cmdUpdate.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmdUpdate.Parameters.Add("@Tx_AcumuladoA", SqlDbType.Int, 10, "Tx_AcumuladoA")
        cmdUpdate.Parameters.Add("@Tx_AcumuladoB", SqlDbType.Int, 10, "Tx_AcumuladoB")
        Return cmdUpdate
    End Function

    ''' <summary>
    ''' Only the two key placeholders are declared; the key arguments passed in are not read here,
    ''' and _excluir assigns their values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdParametroCurvaABC As Integer, ByRef CdPessoaUsuaria As Integer) As DbCommand
        Dim SQL As String = ParametroCurvaABCDALSQL._consultarSQLDelete
        Dim cmdDelete = New SqlCommand(SQL, conexao)
        cmdDelete.Parameters.Add("@Cd_ParametroCurvaABC", SqlDbType.Int, 10, "Cd_ParametroCurvaABC")
        cmdDelete.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return cmdDelete
    End Function

    ''' <summary>
    ''' Builds the command that recalculates and stores one row's checksum, bound by the two key
    ''' columns; the values are set in _atualizarCheckSumDeRegistroPAF.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = ParametroCurvaABCDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim cmdUpdate = New SqlCommand(SQL, conexao)
        cmdUpdate.Parameters.Add("@Cd_ParametroCurvaABC", SqlDbType.Int, 10, "Cd_ParametroCurvaABC")
        cmdUpdate.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return cmdUpdate
    End Function

    ''' <summary>
    ''' Has no parameters because the table-level checksum statement covers the whole table rather
    ''' than one key.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = ParametroCurvaABCDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Return New SqlCommand(SQL, conexao)
    End Function

#End Region

    ''' <summary>
    ''' Consulta todas ou um(a) ParametroCurvaABCBO pela sua chave ou não
    ''' </summary>
    ''' <param name="BDados">Objeto BD</param>
    ''' <param name="CdParametroCurvaABC">Int com o valor da Cd_ParametroCurvaABC</param>
    ''' <param name="CdPessoaUsuaria">Integer com o valor da Cd_PessoaUsuaria</param>
    ''' <returns>DataReader</returns>
    ''' <history>11/08/2013</history>
    ''' <remarks></remarks>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdParametroCurvaABC As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As DbDataReader Implements IParametroCurvaABCDAL._consultar

        Dim SQL As String

        ' The key values are passed to the SQL builder as well as bound below, so the text
        ' produced for a given key combination must reference exactly the parameters that get
        ' added.
        SQL = ParametroCurvaABCDALSQL._consultarSQLSelect(CdParametroCurvaABC, CdPessoaUsuaria)

        Dim cmdSelect = New SqlCommand(SQL, BDados.Conexao)

        ' Comparing an Integer with Nothing means comparing with 0, so a key of 0 is treated as
        ' absent and no parameter is added. For example, _consultar(BDados, 5) binds only
        ' @CdParametroCurvaABC = 5.
        If CdParametroCurvaABC <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdParametroCurvaABC", SqlDbType.Int)
                .Parameters("@CdParametroCurvaABC").Value = CdParametroCurvaABC
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Dim dr As SqlDataReader = Nothing

        Try
            ' The reader is returned open. On a connection without multiple active result sets, no
            ' other command can run on BDados.Conexao until the caller closes it.
            dr = cmdSelect.ExecuteReader
        Catch ex As SqlException
            ' Wraps SQL Server errors with the command text and parameter values merged into the
            ' message, keeping the original exception as the inner exception; other exceptions are
            ' rethrown.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        ' Ownership of the open reader passes to the caller, who must read and close it.
        Return dr

    End Function

    ''' <summary>
    ''' carrega uma classe de ParametroCurvaABC de acordo com a chave
    ''' </summary>
    ''' <returns>ParametroCurvaABCBO</returns>
    ''' <param name="BDados">Objeto BD</param>
    ''' <param name="CdParametroCurvaABC">Por referência int com o valor da Cd_ParametroCurvaABC</param>
    ''' <param name="CdPessoaUsuaria">Por referência Integer com o valor da Cd_PessoaUsuaria</param>
    ''' <history>11/08/2013</history>
    ''' <remarks></remarks>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdParametroCurvaABC As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader Implements IParametroCurvaABCDAL._obter

        Dim SQL As String

        ' Same binding rule as _consultar: a zero key adds no parameter. The difference lies only
        ' in the SQL text from _obterSQLSelect.
        SQL = ParametroCurvaABCDALSQL._obterSQLSelect(CdParametroCurvaABC, CdPessoaUsuaria)

        Dim cmdSelect = New SqlCommand(SQL, BDados.Conexao)

        If CdParametroCurvaABC <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdParametroCurvaABC", SqlDbType.Int)
                .Parameters("@CdParametroCurvaABC").Value = CdParametroCurvaABC
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Dim dr As SqlDataReader = Nothing

        Try
            ' As in _consultar, the open reader goes back to the caller, which must close it
            ' before reusing the connection.
            dr = cmdSelect.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        Return dr

    End Function

    ''' <summary>
    ''' Persiste uma classe do tipo ParametroCurvaABCDAL no banco de dados
    ''' </summary>
    ''' <param name="BDados">Objeto BD</param>
    ''' <param name="ParametroCurvaABCBO">ParametroCurvaABCBO</param>
    ''' <history>11/08/2013</history>
    ''' <remarks></remarks>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroCurvaABCBO As ParametroCurvaABCBO) Implements IParametroCurvaABCDAL._incluir

        ' Copies the business object into the insert command and runs it once, without checking
        ' for an existing row first; callers can use _existe when needed.
        Dim cmdInsert As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With ParametroCurvaABCBO

            'Atribuindo valores à Query
            If (.CdParametroCurvaABC <> Nothing) Then
                ' A key of 0 is sent as SQL NULL rather than as 0. For example, CdPessoaUsuaria =
                ' 0 inserts NULL into Cd_PessoaUsuaria.
                cmdInsert.Parameters("@Cd_ParametroCurvaABC").Value = .CdParametroCurvaABC
            Else
                cmdInsert.Parameters("@Cd_ParametroCurvaABC").Value = Convert.DBNull
            End If

            'Atribuindo valores à Query
            If (.CdPessoaUsuaria <> Nothing) Then
                cmdInsert.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdInsert.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            'Atribuindo valores à Query
            If (.DsParametroCurvaABC IsNot Nothing) Then
                ' A description of Nothing becomes NULL; an empty string is still sent as an empty
                ' string.
                cmdInsert.Parameters("@Ds_ParametroCurvaABC").Value = .DsParametroCurvaABC
            Else
                cmdInsert.Parameters("@Ds_ParametroCurvaABC").Value = Convert.DBNull
            End If

            'Atribuindo valores à Query
            If Not (IsDBNull(.IcSincronizado)) Then
                ' These three fields become NULL only when the property value itself is
                ' DBNull.Value; any other value, including 0, is sent unchanged.
                cmdInsert.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdInsert.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            'Atribuindo valores à Query
            If Not (IsDBNull(.TxAcumuladoA)) Then
                cmdInsert.Parameters("@Tx_AcumuladoA").Value = .TxAcumuladoA
            Else
                cmdInsert.Parameters("@Tx_AcumuladoA").Value = Convert.DBNull
            End If

            'Atribuindo valores à Query
            If Not (IsDBNull(.TxAcumuladoB)) Then
                cmdInsert.Parameters("@Tx_AcumuladoB").Value = .TxAcumuladoB
            Else
                cmdInsert.Parameters("@Tx_AcumuladoB").Value = Convert.DBNull
            End If

        End With

        Try
            ' The affected row count is discarded, so the caller is not told how many rows were
            ' inserted.
            cmdInsert.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdInsert, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Altera uma classe do tipo ParametroCurvaABCDAL no banco de dados
    ''' </summary>
    ''' <param name="BDados">Objeto BD</param>
    ''' <param name="ParametroCurvaABCBO">Por referência ParametroCurvaABCBO</param>
    ''' <history>11/08/2013</history>
    ''' <remarks></remarks>
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroCurvaABCBO As ParametroCurvaABCBO) Implements IParametroCurvaABCDAL._alterar

        ' Binds values with the same rules as _incluir: zero keys and a Nothing description become
        ' NULL. The affected row count is likewise discarded, so an update that matches no row
        ' raises no error.
        Dim cmdUpdate As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With ParametroCurvaABCBO

            'Atribuindo valores à Query
            If (.CdParametroCurvaABC <> Nothing) Then
                ' If a key is 0 it becomes NULL here, and how the statement then matches rows is
                ' up to _consultarSQLUpdate.
                cmdUpdate.Parameters("@Cd_ParametroCurvaABC").Value = .CdParametroCurvaABC
            Else
                cmdUpdate.Parameters("@Cd_ParametroCurvaABC").Value = Convert.DBNull
            End If

            'Atribuindo valores à Query
            If (.CdPessoaUsuaria <> Nothing) Then
                cmdUpdate.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdUpdate.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            'Atribuindo valores à Query
            If (.DsParametroCurvaABC IsNot Nothing) Then
                cmdUpdate.Parameters("@Ds_ParametroCurvaABC").Value = .DsParametroCurvaABC
            Else
                cmdUpdate.Parameters("@Ds_ParametroCurvaABC").Value = Convert.DBNull
            End If

            'Atribuindo valores à Query
            If Not (IsDBNull(.IcSincronizado)) Then
                cmdUpdate.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdUpdate.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            'Atribuindo valores à Query
            If Not (IsDBNull(.TxAcumuladoA)) Then
                cmdUpdate.Parameters("@Tx_AcumuladoA").Value = .TxAcumuladoA
            Else
                cmdUpdate.Parameters("@Tx_AcumuladoA").Value = Convert.DBNull
            End If

            'Atribuindo valores à Query
            If Not (IsDBNull(.TxAcumuladoB)) Then
                cmdUpdate.Parameters("@Tx_AcumuladoB").Value = .TxAcumuladoB
            Else
                cmdUpdate.Parameters("@Tx_AcumuladoB").Value = Convert.DBNull
            End If

        End With

        Try
            cmdUpdate.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdUpdate, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' exclui uma classe do tipo ParametroCurvaABCDAL no banco de dados
    ''' </summary>
    ''' <param name="BDados">Objeto BD</param>
    ''' <param name="CdParametroCurvaABC">Por referência int com o valor da Cd_ParametroCurvaABC</param>
    ''' <param name="CdPessoaUsuaria">Por referência Integer com o valor da Cd_PessoaUsuaria</param>
    ''' <history>11/08/2013</history>
    ''' <remarks></remarks>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdParametroCurvaABC As Integer, ByRef CdPessoaUsuaria As Integer) Implements IParametroCurvaABCDAL._excluir

        ' The key arguments are passed to the builder but assigned afterwards in the With block.
        Dim cmdDelete As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdParametroCurvaABC, CdPessoaUsuaria)
        With cmdDelete
            'Atribuindo valores à Query
            .Parameters("@Cd_ParametroCurvaABC").Value = CdParametroCurvaABC
            ' Unlike insert and update, a zero key is sent as 0 here, not as NULL.
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            ' Deleting a key that does not exist executes without error, because the row count is
            ' ignored.
            cmdDelete.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDelete, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Informa a existencia de uma classe do tipo ParametroCurvaABCDAL no banco de dados
    ''' </summary>
    ''' <param name="BDados">Objeto BD</param>
    ''' <param name="CdParametroCurvaABC">Por referência int com o valor da Cd_ParametroCurvaABC</param>
    ''' <param name="CdPessoaUsuaria">Por referência Integer com o valor da Cd_PessoaUsuaria</param>
    ''' <returns>True ou False</returns>
    ''' <history>11/08/2013</history>
    ''' <remarks></remarks>
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdParametroCurvaABC As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IParametroCurvaABCDAL._existe

        Dim SQL As String
        ' Builds the existence query from the keys; the parameters are then bound under the same
        ' zero-means-absent rule as _consultar.
        SQL = ParametroCurvaABCDALSQL._existeSQLSelect(CdParametroCurvaABC, CdPessoaUsuaria)

        Dim cmdSelect = New SqlCommand(SQL, BDados.Conexao)

        If CdParametroCurvaABC <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdParametroCurvaABC", SqlDbType.Int)
                .Parameters("@CdParametroCurvaABC").Value = CdParametroCurvaABC
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Dim validador As String

        Try
            ' The scalar is converted to String. With no matching row ExecuteScalar returns
            ' Nothing, which compares equal to String.Empty, so the result is False. A returned
            ' value such as 7 becomes "7" and gives True.
            validador = cmdSelect.ExecuteScalar
            'se tiver algum registro na base
            If (validador <> String.Empty) Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Retorna ultimo Identificador
    ''' </summary>
    ''' <param name="BDados">Objeto BD</param>
    ''' <returns>int</returns>
    ''' <history></history>
    ''' <remarks>Não existe nas tabelas exceto nas auto increment</remarks>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IParametroCurvaABCDAL._consultarIdentificador
        Dim SQL As String
        ' The query text alone decides which identifier comes back; no parameters are bound.
        SQL = ParametroCurvaABCDALSQL._consultarSQLSelectIdentificador

        'retorna o ultimo id da tabela
        Dim cmdSelect = New SqlCommand(SQL, BDados.Conexao)

        Try

            ' The scalar is converted implicitly to Integer, so an empty result (Nothing) comes
            ' back as 0.
            Return cmdSelect.ExecuteScalar

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Consulta CheckSum do registro na chave passada por parametro
    ''' para ser verificado
    ''' </summary>
    ''' <param name="BDados">Objeto BD</param>
    ''' <returns>int</returns>
    ''' <history></history>
    ''' <remarks></remarks>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdParametroCurvaABC As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IParametroCurvaABCDAL._obterNoCheckSum
        Dim SQL As String
        ' Reads the stored checksum for one key pair, binding the keys by the same rule as
        ' _consultar.
        SQL = ParametroCurvaABCDALSQL._obterNoCheckSumSQLSelect(CdParametroCurvaABC, CdPessoaUsuaria)

        Dim cmdCheckSum = New SqlCommand(SQL, BDados.Conexao)
        If CdParametroCurvaABC <> Nothing Then
            With cmdCheckSum
                .Parameters.Add("@CdParametroCurvaABC", SqlDbType.Int)
                .Parameters("@CdParametroCurvaABC").Value = CdParametroCurvaABC
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With cmdCheckSum
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The query runs twice: once to test for DBNull and again to fetch the value that is
            ' returned. A DBNull checksum yields 0, and a missing row also ends up as 0 through
            ' the implicit conversion of Nothing.
            If IsDBNull(cmdCheckSum.ExecuteScalar) Then
                Return 0
            Else
                Return cmdCheckSum.ExecuteScalar
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdCheckSum, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Grava o checksum do registro e a data do checksum
    ''' </summary>
    ''' <param name="BDados">por referência Objeto BD</param>
    ''' <param name="ParametroCurvaABCBO">por referência ParametroCurvaABCBO</param>
    ''' <history></history>
    ''' <remarks></remarks>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ParametroCurvaABCBO As ParametroCurvaABCBO) Implements IParametroCurvaABCDAL._atualizarCheckSumDeRegistroPAF

        ' Recalculates and stores the checksum of the row identified by the object's two keys.
        Dim cmdUpdate As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With ParametroCurvaABCBO
            'Atribuindo valores à Query
            If (.CdParametroCurvaABC <> Nothing) Then
                ' Zero keys become NULL here, as in _incluir.
                cmdUpdate.Parameters("@Cd_ParametroCurvaABC").Value = .CdParametroCurvaABC
            Else
                cmdUpdate.Parameters("@Cd_ParametroCurvaABC").Value = Convert.DBNull
            End If
            'Atribuindo valores à Query
            If (.CdPessoaUsuaria <> Nothing) Then
                cmdUpdate.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdUpdate.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
        End With
        Try
            cmdUpdate.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdUpdate, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Grava o checksum da tabela e a data do checksum
    ''' </summary>
    ''' <param name="BDados">por referência Objeto BD</param>
    ''' <history></history>
    ''' <remarks></remarks>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IParametroCurvaABCDAL._atualizarCheckSumDeTabelaPAF

        ' Runs the table-wide checksum statement once and ignores the affected row count.
        Dim cmdUpdate As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            cmdUpdate.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdUpdate, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Confere se o checksum calculado para tabela é igual ao gravado no ultimo registro
    ''' </summary>
    ''' <param name="BDados">por referência Objeto BD</param>
    ''' <returns>boolean</returns>
    ''' <history></history>
    ''' <remarks></remarks>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IParametroCurvaABCDAL._validarCheckSumDeTabelaPAF
        ' The validation query is expected to return a numeric difference or count, where 0 means
        ' the stored table checksum matches.
        Dim SQL As String = ParametroCurvaABCDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim cmdSelect = New SqlCommand(SQL, BDados.Conexao)
        Dim validador As Boolean = False

        Try
            ' Returns True only when the scalar equals 0; any other number leaves validador False.
            ' For example, a result of 0 gives True and a result of 3 gives False.
            If cmdSelect.ExecuteScalar = 0 Then
                validador = True
            End If
            Return validador

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Confere se o checksum calculado para registro é igual ao gravado no ultimo registro
    ''' </summary>
    ''' <param name="BDados">por referência Objeto BD</param>
    ''' <param name="ParametroCurvaABCBO">por referência ParametroCurvaABCBO</param>
    ''' <returns>boolean</returns>
    ''' <history></history>
    ''' <remarks></remarks>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ParametroCurvaABCBO As ParametroCurvaABCBO) As Boolean Implements IParametroCurvaABCDAL._validarCheckSumDeRegistroPAF
        ' Checks one row's stored checksum against a fresh calculation, keyed by the object's two
        ' codes.
        Dim SQL As String = ParametroCurvaABCDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim cmdSelect = New SqlCommand(SQL, BDados.Conexao)
        ' The parameters are declared with a source column but no value; values are assigned below
        ' only for non-zero keys.
        cmdSelect.Parameters.Add("@Cd_ParametroCurvaABC", SqlDbType.Int, 10, "Cd_ParametroCurvaABC")
        cmdSelect.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Dim validador As Boolean

        With ParametroCurvaABCBO

            'Atribuindo valores à Query
            If (.CdParametroCurvaABC <> Nothing) Then
                ' Unlike the other methods, a zero key is neither bound to NULL nor omitted here,
                ' so its parameter is left without a value.
                cmdSelect.Parameters("@Cd_ParametroCurvaABC").Value = .CdParametroCurvaABC
            End If

            'Atribuindo valores à Query
            If (.CdPessoaUsuaria <> Nothing) Then
                cmdSelect.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If

        End With

        Try
            ' Same rule as the table check: a scalar of 0 means the checksums agree. Since
            ' validador starts as False, any other result returns False.
            If cmdSelect.ExecuteScalar = 0 Then
                validador = True
            End If
            Return validador

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
