' Runs the SQL Server queries and commands for a set of report rows, using SQL text from
' RelFinanceiro1DALSQL. Every public operation takes a BancoDeDados, casts its Conexao to
' SqlConnection, builds a SqlCommand and runs it. A SqlException becomes an ExecuteSqlException
' that carries a message built from the command and the original error; other exceptions pass out
' unwrapped. The insert and update methods fill five named parameters that the private factories
' in the Comandos region declare, so the two lists must stay in step. The class holds no state, so
' the caller opens the connection and owns every reader returned.
Option Strict Off
Imports System.Data.Common
Imports System.Data.SqlClient
Public Class RelFinanceiro1DALSqlServer
    Implements IRelFinanceiro1DAL

#Region "Consultas"
    ''' <summary>
    ''' Returns the open SqlDataReader to the caller, who must close it. With SqlClient, another
    ''' command on the same connection fails while this reader is open unless multiple active result
    ''' sets are enabled. No parameters are bound, so the SQL text alone decides which rows come
    ''' back.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados) As DbDataReader Implements IRelFinanceiro1DAL._consultar
        Dim SQL As String = RelFinanceiro1DALSQL._consultarSQLSelect()

        ' This cast sits outside the Try, so a Conexao that is not a SqlConnection raises
        ' InvalidCastException unwrapped rather than ExecuteSqlException.
        Dim sqlComando As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

        Try
            Dim _DbDataReader As SqlDataReader
            _DbDataReader = sqlComando.ExecuteReader()
            Return _DbDataReader
        Catch exc As SqlException
            ' The original SqlException is kept as the inner exception, so callers can still read
            ' its error number and severity.
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function

    ''' <summary>
    ''' Works like _consultar. The only difference is the SQL text taken from _obterSQLSelect.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados) As DbDataReader Implements IRelFinanceiro1DAL._obter
        Dim SQL As String = RelFinanceiro1DALSQL._obterSQLSelect()

        Dim sqlComando As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

        Try
            Dim _DbDataReader As SqlDataReader
            _DbDataReader = sqlComando.ExecuteReader()
            Return _DbDataReader
        Catch exc As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function
#End Region

#Region "Incluir, Alterar, Excluir"
    ''' <summary>
    ''' Fills the insert command from the record, one parameter per property. A property holding
    ''' DBNull is sent as SQL NULL, and any other value is assigned as it stands.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef RelFinanceiro1BO As RelFinanceiro1BO) Implements IRelFinanceiro1DAL._incluir
        Dim sqlComando As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With RelFinanceiro1BO
            If Not IsDBNull(.DsObservacao) Then
                sqlComando.Parameters("@Ds_Observacao").Value = .DsObservacao
            Else
                sqlComando.Parameters("@Ds_Observacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                sqlComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                sqlComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NmDescricao) Then
                sqlComando.Parameters("@Nm_Descricao").Value = .NmDescricao
            Else
                sqlComando.Parameters("@Nm_Descricao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NmGrupo) Then
                sqlComando.Parameters("@Nm_Grupo").Value = .NmGrupo
            Else
                sqlComando.Parameters("@Nm_Grupo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlSoma1) Then
                sqlComando.Parameters("@Vl_Soma1").Value = .VlSoma1
            Else
                sqlComando.Parameters("@Vl_Soma1").Value = Convert.DBNull
            End If
        End With
        ' Only execution is inside the Try. A failure while assigning parameters above, such as a
        ' misspelled parameter name, escapes unwrapped.
        Try
            sqlComando.ExecuteNonQuery()
        Catch exc As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same five parameters as _incluir. No key parameter is set here, so the update SQL
    ''' text alone decides which rows change.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef RelFinanceiro1BO As RelFinanceiro1BO) Implements IRelFinanceiro1DAL._alterar
        Dim sqlComando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With RelFinanceiro1BO
            If Not IsDBNull(.DsObservacao) Then
                sqlComando.Parameters("@Ds_Observacao").Value = .DsObservacao
            Else
                sqlComando.Parameters("@Ds_Observacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                sqlComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                sqlComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NmDescricao) Then
                sqlComando.Parameters("@Nm_Descricao").Value = .NmDescricao
            Else
                sqlComando.Parameters("@Nm_Descricao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NmGrupo) Then
                sqlComando.Parameters("@Nm_Grupo").Value = .NmGrupo
            Else
                sqlComando.Parameters("@Nm_Grupo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlSoma1) Then
                sqlComando.Parameters("@Vl_Soma1").Value = .VlSoma1
            Else
                sqlComando.Parameters("@Vl_Soma1").Value = Convert.DBNull
            End If
        End With
        Try
            sqlComando.ExecuteNonQuery()
        Catch exc As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Sub

    ''' <summary>
    ''' No parameters are bound, so the rows removed are fixed by the delete SQL text.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados) Implements IRelFinanceiro1DAL._excluir
        Dim sqlComando As DbCommand = _consultarComandoExcluir(BDados.Conexao)

        Try
            sqlComando.ExecuteNonQuery()
        Catch exc As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Sub
#End Region

#Region "Existe, ConsultarIdentificador e ObterNoCheckSum"
    ''' <summary>
    ''' ExecuteScalar reads the first column of the first row and yields Nothing when there are no
    ''' rows.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados) As Boolean Implements IRelFinanceiro1DAL._existe
        Dim SQL As String = RelFinanceiro1DALSQL._existeSQLSelect()

        Dim sqlComando As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

        Try
            Dim Resultado As String
            Resultado = CType(sqlComando.ExecuteScalar(), String)
            ' In VB, Nothing = String.Empty is True, so no row or an empty string gives False. Any
            ' other text, for example "1", gives True.
            If Not Resultado = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch exc As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function

    ''' <summary>
    ''' If the query returns no row, ExecuteScalar yields Nothing, and CType turns that into 0. A
    ''' non-numeric scalar makes CType throw InvalidCastException, which leaves through the general
    ''' Catch.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IRelFinanceiro1DAL._consultarIdentificador
        Dim SQL As String = RelFinanceiro1DALSQL._consultarSQLSelectIdentificador()

        Dim sqlComando As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

        Try
            Return CType(sqlComando.ExecuteScalar(), Integer)
        Catch exc As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function

    ''' <summary>
    ''' Maps a NULL scalar to 0. A scalar of 42 returns 42.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer Implements IRelFinanceiro1DAL._obterNoCheckSum
        Dim SQL As String = RelFinanceiro1DALSQL._obterNoAtualizacaoSQLSelect()

        Dim sqlComando As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

        Try
            ' The query runs once here for the DBNull test and again on the Return line for the
            ' value, so it makes two round trips to the server. When there are no rows the first
            ' call yields Nothing, which is not DBNull, so control reaches the CType and returns
            ' 0.
            If IsDBNull(sqlComando.ExecuteScalar) Then
                Return 0
            End If

            Return CType(sqlComando.ExecuteScalar(), Integer)
        Catch exc As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function
#End Region

#Region "Check-Sum"
    ''' <summary>
    ''' Runs the record-level checksum command built by _obterComandoCheckSumDeRegistroPAF. The SQL
    ''' text sets what that command writes, since no parameters are bound.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RelFinanceiro1BO As RelFinanceiro1BO) Implements IRelFinanceiro1DAL._atualizarCheckSumDeRegistroPAF
        Dim sqlComando As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With RelFinanceiro1BO
        End With
        Try
            sqlComando.ExecuteNonQuery()
        Catch exc As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update. Callers would pair it with
    ''' _validarCheckSumDeTabelaPAF, which reads a count back.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IRelFinanceiro1DAL._atualizarCheckSumDeTabelaPAF
        Dim sqlComando As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            sqlComando.ExecuteNonQuery()
        Catch exc As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0. For example, 0 gives True and
    ''' 3 gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IRelFinanceiro1DAL._validarCheckSumDeTabelaPAF
        Dim SQL As String = RelFinanceiro1DALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim sqlComando As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
        Dim Resultado As Boolean = False

        Try
            ' Under Option Strict Off, comparing the Object from ExecuteScalar with 0 is
            ' late-bound. A Nothing result, meaning no row, compares equal to 0 and so gives True.
            If sqlComando.ExecuteScalar = 0 Then
                Resultado = True
            End If
            Return Resultado
        Catch exc As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function

    ''' <summary>
    ''' Same rule as _validarCheckSumDeTabelaPAF: only a scalar of 0 from the record-level
    ''' validation SQL gives True. The record argument is not bound into the command.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RelFinanceiro1BO As RelFinanceiro1BO) As Boolean Implements IRelFinanceiro1DAL._validarCheckSumDeRegistroPAF
        Dim SQL As String = RelFinanceiro1DALSQL._selectValidarCheckSumDeRegistroPAFSQL

        Dim sqlComando As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
        Dim Resultado As Boolean = False
        With RelFinanceiro1BO
        End With
        Try
            If sqlComando.ExecuteScalar = 0 Then
                Resultado = True
            End If
            Return Resultado
        Catch exc As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(sqlComando, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function
#End Region

#Region "Comandos"
    ''' <summary>
    ''' Declares the insert parameters, giving each a name, SQL type, size and source column. The
    ''' names must match the strings _incluir uses with the Parameters indexer, or that lookup fails
    ''' at run time. The source-column argument only matters when the command is used by a data
    ''' adapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = RelFinanceiro1DALSQL._consultarSQLInsert()

        Dim sqlComando As New SqlCommand(SQL, CType(conexao, SqlConnection))
        ' VarChar with size 200 means longer strings are cut to 200 characters when sent.
        sqlComando.Parameters.Add("@Ds_Observacao", SqlDbType.VarChar, 200, "Ds_Observacao")
        sqlComando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        sqlComando.Parameters.Add("@Nm_Descricao", SqlDbType.VarChar, 200, "Nm_Descricao")
        sqlComando.Parameters.Add("@Nm_Grupo", SqlDbType.VarChar, 200, "Nm_Grupo")
        sqlComando.Parameters.Add("@Vl_Soma1", SqlDbType.Decimal, 15, "Vl_Soma1")
        Return sqlComando
    End Function

    ''' <summary>
    ''' Must declare the same parameter names as _consultarComandoIncluir, because _alterar fills
    ''' them with identical code.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = RelFinanceiro1DALSQL._consultarSQLUpdate()

        Dim sqlComando As New SqlCommand(SQL, CType(conexao, SqlConnection))
        sqlComando.Parameters.Add("@Ds_Observacao", SqlDbType.VarChar, 200, "Ds_Observacao")
        sqlComando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        sqlComando.Parameters.Add("@Nm_Descricao", SqlDbType.VarChar, 200, "Nm_Descricao")
        sqlComando.Parameters.Add("@Nm_Grupo", SqlDbType.VarChar, 200, "Nm_Grupo")
        sqlComando.Parameters.Add("@Vl_Soma1", SqlDbType.Decimal, 15, "Vl_Soma1")
        Return sqlComando
    End Function

    ''' <summary>
    ''' Returns a delete command with no parameters. _excluir runs it as built.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = RelFinanceiro1DALSQL._consultarSQLDelete()

        Dim sqlComando As New SqlCommand(SQL, CType(conexao, SqlConnection))
        Return sqlComando
    End Function

    ''' <summary>
    ''' Returns a parameterless command over the record-level checksum SQL, which
    ''' _atualizarCheckSumDeRegistroPAF executes.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = RelFinanceiro1DALSQL._selectUpDateCheckSumDeRegistroPAFSQL

        Dim sqlComando As New SqlCommand(SQL, CType(conexao, SqlConnection))
        Return sqlComando
    End Function

    ''' <summary>
    ''' Returns a parameterless command over the table-level checksum SQL, which
    ''' _atualizarCheckSumDeTabelaPAF executes.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = RelFinanceiro1DALSQL._selectUpDateCheckSumDeTabelaPAFSQL

        Dim sqlComando As New SqlCommand(SQL, CType(conexao, SqlConnection))
        Return sqlComando
    End Function
#End Region


End Class
