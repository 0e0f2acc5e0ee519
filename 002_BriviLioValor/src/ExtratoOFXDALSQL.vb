' Builds the SQL text for the ExtratoOFX table: a counter-based identifier, filtered and key-based
' selects, an existence check, a checksum lookup, insert, update, delete and a query for entries
' with no reconciliation. Every method only returns a string, so the caller binds the values by
' placeholder name. The select and checksum placeholders have no underscore (@CdAgencia), while
' insert, update and delete use underscores (@Cd_Agencia). Optional filters are written only when
' their argument is non-zero or non-empty, so the caller must supply exactly the placeholders that
' the same tests produce. The full selects and the checksum select use the same BINARY_CHECKSUM(*)
' expression over the same key filter, so both compute the value the same way for a row.
Option Strict Off
Option Explicit On

''' <summary>
''' Has no fields or state; every member is Friend Shared and returns a new string on each call.
''' </summary>
Class ExtratoOFXDALSQL

#Region " Declarações "

    ''' <summary>
    ''' Consultar Select Identificador SQL da entidade ExtratoOFX
    ''' </summary>
    ''' <returns>Retorna o select</returns>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        ' Returns one batch that reads the counter and then increments it inside one transaction,
        ' so the number it returns is the value before the increment.
        Dim vSQL As New System.Text.StringBuilder
        vSQL.AppendLine("BEGIN TRANSACTION")
        ' The number is text concatenation, not addition. For example, No_Sequencial 57 and No_BD
        ' 3 give "57" & "3" = "573", converted to 573. When the counter reaches 58 the next id is
        ' 583. A joined text longer than the integer range makes the outer Convert fail on the
        ' server.
        vSQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' Parametro is cross joined, so the select returns one row for each Parametro row.
        ' UPDLOCK, HOLDLOCK keeps a second session from reading the counter until this one commits.
        vSQL.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro")
        ' Only the counter row named Cd_ExtratoOFX is read. If that row is missing, the select
        ' returns nothing and the update changes no row.
        vSQL.AppendLine("WHERE   Nm_Atributo = 'Cd_ExtratoOFX'")
        ' The update comes after the select in the same batch, so a call never returns the value
        ' it has just written.
        vSQL.AppendLine("UPDATE SequenciadorGeral ")
        vSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        vSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_ExtratoOFX'")
        ' The commit releases the locks that UPDLOCK and HOLDLOCK took on the counter row. Until
        ' it runs, other sessions wait at the select.
        vSQL.AppendLine("COMMIT TRANSACTION")
        Return vSQL.ToString
    End Function

    ''' <summary>
    ''' Consultar Select SQL da entidade ExtratoOFX
    ''' </summary>
    ''' <param name="CdAgencia">Codigo da entidade ExtratoOFX utilizado no filtro de pesquisa</param>
    ''' <param name="CdBanco">Codigo da entidade ExtratoOFX utilizado no filtro de pesquisa</param>
    ''' <param name="CdConta">Codigo da entidade ExtratoOFX utilizado no filtro de pesquisa</param>
    ''' <param name="CdExtratoOFX">Codigo da entidade ExtratoOFX utilizado no filtro de pesquisa</param>
    ''' <param name="CdPessoaUsuaria">Codigo da entidade ExtratoOFX utilizado no filtro de pesquisa</param>
    ''' <returns>Retorna o select</returns>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdAgencia As Integer = 0, Optional ByVal CdBanco As Integer = 0, Optional ByVal CdConta As Integer = 0, Optional ByVal CdExtratoOFX As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsTipoTransacao As String = "", Optional ByVal DtTransacao As Date = Nothing, Optional ByVal NoDocumento As Long = 0) As String
        ' Each filter is added only when its argument differs from its default, so an argument of
        ' 0, "" or an unset date means "no filter". A real code of 0 therefore cannot be searched.
        ' With every argument at its default, the query has no WHERE and returns all rows. For
        ' example, CdBanco=1 and CdConta=5 produce "WHERE Cd_Banco=@CdBanco And
        ' Cd_Conta=@CdConta".
        Dim vSQL As New System.Text.StringBuilder
        vSQL.AppendLine("SELECT ")
        vSQL.AppendLine("       ExtratoOFX.Cd_Agencia,")
        vSQL.AppendLine("       ExtratoOFX.Cd_Banco,")
        vSQL.AppendLine("       ExtratoOFX.Cd_Conta,")
        vSQL.AppendLine("       ExtratoOFX.Cd_ExtratoOFX,")
        vSQL.AppendLine("       ExtratoOFX.Cd_PessoaUsuaria,")
        vSQL.AppendLine("       ExtratoOFX.Ds_Historico,")
        vSQL.AppendLine("       ExtratoOFX.Ds_IdentificacaoTransacao,")
        vSQL.AppendLine("       ExtratoOFX.Ds_TipoTransacao,")
        vSQL.AppendLine("       ExtratoOFX.Dt_Transacao,")
        vSQL.AppendLine("       ExtratoOFX.No_Documento,")
        vSQL.AppendLine("       ExtratoOFX.Vl_Transacao,")
        vSQL.AppendLine("       ExtratoOFX.Cd_ConciliacaoOFX,")
        ' BINARY_CHECKSUM(*) covers every column of the ExtratoOFX row, not only the ones listed
        ' above.
        vSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        vSQL.AppendLine("FROM   ExtratoOFX")
        ' vJaFoiPreenchida starts as False, so the first filter written gets WHERE and every later
        ' one gets And. The same pattern repeats in each optional block.
        Dim vJaFoiPreenchida As Boolean
        If CdAgencia <> 0 Then
            If vJaFoiPreenchida = False Then
                vSQL.AppendLine("WHERE    ")
                vJaFoiPreenchida = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ExtratoOFX.Cd_Agencia=@CdAgencia")
        End If
        If CdBanco <> 0 Then
            If vJaFoiPreenchida = False Then
                vSQL.AppendLine("WHERE    ")
                vJaFoiPreenchida = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ExtratoOFX.Cd_Banco=@CdBanco")
        End If
        If CdConta <> 0 Then
            If vJaFoiPreenchida = False Then
                vSQL.AppendLine("WHERE    ")
                vJaFoiPreenchida = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ExtratoOFX.Cd_Conta=@CdConta")
        End If
        If CdExtratoOFX <> 0 Then
            If vJaFoiPreenchida = False Then
                vSQL.AppendLine("WHERE    ")
                vJaFoiPreenchida = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ExtratoOFX.Cd_ExtratoOFX=@CdExtratoOFX")
        End If
        If CdPessoaUsuaria <> 0 Then
            If vJaFoiPreenchida = False Then
                vSQL.AppendLine("WHERE    ")
                vJaFoiPreenchida = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ExtratoOFX.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' DsTipoTransacao must not be Nothing, because Trim is called on it.
        If DsTipoTransacao.Trim <> "" Then
            If vJaFoiPreenchida = False Then
                vSQL.AppendLine("WHERE    ")
                vJaFoiPreenchida = True
            Else
                vSQL.AppendLine("         And ")
            End If
            ' Only the column is upper-cased here. The bound value must already be in upper case
            ' for the match to ignore case, and it must carry any % wildcards itself.
            vSQL.AppendLine("Upper(ExtratoOFX.Ds_TipoTransacao) Like @DsTipoTransacao")
        End If
        ' #12:00:00 AM# is the default Date value (Nothing), so an unset date adds no filter. A
        ' set date is compared with =, so its time part must match the stored value exactly.
        If DtTransacao <> #12:00:00 AM# Then
            If vJaFoiPreenchida = False Then
                vSQL.AppendLine("WHERE    ")
                vJaFoiPreenchida = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ExtratoOFX.Dt_Transacao=@DtTransacao")
        End If
        If NoDocumento <> 0 Then
            If vJaFoiPreenchida = False Then
                vSQL.AppendLine("WHERE    ")
                vJaFoiPreenchida = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ExtratoOFX.No_Documento=@NoDocumento")
        End If
        Return vSQL.ToString
    End Function

    ''' <summary>
    ''' Obter Select SQL da entidade ExtratoOFX
    ''' </summary>
    ''' <param name="CdExtratoOFX">Codigo da entidade ExtratoOFX utilizado no filtro de pesquisa</param>
    ''' <param name="CdPessoaUsuaria">Codigo da entidade ExtratoOFX utilizado no filtro de pesquisa</param>
    ''' <returns>Retorna o select</returns>
    Friend Shared Function _obterSQLSelect(ByRef CdExtratoOFX As Integer, ByRef CdPessoaUsuaria As Integer) As String
        ' Selects the same columns as _consultarSQLSelect but filters only on the key pair used by
        ' update and delete. With both arguments non-zero it targets at most that pair's rows, and
        ' with both zero it returns the whole table. The ByRef arguments are read, never changed.
        Dim vSQL As New System.Text.StringBuilder
        vSQL.AppendLine("SELECT ")
        vSQL.AppendLine("       ExtratoOFX.Cd_Agencia,")
        vSQL.AppendLine("       ExtratoOFX.Cd_Banco,")
        vSQL.AppendLine("       ExtratoOFX.Cd_Conta,")
        vSQL.AppendLine("       ExtratoOFX.Cd_ExtratoOFX,")
        vSQL.AppendLine("       ExtratoOFX.Cd_PessoaUsuaria,")
        vSQL.AppendLine("       ExtratoOFX.Ds_Historico,")
        vSQL.AppendLine("       ExtratoOFX.Ds_IdentificacaoTransacao,")
        vSQL.AppendLine("       ExtratoOFX.Ds_TipoTransacao,")
        vSQL.AppendLine("       ExtratoOFX.Dt_Transacao,")
        vSQL.AppendLine("       ExtratoOFX.No_Documento,")
        vSQL.AppendLine("       ExtratoOFX.Vl_Transacao,")
        vSQL.AppendLine("       ExtratoOFX.Cd_ConciliacaoOFX,")
        vSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        vSQL.AppendLine("FROM   ExtratoOFX")
        Dim vJaFoiPreenchida As Boolean
        If CdExtratoOFX <> 0 Then
            If vJaFoiPreenchida = False Then
                vSQL.AppendLine("WHERE    ")
                vJaFoiPreenchida = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ExtratoOFX.Cd_ExtratoOFX=@CdExtratoOFX")
        End If
        If CdPessoaUsuaria <> 0 Then
            If vJaFoiPreenchida = False Then
                vSQL.AppendLine("WHERE    ")
                vJaFoiPreenchida = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ExtratoOFX.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return vSQL.ToString
    End Function

    ''' <summary>
    ''' Existe Select SQL da entidade ExtratoOFX
    ''' </summary>
    ''' <returns>Retorna o select</returns>
    Friend Shared Function _existeSQLSelect() As String
        ' Unlike the other selects, the WHERE here is fixed: all seven placeholders are always
        ' present and must all be supplied. An empty result means no row has that combination. A
        ' NULL parameter never matches, because = with NULL is never true. No checksum column is
        ' returned.
        Dim vSQL As New System.Text.StringBuilder
        vSQL.AppendLine("SELECT ")
        vSQL.AppendLine("       ExtratoOFX.Cd_Agencia,")
        vSQL.AppendLine("       ExtratoOFX.Cd_Banco,")
        vSQL.AppendLine("       ExtratoOFX.Cd_Conta,")
        vSQL.AppendLine("       ExtratoOFX.Cd_ExtratoOFX,")
        vSQL.AppendLine("       ExtratoOFX.Cd_PessoaUsuaria,")
        vSQL.AppendLine("       ExtratoOFX.Ds_Historico,")
        vSQL.AppendLine("       ExtratoOFX.Ds_IdentificacaoTransacao,")
        vSQL.AppendLine("       ExtratoOFX.Ds_TipoTransacao,")
        vSQL.AppendLine("       ExtratoOFX.Dt_Transacao,")
        vSQL.AppendLine("       ExtratoOFX.No_Documento,")
        vSQL.AppendLine("       ExtratoOFX.Vl_Transacao,")
        vSQL.AppendLine("       ExtratoOFX.Cd_ConciliacaoOFX")
        vSQL.AppendLine("FROM   ExtratoOFX")
        vSQL.AppendLine("Where  ExtratoOFX.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        vSQL.AppendLine("       And ExtratoOFX.Cd_Agencia =@CdAgencia")
        vSQL.AppendLine("       And ExtratoOFX.Cd_Banco =@CdBanco")
        vSQL.AppendLine("       And ExtratoOFX.Cd_Conta =@CdConta")
        vSQL.AppendLine("       And ExtratoOFX.Vl_Transacao =@VlTransacao")
        vSQL.AppendLine("       And ExtratoOFX.Dt_Transacao =@DtTransacao")
        vSQL.AppendLine("       And ExtratoOFX.No_Documento =@NoDocumento")
        Return vSQL.ToString
    End Function

    ''' <summary>
    ''' Obter NoCheckSum Select SQL da entidade ExtratoOFX
    ''' </summary>
    ''' <param name="CdExtratoOFX">Codigo da entidade ExtratoOFX utilizado no filtro de pesquisa</param>
    ''' <param name="CdPessoaUsuaria">Codigo da entidade ExtratoOFX utilizado no filtro de pesquisa</param>
    ''' <returns>Retorna o select</returns>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdExtratoOFX As Integer, ByRef CdPessoaUsuaria As Integer) As String
        ' Uses the same filters as _obterSQLSelect, so for the same arguments it returns the
        ' checksum of the same rows that select would return.
        Dim vSQL As New System.Text.StringBuilder
        vSQL.AppendLine("SELECT ")
        vSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        vSQL.AppendLine("FROM   ExtratoOFX")
        Dim vJaFoiPreenchida As Boolean
        If CdExtratoOFX <> 0 Then
            If vJaFoiPreenchida = False Then
                vSQL.AppendLine("WHERE    ")
                vJaFoiPreenchida = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ExtratoOFX.Cd_ExtratoOFX=@CdExtratoOFX")
        End If
        If CdPessoaUsuaria <> 0 Then
            If vJaFoiPreenchida = False Then
                vSQL.AppendLine("WHERE    ")
                vJaFoiPreenchida = True
            Else
                vSQL.AppendLine("         And ")
            End If
            vSQL.AppendLine("ExtratoOFX.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return vSQL.ToString
    End Function

    ''' <summary>
    ''' Consultar Insert SQL da entidade ExtratoOFX
    ''' </summary>
    ''' <returns>Retorna o select</returns>
    Friend Shared Function _consultarSQLInsert() As String
        ' Cd_ExtratoOFX is an explicit parameter, so the caller must obtain the key before
        ' inserting, for instance from the number returned by _consultarSQLSelectIdentificador.
        Dim vSQL As New System.Text.StringBuilder
        vSQL.AppendLine("INSERT INTO ExtratoOFX")
        vSQL.AppendLine("           (Cd_ExtratoOFX")
        vSQL.AppendLine("           ,Cd_Agencia")
        vSQL.AppendLine("           ,Cd_Banco")
        vSQL.AppendLine("           ,Cd_Conta")
        vSQL.AppendLine("           ,Cd_PessoaUsuaria")
        vSQL.AppendLine("           ,Ds_Historico")
        vSQL.AppendLine("           ,Ds_IdentificacaoTransacao")
        vSQL.AppendLine("           ,Ds_TipoTransacao")
        vSQL.AppendLine("           ,Dt_Transacao")
        vSQL.AppendLine("           ,No_Documento")
        vSQL.AppendLine("           ,Vl_Transacao")
        vSQL.AppendLine("           ,Cd_ConciliacaoOFX)")
        vSQL.AppendLine("VALUES")
        vSQL.AppendLine("           (@Cd_ExtratoOFX")
        vSQL.AppendLine("           ,@Cd_Agencia")
        vSQL.AppendLine("           ,@Cd_Banco")
        vSQL.AppendLine("           ,@Cd_Conta")
        vSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        vSQL.AppendLine("           ,@Ds_Historico")
        vSQL.AppendLine("           ,@Ds_IdentificacaoTransacao")
        vSQL.AppendLine("           ,@Ds_TipoTransacao")
        vSQL.AppendLine("           ,@Dt_Transacao")
        vSQL.AppendLine("           ,@No_Documento")
        vSQL.AppendLine("           ,@Vl_Transacao")
        vSQL.AppendLine("           ,@Cd_ConciliacaoOFX)")
        Return vSQL.ToString
    End Function

    ''' <summary>
    ''' Consultar Update SQL da entidade ExtratoOFX
    ''' </summary>
    ''' <returns>Retorna o select</returns>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Cd_ExtratoOFX and Cd_PessoaUsuaria appear only in the WHERE, so the key is never
        ' changed. Every other column is overwritten, so the caller must supply all of them,
        ' including unchanged values. The WHERE has no checksum condition.
        Dim vSQL As New System.Text.StringBuilder
        vSQL.AppendLine("Update ExtratoOFX")
        vSQL.AppendLine("SET    Cd_Agencia = @Cd_Agencia")
        vSQL.AppendLine("      ,Cd_Banco = @Cd_Banco")
        vSQL.AppendLine("      ,Cd_Conta = @Cd_Conta")
        vSQL.AppendLine("      ,Ds_Historico = @Ds_Historico")
        vSQL.AppendLine("      ,Ds_IdentificacaoTransacao = @Ds_IdentificacaoTransacao")
        vSQL.AppendLine("      ,Ds_TipoTransacao = @Ds_TipoTransacao")
        vSQL.AppendLine("      ,Dt_Transacao = @Dt_Transacao")
        vSQL.AppendLine("      ,No_Documento = @No_Documento")
        vSQL.AppendLine("      ,Vl_Transacao = @Vl_Transacao")
        vSQL.AppendLine("      ,Cd_ConciliacaoOFX = @Cd_ConciliacaoOFX")
        vSQL.AppendLine("WHERE  Cd_ExtratoOFX = @Cd_ExtratoOFX")
        vSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return vSQL.ToString
    End Function

    ''' <summary>
    ''' Consultar Delete SQL da entidade ExtratoOFX
    ''' </summary>
    ''' <returns>Retorna o select</returns>
    Friend Shared Function _consultarSQLDelete() As String
        ' Deletes by the same key pair used in the update's WHERE, so at most the rows for that
        ' pair are removed.
        Dim vSQL As New System.Text.StringBuilder
        vSQL.AppendLine("DELETE ")
        vSQL.AppendLine("FROM   ExtratoOFX")
        vSQL.AppendLine("WHERE  Cd_ExtratoOFX = @Cd_ExtratoOFX")
        vSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return vSQL.ToString
    End Function

    Friend Shared Function _consultarExtratoOfxNaoConciliadoSQL(ByRef DtInicial As Date, ByRef DtFinal As Date, ByRef CdBanco As Integer, ByRef CdAgencia As Integer, ByRef CdConta As Integer) As String

        Dim vSQL As New System.Text.StringBuilder

        vSQL.AppendLine("")
        vSQL.AppendLine("Select ExtratoOFX.Cd_PessoaUsuaria")
        vSQL.AppendLine("      ,ExtratoOFX.Cd_ExtratoOFX")
        vSQL.AppendLine("      ,ExtratoOFX.Cd_Banco")
        vSQL.AppendLine("      ,ExtratoOFX.Cd_Agencia")
        vSQL.AppendLine("      ,ExtratoOFX.Cd_Conta")
        vSQL.AppendLine("      ,ExtratoOFX.Ds_TipoTransacao")
        vSQL.AppendLine("      ,ExtratoOFX.Dt_Transacao")
        vSQL.AppendLine("      ,ExtratoOFX.Vl_Transacao")
        vSQL.AppendLine("      ,ExtratoOFX.Ds_IdentificacaoTransacao")
        vSQL.AppendLine("      ,ExtratoOFX.No_Documento")
        vSQL.AppendLine("      ,ExtratoOFX.Ds_Historico")
        vSQL.AppendLine("      ,ExtratoOFX.Cd_ConciliacaoOFX")
        vSQL.AppendLine("From   ExtratoOFX")
        ' The LEFT JOIN contributes no selected column and cannot drop ExtratoOFX rows. Together
        ' with the IS NULL test below, the joined ConciliacaoOFX columns are always NULL.
        vSQL.AppendLine("       LEFT JOIN ConciliacaoOFX ON ConciliacaoOFX.Cd_PessoaUsuaria = ExtratoOFX.Cd_PessoaUsuaria")
        vSQL.AppendLine("                 And ConciliacaoOFX.Cd_ConciliacaoOFX = ExtratoOFX.Cd_ConciliacaoOFX")
        vSQL.AppendLine("WHERE ExtratoOFX.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Keeps only entries that are not linked to any reconciliation.
        vSQL.AppendLine("      And ExtratoOFX.Cd_ConciliacaoOFX Is NULL")
        If (CdBanco > 0) Then
            vSQL.AppendLine("	  And ExtratoOFX.Cd_Banco = @CdBanco")
        End If

        If (CdAgencia > 0) Then
            vSQL.AppendLine("      And ExtratoOFX.Cd_Agencia = @CdAgencia")
        End If

        If (CdConta > 0) Then
            vSQL.AppendLine("      And ExtratoOFX.Cd_Conta = @CdConta")

        End If

        ' The date range applies only when both dates are set; if only one is set, no date filter
        ' is written. CONVERT(date, ...) drops the time part of the transaction, so an entry at
        ' 15:30 on the final day still falls within BETWEEN.
        If (DtInicial <> Nothing AndAlso DtFinal <> Nothing) Then
            vSQL.AppendLine("       And CONVERT(date, ExtratoOFX.Dt_Transacao) between @DtInicial And @DtFinal")
        End If

        ' Sorts by date ascending, then by larger values first within a date, then by
        ' Cd_ExtratoOFX, so rows with equal date and value keep a fixed order.
        vSQL.AppendLine("ORDER BY ExtratoOFX.Dt_Transacao, ExtratoOFX.Vl_Transacao DESC, ExtratoOFX.Cd_ExtratoOFX")

        Return vSQL.ToString()

    End Function

#End Region 'Declarãções

End Class
