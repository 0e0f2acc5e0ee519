' Reads and writes receipt-of-revenue rows on SQL Server through the connection held by a
' BancoDeDados. Each row is keyed by CdPessoaUsuaria, NoRecebimento and NoReceita. SQL text comes
' from RecebimentoDeReceitaDALSQL, and the methods here only build SqlCommand objects, bind
' parameters and execute them, so the caller must supply an open SqlConnection and close any
' reader it gets back. Lookups bind a key only when it is nonzero, inserts, updates and checksum
' updates send a zero key as database NULL, and deletes bind all three keys exactly as given.
' Every SqlException is rethrown as ExecuteSqlException, and the checksum methods use the command
' builders in the second region.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' The interface members are implemented as Private, so callers can reach them only through an
''' IRecebimentoDeReceitaDAL reference.
''' </summary>
Public Class RecebimentoDeReceitaDALSqlServer
    Implements IRecebimentoDeReceitaDAL

#Region " Interfaces "
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoRecebimento As Integer = 0, Optional ByVal NoReceita As Integer = 0) As Common.DbDataReader Implements IRecebimentoDeReceitaDAL._consultar
        ' The SQL helper receives the same three values, so the placeholders in its text must
        ' agree with the parameters bound below; a placeholder with no bound parameter makes
        ' SqlClient fail at execution.
        Dim SQL As String = RecebimentoDeReceitaDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoRecebimento, NoReceita)
        Dim CMD As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With CMD
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoRecebimento <> 0 Then
            With CMD
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If
        If NoReceita <> 0 Then
            With CMD
                .Parameters.Add("@NoReceita", SqlDbType.Int)
                .Parameters("@NoReceita").Value = NoReceita
            End With
        End If
        ' Server errors are wrapped with a message built by MergeSqlEParametro from the command
        ' and the exception, and the original is kept as the inner exception. Any other exception
        ' propagates to the caller.
        Try
            Return CMD.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same nonzero-key binding rule as _consultar, but with the _obter SQL text. The keys
    ''' are passed ByRef but are only read.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer, ByRef NoReceita As Integer) As Common.DbDataReader Implements IRecebimentoDeReceitaDAL._obter
        Dim SQL As String = RecebimentoDeReceitaDALSQL._obterSQLSelect(CdPessoaUsuaria, NoRecebimento, NoReceita)
        Dim CMD As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With CMD
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoRecebimento <> 0 Then
            With CMD
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If
        If NoReceita <> 0 Then
            With CMD
                .Parameters.Add("@NoReceita", SqlDbType.Int)
                .Parameters("@NoReceita").Value = NoReceita
            End With
        End If
        Try
            Return CMD.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the business object. It uses a command whose four parameters are
    ''' already declared by _consultarComandoIncluir, so each one must get a value here before
    ''' execution.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef RecebimentoDeReceitaBO As RecebimentoDeReceitaBO) Implements IRecebimentoDeReceitaDAL._incluir
        Dim CMD As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With RecebimentoDeReceitaBO
            ' A zero key is written as database NULL, not 0; for example, NoReceita=0 stores NULL
            ' in that column.
            If .CdPessoaUsuaria <> 0 Then CMD.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else CMD.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            ' IcSincronizado is copied unless it already holds DBNull, in which case NULL is sent.
            If Not IsDBNull(.IcSincronizado) Then CMD.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else CMD.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            If .NoRecebimento <> 0 Then CMD.Parameters("@No_Recebimento").Value = .NoRecebimento Else CMD.Parameters("@No_Recebimento").Value = System.Convert.DBNull
            If .NoReceita <> 0 Then CMD.Parameters("@No_Receita").Value = .NoReceita Else CMD.Parameters("@No_Receita").Value = System.Convert.DBNull
        End With
        Try
            CMD.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Maps values the same way as _incluir but runs the update text. How the four bound values are
    ''' used is decided by that text.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef RecebimentoDeReceitaBO As RecebimentoDeReceitaBO) Implements IRecebimentoDeReceitaDAL._alterar
        Dim CMD As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With RecebimentoDeReceitaBO
            If .CdPessoaUsuaria <> 0 Then CMD.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else CMD.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then CMD.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else CMD.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            If .NoRecebimento <> 0 Then CMD.Parameters("@No_Recebimento").Value = .NoRecebimento Else CMD.Parameters("@No_Recebimento").Value = System.Convert.DBNull
            If .NoReceita <> 0 Then CMD.Parameters("@No_Receita").Value = .NoReceita Else CMD.Parameters("@No_Receita").Value = System.Convert.DBNull
        End With
        Try
            CMD.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the three keys. Unlike the insert and update paths, a zero key is bound as the
    ''' value 0 here, not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer, ByRef NoReceita As Integer) Implements IRecebimentoDeReceitaDAL._excluir
        Dim CMD As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoRecebimento, NoReceita)

        CMD.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        CMD.Parameters("@No_Recebimento").Value = NoRecebimento
        CMD.Parameters("@No_Receita").Value = NoReceita

        Try
            CMD.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the scalar, converted to String, is nonempty. If the query returns no row,
    ''' ExecuteScalar gives Nothing, and VB string comparison treats Nothing as equal to
    ''' String.Empty, so the result is False.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer, ByRef NoReceita As Integer) As Boolean Implements IRecebimentoDeReceitaDAL._existe
        Dim SQL As String = RecebimentoDeReceitaDALSQL._existeSQLSelect(CdPessoaUsuaria, NoRecebimento, NoReceita)
        Dim CMD As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With CMD
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoRecebimento <> 0 Then
            With CMD
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If
        If NoReceita <> 0 Then
            With CMD
                .Parameters.Add("@NoReceita", SqlDbType.Int)
                .Parameters("@NoReceita").Value = NoReceita
            End With
        End If

        Dim Resultado As String
        Try
            Resultado = CType(CMD.ExecuteScalar, String)
            If Resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads one integer from the identifier query. No row gives Nothing, which CType turns into 0.
    ''' A NULL value throws InvalidCastException, which the general catch passes on.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IRecebimentoDeReceitaDAL._consultarIdentificador
        Dim SQL As String = RecebimentoDeReceitaDALSQL._consultarSQLSelectIdentificador()
        Dim CMD As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            Return CType(CMD.ExecuteScalar, Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum for one row, binding keys only when they are nonzero, and
    ''' returns 0 when the scalar is DBNull.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer, ByRef NoReceita As Integer) As Integer Implements IRecebimentoDeReceitaDAL._obterNoCheckSum
        Dim SQL As String = RecebimentoDeReceitaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoRecebimento, NoReceita)
        Dim CMD As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With CMD
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoRecebimento <> 0 Then
            With CMD
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If
        If NoReceita <> 0 Then
            With CMD
                .Parameters.Add("@NoReceita", SqlDbType.Int)
                .Parameters("@NoReceita").Value = NoReceita
            End With
        End If
        Try
            ' The query runs once for the DBNull test and runs again to read the value that is
            ' returned.
            If IsDBNull(CMD.ExecuteScalar()) Then Return 0 Else Return CType(CMD.ExecuteScalar, Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the row checksum update for the business object's keys. Zero keys are bound as NULL, as
    ''' in _incluir.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RecebimentoDeReceitaBO As RecebimentoDeReceitaBO) Implements IRecebimentoDeReceitaDAL._atualizarCheckSumDeRegistroPAF
        Dim CMD As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With RecebimentoDeReceitaBO
            If .CdPessoaUsuaria <> 0 Then CMD.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else CMD.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            If .NoRecebimento <> 0 Then CMD.Parameters("@No_Recebimento").Value = .NoRecebimento Else CMD.Parameters("@No_Recebimento").Value = System.Convert.DBNull
            If .NoReceita <> 0 Then CMD.Parameters("@No_Receita").Value = .NoReceita Else CMD.Parameters("@No_Receita").Value = System.Convert.DBNull
        End With
        Try
            CMD.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the table-level checksum with a statement that takes no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IRecebimentoDeReceitaDAL._atualizarCheckSumDeTabelaPAF
        Dim CMD As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            CMD.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the scalar equals 0; any other value leaves the result False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IRecebimentoDeReceitaDAL._validarCheckSumDeTabelaPAF
        Dim SQL As String = RecebimentoDeReceitaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim CMD As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))
        Dim Resultado As Boolean = False
        Try
            ' The comparison is made on the untyped object returned by ExecuteScalar, so it
            ' depends on late binding to compare it with 0.
            If CMD.ExecuteScalar() = 0 Then Resultado = True
            Return Resultado
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Checks one row by binding the three keys from the business object, with zero sent as NULL.
    ''' It then applies the same zero test as the table check.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RecebimentoDeReceitaBO As RecebimentoDeReceitaBO) As Boolean Implements IRecebimentoDeReceitaDAL._validarCheckSumDeRegistroPAF
        Dim SQL As String = RecebimentoDeReceitaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim CMD As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))
        Dim Resultado As Boolean
        With CMD
            ' Each key parameter is declared with a source column name, which only data adapters
            ' use; the values are assigned in the next block.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
            .Parameters.Add("@No_Receita", SqlDbType.Int, 10, "No_Receita")
        End With
        With RecebimentoDeReceitaBO
            If .CdPessoaUsuaria <> 0 Then CMD.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else CMD.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            If .NoRecebimento <> 0 Then CMD.Parameters("@No_Recebimento").Value = .NoRecebimento Else CMD.Parameters("@No_Recebimento").Value = System.Convert.DBNull
            If .NoReceita <> 0 Then CMD.Parameters("@No_Receita").Value = .NoReceita Else CMD.Parameters("@No_Receita").Value = System.Convert.DBNull
        End With
        Try
            If CMD.ExecuteScalar() = 0 Then Resultado = True
            Return Resultado
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CMD, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region " Funções auxiliares "
    ''' <summary>
    ''' Builds the insert command with four typed parameters and no values, so _incluir must set
    ''' every one before executing.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQL As String = RecebimentoDeReceitaDALSQL._consultarSQLInsert()
        Dim CMD As New SqlClient.SqlCommand(SQL, CType(conexao, SqlClient.SqlConnection))
        With CMD
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
            .Parameters.Add("@No_Receita", SqlDbType.Int, 10, "No_Receita")
        End With
        Return CMD
    End Function

    ''' <summary>
    ''' Builds the update command with the same four parameters as the insert command, leaving the
    ''' values for _alterar to fill in.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQL As String = RecebimentoDeReceitaDALSQL._consultarSQLUpdate()
        Dim CMD As New SqlClient.SqlCommand(SQL, CType(conexao, SqlClient.SqlConnection))
        With CMD
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
            .Parameters.Add("@No_Receita", SqlDbType.Int, 10, "No_Receita")
        End With
        Return CMD
    End Function

    ''' <summary>
    ''' Declares the three key parameters for the delete text and leaves the values unset; _excluir
    ''' assigns them after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer, ByRef NoReceita As Integer) As Common.DbCommand
        Dim SQL As String = RecebimentoDeReceitaDALSQL._consultarSQLDelete()
        Dim CMD As New SqlClient.SqlCommand(SQL, CType(conexao, SqlClient.SqlConnection))
        With CMD
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
            .Parameters.Add("@No_Receita", SqlDbType.Int, 10, "No_Receita")
        End With
        Return CMD
    End Function

    ''' <summary>
    ''' Declares the three key parameters for the row checksum update;
    ''' _atualizarCheckSumDeRegistroPAF assigns their values.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQL As String = RecebimentoDeReceitaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim CMD As New SqlClient.SqlCommand(SQL, CType(conexao, SqlClient.SqlConnection))
        With CMD
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
            .Parameters.Add("@No_Receita", SqlDbType.Int, 10, "No_Receita")
        End With
        Return CMD
    End Function

    ''' <summary>
    ''' Wraps the table checksum update text in a command on the given connection, with no
    ''' parameters to bind.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQL As String = RecebimentoDeReceitaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim CMD As New SqlClient.SqlCommand(SQL, CType(conexao, SqlClient.SqlConnection))
        Return CMD
    End Function
#End Region

End Class
