' Reads and writes e-mail parameter records in SQL Server, keyed by an integer user-person code.
' Each method takes its SQL text from ParametroEMailDALSQL and builds a command on BDados.Conexao.
' Query methods hand back open readers or scalar values. Write methods fill insert, update or
' delete commands made by the private builders at the end of the class. Every SqlException is
' rethrown as ExecuteSqlException, carrying the text from MergeSqlEParametro and keeping the
' original as the inner exception.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Comum.Interface

Public Class ParametroEMailDALSqlServer

    Implements IParametroEMailDAL

#Region "Métodos de Consulta"
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = Nothing) As System.Data.Common.DbDataReader Implements IParametroEMailDAL._consultar

        Dim SQLSelect As String = ParametroEMailDALSQL._consultarSQLSelect(CdPessoaUsuaria)
        Dim Comando As New System.Data.SqlClient.SqlCommand(SQLSelect, BDados.Conexao)

        If Not CdPessoaUsuaria = Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' The reader is returned still open on BDados.Conexao, so the caller must read it and
            ' close it.
            Return Comando.ExecuteReader
        Catch ex As SqlException
            ' The wrapped exception carries the command text and parameter values merged by
            ' MergeSqlEParametro, with the original SqlException kept as the inner exception.
            Throw New ExecuteSqlException(MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IParametroEMailDAL._obter

        Dim SQLSelect As String = ParametroEMailDALSQL._obterSQLSelect(CdPessoaUsuaria)
        Dim Comando As New System.Data.SqlClient.SqlCommand(SQLSelect, BDados.Conexao)

        If Not CdPessoaUsuaria = Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            Return Comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region "Métodos de Manipulação"

    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroEMailBO As ParametroEMailBO) Implements IParametroEMailDAL._incluir

        ' The builder has already declared both parameters, so Item lookups here fail only if a
        ' builder and this method disagree on a name.
        Dim Comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With ParametroEMailBO
            ' Comparing an Integer to Nothing tests for 0, so a code of 0 is written as a database
            ' NULL rather than as 0.
            If Not .CdPessoaUsuaria = Nothing Then
                Comando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' A missing e-mail is stored as an empty string, not as NULL.
            If Not .DsEmailEnvioNfe Is Nothing Then
                Comando.Parameters.Item("@Ds_EmailEnvioNfe").Value = .DsEmailEnvioNfe
            Else
                Comando.Parameters.Item("@Ds_EmailEnvioNfe").Value = String.Empty
            End If
        End With
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroEMailBO As ParametroEMailBO) Implements IParametroEMailDAL._alterar

        Dim Comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With ParametroEMailBO
            If Not .CdPessoaUsuaria = Nothing Then
                Comando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not .DsEmailEnvioNfe Is Nothing Then
                Comando.Parameters.Item("@Ds_EmailEnvioNfe").Value = .DsEmailEnvioNfe
            Else
                Comando.Parameters.Item("@Ds_EmailEnvioNfe").Value = String.Empty
            End If
        End With

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) Implements IParametroEMailDAL._excluir

        Dim Comando As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria)

        ' Unlike insert and update, the key is set even when it is 0, so a delete for code 0 sends
        ' the value 0 rather than NULL.
        Comando.Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "Métodos Auxiliares"

    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IParametroEMailDAL._existe

        Dim SQLSelect As String = ParametroEMailDALSQL._existeSQLSelect(CdPessoaUsuaria)
        Dim Comando As New System.Data.SqlClient.SqlCommand(SQLSelect, BDados.Conexao)
        Dim TmpCdPessoaUsuaria As String
        If Not CdPessoaUsuaria = Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' ExecuteScalar returns an Object that is converted to String here. When no row
            ' matches, it returns Nothing, and VB treats Nothing as equal to String.Empty, so the
            ' method returns False. A scalar of 7 becomes "7" and the method returns True.
            TmpCdPessoaUsuaria = Comando.ExecuteScalar
            If Not TmpCdPessoaUsuaria = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IParametroEMailDAL._consultarIdentificador

        Dim SQLSelect As String = ParametroEMailDALSQL._consultarSQLSelectIdentificador()
        Dim Comando As New System.Data.SqlClient.SqlCommand(SQLSelect, BDados.Conexao)

        Try
            ' If the query yields no row, ExecuteScalar returns Nothing and CInt turns it into 0.
            Return CInt(Comando.ExecuteScalar)

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Integer Implements IParametroEMailDAL._obterNoCheckSum

        Dim SQLSelect As String = ParametroEMailDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria)
        Dim Comando As New System.Data.SqlClient.SqlCommand(SQLSelect, BDados.Conexao)

        If Not CdPessoaUsuaria = Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' A DBNull scalar returns Nothing, which is 0 for an Integer. Otherwise ExecuteScalar
            ' runs a second time, and that second result is converted to Integer.
            If IsDBNull(Comando.ExecuteScalar) Then
                Return Nothing
            Else
                Return Comando.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


#End Region

#Region "Métodos Privados Complementares"

    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim _Comando As String = ParametroEMailDALSQL._consultarSQLInsert()
        Dim Comando As New SqlCommand(_Comando, conexao)
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' The declared VarChar size of 50 bounds the e-mail text sent with this parameter.
        Comando.Parameters.Add("@Ds_EmailEnvioNfe", SqlDbType.VarChar, 50, "Ds_EmailEnvioNfe")

        Return Comando
    End Function
    ''' <summary>
    ''' Declares the same two parameters as the insert builder, which _alterar fills by name.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim _Comando As String = ParametroEMailDALSQL._consultarSQLUpdate()
        Dim Comando As New SqlCommand(_Comando, conexao)
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Ds_EmailEnvioNfe", SqlDbType.VarChar, 50, "Ds_EmailEnvioNfe")

        Return Comando
    End Function

    ''' <summary>
    ''' Declares only the key parameter and leaves its value unset; _excluir assigns it before
    ''' running the delete.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer) As DbCommand
        Dim _Comando As String = ParametroEMailDALSQL._consultarSQLDelete()
        Dim Comando As New SqlCommand(_Comando, conexao)
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return Comando
    End Function

#End Region

End Class
