' Builds SQL Server command text for the RecebimentoNotaSaida table, whose rows pair Cd_TipoNF and
' No_Nota with a No_Recebimento of the Recebimento table for each Cd_PessoaUsuaria. Nothing here
' opens a connection or binds values, so the caller must supply the parameters for every returned
' string. The filtered read builders share one join path from RecebimentoNotaSaida through
' Recebimento, TipoRecebimento, BandeiraCartao, Caixa and Pessoa, and add a WHERE predicate only
' for each key argument that is not zero. The insert, update and delete texts use the four-column
' key with underscore-style parameter names, unlike the read builders' @CdPessoaUsuaria style. The
' last builder removes a note's links, together with the receipts and card sales reached through
' them, in one batch.
Imports System.Text

Friend Class RecebimentoNotaSaidaDALSQL
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sQuery As New StringBuilder

        Return sQuery.ToString
    End Function
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = Nothing,
Optional CdTipoNF As Byte = Nothing,
Optional NoNota As Integer = Nothing,
Optional NoRecebimento As Integer = Nothing) As String
        Dim sQuery As New StringBuilder

        sQuery.AppendLine("SELECT ")
        ' Cd_PessoaUsuaria, Ic_Sincronizado and No_Recebimento are selected from both
        ' RecebimentoNotaSaida and Recebimento under the same names, so the result holds duplicate
        ' column names and code reading by name must account for which copy it reaches.
        sQuery.AppendLine("       RecebimentoNotaSaida.Cd_PessoaUsuaria,")
        sQuery.AppendLine("       RecebimentoNotaSaida.Cd_TipoNF,")
        sQuery.AppendLine("       RecebimentoNotaSaida.Ic_Sincronizado,")
        sQuery.AppendLine("       RecebimentoNotaSaida.No_Nota,")
        sQuery.AppendLine("       RecebimentoNotaSaida.No_Recebimento,")
        sQuery.AppendLine("       Recebimento.Cd_PessoaUsuaria,")
        sQuery.AppendLine("       Recebimento.Cd_AgenciaRec,")
        sQuery.AppendLine("       Recebimento.Cd_BancoRec,")
        sQuery.AppendLine("       Recebimento.Cd_Caixa,")
        sQuery.AppendLine("       Recebimento.Cd_CgcCpf0,")
        sQuery.AppendLine("       Recebimento.Cd_CgcCpf1,")
        sQuery.AppendLine("       Recebimento.Cd_Cmc7Rec,")
        sQuery.AppendLine("       Recebimento.Cd_ContaAReceber,")
        sQuery.AppendLine("       Recebimento.Cd_ContaRec,")
        sQuery.AppendLine("       Recebimento.Cd_SequencialCartaFrete,")
        sQuery.AppendLine("       Recebimento.Cd_Tipo0,")
        sQuery.AppendLine("       Recebimento.Cd_Tipo1,")
        sQuery.AppendLine("       Recebimento.Cd_TipoRecebimento,")
        sQuery.AppendLine("       Recebimento.Dt_Lancamento,")
        sQuery.AppendLine("       Recebimento.Dt_Recebimento,")
        sQuery.AppendLine("       Recebimento.Ic_AjusteTipoRecebimento,")
        sQuery.AppendLine("       Recebimento.Ic_Depositado,")
        sQuery.AppendLine("       Recebimento.Ic_Recebido,")
        sQuery.AppendLine("       Recebimento.Ic_Sincronizado,")
        sQuery.AppendLine("       Recebimento.Ic_Suprimento,")
        sQuery.AppendLine("       Recebimento.Nm_IdDocumentoRec,")
        sQuery.AppendLine("       Recebimento.No_LancamentoCaixaGeral,")
        sQuery.AppendLine("       Recebimento.No_LanCcBancaria,")
        sQuery.AppendLine("       Recebimento.No_Recebimento,")
        sQuery.AppendLine("       Recebimento.No_Sangria,")
        sQuery.AppendLine("       Recebimento.Qt_DiasAtraso,")
        sQuery.AppendLine("       Recebimento.Tp_DocDebito,")
        sQuery.AppendLine("       Recebimento.Tp_Operacao,")
        sQuery.AppendLine("       Recebimento.Tx_MoraRec,")
        sQuery.AppendLine("       Recebimento.Vl_Amortizacao,")
        sQuery.AppendLine("       Recebimento.Vl_JurosRec,")
        sQuery.AppendLine("       Recebimento.Vl_Recebimento,")
        sQuery.AppendLine("       Recebimento.Ds_Autorizacao,")
        sQuery.AppendLine("       Recebimento.Cd_CaixaOrigem,")
        sQuery.AppendLine("       Recebimento.Vl_Tarifa,")
        sQuery.AppendLine("       Recebimento.No_Transacao,")
        ' These card brand columns come through a LEFT JOIN and are NULL when the receipt type has
        ' no matching BandeiraCartao row.
        sQuery.AppendLine("       BandeiraCartao.Cd_BandeiraCartao,")
        sQuery.AppendLine("       BandeiraCartao.Qt_Parcelas,")
        sQuery.AppendLine("       BandeiraCartao.Qt_PrazoRecebimento,")
        sQuery.AppendLine("       BandeiraCartao.No_TipoBandeiraCartao,")
        ' Caixa and Pessoa are also left joined, so Cd_Funcionario and Nm_Funcionario are NULL
        ' when the receipt's Cd_Caixa has no Caixa row.
        sQuery.AppendLine("       Caixa.Cd_Funcionario,")
        sQuery.AppendLine("       Pessoa.Nm_Pessoa As Nm_Funcionario,")
        ' Tp_DocDebito 10, 20 and 31 map to fixed labels; any other code, including NULL, falls to
        ' the empty string, so OrigemRecebimento is never NULL.
        sQuery.AppendLine("       Case Tp_DocDebito When 10 Then 'RECEBIMENTO CONTAS' When 20 Then 'RECEBIMENTO VENDAS' When 31 Then 'TROCA DINHEIRO POR VALE' Else '' End As OrigemRecebimento,")
        sQuery.AppendLine("       TipoRecebimento.Nm_TipoRecebimento,")
        ' Style 103 renders the date as dd/mm/yyyy and style 114 renders the time as hh:mi:ss:mmm,
        ' joined by one space. When no Caixa row matches, both parts are NULL, and under SQL
        ' Server's default null-concatenation setting Ds_Abertura is NULL as well.
        sQuery.AppendLine("       Convert(Varchar,Caixa.Dt_Abertura,103) + ' ' + Convert(Varchar,Caixa.Hr_Abertura,114) As Ds_Abertura,")
        sQuery.AppendLine("       Caixa.No_Sequencial,")
        ' BINARY_CHECKSUM(*) covers every column of every table in the FROM clause, not just the
        ' listed ones, so for a given row it equals the value _obterNoCheckSumSQLSelect returns
        ' over the same joins. Different rows can still produce the same checksum.
        sQuery.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sQuery.AppendLine("FROM   RecebimentoNotaSaida")
        ' The two inner joins drop any link row whose receipt, or whose receipt type, is missing,
        ' so such rows never appear even when the WHERE would match them.
        sQuery.AppendLine("       INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        sQuery.AppendLine("	                          And Recebimento.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
        sQuery.AppendLine("       INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sQuery.AppendLine("                                  And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        sQuery.AppendLine("       LEFT JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        sQuery.AppendLine("                                And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        sQuery.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sQuery.AppendLine("                       And Caixa.Cd_Caixa = Recebimento.Cd_Caixa")
        ' Pessoa is matched on Cd_Pessoa alone, without Cd_PessoaUsuaria, unlike every other join
        ' here.
        sQuery.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")

        ' bWhere starts False. The first active filter writes WHERE and sets it, and each later
        ' filter writes And first. Example: CdPessoaUsuaria=5 and NoNota=12, with the other two
        ' left at 0, give WHERE, the Cd_PessoaUsuaria predicate, And, then the No_Nota predicate,
        ' each on its own line.
        Dim bWhere As Boolean

        ' Comparing with Nothing here is comparing with 0, so any nonzero value, negative ones
        ' included, adds the predicate.
        If (Not CdPessoaUsuaria = Nothing) Then
            If (bWhere = False) Then
                sQuery.AppendLine("WHERE    ")
                bWhere = True
            Else
                sQuery.AppendLine("         And ")
            End If
            sQuery.AppendLine("RecebimentoNotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' CdTipoNF is a Byte, so only 1 to 255 can produce this predicate.
        If (Not CdTipoNF = Nothing) Then
            If (bWhere = False) Then
                sQuery.AppendLine("WHERE    ")
                bWhere = True
            Else
                sQuery.AppendLine("         And ")
            End If
            sQuery.AppendLine("RecebimentoNotaSaida.Cd_TipoNF=@CdTipoNF")
        End If

        If (Not NoNota = Nothing) Then
            If (bWhere = False) Then
                sQuery.AppendLine("WHERE    ")
                bWhere = True
            Else
                sQuery.AppendLine("         And ")
            End If
            sQuery.AppendLine("RecebimentoNotaSaida.No_Nota=@NoNota")
        End If

        ' Predicates are only ever joined with And and are emitted in this fixed order, so the
        ' caller cannot express an OR between keys.
        If (Not NoRecebimento = Nothing) Then
            If (bWhere = False) Then
                sQuery.AppendLine("WHERE    ")
                bWhere = True
            Else
                sQuery.AppendLine("         And ")
            End If
            sQuery.AppendLine("RecebimentoNotaSaida.No_Recebimento=@NoRecebimento")
        End If

        Return sQuery.ToString
    End Function
    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but all four arguments are required. The
    ''' ByRef arguments are only read to choose predicates and are never assigned. Zero still drops
    ''' its predicate, so only four nonzero keys narrow the result to the same four columns that the
    ''' update and delete texts use as their key.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer,
ByRef CdTipoNF As Byte,
ByRef NoNota As Integer,
ByRef NoRecebimento As Integer) As String
        Dim sQuery As New StringBuilder

        sQuery.AppendLine("SELECT ")
        sQuery.AppendLine("       RecebimentoNotaSaida.Cd_PessoaUsuaria,")
        sQuery.AppendLine("       RecebimentoNotaSaida.Cd_TipoNF,")
        sQuery.AppendLine("       RecebimentoNotaSaida.Ic_Sincronizado,")
        sQuery.AppendLine("       RecebimentoNotaSaida.No_Nota,")
        sQuery.AppendLine("       RecebimentoNotaSaida.No_Recebimento,")
        sQuery.AppendLine("       Recebimento.Cd_PessoaUsuaria,")
        sQuery.AppendLine("       Recebimento.Cd_AgenciaRec,")
        sQuery.AppendLine("       Recebimento.Cd_BancoRec,")
        sQuery.AppendLine("       Recebimento.Cd_Caixa,")
        sQuery.AppendLine("       Recebimento.Cd_CgcCpf0,")
        sQuery.AppendLine("       Recebimento.Cd_CgcCpf1,")
        sQuery.AppendLine("       Recebimento.Cd_Cmc7Rec,")
        sQuery.AppendLine("       Recebimento.Cd_ContaAReceber,")
        sQuery.AppendLine("       Recebimento.Cd_ContaRec,")
        sQuery.AppendLine("       Recebimento.Cd_SequencialCartaFrete,")
        sQuery.AppendLine("       Recebimento.Cd_Tipo0,")
        sQuery.AppendLine("       Recebimento.Cd_Tipo1,")
        sQuery.AppendLine("       Recebimento.Cd_TipoRecebimento,")
        sQuery.AppendLine("       Recebimento.Dt_Lancamento,")
        sQuery.AppendLine("       Recebimento.Dt_Recebimento,")
        sQuery.AppendLine("       Recebimento.Ic_AjusteTipoRecebimento,")
        sQuery.AppendLine("       Recebimento.Ic_Depositado,")
        sQuery.AppendLine("       Recebimento.Ic_Recebido,")
        sQuery.AppendLine("       Recebimento.Ic_Sincronizado,")
        sQuery.AppendLine("       Recebimento.Ic_Suprimento,")
        sQuery.AppendLine("       Recebimento.Nm_IdDocumentoRec,")
        sQuery.AppendLine("       Recebimento.No_LancamentoCaixaGeral,")
        sQuery.AppendLine("       Recebimento.No_LanCcBancaria,")
        sQuery.AppendLine("       Recebimento.No_Recebimento,")
        sQuery.AppendLine("       Recebimento.No_Sangria,")
        sQuery.AppendLine("       Recebimento.Qt_DiasAtraso,")
        sQuery.AppendLine("       Recebimento.Tp_DocDebito,")
        sQuery.AppendLine("       Recebimento.Tp_Operacao,")
        sQuery.AppendLine("       Recebimento.Tx_MoraRec,")
        sQuery.AppendLine("       Recebimento.Vl_Amortizacao,")
        sQuery.AppendLine("       Recebimento.Vl_JurosRec,")
        sQuery.AppendLine("       Recebimento.Vl_Recebimento,")
        sQuery.AppendLine("       Recebimento.Ds_Autorizacao,")
        sQuery.AppendLine("       Recebimento.Cd_CaixaOrigem,")
        sQuery.AppendLine("       Recebimento.Vl_Tarifa,")
        sQuery.AppendLine("       Recebimento.No_Transacao,")
        sQuery.AppendLine("       BandeiraCartao.Cd_BandeiraCartao,")
        sQuery.AppendLine("       BandeiraCartao.Qt_Parcelas,")
        sQuery.AppendLine("       BandeiraCartao.Qt_PrazoRecebimento,")
        sQuery.AppendLine("       BandeiraCartao.No_TipoBandeiraCartao,")
        sQuery.AppendLine("       Caixa.Cd_Funcionario,")
        sQuery.AppendLine("       Pessoa.Nm_Pessoa As Nm_Funcionario,")
        sQuery.AppendLine("       Case Tp_DocDebito When 10 Then 'RECEBIMENTO CONTAS' When 20 Then 'RECEBIMENTO VENDAS' When 31 Then 'TROCA DINHEIRO POR VALE' Else '' End As OrigemRecebimento,")
        sQuery.AppendLine("       TipoRecebimento.Nm_TipoRecebimento,")
        sQuery.AppendLine("       Convert(Varchar,Caixa.Dt_Abertura,103) + ' ' + Convert(Varchar,Caixa.Hr_Abertura,114) As Ds_Abertura,")
        sQuery.AppendLine("       Caixa.No_Sequencial,")
        sQuery.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sQuery.AppendLine("FROM   RecebimentoNotaSaida")
        sQuery.AppendLine("       INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        sQuery.AppendLine("	                          And Recebimento.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
        sQuery.AppendLine("       INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sQuery.AppendLine("                                  And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        sQuery.AppendLine("       LEFT JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        sQuery.AppendLine("                                And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        sQuery.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sQuery.AppendLine("                       And Caixa.Cd_Caixa = Recebimento.Cd_Caixa")
        sQuery.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")

        Dim bWhere As Boolean

        ' Same zero-skips rule as the optional version: a caller passing 0 for any key gets a
        ' broader match, not an empty one.
        If (Not CdPessoaUsuaria = Nothing) Then
            If (bWhere = False) Then
                sQuery.AppendLine("WHERE    ")
                bWhere = True
            Else
                sQuery.AppendLine("         And ")
            End If
            sQuery.AppendLine("RecebimentoNotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If (Not CdTipoNF = Nothing) Then
            If (bWhere = False) Then
                sQuery.AppendLine("WHERE    ")
                bWhere = True
            Else
                sQuery.AppendLine("         And ")
            End If
            sQuery.AppendLine("RecebimentoNotaSaida.Cd_TipoNF=@CdTipoNF")
        End If

        If (Not NoNota = Nothing) Then
            If (bWhere = False) Then
                sQuery.AppendLine("WHERE    ")
                bWhere = True
            Else
                sQuery.AppendLine("         And ")
            End If
            sQuery.AppendLine("RecebimentoNotaSaida.No_Nota=@NoNota")
        End If

        If (Not NoRecebimento = Nothing) Then
            If (bWhere = False) Then
                sQuery.AppendLine("WHERE    ")
                bWhere = True
            Else
                sQuery.AppendLine("         And ")
            End If
            sQuery.AppendLine("RecebimentoNotaSaida.No_Recebimento=@NoRecebimento")
        End If

        Return sQuery.ToString
    End Function
    ''' <summary>
    ''' Returns only the five link columns but keeps the full join path, so a link row is reported
    ''' only when its Recebimento and TipoRecebimento rows also exist. The LEFT JOINs add no columns
    ''' and remove no rows.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer,
ByRef CdTipoNF As Byte,
ByRef NoNota As Integer,
ByRef NoRecebimento As Integer) As String
        Dim sQuery As New StringBuilder

        sQuery.AppendLine("SELECT ")
        sQuery.AppendLine("       RecebimentoNotaSaida.Cd_PessoaUsuaria,")
        sQuery.AppendLine("       RecebimentoNotaSaida.Cd_TipoNF,")
        sQuery.AppendLine("       RecebimentoNotaSaida.Ic_Sincronizado,")
        sQuery.AppendLine("       RecebimentoNotaSaida.No_Nota,")
        sQuery.AppendLine("       RecebimentoNotaSaida.No_Recebimento")
        sQuery.AppendLine("FROM   RecebimentoNotaSaida")
        sQuery.AppendLine("       INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        sQuery.AppendLine("	                          And Recebimento.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
        sQuery.AppendLine("       INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sQuery.AppendLine("                                  And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        sQuery.AppendLine("       LEFT JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        sQuery.AppendLine("                                And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        sQuery.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sQuery.AppendLine("                       And Caixa.Cd_Caixa = Recebimento.Cd_Caixa")
        sQuery.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")

        Dim bWhere As Boolean

        If (Not CdPessoaUsuaria = Nothing) Then
            If (bWhere = False) Then
                sQuery.AppendLine("WHERE    ")
                bWhere = True
            Else
                sQuery.AppendLine("         And ")
            End If
            sQuery.AppendLine("RecebimentoNotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' As in the other builders, a CdTipoNF of 0 leaves the note type unconstrained, so an
        ' existence check with it can match links of any type.
        If (Not CdTipoNF = Nothing) Then
            If (bWhere = False) Then
                sQuery.AppendLine("WHERE    ")
                bWhere = True
            Else
                sQuery.AppendLine("         And ")
            End If
            sQuery.AppendLine("RecebimentoNotaSaida.Cd_TipoNF=@CdTipoNF")
        End If

        If (Not NoNota = Nothing) Then
            If (bWhere = False) Then
                sQuery.AppendLine("WHERE    ")
                bWhere = True
            Else
                sQuery.AppendLine("         And ")
            End If
            sQuery.AppendLine("RecebimentoNotaSaida.No_Nota=@NoNota")
        End If

        If (Not NoRecebimento = Nothing) Then
            If (bWhere = False) Then
                sQuery.AppendLine("WHERE    ")
                bWhere = True
            Else
                sQuery.AppendLine("         And ")
            End If
            sQuery.AppendLine("RecebimentoNotaSaida.No_Recebimento=@NoRecebimento")
        End If

        Return sQuery.ToString
    End Function
    ''' <summary>
    ''' Returns only the checksum for the rows matching the nonzero keys. A caller can compare it
    ''' with the No_CheckSum captured by the full select to see whether any joined column changed,
    ''' although a checksum collision can hide a change.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer,
ByRef CdTipoNF As Byte,
ByRef NoNota As Integer,
ByRef NoRecebimento As Integer) As String
        Dim sQuery As New StringBuilder

        sQuery.AppendLine("SELECT ")
        ' Because * still spans every joined table, changing a column in TipoRecebimento,
        ' BandeiraCartao, Caixa or Pessoa alters this value too, not only a change to the link or
        ' receipt row.
        sQuery.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sQuery.AppendLine("FROM   RecebimentoNotaSaida")
        sQuery.AppendLine("       INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        sQuery.AppendLine("	                          And Recebimento.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
        sQuery.AppendLine("       INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sQuery.AppendLine("                                  And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        sQuery.AppendLine("       LEFT JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        sQuery.AppendLine("                                And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        sQuery.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sQuery.AppendLine("                       And Caixa.Cd_Caixa = Recebimento.Cd_Caixa")
        sQuery.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")

        Dim bWhere As Boolean

        ' The WHERE construction matches the full select exactly, so both queries see the same
        ' rows for the same keys.
        If (Not CdPessoaUsuaria = Nothing) Then
            If (bWhere = False) Then
                sQuery.AppendLine("WHERE    ")
                bWhere = True
            Else
                sQuery.AppendLine("         And ")
            End If
            sQuery.AppendLine("RecebimentoNotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If (Not CdTipoNF = Nothing) Then
            If (bWhere = False) Then
                sQuery.AppendLine("WHERE    ")
                bWhere = True
            Else
                sQuery.AppendLine("         And ")
            End If
            sQuery.AppendLine("RecebimentoNotaSaida.Cd_TipoNF=@CdTipoNF")
        End If

        If (Not NoNota = Nothing) Then
            If (bWhere = False) Then
                sQuery.AppendLine("WHERE    ")
                bWhere = True
            Else
                sQuery.AppendLine("         And ")
            End If
            sQuery.AppendLine("RecebimentoNotaSaida.No_Nota=@NoNota")
        End If

        If (Not NoRecebimento = Nothing) Then
            If (bWhere = False) Then
                sQuery.AppendLine("WHERE    ")
                bWhere = True
            Else
                sQuery.AppendLine("         And ")
            End If
            sQuery.AppendLine("RecebimentoNotaSaida.No_Recebimento=@NoRecebimento")
        End If

        Return sQuery.ToString
    End Function
    Friend Shared Function _consultarSQLInsert() As String

        Dim sQuery As New StringBuilder

        sQuery.AppendLine("INSERT INTO RecebimentoNotaSaida")
        sQuery.AppendLine("           (Cd_PessoaUsuaria")
        sQuery.AppendLine("           ,Cd_TipoNF")
        sQuery.AppendLine("           ,Ic_Sincronizado")
        sQuery.AppendLine("           ,No_Nota")
        sQuery.AppendLine("           ,No_Recebimento)")
        sQuery.AppendLine("VALUES")
        sQuery.AppendLine("           (@Cd_PessoaUsuaria")
        sQuery.AppendLine("           ,@Cd_TipoNF")
        sQuery.AppendLine("           ,@Ic_Sincronizado")
        sQuery.AppendLine("           ,@No_Nota")
        sQuery.AppendLine("           ,@No_Recebimento)")

        Return sQuery.ToString

    End Function
    ''' <summary>
    ''' Only Ic_Sincronizado changes, and the four key columns locate the row. A key that matches
    ''' nothing updates zero rows without raising an error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sQuery As New StringBuilder

        sQuery.AppendLine("Update RecebimentoNotaSaida")
        sQuery.AppendLine("Set    Ic_Sincronizado = @Ic_Sincronizado")
        sQuery.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sQuery.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        sQuery.AppendLine("       And No_Nota = @No_Nota")
        sQuery.AppendLine("       And No_Recebimento = @No_Recebimento")

        Return sQuery.ToString

    End Function
    ''' <summary>
    ''' Removes only the link row with the given four-column key. The Recebimento row it points to
    ''' stays in place, unlike in _excluirRecebimentoNotaSaidaSQL.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sQuery As New StringBuilder

        sQuery.AppendLine("DELETE ")
        sQuery.AppendLine("FROM   RecebimentoNotaSaida")
        sQuery.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sQuery.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        sQuery.AppendLine("       And No_Nota = @No_Nota")
        sQuery.AppendLine("       And No_Recebimento = @No_Recebimento")

        Return sQuery.ToString

    End Function

    Friend Shared Function _excluirRecebimentoNotaSaidaSQL(
    ByVal CdPessoaUsuaria As Integer,
    ByVal CdTipoNF As Integer,
    ByVal NoNota As Integer) As String

        Dim sQuery As New StringBuilder

        ' Local temp tables are stored in tempdb under a padded, suffixed name, so the test
        ' resolves the name through OBJECT_ID, which finds only this connection's table.
        sQuery.AppendLine("If OBJECT_ID('tempdb..#TempRecebimento') Is Not Null")
        sQuery.AppendLine("DROP TABLE #TempRecebimento")
        sQuery.AppendLine("")
        ' SELECT INTO creates the temp table with the link table's columns. If the note has no
        ' links, the table is created empty and each delete below affects zero rows.
        sQuery.AppendLine("Select *")
        sQuery.AppendLine("INTO  #TempRecebimento")
        sQuery.AppendLine("From  RecebimentoNotaSaida")
        sQuery.AppendLine("Where Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sQuery.AppendLine("      And Cd_TipoNF = @CdTipoNF")
        sQuery.AppendLine("      And No_Nota = @NoNota")
        sQuery.AppendLine("")
        ' This delete joins on the copy's three note columns, so it removes exactly the rows that
        ' the copy selected.
        sQuery.AppendLine("Delete RecebimentoNotaSaida")
        sQuery.AppendLine("From RecebimentoNotaSaida")
        sQuery.AppendLine("INNER JOIN #TempRecebimento On #TempRecebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        sQuery.AppendLine("	                      And #TempRecebimento.Cd_TipoNF = RecebimentoNotaSaida.Cd_TipoNF")
        sQuery.AppendLine("						  And #TempRecebimento.No_Nota = RecebimentoNotaSaida.No_Nota")
        sQuery.AppendLine("")
        ' VendaCartao rows are matched by Cd_PessoaUsuaria and No_Recebimento from the copy, so
        ' the card sale rows of every receipt linked to this note are removed.
        sQuery.AppendLine("Delete VendaCartao")
        sQuery.AppendLine("From VendaCartao")
        sQuery.AppendLine("INNER JOIN #TempRecebimento On #TempRecebimento.Cd_PessoaUsuaria = VendaCartao.Cd_PessoaUsuaria")
        sQuery.AppendLine("                          And #TempRecebimento.No_Recebimento = VendaCartao.No_Recebimento")
        sQuery.AppendLine("")
        ' Receipts are deleted by No_Recebimento alone. A receipt that is also linked to another
        ' note is therefore deleted here too, while that other note's link row remains in
        ' RecebimentoNotaSaida.
        sQuery.AppendLine("Delete Recebimento")
        sQuery.AppendLine("From Recebimento")
        sQuery.AppendLine("INNER JOIN #TempRecebimento On #TempRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sQuery.AppendLine("	                      And #TempRecebimento.No_Recebimento = Recebimento.No_Recebimento")
        sQuery.AppendLine("")
        ' Unlike the OBJECT_ID test above, this check matches tempdb object names by the
        ' #TempRecebimento prefix. It drops the table created earlier in the batch, which would
        ' otherwise stay until the connection closes.
        sQuery.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#TempRecebimento%')")
        sQuery.AppendLine("DROP TABLE #TempRecebimento")
        sQuery.AppendLine("")

        Return sQuery.ToString

    End Function

End Class
