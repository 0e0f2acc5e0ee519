' Builds SQL Server command text for the PagamentoPorLanCcPessoa table and returns it as strings
' for a caller to run with its own parameters. Four select builders share one pattern: a fixed
' column list, then a WHERE clause that gains one equality condition per argument not left at its
' default value. Insert, update and delete use fixed text that names every column as a parameter,
' and the last three match a row on five columns at once. The PAF group saves and checks a stored
' row count in CheckSumTabela and a per-row value in No_CheckSumPAF. Select placeholders are
' written as @CdPagamento while the other commands use @Cd_Pagamento, so the caller must bind the
' names that match the builder it called.
Imports System.Text

''' <summary>
''' Every member is a Shared function that only builds a StringBuilder and returns its text, so
''' nothing is kept between calls and they can be called in any order.
''' </summary>
Friend Class PagamentoPorLanCcPessoaDALSQL

#Region "Consultar"

#Region "SELECT IDENTIFICADOR"
    
    ''' <summary>
    ''' Função que consulta o SQL dos Select da classe PagamentoPorLanCcPessoa
    ''' </summary>
    ''' <returns>SQL em formato de String</returns>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim strSQL As New StringBuilder

        Return strSQL.ToString

    End Function

#End Region

#Region "SELECT"

    ''' <summary>
    ''' Função que consulta o SQL do objeto PagamentoPorLanCcPessoa
    ''' </summary>
    ''' <returns>SQL em formato de String</returns>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPagamento As Integer = 0, Optional ByVal CdPessoa As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtLancamento As DateTime = Nothing, Optional ByVal NoLancamentoCcPessoa As Integer = 0) As String

        ' Each filter argument defaults to 0, or to Nothing for the date, and a default value adds
        ' no condition, so a call with no arguments selects every row of the table. This also
        ' means a filter can never test for a stored value of 0.
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       PagamentoPorLanCcPessoa.Cd_Pagamento,")
        strSQL.AppendLine("       PagamentoPorLanCcPessoa.Cd_Pessoa,")
        strSQL.AppendLine("       PagamentoPorLanCcPessoa.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       PagamentoPorLanCcPessoa.Dt_Lancamento,")
        strSQL.AppendLine("       PagamentoPorLanCcPessoa.Ic_Sincronizado,")
        strSQL.AppendLine("       PagamentoPorLanCcPessoa.No_LancamentoCcPessoa,")
        ' BINARY_CHECKSUM(*) is computed over all columns of each returned row and comes back as
        ' No_CheckSum, so the caller can compare it with a later read to see whether that row
        ' changed.
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   PagamentoPorLanCcPessoa")

        ' Starts as False, so the first condition added writes "WHERE" and sets it to True, and
        ' each later condition writes "And" instead.
        Dim blnPrimeiroParametro As Boolean

        ' Example: CdPessoa = 5 and NoLancamentoCcPessoa = 7, all others default, appends "WHERE",
        ' the Cd_Pessoa condition, "And", then the No_LancamentoCcPessoa condition. Conditions
        ' always appear in this fixed order, whatever the order of the arguments.
        If CdPagamento <> 0 Then
            If Not blnPrimeiroParametro Then
                strSQL.AppendLine("WHERE    ")
                blnPrimeiroParametro = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("PagamentoPorLanCcPessoa.Cd_Pagamento=@CdPagamento")
        End If
        If CdPessoa <> 0 Then
            If Not blnPrimeiroParametro Then
                strSQL.AppendLine("WHERE    ")
                blnPrimeiroParametro = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("PagamentoPorLanCcPessoa.Cd_Pessoa=@CdPessoa")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not blnPrimeiroParametro Then
                strSQL.AppendLine("WHERE    ")
                blnPrimeiroParametro = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("PagamentoPorLanCcPessoa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' For a DateTime, Nothing is the type's default value, DateTime.MinValue, so only a date
        ' other than that minimum adds the Dt_Lancamento condition.
        If DtLancamento <> Nothing Then
            If Not blnPrimeiroParametro Then
                strSQL.AppendLine("WHERE    ")
                blnPrimeiroParametro = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("PagamentoPorLanCcPessoa.Dt_Lancamento=@DtLancamento")
        End If
        If NoLancamentoCcPessoa <> 0 Then
            If Not blnPrimeiroParametro Then
                strSQL.AppendLine("WHERE    ")
                blnPrimeiroParametro = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("PagamentoPorLanCcPessoa.No_LancamentoCcPessoa=@NoLancamentoCcPessoa")
        End If

        ' The caller must add a parameter for each condition that was written and may leave out
        ' the ones that were skipped, because only those placeholders appear in the text.
        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Função que consulta o SQL do objeto PagamentoPorLanCcPessoa
    ''' </summary>
    ''' <returns>SQL em formato de String</returns>
    Friend Shared Function _obterSQLSelect(ByRef CdPagamento As Integer, ByRef CdPessoa As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtLancamento As DateTime, ByRef NoLancamentoCcPessoa As Integer) As String

        ' Produces the same text as _consultarSQLSelect, but every argument must be passed. The
        ' ByRef arguments are only read, so the caller's variables are left unchanged.
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       PagamentoPorLanCcPessoa.Cd_Pagamento,")
        strSQL.AppendLine("       PagamentoPorLanCcPessoa.Cd_Pessoa,")
        strSQL.AppendLine("       PagamentoPorLanCcPessoa.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       PagamentoPorLanCcPessoa.Dt_Lancamento,")
        strSQL.AppendLine("       PagamentoPorLanCcPessoa.Ic_Sincronizado,")
        strSQL.AppendLine("       PagamentoPorLanCcPessoa.No_LancamentoCcPessoa,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   PagamentoPorLanCcPessoa")

        Dim blnPrimeiroParametro As Boolean

        ' Same rule as in _consultarSQLSelect: a zero or default argument is left out of the WHERE
        ' clause, and the first condition present gets "WHERE".
        If CdPagamento <> 0 Then
            If Not blnPrimeiroParametro Then
                strSQL.AppendLine("WHERE    ")
                blnPrimeiroParametro = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("PagamentoPorLanCcPessoa.Cd_Pagamento=@CdPagamento")
        End If
        If CdPessoa <> 0 Then
            If Not blnPrimeiroParametro Then
                strSQL.AppendLine("WHERE    ")
                blnPrimeiroParametro = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("PagamentoPorLanCcPessoa.Cd_Pessoa=@CdPessoa")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not blnPrimeiroParametro Then
                strSQL.AppendLine("WHERE    ")
                blnPrimeiroParametro = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("PagamentoPorLanCcPessoa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtLancamento <> Nothing Then
            If Not blnPrimeiroParametro Then
                strSQL.AppendLine("WHERE    ")
                blnPrimeiroParametro = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("PagamentoPorLanCcPessoa.Dt_Lancamento=@DtLancamento")
        End If
        If NoLancamentoCcPessoa <> 0 Then
            If Not blnPrimeiroParametro Then
                strSQL.AppendLine("WHERE    ")
                blnPrimeiroParametro = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("PagamentoPorLanCcPessoa.No_LancamentoCcPessoa=@NoLancamentoCcPessoa")
        End If

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Função que monta o script SQL de consulta de existe do objeto PagamentoPorLanCcPessoa
    ''' </summary>
    ''' <returns>SQL em formato de String</returns>
    Friend Shared Function _existeSQLSelect(ByRef CdPagamento As Integer, ByRef CdPessoa As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtLancamento As DateTime, ByRef NoLancamentoCcPessoa As Integer) As String
        ' Uses the same filters as the other selects but returns no checksum column, so a caller
        ' can see whether a matching row exists by whether any row comes back.
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        ' Cd_PessoaUsuaria is listed first here, unlike the other selects, so a reader that
        ' fetches columns by position must use this order for this query.
        strSQL.AppendLine("       PagamentoPorLanCcPessoa.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       PagamentoPorLanCcPessoa.Cd_Pagamento,")
        strSQL.AppendLine("       PagamentoPorLanCcPessoa.Cd_Pessoa,")
        strSQL.AppendLine("       PagamentoPorLanCcPessoa.Dt_Lancamento,")
        strSQL.AppendLine("       PagamentoPorLanCcPessoa.Ic_Sincronizado,")
        strSQL.AppendLine("       PagamentoPorLanCcPessoa.No_LancamentoCcPessoa")
        strSQL.AppendLine("FROM   PagamentoPorLanCcPessoa")

        Dim blnPrimeiroParametro As Boolean

        ' When every argument is zero or default, no WHERE clause is added and every row in the
        ' table matches.
        If CdPagamento <> 0 Then
            If Not blnPrimeiroParametro Then
                strSQL.AppendLine("WHERE    ")
                blnPrimeiroParametro = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("PagamentoPorLanCcPessoa.Cd_Pagamento=@CdPagamento")
        End If
        If CdPessoa <> 0 Then
            If Not blnPrimeiroParametro Then
                strSQL.AppendLine("WHERE    ")
                blnPrimeiroParametro = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("PagamentoPorLanCcPessoa.Cd_Pessoa=@CdPessoa")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not blnPrimeiroParametro Then
                strSQL.AppendLine("WHERE    ")
                blnPrimeiroParametro = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("PagamentoPorLanCcPessoa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtLancamento <> Nothing Then
            If Not blnPrimeiroParametro Then
                strSQL.AppendLine("WHERE    ")
                blnPrimeiroParametro = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("PagamentoPorLanCcPessoa.Dt_Lancamento=@DtLancamento")
        End If
        If NoLancamentoCcPessoa <> 0 Then
            If Not blnPrimeiroParametro Then
                strSQL.AppendLine("WHERE    ")
                blnPrimeiroParametro = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("PagamentoPorLanCcPessoa.No_LancamentoCcPessoa=@NoLancamentoCcPessoa")
        End If

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Função que consulta o SQL do objeto PagamentoPorLanCcPessoa
    ''' </summary>
    ''' <returns>SQL em formato de String</returns>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPagamento As Integer, ByRef CdPessoa As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtLancamento As DateTime, ByRef NoLancamentoCcPessoa As Integer) As String

        ' Returns only the BINARY_CHECKSUM of each matching row, so a caller can compare it with a
        ' No_CheckSum read earlier without loading the data columns again.
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")        
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   PagamentoPorLanCcPessoa")

        Dim blnPrimeiroParametro As Boolean

        ' The filter rules match the other selects, so the same arguments select the same rows and
        ' their checksums can be compared one to one.
        If CdPagamento <> 0 Then
            If Not blnPrimeiroParametro Then
                strSQL.AppendLine("WHERE    ")
                blnPrimeiroParametro = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("PagamentoPorLanCcPessoa.Cd_Pagamento=@CdPagamento")
        End If
        If CdPessoa <> 0 Then
            If Not blnPrimeiroParametro Then
                strSQL.AppendLine("WHERE    ")
                blnPrimeiroParametro = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("PagamentoPorLanCcPessoa.Cd_Pessoa=@CdPessoa")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not blnPrimeiroParametro Then
                strSQL.AppendLine("WHERE    ")
                blnPrimeiroParametro = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("PagamentoPorLanCcPessoa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtLancamento <> Nothing Then
            If Not blnPrimeiroParametro Then
                strSQL.AppendLine("WHERE    ")
                blnPrimeiroParametro = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("PagamentoPorLanCcPessoa.Dt_Lancamento=@DtLancamento")
        End If
        If NoLancamentoCcPessoa <> 0 Then
            If Not blnPrimeiroParametro Then
                strSQL.AppendLine("WHERE    ")
                blnPrimeiroParametro = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("PagamentoPorLanCcPessoa.No_LancamentoCcPessoa=@NoLancamentoCcPessoa")
        End If

        Return strSQL.ToString

    End Function

#End Region

#End Region

#Region "Alterar"

    ''' <summary>
    ''' Função que monta o script SQL de insert do objeto PagamentoPorLanCcPessoa
    '''</summary>
    ''' <returns>String: String SQL</returns>
    Friend Shared Function _consultarSQLInsert() As String
        ' Writes six columns from parameters named with underscores, such as @Cd_Pagamento.
        ' No_CheckSumPAF is not set here; the PAF update below writes it.
        Dim strSQL As New StringBuilder()

        strSQL.AppendLine("INSERT INTO PagamentoPorLanCcPessoa")
        strSQL.AppendLine("           (Cd_Pagamento")
        strSQL.AppendLine("           ,Cd_Pessoa")
        strSQL.AppendLine("           ,Cd_PessoaUsuaria")
        strSQL.AppendLine("           ,Dt_Lancamento")
        strSQL.AppendLine("           ,Ic_Sincronizado")
        strSQL.AppendLine("           ,No_LancamentoCcPessoa)")
        strSQL.AppendLine("VALUES")
        ' Every placeholder must be bound, because the text is fixed and has no optional parts.
        strSQL.AppendLine("           (@Cd_Pagamento")
        strSQL.AppendLine("           ,@Cd_Pessoa")
        strSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        strSQL.AppendLine("           ,@Dt_Lancamento")
        strSQL.AppendLine("           ,@Ic_Sincronizado")
        strSQL.AppendLine("           ,@No_LancamentoCcPessoa)")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Função que monta o script SQL de update do objeto PagamentoPorLanCcPessoa
    '''</summary>
    ''' <returns>String: String SQL</returns>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Only Ic_Sincronizado changes. The five other inserted columns must all be bound and all
        ' equal the row's stored values, otherwise no row is updated.
        Dim strSQL As New StringBuilder()

        strSQL.AppendLine("Update PagamentoPorLanCcPessoa")
        strSQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        ' Unlike the selects, this condition list is fixed, so a zero argument is compared as the
        ' value 0 and is not dropped.
        strSQL.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        strSQL.AppendLine("       And Cd_Pessoa = @Cd_Pessoa")
        strSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Dt_Lancamento = @Dt_Lancamento")
        strSQL.AppendLine("       And No_LancamentoCcPessoa = @No_LancamentoCcPessoa")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Função que monta o script SQL do delete do objeto PagamentoPorLanCcPessoa
    '''</summary>
    ''' <returns>String: String SQL</returns>
    Friend Shared Function _consultarSQLDelete() As String
        ' Deletes only rows equal on all five columns, the same match the update uses. Any row
        ' count that was saved through the PAF table command is not updated by this text.
        Dim strSQL As New StringBuilder()

        strSQL.AppendLine("DELETE ")
        strSQL.AppendLine("FROM   PagamentoPorLanCcPessoa")
        strSQL.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        strSQL.AppendLine("       And Cd_Pessoa = @Cd_Pessoa")
        strSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Dt_Lancamento = @Dt_Lancamento")
        strSQL.AppendLine("       And No_LancamentoCcPessoa = @No_LancamentoCcPessoa")

        Return strSQL.ToString

    End Function
#End Region

#Region "PAF"

    ''' <summary>
    ''' Funcão que monta o script SQL de update do CheckSumDeRegistro para o PAF do objeto PagamentoPorLanCcPessoa
    ''' </summary>
    ''' <returns>String: String SQL</returns>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        ' Writes No_CheckSumPAF for one row. Validating it later with
        ' _selectValidarCheckSumDeRegistroPAFSQL compares against this stored value.
        Dim strSQL As New StringBuilder()

        strSQL.AppendLine("Update PagamentoPorLanCcPessoa")
        strSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        ' Uses the same five-column match as the update and delete, so the caller binds the same
        ' five parameters here.
        strSQL.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        strSQL.AppendLine("       And Cd_Pessoa = @Cd_Pessoa")
        strSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Dt_Lancamento = @Dt_Lancamento")
        strSQL.AppendLine("       And No_LancamentoCcPessoa = @No_LancamentoCcPessoa")

        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Funcão que monta o script SQL de update do CheckSumDeTabela para o PAF do objeto PagamentoPorLanCcPessoa
    ''' </summary>
    ''' <returns>String: String SQL</returns>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        ' Saves the table's current row count into the CheckSumTabela row whose Nm_Tabela is this
        ' table's name. If the table has 12 rows, No_CheckSum becomes 12. If no such
        ' CheckSumTabela row exists, nothing is updated.
        Dim strSQL As New StringBuilder()

        strSQL.AppendLine("UPDATE CheckSumTabela")
        ' The value saved is a row count, not a checksum of the contents. It therefore changes
        ' when rows are added or removed, but not when an existing row is edited.
        strSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM PagamentoPorLanCcPessoa)")
        strSQL.AppendLine("WHERE  Nm_Tabela = 'PagamentoPorLanCcPessoa'")

        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Funcão que monta o script SQL de validação do CheckSumDeTabela para o PAF do objeto PagamentoPorLanCcPessoa
    ''' </summary>
    ''' <returns>String: String SQL</returns>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        ' Returns the current row count minus the count saved by
        ' _selectUpDateCheckSumDeTabelaPAFSQL, as Qt_DiferencaCheckSum.
        Dim strSQL As New StringBuilder

        ' Example: with 14 rows in the table and 12 saved, the result is 2, and it is 0 when
        ' nothing was added or removed since the last save. If CheckSumTabela has no row for this
        ' table, the subquery gives NULL, so the difference is NULL.
        strSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        strSQL.AppendLine("                             FROM   CheckSumTabela")
        strSQL.AppendLine("                            WHERE  Nm_Tabela = 'PagamentoPorLanCcPessoa') As Qt_DiferencaCheckSum")
        strSQL.AppendLine("FROM   PagamentoPorLanCcPessoa")

        Return strSQL.ToString

    End Function


    ''' <summary>
    ''' Funcão que monta o script SQL de validação do CheckSumDeRegistro para o PAF do objeto PagamentoPorLanCcPessoa
    ''' </summary>
    ''' <returns>String: String SQL</returns>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        ' Reads the stored No_ChecksumPAF for one row and subtracts a value computed the same way
        ' as in _selectUpDateCheckSumDeRegistroPAFSQL.
        Dim strSQL As New StringBuilder()

        strSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        ' The row is picked by the same five-column match used when the value was stored, so the
        ' caller binds the same five parameters.
        strSQL.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        strSQL.AppendLine("       And Cd_Pessoa = @Cd_Pessoa")
        strSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Dt_Lancamento = @Dt_Lancamento")
        strSQL.AppendLine("       And No_LancamentoCcPessoa = @No_LancamentoCcPessoa")

        Return strSQL.ToString
    End Function

#End Region

End Class
