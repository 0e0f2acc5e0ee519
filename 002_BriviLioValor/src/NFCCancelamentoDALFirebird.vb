' Persists NotaSaidaCanceladaIntegracaoVO records to a Firebird database by implementing
' INFCCancelamento through private members. Insert and update each get a command preloaded with
' fourteen named parameters from a builder method. They fill those parameters from the value
' object, attach the caller's transaction and execute. Delete follows the same path with a single
' key parameter. The caller owns the connection and transaction: it must open the connection first
' and commit or roll back afterwards. SQL text comes from separate SQL-provider classes, so the
' parameter names here must match the placeholders in that text.
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.Comum

''' <summary>
''' DAL class of table NFCancelamento
''' </summary>
Public Class NFCCancelamentoDALFirebird
    Implements INFCCancelamento


#Region "Sessao Basicos Firebird"
    ''' <summary>
    ''' Returns an open FbDataReader over the query built for the given code. The command is not
    ''' disposed here, and the reader needs the connection to stay open, so the caller must close
    ''' the reader when it is done.
    ''' </summary>
    Private Function _consultar(ByRef Conexao As FbConnection,
                                ByRef CODNFCancelamento As Integer) As FbDataReader Implements INFCCancelamento._consultar
        Dim comando As String = Nothing

        ' The SQL text depends on the code passed in, so it has to be built before the command and
        ' its parameter list are set up.
        comando = NFCDALSQLFirebird._consultarSQL(CODNFCancelamento)

        Dim Command As New FbCommand(comando, Conexao)

        ' An Integer used as a condition is False only for zero, so a code of 0 adds no parameter.
        ' For example, 42 binds @CODNFCancelamento = 42, while 0 leaves the statement without it.
        If CODNFCancelamento Then
            With Command
                .Parameters.Add("@CODNFCancelamento", SqlDbType.Int) : .Parameters("@CODNFCancelamento").Value = CODNFCancelamento
            End With
        End If


        Try
            Return Command.ExecuteReader()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record inside the caller's transaction. Each field of the value object is copied
    ''' into the matching parameter, and "empty" values become database NULL instead of being stored
    ''' literally.
    ''' </summary>
    Private Sub _incluir(ByRef Conexao As FbConnection,
                         ByRef FbTransacao As FbTransaction,
                         ByRef NotaSaidaCanceladaIntegracaoVO As NotaSaidaCanceladaIntegracaoVO) Implements INFCCancelamento._incluir

        ' The builder returns the command with every parameter already declared, so the With block
        ' below only assigns values. A name used here that the builder did not add would fail at
        ' lookup time.
        Dim Comando As FbCommand = _consultarComandoIncluir(Conexao)

        With NotaSaidaCanceladaIntegracaoVO
            ' Numeric fields are tested as conditions, so a zero is sent as NULL. For example,
            ' CODNF_CANCELAMENTO = 0 binds DBNull, while 15 binds 15. The same rule applies to
            ' IDEMPRESA, CODOPERADOR and MODELO.
            If (.CODNF_CANCELAMENTO) Then
                Comando.Parameters("@CODNF_CANCELAMENTO").Value = .CODNF_CANCELAMENTO
            Else
                Comando.Parameters("@CODNF_CANCELAMENTO").Value = Convert.DBNull
            End If
            If (.IDEMPRESA) Then
                Comando.Parameters("@IDEMPRESA").Value = .IDEMPRESA
            Else
                Comando.Parameters("@IDEMPRESA").Value = Convert.DBNull
            End If
            If (.CODOPERADOR) Then
                Comando.Parameters("@CODOPERADOR").Value = .CODOPERADOR
            Else
                Comando.Parameters("@CODOPERADOR").Value = Convert.DBNull
            End If
            ' In Visual Basic, comparing a string with String.Empty treats Nothing and "" as
            ' equal. Both an unset NRONF and an empty NRONF therefore become NULL, and so do the
            ' other string fields tested this way.
            If (.NRONF <> String.Empty) Then
                Comando.Parameters("@NRONF").Value = .NRONF
            Else
                Comando.Parameters("@NRONF").Value = Convert.DBNull
            End If
            If (.NROPEDIDO <> String.Empty) Then
                Comando.Parameters("@NROPEDIDO").Value = .NROPEDIDO
            Else
                Comando.Parameters("@NROPEDIDO").Value = Convert.DBNull
            End If
            ' The date is compared with Nothing, meaning the default value of its type. A value
            ' object whose date was never assigned therefore stores NULL instead of that default.
            If (.DTCANCELAMENTO <> Nothing) Then
                Comando.Parameters("@DTCANCELAMENTO").Value = .DTCANCELAMENTO
            Else
                Comando.Parameters("@DTCANCELAMENTO").Value = Convert.DBNull
            End If
            If (.MODELO) Then
                Comando.Parameters("@MODELO").Value = .MODELO
            Else
                Comando.Parameters("@MODELO").Value = Convert.DBNull
            End If
            If (.SERIE <> String.Empty) Then
                Comando.Parameters("@SERIE").Value = .SERIE
            Else
                Comando.Parameters("@SERIE").Value = Convert.DBNull
            End If
            If (.CHAVENFE <> String.Empty) Then
                Comando.Parameters("@CHAVENFE").Value = .CHAVENFE
            Else
                Comando.Parameters("@CHAVENFE").Value = Convert.DBNull
            End If
            If (.PROTOCOLO_CANCELAMENTO <> String.Empty) Then
                Comando.Parameters("@PROTOCOLO_CANCELAMENTO").Value = .PROTOCOLO_CANCELAMENTO
            Else
                Comando.Parameters("@PROTOCOLO_CANCELAMENTO").Value = Convert.DBNull
            End If
            If (.STATUSCANCELAMENTO <> String.Empty) Then
                Comando.Parameters("@STATUSCANCELAMENTO").Value = .STATUSCANCELAMENTO
            Else
                Comando.Parameters("@STATUSCANCELAMENTO").Value = Convert.DBNull
            End If
            If (.MOTIVO <> String.Empty) Then
                Comando.Parameters("@MOTIVO").Value = .MOTIVO
            Else
                Comando.Parameters("@MOTIVO").Value = Convert.DBNull
            End If
            If (.CHAVE <> String.Empty) Then
                Comando.Parameters("@CHAVE").Value = .CHAVE
            Else
                Comando.Parameters("@CHAVE").Value = Convert.DBNull
            End If
            If (.ARQUIVO_XML_CANCELAMENTO <> String.Empty) Then
                Comando.Parameters("@ARQUIVO_XML_CANCELAMENTO").Value = .ARQUIVO_XML_CANCELAMENTO
            Else
                Comando.Parameters("@ARQUIVO_XML_CANCELAMENTO").Value = Convert.DBNull
            End If

        End With

        Try
            ' Setting the transaction before executing makes the insert part of the caller's unit
            ' of work. The caller's commit or rollback then decides whether the row persists.
            Comando.Transaction = FbTransacao
            Comando.ExecuteNonQuery()
        Catch ex As FbException
            ' Firebird errors are rewrapped with the command text and parameter values merged into
            ' the message, and the original exception is kept as the inner exception for
            ' diagnosis.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally
            ' The Finally block disposes the command on both success and failure. The connection
            ' and transaction are left open for the caller.
            Comando.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Updates a record using the same field-to-parameter mapping as _incluir, including zero and
    ''' empty to NULL. A change to one mapping should be mirrored in the other so both statements
    ''' treat values alike.
    ''' </summary>
    Private Sub _alterar(ByRef Conexao As FbConnection,
                         ByRef FbTransacao As FbTransaction,
                         ByRef NotaSaidaCanceladaIntegracaoVO As NotaSaidaCanceladaIntegracaoVO) Implements INFCCancelamento._alterar

        ' The update builder declares the same fourteen parameters as the insert builder, so the
        ' value assignments below match those in _incluir one for one.
        Dim Comando As FbCommand = _consultarComandoAtualizar(Conexao)


        With NotaSaidaCanceladaIntegracaoVO
            If (.CODNF_CANCELAMENTO) Then
                Comando.Parameters("@CODNF_CANCELAMENTO").Value = .CODNF_CANCELAMENTO
            Else
                Comando.Parameters("@CODNF_CANCELAMENTO").Value = Convert.DBNull
            End If
            If (.IDEMPRESA) Then
                Comando.Parameters("@IDEMPRESA").Value = .IDEMPRESA
            Else
                Comando.Parameters("@IDEMPRESA").Value = Convert.DBNull
            End If
            If (.CODOPERADOR) Then
                Comando.Parameters("@CODOPERADOR").Value = .CODOPERADOR
            Else
                Comando.Parameters("@CODOPERADOR").Value = Convert.DBNull
            End If
            If (.NRONF <> String.Empty) Then
                Comando.Parameters("@NRONF").Value = .NRONF
            Else
                Comando.Parameters("@NRONF").Value = Convert.DBNull
            End If
            If (.NROPEDIDO <> String.Empty) Then
                Comando.Parameters("@NROPEDIDO").Value = .NROPEDIDO
            Else
                Comando.Parameters("@NROPEDIDO").Value = Convert.DBNull
            End If
            If (.DTCANCELAMENTO <> Nothing) Then
                Comando.Parameters("@DTCANCELAMENTO").Value = .DTCANCELAMENTO
            Else
                Comando.Parameters("@DTCANCELAMENTO").Value = Convert.DBNull
            End If
            If (.MODELO) Then
                Comando.Parameters("@MODELO").Value = .MODELO
            Else
                Comando.Parameters("@MODELO").Value = Convert.DBNull
            End If
            If (.SERIE <> String.Empty) Then
                Comando.Parameters("@SERIE").Value = .SERIE
            Else
                Comando.Parameters("@SERIE").Value = Convert.DBNull
            End If
            If (.CHAVENFE <> String.Empty) Then
                Comando.Parameters("@CHAVENFE").Value = .CHAVENFE
            Else
                Comando.Parameters("@CHAVENFE").Value = Convert.DBNull
            End If
            If (.PROTOCOLO_CANCELAMENTO <> String.Empty) Then
                Comando.Parameters("@PROTOCOLO_CANCELAMENTO").Value = .PROTOCOLO_CANCELAMENTO
            Else
                Comando.Parameters("@PROTOCOLO_CANCELAMENTO").Value = Convert.DBNull
            End If
            If (.STATUSCANCELAMENTO <> String.Empty) Then
                Comando.Parameters("@STATUSCANCELAMENTO").Value = .STATUSCANCELAMENTO
            Else
                Comando.Parameters("@STATUSCANCELAMENTO").Value = Convert.DBNull
            End If
            If (.MOTIVO <> String.Empty) Then
                Comando.Parameters("@MOTIVO").Value = .MOTIVO
            Else
                Comando.Parameters("@MOTIVO").Value = Convert.DBNull
            End If
            If (.CHAVE <> String.Empty) Then
                Comando.Parameters("@CHAVE").Value = .CHAVE
            Else
                Comando.Parameters("@CHAVE").Value = Convert.DBNull
            End If
            If (.ARQUIVO_XML_CANCELAMENTO <> String.Empty) Then
                Comando.Parameters("@ARQUIVO_XML_CANCELAMENTO").Value = .ARQUIVO_XML_CANCELAMENTO
            Else
                Comando.Parameters("@ARQUIVO_XML_CANCELAMENTO").Value = Convert.DBNull
            End If

        End With

        Try
            ' The update runs in the caller's transaction, so it commits or rolls back together
            ' with any other work done in that transaction.
            Comando.Transaction = FbTransacao
            Comando.ExecuteNonQuery()
        Catch ex As FbException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally
            Comando.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by code inside the caller's transaction. Unlike insert and update, the key is bound
    ''' directly, so a code of 0 is sent as 0 rather than NULL.
    ''' </summary>
    Private Sub _excluir(ByRef Conexao As FbConnection,
                         ByRef FbTransacao As FbTransaction,
                         ByRef CODNFCancelamento As Integer) Implements INFCCancelamento._excluir

        ' The builder declares @CODNF_CANCELAMENTO without a value, and the next line sets it
        ' before execution.
        Dim Comando As FbCommand = _consultarComandoExcluir(Conexao, CODNFCancelamento)

        Comando.Parameters("@CODNF_CANCELAMENTO").Value = CODNFCancelamento

        Try
            Comando.Transaction = FbTransacao
            Comando.ExecuteNonQuery()

        Catch ex As FbException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally
            ' The command is disposed whether the delete succeeds or fails. Errors surface the
            ' same way as in _incluir and _alterar.
            Comando.Dispose()
        End Try
    End Sub
#End Region

#Region "Procedimentos Basicos Firebird"
    ''' <summary>
    ''' Builds an insert command with every parameter declared but no values, for _incluir to fill.
    ''' Each call creates a new command, and the caller disposes it.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef Conexao As FbConnection) As FbCommand


        Dim Comando As String = Nothing

        ' The insert SQL must contain placeholders that match the fourteen parameter names
        ' declared below.
        Comando = NFCCancelamentoDALSQLFirebird._consultarSQLInsert()


        Dim Command As New FbCommand(Comando, Conexao)

        ' Each Add call gives a parameter name, a type, a size and a source column name. The sizes
        ' cap the declared lengths, for example 8 for NRONF, 200 for MOTIVO and 8000 for the
        ' cancellation XML.
        Command.Parameters.Add("@CODNF_CANCELAMENTO", SqlDbType.Int, 10, "CODNF_CANCELAMENTO'")
        Command.Parameters.Add("@IDEMPRESA", SqlDbType.Int, 10, "IDEMPRESA")
        Command.Parameters.Add("@CODOPERADOR", SqlDbType.Int, 10, "CODOPERADOR")
        Command.Parameters.Add("@NRONF", SqlDbType.VarChar, 8, "NRONF")
        Command.Parameters.Add("@NROPEDIDO", SqlDbType.VarChar, 20, "NROPEDIDO")
        Command.Parameters.Add("@DTCANCELAMENTO", SqlDbType.DateTime, 15, "DTCANCELAMENTO")
        Command.Parameters.Add("@MODELO", SqlDbType.Int, 10, "MODELO")
        Command.Parameters.Add("@SERIE", SqlDbType.Char, 3, "SERIE")
        Command.Parameters.Add("@CHAVENFE", SqlDbType.VarChar, 50, "CHAVENFE")
        Command.Parameters.Add("@PROTOCOLO_CANCELAMENTO", SqlDbType.VarChar, 50, "PROTOCOLO_CANCELAMENTO")
        Command.Parameters.Add("@STATUSCANCELAMENTO", SqlDbType.Char, 1, "STATUSCANCELAMENTO")
        Command.Parameters.Add("@MOTIVO", SqlDbType.VarChar, 200, "MOTIVO")
        Command.Parameters.Add("@CHAVE", SqlDbType.VarChar, 14, "CHAVE")
        ' The XML content is declared with the largest size in the list, 8000, so longer documents
        ' exceed the declared parameter length.
        Command.Parameters.Add("@ARQUIVO_XML_CANCELAMENTO", SqlDbType.VarChar, 8000, "ARQUIVO_XML_CANCELAMENTO")

        Return Command
    End Function

    ''' <summary>
    ''' Builds the update command with the same parameter set as the insert builder. Its SQL must
    ''' reference these names, and _alterar assigns all fourteen before executing.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef Conexao As FbConnection) As FbCommand


        Dim Comando As String = Nothing

        Comando = NFCCancelamentoDALSQLFirebird._consultarSQLUpdate()


        Dim Command As New FbCommand(Comando, Conexao)


        Command.Parameters.Add("@CODNF_CANCELAMENTO", SqlDbType.Int, 10, "CODNF_CANCELAMENTO'")
        Command.Parameters.Add("@IDEMPRESA", SqlDbType.Int, 10, "IDEMPRESA")
        Command.Parameters.Add("@CODOPERADOR", SqlDbType.Int, 10, "CODOPERADOR")
        Command.Parameters.Add("@NRONF", SqlDbType.VarChar, 8, "NRONF")
        Command.Parameters.Add("@NROPEDIDO", SqlDbType.VarChar, 20, "NROPEDIDO")
        Command.Parameters.Add("@DTCANCELAMENTO", SqlDbType.DateTime, 15, "DTCANCELAMENTO")
        Command.Parameters.Add("@MODELO", SqlDbType.Int, 10, "MODELO")
        Command.Parameters.Add("@SERIE", SqlDbType.Char, 3, "SERIE")
        Command.Parameters.Add("@CHAVENFE", SqlDbType.VarChar, 50, "CHAVENFE")
        Command.Parameters.Add("@PROTOCOLO_CANCELAMENTO", SqlDbType.VarChar, 50, "PROTOCOLO_CANCELAMENTO")
        Command.Parameters.Add("@STATUSCANCELAMENTO", SqlDbType.Char, 1, "STATUSCANCELAMENTO")
        Command.Parameters.Add("@MOTIVO", SqlDbType.VarChar, 200, "MOTIVO")
        Command.Parameters.Add("@CHAVE", SqlDbType.VarChar, 14, "CHAVE")
        Command.Parameters.Add("@ARQUIVO_XML_CANCELAMENTO", SqlDbType.VarChar, 8000, "ARQUIVO_XML_CANCELAMENTO")


        Return Command
    End Function

    ''' <summary>
    ''' Builds the delete command with one key parameter and no value set. The value is assigned by
    ''' _excluir, not here.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef Conexao As FbConnection,
                                                     ByRef CODNFCancelamento As Integer) As FbCommand


        Dim Comando As String = Nothing


        Comando = NFCCancelamentoDALSQLFirebird._consultarSQLDelete()

        Dim Command As New FbCommand(Comando, Conexao)


        ' The name must match both the placeholder in the delete SQL and the name _excluir uses to
        ' set the value.
        Command.Parameters.Add("@CODNF_CANCELAMENTO", SqlDbType.Int, 10, "CODNF_CANCELAMENTO")


        Return Command
    End Function
#End Region

End Class
