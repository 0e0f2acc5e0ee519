' Builds the SQL text for reading and writing the AdiantamentoCliente table and returns it as
' strings; nothing here opens a connection or runs a command. The listing, single-row and checksum
' queries share one FROM clause: AdiantamentoCliente joined to Pessoa, Haver, Recebimento and
' TipoRecebimento. Because of that shared FROM clause, BINARY_CHECKSUM(*) gives the same value for
' the same row in all three. Callers bind every @-named parameter themselves. The read queries use
' names such as @CdPessoaUsuaria, while INSERT, UPDATE and DELETE use underscored names such as
' @Cd_PessoaUsuaria. The identifier query is the one here that produces a number of the kind
' INSERT expects in @Cd_AdiantamentoCliente.
Imports System.Text

Friend Class AdiantamentoClienteDALSQL

    ''' <summary>
    ''' Returns a self-contained batch with no parameters, so the caller only executes it and reads
    ''' the single No_Sequencial column of the first row.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder

        ' The SELECT runs before the UPDATE in the same batch, so the caller receives the
        ' value from before the increment. For example, it returns 1253 while the counter
        ' moves from 125 to 126.
        ' Both statements run in one transaction and the SELECT holds an update lock on the
        ' counter row, so another session waits until the increment is committed.
        sql.AppendLine("BEGIN TRANSACTION")
        ' The two numbers are joined as text and then turned back into an Integer, so the
        ' counter's digits come first and No_BD's digits follow. If the combined digits go past
        ' the Integer range, the Convert raises an error inside the transaction and the UPDATE is
        ' not reached.
        sql.AppendLine("Select Convert(Integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar, Parametro.No_BD)) As No_Sequencial")
        ' Parametro is joined with no condition, so the SELECT returns one row for each Parametro
        ' row. Each of those rows carries the same counter value.
        sql.AppendLine("From SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro")
        sql.AppendLine("Where Nm_Atributo = 'Cd_AdiantamentoCliente'")

        ' The counter moves by 1 per call no matter how many Parametro rows were read. The WHERE
        ' filter here must stay identical to the SELECT's, or the value read and the row
        ' incremented could differ.
        sql.AppendLine("UPDATE SequenciadorGeral")
        sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_AdiantamentoCliente'")
        sql.AppendLine("COMMIT TRANSACTION")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Every argument is optional, and a zero, empty or Nothing argument leaves its filter out. A
    ''' call with no arguments therefore returns every advance for every user. The conditions are
    ''' added in a fixed order, and only the parameters whose conditions were emitted need binding.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdAdiantamentoCliente As Integer = 0, _
                                               Optional CdCliente As Integer = 0, _
                                               Optional CdPessoaUsuaria As Integer = 0, _
                                               Optional NmCliente As String = "", _
                                               Optional DtInicial As Date = Nothing, _
                                               Optional DtFinal As Date = Nothing) As String
        Dim sql As New StringBuilder

        sql.AppendLine("Select")
        sql.AppendLine("       AdiantamentoCliente.Cd_PessoaUsuaria")
        sql.AppendLine("      ,AdiantamentoCliente.Cd_AdiantamentoCliente")
        sql.AppendLine("      ,AdiantamentoCliente.Dt_AdiantamentoCliente")
        sql.AppendLine("      ,AdiantamentoCliente.Cd_Cliente")
        sql.AppendLine("      ,Pessoa.Nm_Pessoa")
        sql.AppendLine("      ,AdiantamentoCliente.Vl_Adiantamento")
        sql.AppendLine("      ,AdiantamentoCliente.No_DestinoRecurso")
        sql.AppendLine("      ,AdiantamentoCliente.No_Recebimento")
        sql.AppendLine("      ,AdiantamentoCliente.Ic_Sincronizado")
        sql.AppendLine("      ,Recebimento.Cd_Cmc7Rec")
        ' Recebimento is a LEFT JOIN, so an advance with no matching receipt still appears. These
        ' five columns read 0 in that case, while the other Recebimento and TipoRecebimento
        ' columns come back NULL.
        sql.AppendLine("      ,ISNULL(Recebimento.Cd_BancoRec, 0) As Cd_BancoRec")
        sql.AppendLine("      ,ISNULL(Recebimento.Cd_AgenciaRec, 0) As Cd_AgenciaRec")
        sql.AppendLine("      ,ISNULL(Recebimento.Cd_ContaRec, 0) As Cd_ContaRec")
        sql.AppendLine("      ,ISNULL(Recebimento.Nm_IdDocumentoRec, 0) As Nm_IdDocumentoRec")
        sql.AppendLine("      ,ISNULL(Recebimento.Tp_Operacao, 0) As Tp_Operacao")
        sql.AppendLine("      ,Recebimento.Cd_Tipo0")
        sql.AppendLine("      ,Recebimento.Cd_Tipo1")
        sql.AppendLine("      ,Recebimento.Cd_CGCCpf0")
        sql.AppendLine("      ,Recebimento.Cd_CGCCpf1")
        sql.AppendLine("      ,Recebimento.Dt_Lancamento")
        sql.AppendLine("      ,Recebimento.Cd_Caixa")
        sql.AppendLine("      ,AdiantamentoCliente.Cd_Haver")
        sql.AppendLine("      ,Recebimento.No_LanCcBancaria")
        sql.AppendLine("      ,Recebimento.No_LancamentoCaixaGeral")
        sql.AppendLine("      ,Haver.Ds_Haver")
        sql.AppendLine("      ,AdiantamentoCliente.No_Recebimento")
        sql.AppendLine("      ,Recebimento.Cd_TipoRecebimento")
        sql.AppendLine("      ,TipoRecebimento.Ic_EHaverEmitido")
        sql.AppendLine("      ,TipoRecebimento.Fl_eCheque")
        sql.AppendLine("      ,TipoRecebimento.Fl_DigBanco")
        ' The asterisk covers the columns of all five joined tables. A change to the receipt or
        ' its type therefore changes this value as well as a change to the advance.
        sql.AppendLine("      ,BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("From   AdiantamentoCliente")
        ' The INNER JOINs drop any advance whose client has no Pessoa row, or whose Cd_Haver has
        ' no Haver row for the same user.
        sql.AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = AdiantamentoCliente.Cd_Cliente")
        sql.AppendLine("       INNER JOIN Haver ON Haver.Cd_PessoaUsuaria = AdiantamentoCliente.Cd_PessoaUsuaria")
        sql.AppendLine("                       AND Haver.Cd_Haver = AdiantamentoCliente.Cd_Haver")
        sql.AppendLine("       LEFT JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = AdiantamentoCliente.Cd_PessoaUsuaria")
        sql.AppendLine("                            AND Recebimento.No_Recebimento = AdiantamentoCliente.No_Recebimento")
        sql.AppendLine("       LEFT JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                                AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")

        ' Tracks whether WHERE has been written yet. The first active filter opens the clause and
        ' each later one is prefixed with And. For example, with CdCliente = 7 and NmCliente =
        ' "X%" and nothing else, the result is WHERE Cd_Cliente=@CdCliente And Nm_Pessoa Like
        ' @NmCliente.
        Dim Clausula As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not Clausula Then
                sql.AppendLine("WHERE    ")
                Clausula = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AdiantamentoCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdAdiantamentoCliente <> 0 Then
            If Not Clausula Then
                sql.AppendLine("WHERE    ")
                Clausula = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AdiantamentoCliente.Cd_AdiantamentoCliente=@CdAdiantamentoCliente")
        End If
        If CdCliente <> 0 Then
            If Not Clausula Then
                sql.AppendLine("WHERE    ")
                Clausula = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AdiantamentoCliente.Cd_Cliente=@CdCliente")
        End If
        ' The code adds no wildcards of its own. Any pattern such as a leading or trailing % must
        ' already be in the value bound to @NmCliente.
        If NmCliente <> String.Empty Then
            If Not Clausula Then
                sql.AppendLine("WHERE    ")
                Clausula = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Pessoa.Nm_Pessoa Like @NmCliente")
        End If
        ' The date range only applies when both ends are given; a single date is ignored entirely.
        ' Converting the column to Date drops the time, so both end days are inclusive. For
        ' example, a row stamped at 18:30 on the final day still matches.
        If DtInicial <> Nothing AndAlso DtFinal <> Nothing Then
            If Not Clausula Then
                sql.AppendLine("WHERE    ")
                Clausula = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("CONVERT(Date, AdiantamentoCliente.Dt_AdiantamentoCliente) Between @DtInicial And @DtFinal")
        End If

        Return sql.ToString()
    End Function


    Friend Shared Function _obterAdiantamentoSQL()
        Dim sql As New StringBuilder

        sql.AppendLine("Select")
        sql.AppendLine("       AdiantamentoCliente.Cd_PessoaUsuaria")
        sql.AppendLine("      ,AdiantamentoCliente.Cd_AdiantamentoCliente")
        sql.AppendLine("      ,AdiantamentoCliente.Dt_AdiantamentoCliente")
        sql.AppendLine("      ,AdiantamentoCliente.Cd_Cliente")
        sql.AppendLine("      ,Pessoa.Nm_Pessoa")
        sql.AppendLine("      ,AdiantamentoCliente.Vl_Adiantamento")
        sql.AppendLine("      ,AdiantamentoCliente.No_DestinoRecurso")
        sql.AppendLine("      ,AdiantamentoCliente.No_Recebimento")
        sql.AppendLine("      ,AdiantamentoCliente.Ic_Sincronizado")
        sql.AppendLine("      ,Recebimento.Cd_Cmc7Rec")
        sql.AppendLine("      ,ISNULL(Recebimento.Cd_BancoRec, 0) As Cd_BancoRec")
        sql.AppendLine("      ,ISNULL(Recebimento.Cd_AgenciaRec, 0) As Cd_AgenciaRec")
        sql.AppendLine("      ,ISNULL(Recebimento.Cd_ContaRec, 0) As Cd_ContaRec")
        sql.AppendLine("      ,ISNULL(Recebimento.Nm_IdDocumentoRec, 0) As Nm_IdDocumentoRec")
        sql.AppendLine("      ,ISNULL(Recebimento.Tp_Operacao, 0) As Tp_Operacao")
        sql.AppendLine("      ,Recebimento.Cd_Tipo0")
        sql.AppendLine("      ,Recebimento.Cd_Tipo1")
        sql.AppendLine("      ,Recebimento.Cd_CGCCpf0")
        sql.AppendLine("      ,Recebimento.Cd_CGCCpf1")
        sql.AppendLine("      ,Recebimento.Dt_Lancamento")
        sql.AppendLine("      ,Recebimento.Cd_Caixa")
        sql.AppendLine("      ,AdiantamentoCliente.Cd_Haver")
        sql.AppendLine("      ,Recebimento.No_LanCcBancaria")
        sql.AppendLine("      ,Recebimento.No_LancamentoCaixaGeral")
        sql.AppendLine("      ,Haver.Ds_Haver")
        sql.AppendLine("      ,AdiantamentoCliente.No_Recebimento")
        sql.AppendLine("      ,Recebimento.Cd_TipoRecebimento")
        sql.AppendLine("      ,TipoRecebimento.Ic_EHaverEmitido")
        sql.AppendLine("      ,TipoRecebimento.Fl_eCheque")
        sql.AppendLine("      ,TipoRecebimento.Fl_DigBanco")
        sql.AppendLine("      ,BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("From   AdiantamentoCliente")
        sql.AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = AdiantamentoCliente.Cd_Cliente")
        sql.AppendLine("       INNER JOIN Haver ON Haver.Cd_PessoaUsuaria = AdiantamentoCliente.Cd_PessoaUsuaria")
        sql.AppendLine("                       AND Haver.Cd_Haver = AdiantamentoCliente.Cd_Haver")
        sql.AppendLine("       LEFT JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = AdiantamentoCliente.Cd_PessoaUsuaria")
        sql.AppendLine("                            AND Recebimento.No_Recebimento = AdiantamentoCliente.No_Recebimento")
        sql.AppendLine("       LEFT JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                                AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        sql.AppendLine("WHERE AdiantamentoCliente.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("      And AdiantamentoCliente.Cd_AdiantamentoCliente = @CdAdiantamentoCliente")

        Return sql.ToString()
    End Function



    ''' <summary>
    ''' Reads only the AdiantamentoCliente table with no joins. Cd_Banco, Cd_Agencia, Cd_Conta and
    ''' the two lancamento numbers therefore come from the advance row itself, not from Recebimento.
    ''' The ByRef arguments are only read. Passing 0 for both leaves out the WHERE and matches every
    ''' row.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdAdiantamentoCliente As Integer _
                                           , ByRef CdPessoaUsuaria As Integer) As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       AdiantamentoCliente.Cd_AdiantamentoCliente,")
        sql.AppendLine("       AdiantamentoCliente.Cd_Agencia,")
        sql.AppendLine("       AdiantamentoCliente.Cd_Banco,")
        sql.AppendLine("       AdiantamentoCliente.Cd_Cliente,")
        sql.AppendLine("       AdiantamentoCliente.Cd_Conta,")
        sql.AppendLine("       AdiantamentoCliente.Cd_Haver,")
        sql.AppendLine("       AdiantamentoCliente.Cd_PessoaUsuaria,")
        sql.AppendLine("       AdiantamentoCliente.Dt_AdiantamentoCliente,")
        sql.AppendLine("       AdiantamentoCliente.Ic_Sincronizado,")
        sql.AppendLine("       AdiantamentoCliente.No_DestinoRecurso,")
        sql.AppendLine("       AdiantamentoCliente.No_LancamentoCaixaGeral,")
        sql.AppendLine("       AdiantamentoCliente.No_LanCcBancaria,")
        sql.AppendLine("       AdiantamentoCliente.Vl_Adiantamento,")
        sql.AppendLine("       AdiantamentoCliente.No_Recebimento")
        sql.AppendLine("FROM   AdiantamentoCliente")

        ' Same WHERE-or-And pattern as the listing query. When only CdPessoaUsuaria is non-zero,
        ' that condition opens the clause on its own.
        Dim Clausula As Boolean
        If CdAdiantamentoCliente <> 0 Then
            If Not Clausula Then
                sql.AppendLine("WHERE    ")
                Clausula = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AdiantamentoCliente.Cd_AdiantamentoCliente=@CdAdiantamentoCliente")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not Clausula Then
                sql.AppendLine("WHERE    ")
                Clausula = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AdiantamentoCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Produces only the checksum for the given keys. Its FROM clause must stay identical to the
    ''' listing queries, or its value will not match their No_CheckSum for the same row. As with the
    ''' existence query, zero arguments drop their filters, and with both zero it returns one
    ''' checksum per row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAdiantamentoCliente As Integer _
                                           , ByRef CdPessoaUsuaria As Integer) As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   AdiantamentoCliente")
        sql.AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = AdiantamentoCliente.Cd_Cliente")
        sql.AppendLine("       INNER JOIN Haver ON Haver.Cd_PessoaUsuaria = AdiantamentoCliente.Cd_PessoaUsuaria")
        sql.AppendLine("                       AND Haver.Cd_Haver = AdiantamentoCliente.Cd_Haver")
        sql.AppendLine("       LEFT JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = AdiantamentoCliente.Cd_PessoaUsuaria")
        sql.AppendLine("                            AND Recebimento.No_Recebimento = AdiantamentoCliente.No_Recebimento")
        sql.AppendLine("       LEFT JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                                AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")

        Dim Clausula As Boolean
        If CdAdiantamentoCliente <> 0 Then
            If Not Clausula Then
                sql.AppendLine("WHERE    ")
                Clausula = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AdiantamentoCliente.Cd_AdiantamentoCliente=@CdAdiantamentoCliente")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not Clausula Then
                sql.AppendLine("WHERE    ")
                Clausula = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AdiantamentoCliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Every column is written from a parameter, so all fourteen must be bound, including
    ''' Cd_AdiantamentoCliente, which the table does not generate here. Missing or extra bindings
    ''' make the command fail.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("INSERT INTO AdiantamentoCliente")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_AdiantamentoCliente")
        sql.AppendLine("           ,Dt_AdiantamentoCliente")
        sql.AppendLine("           ,Cd_Cliente")
        sql.AppendLine("           ,Vl_Adiantamento")
        sql.AppendLine("           ,No_DestinoRecurso")
        sql.AppendLine("           ,Cd_Banco")
        sql.AppendLine("           ,Cd_Agencia")
        sql.AppendLine("           ,Cd_Conta")
        sql.AppendLine("           ,Cd_Haver")
        sql.AppendLine("           ,No_LanCcBancaria")
        sql.AppendLine("           ,No_LancamentoCaixaGeral")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_Recebimento)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_AdiantamentoCliente")
        sql.AppendLine("           ,@Dt_AdiantamentoCliente")
        sql.AppendLine("           ,@Cd_Cliente")
        sql.AppendLine("           ,@Vl_Adiantamento")
        sql.AppendLine("           ,@No_DestinoRecurso")
        sql.AppendLine("           ,@Cd_Banco")
        sql.AppendLine("           ,@Cd_Agencia")
        sql.AppendLine("           ,@Cd_Conta")
        sql.AppendLine("           ,@Cd_Haver")
        sql.AppendLine("           ,@No_LanCcBancaria")
        sql.AppendLine("           ,@No_LancamentoCaixaGeral")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_Recebimento)")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' The two key columns are not in the SET list and only identify the row. When no row matches
    ''' both keys, the command changes nothing and raises no error. Every other listed column is
    ''' overwritten, so the caller must bind current values even for fields that did not change.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Update AdiantamentoCliente")
        sql.AppendLine("SET    Cd_Agencia = @Cd_Agencia")
        sql.AppendLine("      ,Cd_Banco = @Cd_Banco")
        sql.AppendLine("      ,Cd_Cliente = @Cd_Cliente")
        sql.AppendLine("      ,Cd_Conta = @Cd_Conta")
        sql.AppendLine("      ,Cd_Haver = @Cd_Haver")
        sql.AppendLine("      ,Dt_AdiantamentoCliente = @Dt_AdiantamentoCliente")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,No_DestinoRecurso = @No_DestinoRecurso")
        sql.AppendLine("      ,No_LancamentoCaixaGeral = @No_LancamentoCaixaGeral")
        sql.AppendLine("      ,No_LanCcBancaria = @No_LanCcBancaria")
        sql.AppendLine("      ,Vl_Adiantamento = @Vl_Adiantamento")
        sql.AppendLine("      ,No_Recebimento = @No_Recebimento")
        sql.AppendLine("WHERE  Cd_AdiantamentoCliente = @Cd_AdiantamentoCliente")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Removes at most the row matching both keys. Because both conditions are always present, an
    ''' unbound parameter causes an error rather than deleting more rows.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   AdiantamentoCliente")
        sql.AppendLine("WHERE  Cd_AdiantamentoCliente = @Cd_AdiantamentoCliente")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString()
    End Function

End Class
