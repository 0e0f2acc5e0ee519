' Reads and writes SistemaTerceiro rows in SQL Server for ISistemaTerceiroDAL, running SQL text
' from SistemaTerceiroDALSQL on the connection of the BancoDeDados argument. Query methods bind a
' parameter only when its argument differs from the value meaning "no filter". For identifiers
' that value is -1 or 0 depending on the method, and for text it is a blank string, so the text
' builder has to apply the same tests. Insert and update take fully declared commands from the
' private builders and fill them from SistemaTerceiroBO. SqlExceptions become ExecuteSqlException
' with the command details, and readers are returned open.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient
Imports System.Data.Common


Public Class SistemaTerceiroDALSqlServer
    Implements ISistemaTerceiroDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal DsChaveSistemaTerceiro As String = "", Optional ByVal IdSistemaTerceiro As Int32 = -1, Optional ByVal NmSistemaTerceiro As String = "") As Data.Common.DbDataReader Implements ISistemaTerceiroDAL._consultar
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim dr As SqlDataReader

        SQL = SistemaTerceiroDALSQL._consultarSQLSelect(DsChaveSistemaTerceiro, IdSistemaTerceiro, NmSistemaTerceiro)
        cmd = New SqlCommand(SQL, BDados.Conexao)

        If DsChaveSistemaTerceiro.Trim <> "" Then
            With cmd
                ' No size is given, so the length sent follows the length of the value.
                .Parameters.Add("@DsChaveSistemaTerceiro", SqlDbType.VarChar)
                .Parameters("@DsChaveSistemaTerceiro").Value = DsChaveSistemaTerceiro
            End With
        End If

        If IdSistemaTerceiro <> -1 Then
            With cmd
                .Parameters.Add("@IdSistemaTerceiro", SqlDbType.Int)
                .Parameters("@IdSistemaTerceiro").Value = IdSistemaTerceiro
            End With
        End If

        If NmSistemaTerceiro.Trim <> "" Then
            With cmd
                .Parameters.Add("@NmSistemaTerceiro", SqlDbType.VarChar)
                .Parameters("@NmSistemaTerceiro").Value = NmSistemaTerceiro
            End With
        End If

        Try
            dr = cmd.ExecuteReader
            Return dr
        Catch e2 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e2), e2)
        Catch e3 As Exception
            Throw e3
        End Try
    End Function

    ''' <summary>
    ''' Reads one identifier, using -1 as the value that leaves the parameter out, to match
    ''' _consultar; 0 is bound and searched for. The reader is returned open for the caller to
    ''' close.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef IdSistemaTerceiro As Integer) As Data.Common.DbDataReader Implements ISistemaTerceiroDAL._obter
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim dr As SqlDataReader

        SQL = SistemaTerceiroDALSQL._obterSQLSelect(IdSistemaTerceiro)
        cmd = New SqlCommand(SQL, BDados.Conexao)

        If IdSistemaTerceiro <> -1 Then
            With cmd
                .Parameters.Add("@IdSistemaTerceiro", SqlDbType.Int)
                .Parameters("@IdSistemaTerceiro").Value = IdSistemaTerceiro
            End With
        End If

        Try
            dr = cmd.ExecuteReader
            Return dr
        Catch e2 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e2), e2)
        Catch e3 As Exception
            Throw e3
        End Try
    End Function

    ''' <summary>
    ''' Fills the command from _consultarComandoIncluir. A key or name that is Nothing is sent as an
    ''' empty string, and a zero identifier is sent as NULL. DsSenhaCripto is tested with IsDBNull
    ''' instead, so only a DBNull value becomes NULL and any other value, an empty string included,
    ''' is sent as it is.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef SistemaTerceiroBO As SistemaTerceiroBO) Implements ISistemaTerceiroDAL._incluir
        Dim cmd As DbCommand

        cmd = _consultarComandoIncluir(BDados.Conexao)

        With SistemaTerceiroBO
            If Not .DsChaveSistemaTerceiro Is Nothing Then
                cmd.Parameters("@DsChaveSistemaTerceiro").Value = .DsChaveSistemaTerceiro
            Else
                cmd.Parameters("@DsChaveSistemaTerceiro").Value = String.Empty
            End If
            If Not IsDBNull(.DsSenhaCripto) Then
                cmd.Parameters("@DsSenhaCripto").Value = .DsSenhaCripto
            Else
                cmd.Parameters("@DsSenhaCripto").Value = Convert.DBNull
            End If
            If .IdSistemaTerceiro <> 0 Then
                cmd.Parameters("@IdSistemaTerceiro").Value = .IdSistemaTerceiro
            Else
                cmd.Parameters("@IdSistemaTerceiro").Value = Convert.DBNull
            End If
            If Not .NmSistemaTerceiro Is Nothing Then
                cmd.Parameters("@NmSistemaTerceiro").Value = .NmSistemaTerceiro
            Else
                cmd.Parameters("@NmSistemaTerceiro").Value = String.Empty
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch e2 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e2), e2)
        Catch e3 As Exception
            Throw e3
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same value rules as _incluir to the update command. Here a zero identifier goes
    ''' in as NULL, whereas the reading methods _consultar and _obter treat -1 as the absent value.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef SistemaTerceiroBO As SistemaTerceiroBO) Implements ISistemaTerceiroDAL._alterar
        Dim cmd As DbCommand

        cmd = _consultarComandoAtualizar(BDados.Conexao)

        With SistemaTerceiroBO
            If Not .DsChaveSistemaTerceiro Is Nothing Then
                cmd.Parameters("@DsChaveSistemaTerceiro").Value = .DsChaveSistemaTerceiro
            Else
                cmd.Parameters("@DsChaveSistemaTerceiro").Value = String.Empty
            End If
            If Not IsDBNull(.DsSenhaCripto) Then
                cmd.Parameters("@DsSenhaCripto").Value = .DsSenhaCripto
            Else
                cmd.Parameters("@DsSenhaCripto").Value = Convert.DBNull
            End If
            If .IdSistemaTerceiro <> 0 Then
                cmd.Parameters("@IdSistemaTerceiro").Value = .IdSistemaTerceiro
            Else
                cmd.Parameters("@IdSistemaTerceiro").Value = Convert.DBNull
            End If
            If Not .NmSistemaTerceiro Is Nothing Then
                cmd.Parameters("@NmSistemaTerceiro").Value = .NmSistemaTerceiro
            Else
                cmd.Parameters("@NmSistemaTerceiro").Value = String.Empty
            End If
        End With

        ' The affected row count is not read, so an update that matches no row still returns
        ' normally.
        Try
            cmd.ExecuteNonQuery()
        Catch e2 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e2), e2)
        Catch e3 As Exception
            Throw e3
        End Try
    End Sub

    ''' <summary>
    ''' Assigns the identifier after _consultarComandoExcluir declares the parameter. No sentinel
    ''' test is made, so both -1 and 0 are sent as they are.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdSistemaTerceiro As Integer) Implements ISistemaTerceiroDAL._excluir
        Dim cmd As DbCommand

        cmd = _consultarComandoExcluir(BDados.Conexao, IdSistemaTerceiro)
        cmd.Parameters("@IdSistemaTerceiro").Value = IdSistemaTerceiro

        Try
            cmd.ExecuteNonQuery()
        Catch e2 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e2), e2)
        Catch e3 As Exception
            Throw e3
        End Try
    End Sub

    ''' <summary>
    ''' Here the absent-value sentinel is 0 rather than -1. The scalar becomes a String: with no row
    ''' it is Nothing, which Visual Basic treats as equal to an empty string, giving False; a value
    ''' such as 12 becomes "12" and gives True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef IdSistemaTerceiro As Integer) As Boolean Implements ISistemaTerceiroDAL._existe
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim resultado As String

        SQL = SistemaTerceiroDALSQL._existeSQLSelect(IdSistemaTerceiro)
        cmd = New SqlCommand(SQL, BDados.Conexao)

        If IdSistemaTerceiro <> 0 Then
            With cmd
                .Parameters.Add("@IdSistemaTerceiro", SqlDbType.Int)
                .Parameters("@IdSistemaTerceiro").Value = IdSistemaTerceiro
            End With
        End If

        Try
            resultado = cmd.ExecuteScalar
            If resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch e2 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e2), e2)
        Catch e3 As Exception
            Throw e3
        End Try
    End Function

    ''' <summary>
    ''' Returns the lone value of _consultarSQLSelectIdentificador, converted implicitly from Object
    ''' to Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ISistemaTerceiroDAL._consultarIdentificador
        Dim SQL As String
        Dim cmd As SqlCommand

        SQL = SistemaTerceiroDALSQL._consultarSQLSelectIdentificador
        cmd = New SqlCommand(SQL, BDados.Conexao)

        Try
            Return cmd.ExecuteScalar
        Catch e2 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e2), e2)
        Catch e3 As Exception
            Throw e3
        End Try
    End Function

    ''' <summary>
    ''' Returns the first value of the checksum query as an Integer, mapping NULL to 0; as in
    ''' _existe, 0 is the identifier value that leaves the parameter out.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdSistemaTerceiro As Integer) As Integer Implements ISistemaTerceiroDAL._obterNoCheckSum
        Dim SQL As String
        Dim cmd As SqlCommand

        SQL = SistemaTerceiroDALSQL._obterNoCheckSumSQLSelect(IdSistemaTerceiro)
        cmd = New SqlCommand(SQL, BDados.Conexao)

        If IdSistemaTerceiro <> 0 Then
            With cmd
                .Parameters.Add("@IdSistemaTerceiro", SqlDbType.Int)
                .Parameters("@IdSistemaTerceiro").Value = IdSistemaTerceiro
            End With
        End If

        Try
            ' The command runs once for the NULL test and a second time for the value. With no
            ' row, both runs give Nothing, which is not DBNull and converts to 0, so a missing row
            ' and a NULL both return 0.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return cmd.ExecuteScalar
            End If
        Catch e2 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e2), e2)
        Catch e3 As Exception
            Throw e3
        End Try
    End Function

    ''' <summary>
    ''' Declares all four insert parameters without values, each mapped to its source column by the
    ''' last argument, so _incluir must set every one before executing.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String
        Dim cmd As SqlCommand

        SQL = SistemaTerceiroDALSQL._consultarSQLInsert
        cmd = New SqlCommand(SQL, conexao)
        ' The VarChar sizes cap what is sent: 32 characters for the key, 100 for DsSenhaCripto and
        ' 30 for the name, so a 40-character key reaches the server as its first 32 characters.
        cmd.Parameters.Add("@DsChaveSistemaTerceiro", SqlDbType.VarChar, 32, "DsChaveSistemaTerceiro")
        cmd.Parameters.Add("@DsSenhaCripto", SqlDbType.VarChar, 100, "DsSenhaCripto")
        cmd.Parameters.Add("@IdSistemaTerceiro", SqlDbType.Int, 10, "IdSistemaTerceiro")
        cmd.Parameters.Add("@NmSistemaTerceiro", SqlDbType.VarChar, 30, "NmSistemaTerceiro")
        Return cmd
    End Function

    ''' <summary>
    ''' Mirrors the insert builder's parameters and sizes so that _alterar can fill it with the same
    ''' code as _incluir; a change has to be made to both lists.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String
        Dim cmd As SqlCommand

        SQL = SistemaTerceiroDALSQL._consultarSQLUpdate
        cmd = New SqlCommand(SQL, conexao)
        cmd.Parameters.Add("@DsChaveSistemaTerceiro", SqlDbType.VarChar, 32, "DsChaveSistemaTerceiro")
        cmd.Parameters.Add("@DsSenhaCripto", SqlDbType.VarChar, 100, "DsSenhaCripto")
        cmd.Parameters.Add("@IdSistemaTerceiro", SqlDbType.Int, 10, "IdSistemaTerceiro")
        cmd.Parameters.Add("@NmSistemaTerceiro", SqlDbType.VarChar, 30, "NmSistemaTerceiro")
        Return cmd
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef IdSistemaTerceiro As Integer) As DbCommand
        Dim SQL As String
        Dim cmd As SqlCommand

        SQL = SistemaTerceiroDALSQL._consultarSQLDelete
        cmd = New SqlCommand(SQL, conexao)
        cmd.Parameters.Add("@IdSistemaTerceiro", SqlDbType.Int, 10, "IdSistemaTerceiro")
        Return cmd
    End Function

End Class
