' Saves, updates, deletes and reads records of invalidated note-number ranges (start and end
' numbering, protocol, series, company, note type) in a Firebird database, behind the
' INFCEInutilizada interface. The helpers in the Auxiliar region wrap SQL text from
' NFCEInutilizadaDALSQLFirebird in a command and declare its parameters. The interface methods
' then fill those parameters from a NotaSaidaInutilizadaIntegracaoVO or from a code, and execute.
' Writes run inside the FbTransaction the caller passes, so committing or rolling back stays with
' the caller, while the query runs without a transaction. Firebird errors come back as
' ExecuteSqlException, carrying the SQL merged with its parameter values.
Imports System.Data.SqlClient
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.Comum.Conversor

Public Class NFCEInutilizadaDALFirebird
    Implements INFCEInutilizada

#Region "Auxiliar"

    ''' <summary>
    ''' Declares one parameter per column and leaves every value unset. _incluir later looks each
    ''' parameter up by these exact names, so renaming one here means changing _incluir and the
    ''' insert SQL text as well.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef Conexao As FbConnection) As FbCommand

        Dim strSQL As String = NFCEInutilizadaDALSQLFirebird._consultarSQLInsert
        Dim Comando As New FbCommand(strSQL, Conexao)
        With Comando
            .Parameters.Add("@CODINUTILIZACAO", SqlDbType.Int, 10, "CODINUTILIZACAO'")
            .Parameters.Add("@DATA", SqlDbType.DateTime, 15, "DATA")
            .Parameters.Add("@NUMERACAO_INI", SqlDbType.Int, 10, "NUMERACAO_INI")
            .Parameters.Add("@NUMERACAO_FIM", SqlDbType.Int, 10, "NUMERACAO_FIM")
            .Parameters.Add("@PROTOCOLO", SqlDbType.VarChar, 30, "PROTOCOLO")
            .Parameters.Add("@SERIE", SqlDbType.Char, 3, "SERIE")
            .Parameters.Add("@CODEMPRESA", SqlDbType.Int, 10, "CODEMPRESA")
            .Parameters.Add("@DTCADASTRO", SqlDbType.DateTime, 15, "DTCADASTRO")
            .Parameters.Add("@TIPONF", SqlDbType.VarChar, 10, "TIPONF")
        End With
        Return Comando
    End Function

    ''' <summary>
    ''' Declares the same nine parameters as the insert command, but against the update SQL. Which
    ''' of them serve as the key in the WHERE clause is decided by that SQL text, not here.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef Conexao As FbConnection) As FbCommand

        Dim strSQL As String = NFCEInutilizadaDALSQLFirebird._consultarSQLUpdate
        Dim Comando As New FbCommand(strSQL, Conexao)
        With Comando
            .Parameters.Add("@CODINUTILIZACAO", SqlDbType.Int, 10, "CODINUTILIZACAO'")
            .Parameters.Add("@DATA", SqlDbType.DateTime, 15, "DATA")
            .Parameters.Add("@NUMERACAO_INI", SqlDbType.Int, 10, "NUMERACAO_INI")
            .Parameters.Add("@NUMERACAO_FIM", SqlDbType.Int, 10, "NUMERACAO_FIM")
            .Parameters.Add("@PROTOCOLO", SqlDbType.VarChar, 30, "PROTOCOLO")
            .Parameters.Add("@SERIE", SqlDbType.Char, 3, "SERIE")
            .Parameters.Add("@CODEMPRESA", SqlDbType.Int, 10, "CODEMPRESA")
            .Parameters.Add("@DTCADASTRO", SqlDbType.DateTime, 15, "DTCADASTRO")
            .Parameters.Add("@TIPONF", SqlDbType.VarChar, 10, "TIPONF")
        End With
        Return Comando
    End Function

    ''' <summary>
    ''' Only the code parameter is declared. The CODInutilizacao argument is not read here; _excluir
    ''' assigns the value after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef Conexao As FbConnection, ByRef CODInutilizacao As Integer) As FbCommand

        Dim strSQL As String = NFCEInutilizadaDALSQLFirebird._consultarSQLDelete
        Dim Comando As New FbCommand(strSQL, Conexao)
        With Comando
            .Parameters.Add("@CODINUTILIZACAO", SqlDbType.Int, 10, "CODINUTILIZACAO")
        End With
        Return Comando
    End Function

#End Region

    ''' <summary>
    ''' Returns an open reader that the caller must read and close, and the command gets no
    ''' transaction. The SQL text depends on the code passed in.
    ''' </summary>
    Private Function _consultar(ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection, ByRef CODInutilizacao As Integer) As FirebirdSql.Data.FirebirdClient.FbDataReader _
        Implements Valor.INFCEInutilizada._consultar
        Dim strSQL As String = NFCEInutilizadaDALSQLFirebird._consultarSQL(CODInutilizacao)
        Dim Command As New FbCommand(strSQL, Conexao)
        With Command
            ' For an Integer, comparing with Nothing means comparing with zero. A code of 0 binds
            ' no parameter, so the text from _consultarSQL(0) has to run without @CODINUTILIZACAO,
            ' while a code of 15 binds @CODINUTILIZACAO = 15.
            If CODInutilizacao <> Nothing Then
                .Parameters.Add("@CODINUTILIZACAO", SqlDbType.Int)
                .Parameters("@CODINUTILIZACAO").Value = CODInutilizacao

            End If
        End With
        Try
            Return Command.ExecuteReader
        Catch ex As FbException
            ' Wraps the driver error with the SQL text and the parameter values merged into its
            ' message, keeping the original exception as the inner one, so the failing statement
            ' can be seen.
            Throw New Valor.ExecuteSqlException(ParaString.MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _incluir(ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection, ByRef FbTransacao As FirebirdSql.Data.FirebirdClient.FbTransaction,
        ByRef NotaSaidaInutilizadaIntegracaoVO As Valor.Comum.NotaSaidaInutilizadaIntegracaoVO) Implements Valor.INFCEInutilizada._incluir


        Dim Comando As FbCommand = _consultarComandoIncluir(Conexao)
        With NotaSaidaInutilizadaIntegracaoVO

            ' A field holding its type's default is sent as DBNull: 0 for the integer fields, the
            ' default date for DATA and DTCADASTRO, and an empty string for the text fields. A
            ' Nothing string compares equal to an empty one in Visual Basic, so it is also sent as
            ' NULL. For example, NUMERACAO_INI = 0 is stored as NULL, not 0.
            If .CODINUTILIZACAO <> Nothing Then Comando.Parameters("@CODINUTILIZACAO").Value = .CODINUTILIZACAO Else Comando.Parameters("@CODINUTILIZACAO").Value = DBNull.Value
            If .DATA <> Nothing Then Comando.Parameters("@DATA").Value = .DATA Else Comando.Parameters("@DATA").Value = DBNull.Value
            If .NUMERACAO_INI <> Nothing Then Comando.Parameters("@NUMERACAO_INI").Value = .NUMERACAO_INI Else Comando.Parameters("@NUMERACAO_INI").Value = DBNull.Value
            If .NUMERACAO_FIM <> Nothing Then Comando.Parameters("@NUMERACAO_FIM").Value = .NUMERACAO_FIM Else Comando.Parameters("@NUMERACAO_FIM").Value = DBNull.Value
            If .PROTOCOLO <> String.Empty Then Comando.Parameters("@PROTOCOLO").Value = .PROTOCOLO Else Comando.Parameters("@PROTOCOLO").Value = DBNull.Value
            If .SERIE <> String.Empty Then Comando.Parameters("@SERIE").Value = .SERIE Else Comando.Parameters("@SERIE").Value = DBNull.Value
            If .CODEMPRESA <> Nothing Then Comando.Parameters("@CODEMPRESA").Value = .CODEMPRESA Else Comando.Parameters("@CODEMPRESA").Value = DBNull.Value
            If .DTCADASTRO <> Nothing Then Comando.Parameters("@DTCADASTRO").Value = .DTCADASTRO Else Comando.Parameters("@DTCADASTRO").Value = DBNull.Value
            If .TIPONF <> String.Empty Then Comando.Parameters("@TIPONF").Value = .TIPONF Else Comando.Parameters("@TIPONF").Value = DBNull.Value
        End With

        Try
            ' The insert joins the caller's transaction. Nothing here commits, so the row is only
            ' kept once the caller commits, and it disappears if the caller rolls back.
            Comando.Transaction = FbTransacao
            Comando.ExecuteNonQuery()
        Catch ex As FirebirdSql.Data.FirebirdClient.FbException
            Throw New Valor.ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _alterar(ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection, ByRef FbTransacao As FirebirdSql.Data.FirebirdClient.FbTransaction,
        ByRef NotaSaidaInutilizadaIntegracaoVO As Valor.Comum.NotaSaidaInutilizadaIntegracaoVO) Implements Valor.INFCEInutilizada._alterar

        Dim Comando As FbCommand = _consultarComandoAtualizar(Conexao)
        With NotaSaidaInutilizadaIntegracaoVO
            ' Uses the same default-to-DBNull mapping as _incluir. An update therefore sends NULL
            ' wherever the record holds 0, the default date or an empty string, rather than
            ' skipping those columns.
            If .CODINUTILIZACAO <> Nothing Then Comando.Parameters("@CODINUTILIZACAO").Value = .CODINUTILIZACAO Else Comando.Parameters("@CODINUTILIZACAO").Value = DBNull.Value
            If .DATA <> Nothing Then Comando.Parameters("@DATA").Value = .DATA Else Comando.Parameters("@DATA").Value = DBNull.Value
            If .NUMERACAO_INI <> Nothing Then Comando.Parameters("@NUMERACAO_INI").Value = .NUMERACAO_INI Else Comando.Parameters("@NUMERACAO_INI").Value = DBNull.Value
            If .NUMERACAO_FIM <> Nothing Then Comando.Parameters("@NUMERACAO_FIM").Value = .NUMERACAO_FIM Else Comando.Parameters("@NUMERACAO_FIM").Value = DBNull.Value
            If .PROTOCOLO <> String.Empty Then Comando.Parameters("@PROTOCOLO").Value = .PROTOCOLO Else Comando.Parameters("@PROTOCOLO").Value = DBNull.Value
            If .SERIE <> String.Empty Then Comando.Parameters("@SERIE").Value = .SERIE Else Comando.Parameters("@SERIE").Value = DBNull.Value
            If .CODEMPRESA <> Nothing Then Comando.Parameters("@CODEMPRESA").Value = .CODEMPRESA Else Comando.Parameters("@CODEMPRESA").Value = DBNull.Value
            If .DTCADASTRO <> Nothing Then Comando.Parameters("@DTCADASTRO").Value = .DTCADASTRO Else Comando.Parameters("@DTCADASTRO").Value = DBNull.Value
            If .TIPONF <> String.Empty Then Comando.Parameters("@TIPONF").Value = .TIPONF Else Comando.Parameters("@TIPONF").Value = DBNull.Value
        End With

        Try
            Comando.Transaction = FbTransacao
            Comando.ExecuteNonQuery()
        Catch ex As FirebirdSql.Data.FirebirdClient.FbException
            Throw New Valor.ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _excluir(ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection, ByRef FbTransacao As FirebirdSql.Data.FirebirdClient.FbTransaction,
        ByRef CODInutilizacao As Integer) Implements Valor.INFCEInutilizada._excluir


        ' Binds the given code and deletes inside the caller's transaction. The affected-row count
        ' from ExecuteNonQuery is not checked, so a code matching no row raises no error here.
        Dim Comando As FbCommand = _consultarComandoExcluir(Conexao, CODInutilizacao)
        Comando.Parameters("@CODINUTILIZACAO").Value = CODInutilizacao
        Try
            Comando.Transaction = FbTransacao
            Comando.ExecuteNonQuery()
        Catch ex As FirebirdSql.Data.FirebirdClient.FbException
            Throw New Valor.ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
