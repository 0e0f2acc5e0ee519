' Reads, inserts, updates and deletes remittance integration records in a Firebird database
' through the IRemessa interface. Each operation takes its SQL text from RemessaDALSQLFirebird,
' builds an FbCommand on the caller's connection and binds parameters by name. The write
' operations run inside the transaction the caller passes in, so opening the connection and
' committing or rolling back stay with the caller. Firebird errors are rethrown as
' ExecuteSqlException, with a message built by MergeSqlEParametro from the command and the error.
' Insert and update bind the same six fields, sending database NULL for zero, empty or unset
' values.
Imports FirebirdSql.Data.FirebirdClient

Public Class RemessaDALFirebird
    Implements IRemessa


#Region "Select"

    Private Function IRemessa_consultar(ByRef Conexao As FbConnection, ByRef Id As Integer) As FbDataReader Implements IRemessa._consultar

        Dim Sql As String = RemessaDALSQLFirebird._consultarSQL(Id)

        Dim Cmd As New FirebirdSql.Data.FirebirdClient.FbCommand(Sql, Conexao)
        If Id <> 0 Then
            With Cmd
                .Parameters.Add("@Id", SqlDbType.Int)
                .Parameters("@Id").Value = Id
            End With
        End If

        Try
            ' The reader is not closed here; if the caller disposes of nothing, the connection
            ' stays busy with it.
            Return Cmd.ExecuteReader()
        Catch ex As FirebirdSql.Data.FirebirdClient.FbException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Insert"

    ''' <summary>
    ''' Each field of the value object is sent as NULL when it holds its empty value: 0 for the
    ''' numbers and String.Empty for the texts. For example, a record with ID 0, Tabela "X" and
    ''' CodLote 0 binds NULL, "X" and NULL.
    ''' </summary>
    Private Sub IRemessa_incluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef RemessaIntegracaoVO As Comum.RemessaIntegracaoVO) Implements IRemessa._incluir

        Dim Cmd As FbCommand = _consultarComandoIncluir(Conexao)

        With RemessaIntegracaoVO
            If .ID <> 0 Then
                Cmd.Parameters("@ID").Value = .ID
            Else
                Cmd.Parameters("@ID").Value = Convert.DBNull
            End If
            If .Tabela <> String.Empty Then
                Cmd.Parameters("@TABELA").Value = .Tabela
            Else
                Cmd.Parameters("@TABELA").Value = Convert.DBNull
            End If
            If .CampoChave <> String.Empty Then
                Cmd.Parameters("@CAMPOCHAVE").Value = .CampoChave
            Else
                Cmd.Parameters("@CAMPOCHAVE").Value = Convert.DBNull
            End If
            If .Chave <> String.Empty Then
                Cmd.Parameters("@CHAVE").Value = .Chave
            Else
                Cmd.Parameters("@CHAVE").Value = Convert.DBNull
            End If
            ' If Data is a Date, comparing with Nothing tests against the type's default value, so
            ' an unset date is stored as NULL and never as that default.
            If .Data <> Nothing Then
                Cmd.Parameters("@DATA").Value = .Data
            Else
                Cmd.Parameters("@DATA").Value = Convert.DBNull
            End If
            If .CodLote <> 0 Then
                Cmd.Parameters("@CODLOTE").Value = .CodLote
            Else
                Cmd.Parameters("@CODLOTE").Value = Convert.DBNull
            End If
        End With

        Try
            ' Binding the caller's transaction here means the row exists only if the caller
            ' commits it; a rollback discards it.
            Cmd.Transaction = FbTransacao
            Cmd.ExecuteNonQuery()
        Catch ex As FirebirdSql.Data.FirebirdClient.FbException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Builds a new command on each call. The parameter names must match the placeholders in the
    ''' insert SQL, because the insert method sets their values by these same names.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef Conexao As FbConnection) As FbCommand

        Dim Sql As String = RemessaDALSQLFirebird._consultarSQLInsert()

        Dim Cmd As New FbCommand(Sql, Conexao)

        With Cmd
            .Parameters.Add("@ID", SqlDbType.Int, 10, "ID")
            .Parameters.Add("@TABELA", SqlDbType.NVarChar, 30, "TABELA")
            .Parameters.Add("@CAMPOCHAVE", SqlDbType.NVarChar, 20, "CAMPOCHAVE")
            .Parameters.Add("@CHAVE", SqlDbType.Int, 10, "CHAVE")
            .Parameters.Add("@DATA", SqlDbType.DateTime, 15, "DATA")
            .Parameters.Add("@CODLOTE", SqlDbType.Int, 10, "CODLOTE")
        End With

        Return Cmd

    End Function

#End Region

#Region "Update"

    ''' <summary>
    ''' Uses the same value-to-NULL mapping as the insert. Which parameter selects the row to change
    ''' depends on the update SQL.
    ''' </summary>
    Private Sub IRemessa_alterar(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef RemessaIntegracaoVO As Comum.RemessaIntegracaoVO) Implements IRemessa._alterar

        Dim Cmd As FbCommand = _consultarComandoAtualizar(Conexao)

        With RemessaIntegracaoVO
            If .ID <> 0 Then
                Cmd.Parameters("@ID").Value = .ID
            Else
                Cmd.Parameters("@ID").Value = Convert.DBNull
            End If
            If .Tabela <> String.Empty Then
                Cmd.Parameters("@TABELA").Value = .Tabela
            Else
                Cmd.Parameters("@TABELA").Value = Convert.DBNull
            End If
            If .CampoChave <> String.Empty Then
                Cmd.Parameters("@CAMPOCHAVE").Value = .CampoChave
            Else
                Cmd.Parameters("@CAMPOCHAVE").Value = Convert.DBNull
            End If
            If .Chave <> String.Empty Then
                Cmd.Parameters("@CHAVE").Value = .Chave
            Else
                Cmd.Parameters("@CHAVE").Value = Convert.DBNull
            End If
            If .Data <> Nothing Then
                Cmd.Parameters("@DATA").Value = .Data
            Else
                Cmd.Parameters("@DATA").Value = Convert.DBNull
            End If
            If .CodLote <> 0 Then
                Cmd.Parameters("@CODLOTE").Value = .CodLote
            Else
                Cmd.Parameters("@CODLOTE").Value = Convert.DBNull
            End If

        End With

        Try
            Cmd.Transaction = FbTransacao
            Cmd.ExecuteNonQuery()
        Catch ex As FirebirdSql.Data.FirebirdClient.FbException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Declares the same six parameters with the same types and sizes as the insert builder.
    ''' Because the update method sets values by name, the two lists must change together.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef Conexao As FbConnection) As FbCommand

        Dim Sql As String = RemessaDALSQLFirebird._consultarSQLUpdate()

        Dim Cmd As New FbCommand(Sql, Conexao)

        With Cmd
            .Parameters.Add("@ID", SqlDbType.Int, 10, "ID")
            .Parameters.Add("@TABELA", SqlDbType.NVarChar, 30, "TABELA")
            .Parameters.Add("@CAMPOCHAVE", SqlDbType.NVarChar, 20, "CAMPOCHAVE")
            .Parameters.Add("@CHAVE", SqlDbType.Int, 10, "CHAVE")
            .Parameters.Add("@DATA", SqlDbType.DateTime, 15, "DATA")
            .Parameters.Add("@CODLOTE", SqlDbType.Int, 10, "CODLOTE")
        End With

        Return Cmd

    End Function

#End Region

#Region "Delete"

    ''' <summary>
    ''' Binds Id as given, with no special case for 0, and runs the delete inside the caller's
    ''' transaction.
    ''' </summary>
    Private Sub IRemessa_excluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef Id As Integer) Implements IRemessa._excluir

        Dim Cmd As FbCommand = _consultarComandoExcluir(Conexao, Id)
        Cmd.Parameters("@Id").Value = Id

        Try
            Cmd.Transaction = FbTransacao
            Cmd.ExecuteNonQuery()
        Catch ex As FirebirdSql.Data.FirebirdClient.FbException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Function _consultarComandoExcluir(ByRef Conexao As FbConnection, ByRef Id As Integer) As FbCommand

        Dim Sql As String = RemessaDALSQLFirebird._consultarSQLDelete()

        Dim Cmd As New FbCommand(Sql, Conexao)
        With Cmd
            ' The name "@Id" must match both the placeholder in the delete SQL and the lookup that
            ' sets the value in the delete method.
            .Parameters.Add("@Id", SqlDbType.Int, 10, "Id")
        End With

        Return Cmd
    End Function

#End Region

End Class
