' Reads and writes product history records in SQL Server to implement IHistoricoProdutoDAL. Each
' interface method gets its SQL text from HistoricoProdutoDALSQL, or gets a ready command from the
' factory functions at the end of the class. It binds that command to the connection held by
' BancoDeDados and fills parameters from a HistoricoProdutoBO where one is passed. Readers go back
' to the caller still open, and scalar results become a Boolean or an Integer. A SqlException from
' any execution is rethrown as ExecuteSqlException, with the original kept as the inner exception.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Public Class HistoricoProdutoDALSqlServer
    Implements IHistoricoProdutoDAL

    ''' <summary>
    ''' Returns an open reader over the history rows. A nonzero CdPessoaUsuaria also selects the SQL
    ''' variant for that code and binds it. The caller owns the reader and must close it before
    ''' running another command on the same connection.
    ''' </summary>
    Private Function _consultar1(ByRef BDados As BancoDeDados, _
                                           Optional ByVal CdPessoaUsuaria As Integer = 0) As DbDataReader Implements IHistoricoProdutoDAL._consultar

        ' The SQL text and the parameter below depend on the same code. The text built for a
        ' nonzero code must reference @CdPessoaUsuaria, and the text for 0 must not, because with
        ' the default 0 no parameter is added.
        Dim selectSql As String = HistoricoProdutoDALSQL._consultarSQLSelect(CdPessoaUsuaria)
        Dim sqlComm As New SqlCommand(selectSql, BDados.Conexao)

        With sqlComm
            If (CdPessoaUsuaria <> 0) Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
        End With

        Try
            Return sqlComm.ExecuteReader()
        Catch sqlE As SqlException
            ' Turns the driver error into ExecuteSqlException, whose message merges the command
            ' and its parameter values with the SQL error. The original SqlException stays as the
            ' inner exception. Every command in this class reports failures the same way.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, sqlE), sqlE)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the fixed select with no parameters and hands the open reader to the caller, who must
    ''' close it.
    ''' </summary>
    Private Function _obter1(ByRef BDados As BancoDeDados) As DbDataReader Implements IHistoricoProdutoDAL._obter

        Dim selectSql As String = HistoricoProdutoDALSQL._obterSQLSelect()
        Dim sqlComm As New SqlCommand(selectSql, BDados.Conexao)

        Try
            Return sqlComm.ExecuteReader()
        Catch sqlE As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, sqlE), sqlE)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts one history row from the business object. It fills the five parameters created by
    ''' _consultarComandoIncluir, so the names used here must match that factory exactly.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef HistoricoProdutoBO As HistoricoProdutoBO) Implements IHistoricoProdutoDAL._incluir

        Dim sqlComm As DbCommand
        sqlComm = _consultarComandoIncluir(BDados.Conexao)

        With HistoricoProdutoBO

            ' Nothing compares equal to the default of the field's type. A default value (for
            ' example 0 for a number) is therefore written as SQL NULL rather than as that value.
            If .CdPessoaUsuaria <> Nothing Then
                sqlComm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlComm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull

            End If
            ' Only a DBNull CdProduto becomes NULL. A code of 0 fails the IsDBNull test and is
            ' written as 0, unlike the other fields.
            If Not IsDBNull(.CdProduto) Then
                sqlComm.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                sqlComm.Parameters("@Cd_Produto").Value = Convert.DBNull

            End If
            ' A DateTime left at its default, 1 January of year 1, is sent as NULL, which also
            ' keeps it out of SQL Server's datetime range.
            If .DtFimAlteracao <> Nothing Then
                sqlComm.Parameters("@Dt_FimAlteracao").Value = .DtFimAlteracao
            Else
                sqlComm.Parameters("@Dt_FimAlteracao").Value = Convert.DBNull

            End If
            If .DtInicioAlteracao <> Nothing Then
                sqlComm.Parameters("@Dt_InicioAlteracao").Value = .DtInicioAlteracao
            Else
                sqlComm.Parameters("@Dt_InicioAlteracao").Value = Convert.DBNull

            End If
            ' A Nothing name becomes NULL. An empty string is not Nothing, so it is stored as an
            ' empty value.
            If .NmProduto IsNot Nothing Then
                sqlComm.Parameters("@Nm_Produto").Value = .NmProduto
            Else
                sqlComm.Parameters("@Nm_Produto").Value = Convert.DBNull

            End If

        End With

        Try
            sqlComm.ExecuteNonQuery()
        Catch sqlE As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, sqlE), sqlE)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Updates using the same null mapping as _incluir, on the command from
    ''' _consultarComandoAtualizar. Which rows change is decided by that SQL text, since only these
    ''' five field parameters are bound.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef HistoricoProdutoBO As HistoricoProdutoBO) Implements IHistoricoProdutoDAL._alterar

        Dim sqlComm As DbCommand
        sqlComm = _consultarComandoAtualizar(BDados.Conexao)

        With HistoricoProdutoBO

            If .CdPessoaUsuaria <> Nothing Then
                sqlComm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlComm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull

            End If
            If Not IsDBNull(.CdProduto) Then
                sqlComm.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                sqlComm.Parameters("@Cd_Produto").Value = Convert.DBNull

            End If
            If .DtFimAlteracao <> Nothing Then
                sqlComm.Parameters("@Dt_FimAlteracao").Value = .DtFimAlteracao
            Else
                sqlComm.Parameters("@Dt_FimAlteracao").Value = Convert.DBNull

            End If
            If .DtInicioAlteracao <> Nothing Then
                sqlComm.Parameters("@Dt_InicioAlteracao").Value = .DtInicioAlteracao
            Else
                sqlComm.Parameters("@Dt_InicioAlteracao").Value = Convert.DBNull

            End If
            If .NmProduto IsNot Nothing Then
                sqlComm.Parameters("@Nm_Produto").Value = .NmProduto
            Else
                sqlComm.Parameters("@Nm_Produto").Value = Convert.DBNull

            End If

        End With

        Try
            sqlComm.ExecuteNonQuery()
        Catch sqlE As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, sqlE), sqlE)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Executes the delete text with no parameters, so its SQL alone decides which rows are
    ''' removed.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados) Implements IHistoricoProdutoDAL._excluir

        Dim sqlComm As DbCommand
        sqlComm = _consultarComandoExcluir(BDados.Conexao)

        Try
            sqlComm.ExecuteNonQuery()
        Catch sqlE As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, sqlE), sqlE)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether the select returns a non-empty first value.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados) As Boolean Implements IHistoricoProdutoDAL._existe

        Dim selectSql As String = HistoricoProdutoDALSQL._existeSQLSelect()
        Dim sqlComm As New SqlCommand(selectSql, BDados.Conexao)

        Try
            Dim sOrigem As String = sqlComm.ExecuteScalar
            ' In Visual Basic a Nothing string compares equal to String.Empty. When the query
            ' yields no row, ExecuteScalar gives Nothing and the method returns False, the same as
            ' for an empty value.
            If sOrigem <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch sqlE As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, sqlE), sqlE)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the first column of the first row, converted implicitly to Integer. When no row
    ''' comes back, Nothing converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IHistoricoProdutoDAL._consultarIdentificador

        Dim selectSql As String = HistoricoProdutoDALSQL._consultarSQLSelectIdentificador()
        Dim sqlComm As New SqlCommand(selectSql, BDados.Conexao)

        Try
            Return sqlComm.ExecuteScalar()
        Catch sqlE As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, sqlE), sqlE)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Reads a single checksum value and maps a NULL result to 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer Implements IHistoricoProdutoDAL._obterNoCheckSum

        Dim selectSql As String = HistoricoProdutoDALSQL._obterNoCheckSumSQLSelect()
        Dim sqlComm As New SqlCommand(selectSql, BDados.Conexao)

        Try
            ' The query runs once for this DBNull test and again on the next line to read the
            ' value. If no row is returned, IsDBNull(Nothing) is False and CInt(Nothing) gives 0,
            ' so the result is 0 in that case too.
            If (IsDBNull(sqlComm.ExecuteScalar)) Then Return 0
            Return CInt(sqlComm.ExecuteScalar())
        Catch sqlE As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, sqlE), sqlE)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Executes the record-level checksum update from _obterComandoCheckSumDeRegistroPAF. No
    ''' parameters are bound, so the rows it touches are set by its SQL text.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef HistoricoProdutoBO As HistoricoProdutoBO) Implements IHistoricoProdutoDAL._atualizarCheckSumDeRegistroPAF

        Dim sqlComm As DbCommand
        sqlComm = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With HistoricoProdutoBO

        End With

        Try
            sqlComm.ExecuteNonQuery()
        Catch sqlE As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, sqlE), sqlE)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Executes the table-level checksum update built by _obterComandoAtualizarCheckSumDeTabelaPAF,
    ''' with no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IHistoricoProdutoDAL._atualizarCheckSumDeTabelaPAF

        Dim sqlComm As DbCommand
        sqlComm = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            sqlComm.ExecuteNonQuery()
        Catch sqlE As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, sqlE), sqlE)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IHistoricoProdutoDAL._validarCheckSumDeTabelaPAF

        ' *******************************************************************************************
        ' Esta função VALIDAR SE o checkSum é desta tabela é igual a zero ou seja o estado após a criação do DB
        ' *******************************************************************************************

        Dim selectSql As String = HistoricoProdutoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim sqlComm As New SqlCommand(selectSql, BDados.Conexao)
        ' Starts False, so any scalar other than 0 makes the method return False.
        Dim Resultado As Boolean = False

        Try
            If (sqlComm.ExecuteScalar = 0) Then
                Resultado = True
            End If
            Return Resultado
        Catch sqlE As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, sqlE), sqlE)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef HistoricoProdutoBO As HistoricoProdutoBO) As Boolean Implements IHistoricoProdutoDAL._validarCheckSumDeRegistroPAF
        ' *******************************************************************************************
        ' Esta função VALIDAR SE o checkSum é está correto através de checagens simples 
        ' *******************************************************************************************

        Dim selectSql As String = HistoricoProdutoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim sqlComm As New SqlCommand(selectSql, BDados.Conexao)
        ' A Boolean starts as False by default. The method therefore returns True only when the
        ' scalar equals 0, and False for any other value.
        Dim Resultado As Boolean

        With HistoricoProdutoBO

        End With

        Try
            If (sqlComm.ExecuteScalar = 0) Then
                Resultado = True
            End If
            Return Resultado
        Catch sqlE As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(sqlComm, sqlE), sqlE)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region "Interface Dao"

    ''' <summary>
    ''' Builds the insert command with one typed parameter per column. The fourth argument of each
    ''' Add names the source column, which is used only if the command serves a data adapter. The
    ''' size argument has no effect on the Int and DateTime types.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim InsertSql As String = HistoricoProdutoDALSQL._consultarSQLInsert()
        Dim sqlComm As New SqlCommand(InsertSql, conexao)

        With sqlComm
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
            .Parameters.Add("@Dt_FimAlteracao", SqlDbType.DateTime, 10, "Dt_FimAlteracao")
            .Parameters.Add("@Dt_InicioAlteracao", SqlDbType.DateTime, 10, "Dt_InicioAlteracao")
            ' The size of 40 caps the name that is sent, so a longer NmProduto is truncated to 40
            ' characters in the parameter.
            .Parameters.Add("@Nm_Produto", SqlDbType.VarChar, 40, "Nm_Produto")

        End With

        Return sqlComm

    End Function

    ''' <summary>
    ''' Declares the same five parameters as the insert factory, because _alterar fills them by the
    ''' same names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim updateSql As String = HistoricoProdutoDALSQL._consultarSQLUpdate()
        Dim sqlComm As New SqlCommand(updateSql, conexao)

        With sqlComm
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
            .Parameters.Add("@Dt_FimAlteracao", SqlDbType.DateTime, 10, "Dt_FimAlteracao")
            .Parameters.Add("@Dt_InicioAlteracao", SqlDbType.DateTime, 10, "Dt_InicioAlteracao")
            .Parameters.Add("@Nm_Produto", SqlDbType.VarChar, 40, "Nm_Produto")

        End With

        Return sqlComm

    End Function

    ''' <summary>
    ''' Returns the delete command without parameters, matching _excluir, which sets no values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection) As DbCommand

        Dim deleteSql As String = HistoricoProdutoDALSQL._consultarSQLDelete()
        Dim sqlComm As New SqlCommand(deleteSql, conexao)

        Return sqlComm

    End Function

    ''' <summary>
    ''' Wraps the SQL from _selectUpDateCheckSumDeRegistroPAFSQL in a parameterless command on the
    ''' given connection.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim UpdateSql As String = HistoricoProdutoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim sqlComm As New SqlCommand(UpdateSql, conexao)

        Return sqlComm

    End Function

    ''' <summary>
    ''' Wraps the table-level checksum update text in a parameterless command on the given
    ''' connection.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        Dim UpdateSql As String = HistoricoProdutoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim sqlComm As New SqlCommand(UpdateSql, conexao)

        Return sqlComm

    End Function

#End Region

End Class
