' Reads, inserts, updates and deletes invoice rows in a Firebird database, using
' VendaNotaSaidaIntegracaoVO as the data carrier and INFC as the only entry point. Each write asks
' a private builder for a new parameterized command, fills every parameter from the value object,
' attaches the caller's transaction and executes it. The read binds the code and returns an open
' data reader. The caller supplies the open connection and, for writes, the transaction, and alone
' decides on commit or rollback. Firebird errors come back as ExecuteSqlException, carrying the
' failing command and the original error.
Imports System.Data.SqlClient
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' All INFC members are implemented as Private, so callers can reach them only through an INFC
''' reference, never through an NFCDALFirebird variable.
''' </summary>
Public Class NFCDALFirebird
    Implements INFC
#Region "Constantes"

#End Region

#Region "IModeloDAL"

    ''' <summary>
    ''' Builds the SELECT from the code, binds the code only when it is non-zero, and hands back the
    ''' reader unread; no transaction is attached here.
    ''' </summary>
    Private Function _consultar(ByRef Conexao As FbConnection, ByRef CODNFC As Integer) As FbDataReader Implements INFC._consultar

        Dim Comando As String = RemessaDALSQLFirebird._consultarSQL(CODNFC)
        Dim FBComando As FbCommand = New FbCommand(Comando, Conexao)
        ' A zero code adds no parameter at all, so the SQL text returned for zero must contain no
        ' placeholder; a non-zero code is bound under the name @CdPessoaUsuaria.
        If CODNFC <> 0 Then
            With FBComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CODNFC
            End With
        End If
        Try
            ' The reader is returned still open and positioned before the first row, so the caller
            ' owns it and must close it; until then the connection stays busy with it.
            Return FBComando.ExecuteReader()
        Catch sqlE As FbException
            ' Only Firebird errors are wrapped; the new exception's message is built by
            ' ParaString.MergeSqlEParametro from the command and the error, and the original is
            ' kept as the inner exception for diagnosis.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(FBComando, sqlE), sqlE)
        Catch e As Exception
            Throw e
        End Try
    End Function

    Private Sub _incluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef VendaNotaSaidaIntegracaoVO As VendaNotaSaidaIntegracaoVO) Implements INFC._incluir
        ' A new command is built on every call, so parameter values never carry over from an
        ' earlier insert on the same connection.
        Dim Comando As FbCommand = _consultarComandoIncluir(Conexao)
        With VendaNotaSaidaIntegracaoVO
            ' Every field follows the same rule: its type's default value is written as database
            ' NULL rather than as the value itself. For example, CODNFC = 0 sends NULL, while
            ' CODNFC = 15 sends 15.
            If .CODNFC <> 0 Then Comando.Parameters("@CODNFC").Value = .CODNFC Else Comando.Parameters("@CODNFC").Value = DBNull.Value
            ' VB compares strings so that Nothing equals String.Empty, which means both an unset
            ' and an empty TIPO end up as NULL.
            If .TIPO <> String.Empty Then Comando.Parameters("@TIPO").Value = .TIPO Else Comando.Parameters("@TIPO").Value = DBNull.Value
            If .NRONF <> String.Empty Then Comando.Parameters("@NRONF").Value = .NRONF Else Comando.Parameters("@NRONF").Value = DBNull.Value
            If .NROPEDIDO <> String.Empty Then Comando.Parameters("@NROPEDIDO").Value = .NROPEDIDO Else Comando.Parameters("@NROPEDIDO").Value = DBNull.Value
            ' New Date is 01/01/0001 00:00:00, so only an unset emission date becomes NULL; any
            ' real date, even midnight, is sent as it is.
            If .DTEMISSAO <> New Date Then Comando.Parameters("@DTEMISSAO").Value = .DTEMISSAO Else Comando.Parameters("@DTEMISSAO").Value = DBNull.Value
            ' New Decimal is 0D. A total of 0.00 is therefore stored as NULL, not as zero, and a
            ' total of 12.50 is stored as 12.50.
            If .TOTALNF <> New Decimal Then Comando.Parameters("@TOTALNF").Value = .TOTALNF Else Comando.Parameters("@TOTALNF").Value = DBNull.Value
            If .TOTALPROD <> New Decimal Then Comando.Parameters("@TOTALPROD").Value = .TOTALPROD Else Comando.Parameters("@TOTALPROD").Value = DBNull.Value
            If .TOTALICM <> New Decimal Then Comando.Parameters("@TOTALICM").Value = .TOTALICM Else Comando.Parameters("@TOTALICM").Value = DBNull.Value
            If .TOTALDESC <> New Decimal Then Comando.Parameters("@TOTALDESC").Value = .TOTALDESC Else Comando.Parameters("@TOTALDESC").Value = DBNull.Value
            If .PROC <> String.Empty Then Comando.Parameters("@PROC").Value = .PROC Else Comando.Parameters("@PROC").Value = DBNull.Value
            If .CANCELADA <> String.Empty Then Comando.Parameters("@CANCELADA").Value = .CANCELADA Else Comando.Parameters("@CANCELADA").Value = DBNull.Value
            ' New Integer is 0, so MODELO = 0 becomes NULL; the same holds for IDEMPRESA,
            ' CODVENDEDOR and IND_PGTO.
            If .MODELO <> New Integer Then Comando.Parameters("@MODELO").Value = .MODELO Else Comando.Parameters("@MODELO").Value = DBNull.Value
            If .SERIE <> String.Empty Then Comando.Parameters("@SERIE").Value = .SERIE Else Comando.Parameters("@SERIE").Value = DBNull.Value
            If .IDEMPRESA <> New Integer Then Comando.Parameters("@IDEMPRESA").Value = .IDEMPRESA Else Comando.Parameters("@IDEMPRESA").Value = DBNull.Value
            If .CHAVENFE <> String.Empty Then Comando.Parameters("@CHAVENFE").Value = .CHAVENFE Else Comando.Parameters("@CHAVENFE").Value = DBNull.Value
            If .STATUSNFE <> String.Empty Then Comando.Parameters("@STATUSNFE").Value = .STATUSNFE Else Comando.Parameters("@STATUSNFE").Value = DBNull.Value
            If .PROTOCOLO_NFE <> String.Empty Then Comando.Parameters("@PROTOCOLO_NFE").Value = .PROTOCOLO_NFE Else Comando.Parameters("@PROTOCOLO_NFE").Value = DBNull.Value
            If .CODVENDEDOR <> New Integer Then Comando.Parameters("@CODVENDEDOR").Value = .CODVENDEDOR Else Comando.Parameters("@CODVENDEDOR").Value = DBNull.Value
            If .DTCADASTRO <> New Date Then Comando.Parameters("@DTCADASTRO").Value = .DTCADASTRO Else Comando.Parameters("@DTCADASTRO").Value = DBNull.Value
            If .PROTOCOLO_CANCELAMENTO <> String.Empty Then Comando.Parameters("@PROTOCOLO_CANCELAMENTO").Value = .PROTOCOLO_CANCELAMENTO Else Comando.Parameters("@PROTOCOLO_CANCELAMENTO").Value = DBNull.Value
            ' The same empty-string rule applies to the XML text; the declared parameter size for
            ' it is 8000.
            If .ARQUIVO_XML <> String.Empty Then Comando.Parameters("@ARQUIVO_XML").Value = .ARQUIVO_XML Else Comando.Parameters("@ARQUIVO_XML").Value = DBNull.Value
            If .DTHORASAIDA <> New Date Then Comando.Parameters("@DTHORASAIDA").Value = .DTHORASAIDA Else Comando.Parameters("@DTHORASAIDA").Value = DBNull.Value
            If .CHAVE <> String.Empty Then Comando.Parameters("@CHAVE").Value = .CHAVE Else Comando.Parameters("@CHAVE").Value = DBNull.Value
            If .DTPROCESSAMENTO <> New Date Then Comando.Parameters("@DTPROCESSAMENTO").Value = .DTPROCESSAMENTO Else Comando.Parameters("@DTPROCESSAMENTO").Value = DBNull.Value
            If .IND_PGTO <> New Integer Then Comando.Parameters("@IND_PGTO").Value = .IND_PGTO Else Comando.Parameters("@IND_PGTO").Value = DBNull.Value
        End With
        Try
            ' The transaction is attached just before execution so the insert runs inside the
            ' caller's unit of work; nothing is committed here.
            Comando.Transaction = FbTransacao
            Comando.ExecuteNonQuery()
        Catch sqlE As FbException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, sqlE), sqlE)
        Catch e As Exception
            Throw e
        End Try
    End Sub

    Private Sub _alterar(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef VendaNotaSaidaIntegracaoVO As VendaNotaSaidaIntegracaoVO) Implements INFC._alterar
        ' Uses the same value-to-NULL rules as the insert. CODNFC also goes through them, so a
        ' zero code is sent to the UPDATE as NULL.
        Dim Comando As FbCommand = _consultarComandoAtualizar(Conexao)
        With VendaNotaSaidaIntegracaoVO
            ' The mapping block repeats _incluir field by field. A field added to the value object
            ' must be added to both blocks and to both builders to be written by each operation.
            If .CODNFC <> 0 Then Comando.Parameters("@CODNFC").Value = .CODNFC Else Comando.Parameters("@CODNFC").Value = DBNull.Value
            If .TIPO <> String.Empty Then Comando.Parameters("@TIPO").Value = .TIPO Else Comando.Parameters("@TIPO").Value = DBNull.Value
            If .NRONF <> String.Empty Then Comando.Parameters("@NRONF").Value = .NRONF Else Comando.Parameters("@NRONF").Value = DBNull.Value
            If .NROPEDIDO <> String.Empty Then Comando.Parameters("@NROPEDIDO").Value = .NROPEDIDO Else Comando.Parameters("@NROPEDIDO").Value = DBNull.Value
            If .DTEMISSAO <> New Date Then Comando.Parameters("@DTEMISSAO").Value = .DTEMISSAO Else Comando.Parameters("@DTEMISSAO").Value = DBNull.Value
            If .TOTALNF <> New Decimal Then Comando.Parameters("@TOTALNF").Value = .TOTALNF Else Comando.Parameters("@TOTALNF").Value = DBNull.Value
            If .TOTALPROD <> New Decimal Then Comando.Parameters("@TOTALPROD").Value = .TOTALPROD Else Comando.Parameters("@TOTALPROD").Value = DBNull.Value
            If .TOTALICM <> New Decimal Then Comando.Parameters("@TOTALICM").Value = .TOTALICM Else Comando.Parameters("@TOTALICM").Value = DBNull.Value
            If .TOTALDESC <> New Decimal Then Comando.Parameters("@TOTALDESC").Value = .TOTALDESC Else Comando.Parameters("@TOTALDESC").Value = DBNull.Value
            If .PROC <> String.Empty Then Comando.Parameters("@PROC").Value = .PROC Else Comando.Parameters("@PROC").Value = DBNull.Value
            If .CANCELADA <> String.Empty Then Comando.Parameters("@CANCELADA").Value = .CANCELADA Else Comando.Parameters("@CANCELADA").Value = DBNull.Value
            If .MODELO <> New Integer Then Comando.Parameters("@MODELO").Value = .MODELO Else Comando.Parameters("@MODELO").Value = DBNull.Value
            If .SERIE <> String.Empty Then Comando.Parameters("@SERIE").Value = .SERIE Else Comando.Parameters("@SERIE").Value = DBNull.Value
            If .IDEMPRESA <> New Integer Then Comando.Parameters("@IDEMPRESA").Value = .IDEMPRESA Else Comando.Parameters("@IDEMPRESA").Value = DBNull.Value
            If .CHAVENFE <> String.Empty Then Comando.Parameters("@CHAVENFE").Value = .CHAVENFE Else Comando.Parameters("@CHAVENFE").Value = DBNull.Value
            If .STATUSNFE <> String.Empty Then Comando.Parameters("@STATUSNFE").Value = .STATUSNFE Else Comando.Parameters("@STATUSNFE").Value = DBNull.Value
            If .PROTOCOLO_NFE <> String.Empty Then Comando.Parameters("@PROTOCOLO_NFE").Value = .PROTOCOLO_NFE Else Comando.Parameters("@PROTOCOLO_NFE").Value = DBNull.Value
            If .CODVENDEDOR <> New Integer Then Comando.Parameters("@CODVENDEDOR").Value = .CODVENDEDOR Else Comando.Parameters("@CODVENDEDOR").Value = DBNull.Value
            If .DTCADASTRO <> New Date Then Comando.Parameters("@DTCADASTRO").Value = .DTCADASTRO Else Comando.Parameters("@DTCADASTRO").Value = DBNull.Value
            If .PROTOCOLO_CANCELAMENTO <> String.Empty Then Comando.Parameters("@PROTOCOLO_CANCELAMENTO").Value = .PROTOCOLO_CANCELAMENTO Else Comando.Parameters("@PROTOCOLO_CANCELAMENTO").Value = DBNull.Value
            If .ARQUIVO_XML <> String.Empty Then Comando.Parameters("@ARQUIVO_XML").Value = .ARQUIVO_XML Else Comando.Parameters("@ARQUIVO_XML").Value = DBNull.Value
            If .DTHORASAIDA <> New Date Then Comando.Parameters("@DTHORASAIDA").Value = .DTHORASAIDA Else Comando.Parameters("@DTHORASAIDA").Value = DBNull.Value
            If .CHAVE <> String.Empty Then Comando.Parameters("@CHAVE").Value = .CHAVE Else Comando.Parameters("@CHAVE").Value = DBNull.Value
            If .DTPROCESSAMENTO <> New Date Then Comando.Parameters("@DTPROCESSAMENTO").Value = .DTPROCESSAMENTO Else Comando.Parameters("@DTPROCESSAMENTO").Value = DBNull.Value
            If .IND_PGTO <> New Integer Then Comando.Parameters("@IND_PGTO").Value = .IND_PGTO Else Comando.Parameters("@IND_PGTO").Value = DBNull.Value

        End With
        Try
            ' As in _incluir, the update joins the caller's transaction, and commit or rollback
            ' stays with the caller.
            Comando.Transaction = FbTransacao
            Comando.ExecuteNonQuery()
        Catch sqlE As FbException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, sqlE), sqlE)
        Catch e As Exception
            Throw e
        End Try
    End Sub

    Private Sub _excluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef CODNFC As Integer) Implements INFC._excluir
        Dim Comando As FbCommand = _consultarComandoExcluir(Conexao, CODNFC)
        ' The code is bound as given with no zero check, unlike the other methods, so 0 is sent as
        ' the value 0 and not as NULL.
        Comando.Parameters("@CODNFC").Value = CODNFC
        Try
            ' The delete runs in the caller's transaction, so it can be rolled back together with
            ' the caller's other writes.
            Comando.Transaction = FbTransacao
            Comando.ExecuteNonQuery()
        Catch sqlE As FbException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, sqlE), sqlE)
        Catch e As Exception
            Throw e
        End Try
    End Sub
#End Region

#Region "Métodos específicos para este DAL"

    ''' <summary>
    ''' Retorna o comando para executar INSERT
    ''' </summary>
    ''' <returns>Command para ser Executado</returns>
    Private Function _consultarComandoIncluir(ByRef Conexao As FbConnection) As FbCommand
        ' The INSERT text comes from NFCDALSQLFirebird. Each parameter declared below must match a
        ' placeholder in that text by name, and _incluir looks every one up by that same name.
        Dim Comando As String = NFCDALSQLFirebird._consultarSQLInsert
        _consultarComandoIncluir = New FbCommand(Comando, Conexao)
        With _consultarComandoIncluir
            ' Declaration order matches the assignment order in _incluir. Each entry gives the
            ' name, a type, a size and a source column name.
            .Parameters.Add("@CODNFC", SqlDbType.Int, 10, "CODNFC'")
            .Parameters.Add("@TIPO", SqlDbType.Char, 1, "TIPO")
            .Parameters.Add("@NRONF", SqlDbType.VarChar, 8, "NRONF")
            .Parameters.Add("@NROPEDIDO", SqlDbType.VarChar, 20, "NROPEDIDO")
            .Parameters.Add("@DTEMISSAO", SqlDbType.DateTime, 15, "DTEMISSAO")
            .Parameters.Add("@TOTALNF", SqlDbType.Decimal, 15, "TOTALNF")
            .Parameters.Add("@TOTALPROD", SqlDbType.Decimal, 15, "TOTALPROD")
            .Parameters.Add("@TOTALICM", SqlDbType.Decimal, 15, "TOTALICM")
            .Parameters.Add("@TOTALDESC", SqlDbType.Decimal, 15, "TOTALDESC")
            .Parameters.Add("@PROC", SqlDbType.Char, 1, "PROC")
            .Parameters.Add("@CANCELADA", SqlDbType.Char, 1, "CANCELADA")
            .Parameters.Add("@MODELO", SqlDbType.Int, 10, "MODELO")
            ' SERIE is declared with size 10, while TIPO, PROC, CANCELADA and STATUSNFE are
            ' declared with size 1.
            .Parameters.Add("@SERIE", SqlDbType.Char, 10, "SERIE")
            .Parameters.Add("@IDEMPRESA", SqlDbType.Int, 10, "IDEMPRESA")
            .Parameters.Add("@CHAVENFE", SqlDbType.VarChar, 50, "CHAVENFE")
            .Parameters.Add("@STATUSNFE", SqlDbType.Char, 1, "STATUSNFE")
            ' PROTOCOLO_NFE is declared with size 200, while PROTOCOLO_CANCELAMENTO below is
            ' declared with size 30.
            .Parameters.Add("@PROTOCOLO_NFE", SqlDbType.VarChar, 200, "PROTOCOLO_NFE")
            .Parameters.Add("@CODVENDEDOR", SqlDbType.Int, 10, "CODVENDEDOR")
            .Parameters.Add("@DTCADASTRO", SqlDbType.DateTime, 15, "DTCADASTRO")
            .Parameters.Add("@PROTOCOLO_CANCELAMENTO", SqlDbType.VarChar, 30, "PROTOCOLO_CANCELAMENTO")
            .Parameters.Add("@ARQUIVO_XML", SqlDbType.VarChar, 8000, "ARQUIVO_XML")
            .Parameters.Add("@DTHORASAIDA", SqlDbType.DateTime, 15, "DTHORASAIDA")
            .Parameters.Add("@CHAVE", SqlDbType.VarChar, 14, "CHAVE")
            .Parameters.Add("@DTPROCESSAMENTO", SqlDbType.DateTime, 15, "DTPROCESSAMENTO")
            .Parameters.Add("@IND_PGTO", SqlDbType.Int, 10, "IND_PGTO")
        End With
    End Function

    ''' <summary>
    ''' Retorna o comando para executar UPDATE
    ''' </summary>
    ''' <returns>Command para ser Executado</returns>
    Private Function _consultarComandoAtualizar(ByRef Conexao As FbConnection) As FbCommand
        ' The parameter list is identical to the insert builder's, because _alterar fills the same
        ' names. Only the SQL text, taken from NFCDALSQLFirebird's update statement, differs.
        Dim Comando As String = NFCDALSQLFirebird._consultarSQLUpdate
        _consultarComandoAtualizar = New FbCommand(Comando, Conexao)
        With _consultarComandoAtualizar
            ' Keep this list in step with _consultarComandoIncluir. A name present in one builder
            ' but absent here breaks the lookup in _alterar for that field.
            .Parameters.Add("@CODNFC", SqlDbType.Int, 10, "CODNFC'")
            .Parameters.Add("@TIPO", SqlDbType.Char, 1, "TIPO")
            .Parameters.Add("@NRONF", SqlDbType.VarChar, 8, "NRONF")
            .Parameters.Add("@NROPEDIDO", SqlDbType.VarChar, 20, "NROPEDIDO")
            .Parameters.Add("@DTEMISSAO", SqlDbType.DateTime, 15, "DTEMISSAO")
            .Parameters.Add("@TOTALNF", SqlDbType.Decimal, 15, "TOTALNF")
            .Parameters.Add("@TOTALPROD", SqlDbType.Decimal, 15, "TOTALPROD")
            .Parameters.Add("@TOTALICM", SqlDbType.Decimal, 15, "TOTALICM")
            .Parameters.Add("@TOTALDESC", SqlDbType.Decimal, 15, "TOTALDESC")
            .Parameters.Add("@PROC", SqlDbType.Char, 1, "PROC")
            .Parameters.Add("@CANCELADA", SqlDbType.Char, 1, "CANCELADA")
            .Parameters.Add("@MODELO", SqlDbType.Int, 10, "MODELO")
            .Parameters.Add("@SERIE", SqlDbType.Char, 10, "SERIE")
            .Parameters.Add("@IDEMPRESA", SqlDbType.Int, 10, "IDEMPRESA")
            .Parameters.Add("@CHAVENFE", SqlDbType.VarChar, 50, "CHAVENFE")
            .Parameters.Add("@STATUSNFE", SqlDbType.Char, 1, "STATUSNFE")
            .Parameters.Add("@PROTOCOLO_NFE", SqlDbType.VarChar, 200, "PROTOCOLO_NFE")
            .Parameters.Add("@CODVENDEDOR", SqlDbType.Int, 10, "CODVENDEDOR")
            .Parameters.Add("@DTCADASTRO", SqlDbType.DateTime, 15, "DTCADASTRO")
            .Parameters.Add("@PROTOCOLO_CANCELAMENTO", SqlDbType.VarChar, 30, "PROTOCOLO_CANCELAMENTO")
            .Parameters.Add("@ARQUIVO_XML", SqlDbType.VarChar, 8000, "ARQUIVO_XML")
            .Parameters.Add("@DTHORASAIDA", SqlDbType.DateTime, 15, "DTHORASAIDA")
            .Parameters.Add("@CHAVE", SqlDbType.VarChar, 14, "CHAVE")
            .Parameters.Add("@DTPROCESSAMENTO", SqlDbType.DateTime, 15, "DTPROCESSAMENTO")
            .Parameters.Add("@IND_PGTO", SqlDbType.Int, 10, "IND_PGTO")
        End With
    End Function

    ''' <summary>
    ''' Retorna o comando para executar DELETE
    ''' </summary>
    ''' <returns>Command para ser Executado</returns>
    Private Function _consultarComandoExcluir(ByRef Conexao As FbConnection, ByRef CODNFC As Integer) As FbCommand
        ' Builds the DELETE command on the given connection with its single @CODNFC parameter. The
        ' value is not assigned here; _excluir sets it after this returns.
        Dim Comando As String = NFCDALSQLFirebird._consultarSQLDelete()
        _consultarComandoExcluir = New FbCommand(Comando, Conexao)
        With _consultarComandoExcluir
            .Parameters.Add("@CODNFC", SqlDbType.Int, 10, "CODNFC")
        End With
    End Function

#End Region

End Class
