' Builds the SQL text for reading, counting, inserting, updating and deleting loyalty-discount
' records in DescontoFidelidadeAdministradora, joined where needed to its nota (NotaSaida) and
' abastecimento child tables. Every Shared function only returns a string. The caller must execute
' it and bind each named @parameter it contains. The filtered SELECT builders add a condition only
' for arguments that differ from their default (zero, blank string or Nothing date). A local
' v_Where flag decides whether each condition opens with WHERE or joins with And. Parameter names
' differ between groups: the filters use @CdPessoaUsuaria style, while INSERT, UPDATE and DELETE
' use @Cd_PessoaUsuaria style.
Imports System.Text

Friend Class DescontoFidelidadeAdministradoraDALSQL


    ''' <summary>
    ''' Returns a two-statement batch that reads the next code and then advances the counter, so
    ''' both statements must run together in one execution. SequenciadorGeral and Parametro are
    ''' listed without a join condition, so one row comes back for each Parametro row whose pairing
    ''' passes the Nm_Atributo filter.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder

        ' The code is the counter's digits followed by No_BD's digits, read back as an integer.
        ' For example, No_Sequencial 57 and No_BD 3 become the text '573' and then 573. The
        ' concatenated text must still fit an SQL integer, or the conversion fails.
        sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        sql.AppendLine("FROM    SequenciadorGeral, Parametro")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_DescontoFidelidadeAdministradora'")
        ' The UPDATE runs after the SELECT, so the returned code uses the value before the
        ' increment. The next call then sees the counter one higher.
        sql.AppendLine("UPDATE SequenciadorGeral ")
        sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_DescontoFidelidadeAdministradora'")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Each optional argument adds exactly one condition, and leaving it at its default omits that
    ''' condition. Called with no arguments, the text has no WHERE and selects every row. The result
    ''' adds a readable status label and a row checksum to the stored columns.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdDescontoFidelidadeAdministradora As Integer = 0,
                                               Optional ByVal CdPessoaUsuaria As Integer = 0,
                                               Optional ByVal CdProgramaFidelidadeAdministradora As Integer = 0,
                                               Optional ByVal DsCPFCliente As String = "",
                                               Optional ByVal DsIdentificacaoVenda As String = "",
                                               Optional ByVal DtDescontoFidelidadeAdministradora As Date = Nothing,
                                               Optional ByVal NoStatus As Integer = 0,
                                               Optional ByVal CdTipoNF As Integer = 0,
                                               Optional ByVal NoNota As Integer = 0,
                                               Optional ByVal CdAbastecimento As Integer = 0,
                                               Optional ByVal DtInicial As Date = Nothing,
                                               Optional ByVal DtFinal As Date = Nothing) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Cd_DescontoFidelidadeAdministradora,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Cd_PessoaUsuaria,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ds_CPFCliente,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ds_IdentificacaoVenda,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ds_JSon,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Dt_DescontoFidelidadeAdministradora,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ic_Sincronizado,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.No_BDFezAtualizacao,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.No_Status,")
        ' Status codes 1 to 5 map to labels. Any other value, or NULL, yields NULL in Ds_Status.
        sql.AppendLine("       Case DescontoFidelidadeAdministradora.No_Status When 1 Then 'PENDENTE'")
        sql.AppendLine("                                                       When 2 Then 'NEGADO'")
        sql.AppendLine("						                               When 3 Then 'AUTORIZADO'")
        sql.AppendLine("						                               When 4 Then 'CANCELADO'")
        sql.AppendLine("						                               When 5 Then 'CONFIRMADO'")
        sql.AppendLine("       End As Ds_Status,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Vl_Compra,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Vl_Desconto,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ds_JSonConfirmacao,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ds_IdentificacaoVendaConfirmacao,")
        ' BINARY_CHECKSUM(*) covers every column of the FROM clause, including the joined tables'
        ' columns, not only the listed ones. _obterSQLSelect and _obterNoCheckSumSQLSelect use the
        ' same joins, so their checksums agree with this one for the same unchanged row.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   DescontoFidelidadeAdministradora")
        ' LEFT JOINs keep discounts that have no nota or abastecimento row. A discount with
        ' several matching child rows appears once per combination of them. Both joins match on
        ' the user and the discount code together.
        sql.AppendLine("       LEFT JOIN DescontoFidelidadeAdministradoraNotaSaida ON DescontoFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria = DescontoFidelidadeAdministradora.Cd_PessoaUsuaria")
        sql.AppendLine("       	                                                  AND DescontoFidelidadeAdministradoraNotaSaida.Cd_DescontoFidelidadeAdministradora  = DescontoFidelidadeAdministradora.Cd_DescontoFidelidadeAdministradora")
        sql.AppendLine("       LEFT JOIN DescontoFidelidadeAdministradoraAbastecimento ON DescontoFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria = DescontoFidelidadeAdministradora.Cd_PessoaUsuaria")
        sql.AppendLine("       	                                                      AND DescontoFidelidadeAdministradoraAbastecimento.Cd_DescontoFidelidadeAdministradora  = DescontoFidelidadeAdministradora.Cd_DescontoFidelidadeAdministradora")


        ' Starts False by VB default and turns True at the first active filter, after which each
        ' filter is prefixed with And. For example, CdPessoaUsuaria 2 and NoStatus 3 give WHERE
        ' ... Cd_PessoaUsuaria=@CdPessoaUsuaria And ... No_Status=@NoStatus.
        Dim v_Where As Boolean

        ' Zero means "no filter", so code 0 can never be searched for through this function.
        If CdDescontoFidelidadeAdministradora <> 0 Then
            If Not v_Where Then
                sql.AppendLine("WHERE    ")
                v_Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("DescontoFidelidadeAdministradora.Cd_DescontoFidelidadeAdministradora=@CdDescontoFidelidadeAdministradora")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not v_Where Then
                sql.AppendLine("WHERE    ")
                v_Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("DescontoFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProgramaFidelidadeAdministradora <> 0 Then
            If Not v_Where Then
                sql.AppendLine("WHERE    ")
                v_Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("DescontoFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora=@CdProgramaFidelidadeAdministradora")
        End If
        ' Whitespace-only text counts as absent. The argument must not be Nothing, because Trim is
        ' called on it directly. No wildcards are added here, so the bound value alone decides
        ' whether Like matches exactly or partially.
        If DsCPFCliente.Trim <> "" Then
            If Not v_Where Then
                sql.AppendLine("WHERE    ")
                v_Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(DescontoFidelidadeAdministradora.Ds_CPFCliente) Like @DsCPFCliente")
        End If
        ' Same rules as the CPF filter: blank means absent, and any Like wildcards must already be
        ' in the bound value.
        If DsIdentificacaoVenda.Trim <> "" Then
            If Not v_Where Then
                sql.AppendLine("WHERE    ")
                v_Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(DescontoFidelidadeAdministradora.Ds_IdentificacaoVenda) Like @DsIdentificacaoVenda")
        End If
        ' A Date left at Nothing equals Date.MinValue, which is what this test detects. The
        ' condition is exact equality, so the time part of the bound value must match too.
        If DtDescontoFidelidadeAdministradora <> Nothing Then
            If Not v_Where Then
                sql.AppendLine("WHERE    ")
                v_Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("DescontoFidelidadeAdministradora.Dt_DescontoFidelidadeAdministradora=@DtDescontoFidelidadeAdministradora")
        End If
        ' Zero means no status filter. Only nonzero codes restrict the result, for instance 3 for
        ' the AUTORIZADO label above.
        If NoStatus <> 0 Then
            If Not v_Where Then
                sql.AppendLine("WHERE    ")
                v_Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("DescontoFidelidadeAdministradora.No_Status=@NoStatus")
        End If
        ' This and the next two filters test columns of the LEFT-joined child tables. A discount
        ' without a matching child row has NULL there and is dropped, so using one of them keeps
        ' only discounts that have that child row.
        If CdTipoNF <> 0 Then
            If Not v_Where Then
                sql.AppendLine("WHERE    ")
                v_Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("DescontoFidelidadeAdministradoraNotaSaida.Cd_TipoNF=@CdTipoNF")
        End If
        If NoNota <> 0 Then
            If Not v_Where Then
                sql.AppendLine("WHERE    ")
                v_Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("DescontoFidelidadeAdministradoraNotaSaida.No_Nota=@NoNota")
        End If
        ' Filters through the abastecimento join. Combined with a nota filter, a row must satisfy
        ' both, so a discount needs both child rows to be returned.
        If CdAbastecimento <> 0 Then
            If Not v_Where Then
                sql.AppendLine("WHERE    ")
                v_Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("DescontoFidelidadeAdministradoraAbastecimento.Cd_Abastecimento=@CdAbastecimento")
        End If

        ' The range applies only when both ends are given; a single date is ignored. Converting
        ' the stored value to Date drops its time, so any moment on the DtFinal day is still
        ' inside the range.
        If DtInicial <> Nothing AndAlso DtFinal <> Nothing Then
            If Not v_Where Then
                sql.AppendLine("WHERE    ")
                v_Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Convert(Date,DescontoFidelidadeAdministradora.Dt_DescontoFidelidadeAdministradora) Between @DtInicial And @DtFinal")
        End If

        ' No ORDER BY is added, so row order is whatever the server returns.
        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns the same columns as _consultarSQLSelect except the Ds_Status label, filtered only by
    ''' the two key parts. The ByRef arguments are only read. If both are zero, no WHERE is written
    ''' and every row is selected.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdDescontoFidelidadeAdministradora As Integer,
                                           ByRef CdPessoaUsuaria As Integer) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Cd_DescontoFidelidadeAdministradora,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Cd_PessoaUsuaria,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ds_CPFCliente,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ds_IdentificacaoVenda,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ds_JSon,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Dt_DescontoFidelidadeAdministradora,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ic_Sincronizado,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.No_BDFezAtualizacao,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.No_Status,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Vl_Compra,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Vl_Desconto,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ds_JSonConfirmacao,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ds_IdentificacaoVendaConfirmacao,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   DescontoFidelidadeAdministradora")
        sql.AppendLine("       LEFT JOIN DescontoFidelidadeAdministradoraNotaSaida ON DescontoFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria = DescontoFidelidadeAdministradora.Cd_PessoaUsuaria")
        sql.AppendLine("       	                                                  AND DescontoFidelidadeAdministradoraNotaSaida.Cd_DescontoFidelidadeAdministradora  = DescontoFidelidadeAdministradora.Cd_DescontoFidelidadeAdministradora")
        sql.AppendLine("       LEFT JOIN DescontoFidelidadeAdministradoraAbastecimento ON DescontoFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria = DescontoFidelidadeAdministradora.Cd_PessoaUsuaria")
        sql.AppendLine("       	                                                      AND DescontoFidelidadeAdministradoraAbastecimento.Cd_DescontoFidelidadeAdministradora  = DescontoFidelidadeAdministradora.Cd_DescontoFidelidadeAdministradora")

        ' Same first-WHERE-then-And logic as the main query. With only one key nonzero, the text
        ' filters by that part alone.
        Dim v_Where As Boolean

        If CdDescontoFidelidadeAdministradora <> 0 Then
            If Not v_Where Then
                sql.AppendLine("WHERE    ")
                v_Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("DescontoFidelidadeAdministradora.Cd_DescontoFidelidadeAdministradora=@CdDescontoFidelidadeAdministradora")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not v_Where Then
                sql.AppendLine("WHERE    ")
                v_Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("DescontoFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If


        Return sql.ToString

    End Function

    ''' <summary>
    ''' Reads only the main table, with no joins and no checksum, so each matching discount appears
    ''' once however many child rows it has. The ByRef arguments are only read, and zero for both
    ''' removes the WHERE.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdDescontoFidelidadeAdministradora As Integer,
                                            ByRef CdPessoaUsuaria As Integer) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Cd_DescontoFidelidadeAdministradora,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Cd_PessoaUsuaria,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ds_CPFCliente,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ds_IdentificacaoVenda,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ds_JSon,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Dt_DescontoFidelidadeAdministradora,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ic_Sincronizado,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.No_BDFezAtualizacao,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.No_Status,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Vl_Compra,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Vl_Desconto,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ds_JSonConfirmacao,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ds_IdentificacaoVendaConfirmacao")
        sql.AppendLine("FROM   DescontoFidelidadeAdministradora")

        Dim v_Where As Boolean

        If CdDescontoFidelidadeAdministradora <> 0 Then
            If Not v_Where Then
                sql.AppendLine("WHERE    ")
                v_Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("DescontoFidelidadeAdministradora.Cd_DescontoFidelidadeAdministradora=@CdDescontoFidelidadeAdministradora")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not v_Where Then
                sql.AppendLine("WHERE    ")
                v_Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("DescontoFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Selects only the checksum, over the same joins as the full selects. The value can therefore
    ''' be compared with No_CheckSum read earlier for the same key. A discount with several child
    ''' rows returns several checksums.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdDescontoFidelidadeAdministradora As Integer,
                                                     ByRef CdPessoaUsuaria As Integer) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   DescontoFidelidadeAdministradora")
        sql.AppendLine("       LEFT JOIN DescontoFidelidadeAdministradoraNotaSaida ON DescontoFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria = DescontoFidelidadeAdministradora.Cd_PessoaUsuaria")
        sql.AppendLine("       	                                                  AND DescontoFidelidadeAdministradoraNotaSaida.Cd_DescontoFidelidadeAdministradora  = DescontoFidelidadeAdministradora.Cd_DescontoFidelidadeAdministradora")
        sql.AppendLine("       LEFT JOIN DescontoFidelidadeAdministradoraAbastecimento ON DescontoFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria = DescontoFidelidadeAdministradora.Cd_PessoaUsuaria")
        sql.AppendLine("       	                                                      AND DescontoFidelidadeAdministradoraAbastecimento.Cd_DescontoFidelidadeAdministradora  = DescontoFidelidadeAdministradora.Cd_DescontoFidelidadeAdministradora")

        Dim v_Where As Boolean

        ' Zero keys are skipped as in the other builders, so passing both as zero returns a
        ' checksum for every joined row.
        If CdDescontoFidelidadeAdministradora <> 0 Then
            If Not v_Where Then
                sql.AppendLine("WHERE    ")
                v_Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("DescontoFidelidadeAdministradora.Cd_DescontoFidelidadeAdministradora=@CdDescontoFidelidadeAdministradora")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not v_Where Then
                sql.AppendLine("WHERE    ")
                v_Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("DescontoFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Every column, including both key parts, is supplied by the caller through underscore-named
    ''' parameters. Nothing here generates the code or writes the child nota/abastecimento rows.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO DescontoFidelidadeAdministradora")
        sql.AppendLine("           (Cd_DescontoFidelidadeAdministradora")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_ProgramaFidelidadeAdministradora")
        sql.AppendLine("           ,Ds_CPFCliente")
        sql.AppendLine("           ,Ds_IdentificacaoVenda")
        sql.AppendLine("           ,Ds_JSon")
        sql.AppendLine("           ,Dt_DescontoFidelidadeAdministradora")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_BDFezAtualizacao")
        sql.AppendLine("           ,No_Status")
        sql.AppendLine("           ,Vl_Compra")
        sql.AppendLine("           ,Vl_Desconto")
        sql.AppendLine("           ,Ds_JSonConfirmacao")
        sql.AppendLine("           ,Ds_IdentificacaoVendaConfirmacao)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_DescontoFidelidadeAdministradora")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_ProgramaFidelidadeAdministradora")
        sql.AppendLine("           ,@Ds_CPFCliente")
        sql.AppendLine("           ,@Ds_IdentificacaoVenda")
        sql.AppendLine("           ,@Ds_JSon")
        sql.AppendLine("           ,@Dt_DescontoFidelidadeAdministradora")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_BDFezAtualizacao")
        sql.AppendLine("           ,@No_Status")
        sql.AppendLine("           ,@Vl_Compra")
        sql.AppendLine("           ,@Vl_Desconto")
        sql.AppendLine("           ,@Ds_JSonConfirmacao")
        sql.AppendLine("           ,@Ds_IdentificacaoVendaConfirmacao)")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Both key parts appear only in the WHERE, so a record's code and user never change through
    ''' this statement. Every other column is overwritten, so the caller must bind current values
    ''' even for fields it is not changing.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Update DescontoFidelidadeAdministradora")
        sql.AppendLine("SET    Cd_ProgramaFidelidadeAdministradora = @Cd_ProgramaFidelidadeAdministradora")
        sql.AppendLine("      ,Ds_CPFCliente = @Ds_CPFCliente")
        sql.AppendLine("      ,Ds_IdentificacaoVenda = @Ds_IdentificacaoVenda")
        sql.AppendLine("      ,Ds_JSon = @Ds_JSon")
        sql.AppendLine("      ,Dt_DescontoFidelidadeAdministradora = @Dt_DescontoFidelidadeAdministradora")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
        sql.AppendLine("      ,No_Status = @No_Status")
        sql.AppendLine("      ,Vl_Compra = @Vl_Compra")
        sql.AppendLine("      ,Vl_Desconto = @Vl_Desconto")
        sql.AppendLine("      ,Ds_JSonConfirmacao =@Ds_JSonConfirmacao")
        sql.AppendLine("      ,Ds_IdentificacaoVendaConfirmacao =@Ds_IdentificacaoVendaConfirmacao")
        sql.AppendLine("WHERE  Cd_DescontoFidelidadeAdministradora = @Cd_DescontoFidelidadeAdministradora")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Matches on both key parts, so at most the one main row for that key is removed. The joined
    ''' NotaSaida and Abastecimento rows are not touched by this text.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   DescontoFidelidadeAdministradora")
        sql.AppendLine("WHERE  Cd_DescontoFidelidadeAdministradora = @Cd_DescontoFidelidadeAdministradora")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns the stored JSON of discounts for the user fixed at literal 1, which is written into
    ''' the text rather than bound. The nota filter is added only when both CdTipoNF and NoNota are
    ''' nonzero; if either is zero, nota is not filtered at all. With every argument zero, all JSON
    ''' rows of user 1 are returned, whatever their status.
    ''' </summary>
    Friend Shared Function _verificarSeExisteValidarCodigoParaNotaOuAbastecimentoEmAndamentoSQL(ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal CdAbastecimento As Integer) As String
        Dim sql As New StringBuilder

        sql.AppendLine("Select Ds_JSon")
        sql.AppendLine("From   DescontoFidelidadeAdministradora")
        sql.AppendLine("       LEFT JOIN DescontoFidelidadeAdministradoraNotaSaida On DescontoFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria= DescontoFidelidadeAdministradora.Cd_PessoaUsuaria")
        sql.AppendLine("	                                                       And DescontoFidelidadeAdministradoraNotaSaida.Cd_DescontoFidelidadeAdministradora = DescontoFidelidadeAdministradora.Cd_DescontoFidelidadeAdministradora")
        sql.AppendLine("       LEFT JOIN DescontoFidelidadeAdministradoraAbastecimento On DescontoFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria= DescontoFidelidadeAdministradora.Cd_PessoaUsuaria")
        sql.AppendLine("	                                                       And DescontoFidelidadeAdministradoraAbastecimento.Cd_DescontoFidelidadeAdministradora = DescontoFidelidadeAdministradora.Cd_DescontoFidelidadeAdministradora")
        sql.AppendLine("Where  DescontoFidelidadeAdministradora.Cd_PessoaUsuaria = 1")
        If CdTipoNF <> 0 AndAlso NoNota <> 0 Then
            sql.AppendLine("       And DescontoFidelidadeAdministradoraNotaSaida.Cd_TipoNF = @CdTipoNF")
            sql.AppendLine("	   And DescontoFidelidadeAdministradoraNotaSaida.No_Nota = @NoNota")
        End If
        ' Can combine with the nota filter. Since both conditions use And, a row then needs a
        ' matching nota and a matching abastecimento.
        If CdAbastecimento <> 0 Then
            sql.AppendLine("	   And DescontoFidelidadeAdministradoraAbastecimento.Cd_Abastecimento =@CdAbastecimento")
        End If

        sql.AppendLine("")
        Return sql.ToString

    End Function

    Friend Shared Function _consultarDescontoFidelidadeAdministradoraEmAndamentoSQL(ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal CdAbastecimento As Integer) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Cd_DescontoFidelidadeAdministradora,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Cd_PessoaUsuaria,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ds_CPFCliente,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ds_IdentificacaoVenda,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ds_JSon,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Dt_DescontoFidelidadeAdministradora,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ic_Sincronizado,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.No_BDFezAtualizacao,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.No_Status,")
        sql.AppendLine("       Case DescontoFidelidadeAdministradora.No_Status When 1 Then 'PENDENTE'")
        sql.AppendLine("                                                       When 2 Then 'NEGADO'")
        sql.AppendLine("						                               When 3 Then 'AUTORIZADO'")
        sql.AppendLine("						                               When 4 Then 'CANCELADO'")
        sql.AppendLine("						                               When 5 Then 'CONFIRMADO'")
        sql.AppendLine("       End As Ds_Status,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Vl_Compra,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Vl_Desconto,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ds_JSonConfirmacao,")
        sql.AppendLine("       DescontoFidelidadeAdministradora.Ds_IdentificacaoVendaConfirmacao,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   DescontoFidelidadeAdministradora")
        sql.AppendLine("       LEFT JOIN DescontoFidelidadeAdministradoraNotaSaida ON DescontoFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria = DescontoFidelidadeAdministradora.Cd_PessoaUsuaria")
        sql.AppendLine("       	                                                  AND DescontoFidelidadeAdministradoraNotaSaida.Cd_DescontoFidelidadeAdministradora  = DescontoFidelidadeAdministradora.Cd_DescontoFidelidadeAdministradora")
        sql.AppendLine("       LEFT JOIN DescontoFidelidadeAdministradoraAbastecimento ON DescontoFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria = DescontoFidelidadeAdministradora.Cd_PessoaUsuaria")
        sql.AppendLine("       	                                                      AND DescontoFidelidadeAdministradoraAbastecimento.Cd_DescontoFidelidadeAdministradora  = DescontoFidelidadeAdministradora.Cd_DescontoFidelidadeAdministradora")

        sql.AppendLine("Where  DescontoFidelidadeAdministradora.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And DescontoFidelidadeAdministradora.No_Status In (3,5)")
        sql.AppendLine("       And DescontoFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora = @CdProgramaFidelidadeAdministradora")

        ' Nota wins over abastecimento because of the ElseIf: with both given, CdAbastecimento is
        ' ignored and @CdAbastecimento is absent from the text. Using > 0, negative or zero values
        ' skip the filter, and with neither given no child filter is added.
        If CdTipoNF > 0 AndAlso NoNota > 0 Then
            sql.AppendLine("       And DescontoFidelidadeAdministradoraNotaSaida.Cd_TipoNF = @CdTipoNF")
            sql.AppendLine("       And DescontoFidelidadeAdministradoraNotaSaida.No_Nota = @NoNota")
        ElseIf CdAbastecimento > 0 Then
            sql.AppendLine("       And DescontoFidelidadeAdministradoraAbastecimento.Cd_Abastecimento = @CdAbastecimento")
        End If
        ' Traced as written, a NULL Ds_IdentificacaoVenda fails both branches and is excluded. An
        ' empty string passes the IS NOT NULL branch and is kept.
        sql.AppendLine("	   And (DescontoFidelidadeAdministradora.Ds_IdentificacaoVenda IS NOT NULL")
        sql.AppendLine("	        OR Not DescontoFidelidadeAdministradora.Ds_IdentificacaoVenda = '')")
        Return sql.ToString
    End Function

    Friend Shared Function _obterDescontoPorMesOuDiaPorCPFSQL(IcIncluirDia As Boolean) As String
        Dim sql As New StringBuilder

        sql.AppendLine("Select COUNT(*) As Qt_DescontoFidelidadeAdministradora")
        sql.AppendLine("From  DescontoFidelidadeAdministradora")
        sql.AppendLine("Where Year(Dt_DescontoFidelidadeAdministradora) = Year(@DtConsulta)")
        sql.AppendLine("      And MONTH(Dt_DescontoFidelidadeAdministradora) = MONTH(@DtConsulta)")
        sql.AppendLine("      And Ds_CPFCliente = @DsCPFCliente")
        ' Adding only a DAY test works because year and month are already fixed, making the three
        ' conditions one calendar date.
        If IcIncluirDia Then
            sql.AppendLine("      And DAY(Dt_DescontoFidelidadeAdministradora) = DAY(@DtConsulta)")
        End If


        Return sql.ToString
    End Function

End Class
