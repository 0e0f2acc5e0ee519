' Writes and reads rows of payment code, description and amount that are keyed by a reduction
' code, in a Firebird database behind the IReducaoZPgtos interface. Helpers in the Auxiliar region
' wrap SQL text from ReducaoZPgtosDALSQLFirebird in commands with declared parameters. _incluir
' and _alterar fill those parameters from a ReducaoZPgtosIntegracaoVO, and _excluir from a
' reduction code. Writes run in the caller's FbTransaction and dispose their command in a Finally
' block. Firebird errors are rethrown as ExecuteSqlException, which holds the merged SQL and
' parameters.
Imports System.Data.SqlClient
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.Comum.Conversor

Public Class ReducaoZPgtosDALFirebird
    Implements IReducaoZPgtos

#Region "Auxiliar"

    ''' <summary>
    ''' Parameter names must match the ones _incluir assigns by name. Values stay unset until then.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef Conexao As FbConnection) As FbCommand

        Dim strSQL As String = ReducaoZPgtosDALSQLFirebird._consultarSQLInsert
        Dim Comando As New FbCommand(strSQL, Conexao)
        With Comando
            .Parameters.Add("@CODREDUCAO", FbDbType.Integer, 10, "CODREDUCAO")
            .Parameters.Add("@CODPGTOS", FbDbType.Integer, 10, "CODPGTOS")
            .Parameters.Add("@DESCRICAO", FbDbType.VarChar, 30, "DESCRICAO")
            .Parameters.Add("@VALOR", FbDbType.Decimal, 15, "VALOR")
        End With
        Return Comando
    End Function

    ''' <summary>
    ''' Declares the same four parameters as the insert command. Which of them act as keys is
    ''' decided by the update SQL text.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef Conexao As FbConnection) As FbCommand

        Dim strSQL As String = ReducaoZPgtosDALSQLFirebird._consultarSQLUpdate
        Dim Comando As New FbCommand(strSQL, Conexao)
        With Comando
            .Parameters.Add("@CODREDUCAO", FbDbType.Integer, 10, "CODREDUCAO")
            .Parameters.Add("@CODPGTOS", FbDbType.Integer, 10, "CODPGTOS")
            .Parameters.Add("@DESCRICAO", FbDbType.VarChar, 30, "DESCRICAO")
            .Parameters.Add("@VALOR", FbDbType.Decimal, 15, "VALOR")
        End With
        Return Comando
    End Function

    Private Function _consultarComandoExcluir(ByRef Conexao As FbConnection, ByRef CodReducao As Integer) As FbCommand

        Dim strSQL As String = ReducaoZPgtosDALSQLFirebird._consultarSQLDelete
        Dim Comando As New FbCommand(strSQL, Conexao)
        With Comando
            .Parameters.Add("@CODREDUCAO", SqlDbType.Int, 10, "CODREDUCAO")
        End With
        Return Comando
    End Function

#End Region

    ''' <summary>
    ''' Returns an open reader that the caller must close. The SQL text comes from
    ''' ReducaoZPgtosDALSQLFirebird._consultarSQL, and the command has no transaction assigned.
    ''' </summary>
    Private Function _consultar(ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection, ByRef CodReducao As Integer) As FirebirdSql.Data.FirebirdClient.FbDataReader _
        Implements Valor.IReducaoZPgtos._consultar
        Dim strSQL As String = ReducaoZPgtosDALSQLFirebird._consultarSQL(CodReducao)
        Dim Command As New FbCommand(strSQL, Conexao)
        With Command
            ' A reduction code of 0 equals Nothing for an Integer, so no parameter is bound and
            ' the text from _consultarSQL(0) has to stand on its own. A code of 7 binds
            ' @CodReducao = 7.
            If CodReducao <> Nothing Then
                .Parameters.Add("@CodReducao", SqlDbType.Int)
                .Parameters("@CodReducao").Value = CodReducao

            End If
        End With
        Try
            Return Command.ExecuteReader
        Catch ex As FbException
            Throw New Valor.ExecuteSqlException(ParaString.MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _incluir(ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection, ByRef FbTransacao As FirebirdSql.Data.FirebirdClient.FbTransaction,
        ByRef ReducaoZPgtosIntegracaoVO As Valor.Comum.ReducaoZPgtosIntegracaoVO) Implements Valor.IReducaoZPgtos._incluir


        Dim Comando As FbCommand = _consultarComandoIncluir(Conexao)
        With ReducaoZPgtosIntegracaoVO

            ' Defaults are sent as DBNull: 0 for the two codes, an empty or Nothing string for
            ' Descricao, and Valor equal to its type's default. A payment whose amount is zero is
            ' therefore stored as NULL rather than 0.
            If .CodReducao <> Nothing Then Comando.Parameters("@CODREDUCAO").Value = .CodReducao Else Comando.Parameters("@CODREDUCAO").Value = DBNull.Value
            If .CodPgtos <> Nothing Then Comando.Parameters("@CODPGTOS").Value = .CodPgtos Else Comando.Parameters("@CODPGTOS").Value = DBNull.Value
            If .Descricao <> String.Empty Then Comando.Parameters("@DESCRICAO").Value = .Descricao Else Comando.Parameters("@DESCRICAO").Value = DBNull.Value
            If .Valor <> Nothing Then Comando.Parameters("@VALOR").Value = .Valor Else Comando.Parameters("@VALOR").Value = DBNull.Value
        End With

        Try
            ' The insert joins the caller's transaction, so commit or rollback stays with the
            ' caller.
            Comando.Transaction = FbTransacao
            Comando.ExecuteNonQuery()
        Catch ex As FirebirdSql.Data.FirebirdClient.FbException
            Throw New Valor.ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally
            ' Disposing in Finally releases the command on both the success path and the rethrow
            ' path. The connection and transaction are left open for the caller to finish.
            Comando.Dispose()
        End Try
    End Sub

    Private Sub _alterar(ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection, ByRef FbTransacao As FirebirdSql.Data.FirebirdClient.FbTransaction,
        ByRef ReducaoZPgtosIntegracaoVO As Valor.Comum.ReducaoZPgtosIntegracaoVO) Implements Valor.IReducaoZPgtos._alterar

        Dim Comando As FbCommand = _consultarComandoAtualizar(Conexao)
        With ReducaoZPgtosIntegracaoVO
            ' Same mapping as _incluir: codes of 0, an empty Descricao and a default Valor are all
            ' sent as NULL in the update.
            If .CodReducao <> Nothing Then Comando.Parameters("@CODREDUCAO").Value = .CodReducao Else Comando.Parameters("@CODREDUCAO").Value = DBNull.Value
            If .CodPgtos <> Nothing Then Comando.Parameters("@CODPGTOS").Value = .CodPgtos Else Comando.Parameters("@CODPGTOS").Value = DBNull.Value
            If .Descricao <> String.Empty Then Comando.Parameters("@DESCRICAO").Value = .Descricao Else Comando.Parameters("@DESCRICAO").Value = DBNull.Value
            If .Valor <> Nothing Then Comando.Parameters("@VALOR").Value = .Valor Else Comando.Parameters("@VALOR").Value = DBNull.Value
        End With

        Try
            Comando.Transaction = FbTransacao
            Comando.ExecuteNonQuery()
        Catch ex As FirebirdSql.Data.FirebirdClient.FbException
            Throw New Valor.ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally
            Comando.Dispose()
        End Try
    End Sub

    Private Sub _excluir(ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection, ByRef FbTransacao As FirebirdSql.Data.FirebirdClient.FbTransaction,
        ByRef CodReducao As Integer) Implements Valor.IReducaoZPgtos._excluir


        ' The value is assigned after the builder returns, because the builder only declares the
        ' parameter. The delete then runs in the caller's transaction without checking how many
        ' rows it removed.
        Dim Comando As FbCommand = _consultarComandoExcluir(Conexao, CodReducao)
        Comando.Parameters("@CodReducao").Value = CodReducao
        Try
            Comando.Transaction = FbTransacao
            Comando.ExecuteNonQuery()
        Catch ex As FirebirdSql.Data.FirebirdClient.FbException
            Throw New Valor.ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally
            Comando.Dispose()
        End Try
    End Sub

End Class
