' Builds the SQL Server command text used to read, insert, change, delete and cross-check rows of
' the Recebimento table and the tables linked to it, and returns each statement as a string for
' other code to run. Most methods refer to values through @-named parameters that the caller must
' bind under exactly those names. The insert, update, delete and PAF checksum statements use
' underscored names such as @Cd_PessoaUsuaria, while most other methods use @CdPessoaUsuaria. Some
' methods use their arguments only to choose which clauses to emit, and a few write numbers, dates
' or enumeration values directly into the text. No state is kept between calls, but the PAF
' validation queries compare against values stored earlier by the matching PAF update statements.
Imports System.Text
Imports BriviLio.Valor.Comum.Enumerador


''' <summary>
''' Holds only Shared functions and has no fields, so the methods share no state and can be called
''' from any thread in any order. Each method creates its own StringBuilder and returns the finished
''' text. None of them opens a connection or runs anything.
''' </summary>
Friend Class RecebimentoDALSQL

#Region "Propriedades"

#End Region 'Propriedades

#Region "Métodos"

    ''' <summary>Obtém Select parametrizável para a consulta de Recebimento</summary>
    ''' <returns>query String</returns>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        ' Returns a two-statement batch for taking the next receipt number. The first statement
        ' reads the counter for the 'No_Recebimento' attribute and the second statement increments
        ' it. If the caller reads the first result set, the number it gets is the value from
        ' before the increment.
        Dim SQL As New StringBuilder

        ' The number is built by joining two texts, not by arithmetic. For example, No_Sequencial
        ' 41 and No_BD 3 give '41' + '3' = '413', which is converted to 413. The join is a cross
        ' join with Parametro, so one row comes back for each Parametro row. A joined text larger
        ' than the SQL int range makes the conversion fail.
        SQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        SQL.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        SQL.AppendLine("WHERE  Nm_Atributo = 'No_Recebimento'")

        ' The UPDATE follows the SELECT in the same batch, so the value just read is consumed and
        ' the next call gets the following number. If the statements were swapped, the returned
        ' number would skip the value that was current when the batch started.
        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'No_Recebimento'")

        Return SQL.ToString()

    End Function


    ''' <summary>Obtém Select parametrizável para a consulta de Recebimento</summary>
    ''' <param name="CdCaixa">Object correspondente ao parâmetro CdCaixa da tabela de banco de dados: Recebimento</param>
    ''' <param name="CdCmc7Rec">Object correspondente ao parâmetro CdCmc7Rec da tabela de banco de dados: Recebimento</param>
    ''' <param name="CdContaAReceber">Object correspondente ao parâmetro CdContaAReceber da tabela de banco de dados: Recebimento</param>
    ''' <param name="CdPessoaUsuaria">Object correspondente ao parâmetro CdPessoaUsuaria da tabela de banco de dados: Recebimento</param>
    ''' <param name="CdSequencialCartaFrete">Object correspondente ao parâmetro CdSequencialCartaFrete da tabela de banco de dados: Recebimento</param>
    ''' <param name="CdTipoRecebimento">Object correspondente ao parâmetro CdTipoRecebimento da tabela de banco de dados: Recebimento</param>
    ''' <param name="DtLancamentoInicial">Object correspondente ao parâmetro DtLancamentoInicial da tabela de banco de dados: Recebimento</param>
    ''' <param name="DtLancamentoFinal">Object correspondente ao parâmetro DtLancamentoFinal da tabela de banco de dados: Recebimento</param>
    ''' <param name="DtRecebimentoInicial">Object correspondente ao parâmetro DtRecebimentoInicial da tabela de banco de dados: Recebimento</param>
    ''' <param name="DtRecebimentoFinal">Object correspondente ao parâmetro DtRecebimentoFinal da tabela de banco de dados: Recebimento</param>
    ''' <param name="NoLancamentoCaixaGeral">Object correspondente ao parâmetro NoLancamentoCaixaGeral da tabela de banco de dados: Recebimento</param>
    ''' <param name="NoLanCcBancaria">Object correspondente ao parâmetro NoLanCcBancaria da tabela de banco de dados: Recebimento</param>
    ''' <param name="NoRecebimento">Object correspondente ao parâmetro NoRecebimento da tabela de banco de dados: Recebimento</param>
    ''' <param name="NmFuncionario">Object correspondente ao parâmetro NmFuncionario da tabela de banco de dados: Recebimento</param>
    ''' <param name="CdBancoRec">Object correspondente ao parâmetro CdBancoRec da tabela de banco de dados: Recebimento</param>
    ''' <param name="NmIdDocumentoRec">Object correspondente ao parâmetro NmIdDocumentoRec da tabela de banco de dados: Recebimento</param>
    ''' <param name="VlRecebimento">Object correspondente ao parâmetro VlRecebimento da tabela de banco de dados: Recebimento</param>
    ''' <param name="IcResgateCheque">Object correspondente ao parâmetro IcResgateCheque da tabela de banco de dados: Recebimento</param>
    ''' <param name="IcDepositado">Object correspondente ao parâmetro IcDepositado da tabela de banco de dados: Recebimento</param>
    ''' <param name="DsCampoOrderBy">Object correspondente ao parâmetro DsCampoOrderBy, campo pelo a consulta deve ser ordenada</param>
    ''' <returns>query String</returns>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCaixa As Integer = 0, _
                                            Optional ByVal CdCmc7Rec As String = "", _
                                            Optional ByVal CdContaAReceber As Integer = 0, _
                                            Optional ByVal CdPessoaUsuaria As Integer = 0, _
                                            Optional ByVal CdSequencialCartaFrete As Integer = 0, _
                                            Optional ByVal CdTipoRecebimento As Integer = 0, _
                                            Optional ByVal DtLancamentoInicial As Date = Nothing, _
                                            Optional ByVal DtLancamentoFinal As Date = Nothing, _
                                            Optional ByVal DtRecebimentoInicial As Date = Nothing, _
                                            Optional ByVal DtRecebimentoFinal As Date = Nothing, _
                                            Optional ByVal NoLancamentoCaixaGeral As Integer = 0, _
                                            Optional ByVal NoLanCcBancaria As Integer = 0, _
                                            Optional ByVal NoRecebimento As Integer = 0, _
                                            Optional ByVal NmFuncionario As String = "", _
                                            Optional ByVal CdBancoRec As Integer = 0, _
                                            Optional ByVal NmIdDocumentoRec As String = "", _
                                            Optional ByVal VlRecebimento As Integer = 0, _
                                            Optional ByVal IcResgateCheque As Boolean = False, _
                                            Optional ByVal IcDepositado As Integer = -1, _
                                            Optional ByVal IcSuprimento As Integer = -1, _
                                            Optional ByVal DsCampoOrderBy As String = "") As String

        ' Builds a filtered list query over Recebimento. Each argument left at its default (0,
        ' empty string, Nothing, False or -1) adds no condition. Each argument that is set adds
        ' one condition tied to an @-parameter of the same name without underscores, and the
        ' caller must bind exactly those parameters. When DsCampoOrderBy is empty the rows are
        ' ordered by receipt number; otherwise the sort column comes from _campoOrderBy.
        Dim SQL As New StringBuilder
        ' Tracks whether a condition has been written yet. The first condition that is written is
        ' preceded by WHERE and clears this flag. Every later condition is preceded by And.
        ' Because of this, any subset of filters produces valid syntax, including the case with no
        ' filters at all.
        Dim IcPrimeiroParametro As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Recebimento.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Recebimento.Cd_AgenciaRec,")
        SQL.AppendLine("       Recebimento.Cd_BancoRec,")
        SQL.AppendLine("       Recebimento.Cd_Caixa,")
        SQL.AppendLine("       Recebimento.Cd_CgcCpf0,")
        SQL.AppendLine("       Recebimento.Cd_CgcCpf1,")
        SQL.AppendLine("       Recebimento.Cd_Cmc7Rec,")
        SQL.AppendLine("       Recebimento.Cd_ContaAReceber,")
        SQL.AppendLine("       Recebimento.Cd_ContaRec,")
        SQL.AppendLine("       Recebimento.Cd_SequencialCartaFrete,")
        SQL.AppendLine("       Recebimento.Cd_Tipo0,")
        SQL.AppendLine("       Recebimento.Cd_Tipo1,")
        SQL.AppendLine("       Recebimento.Cd_TipoRecebimento,")
        SQL.AppendLine("       Recebimento.Dt_Lancamento,")
        SQL.AppendLine("       Recebimento.Dt_Recebimento,")
        SQL.AppendLine("       Recebimento.Ic_AjusteTipoRecebimento,")
        SQL.AppendLine("       Recebimento.Ic_Depositado,")
        SQL.AppendLine("       Recebimento.Ic_Recebido,")
        SQL.AppendLine("       Recebimento.Ic_Sincronizado,")
        SQL.AppendLine("       Recebimento.Ic_Suprimento,")
        SQL.AppendLine("       Recebimento.Nm_IdDocumentoRec,")
        SQL.AppendLine("       Recebimento.No_LancamentoCaixaGeral,")
        SQL.AppendLine("       Recebimento.No_LanCcBancaria,")
        SQL.AppendLine("       Recebimento.No_Recebimento,")
        SQL.AppendLine("       Recebimento.No_Sangria,")
        SQL.AppendLine("       Recebimento.Qt_DiasAtraso,")
        SQL.AppendLine("       Recebimento.Tp_DocDebito,")
        SQL.AppendLine("       Recebimento.Tp_Operacao,")
        SQL.AppendLine("       Recebimento.Tx_MoraRec,")
        SQL.AppendLine("       Recebimento.Vl_Amortizacao,")
        SQL.AppendLine("       Recebimento.Vl_JurosRec,")
        SQL.AppendLine("       Recebimento.Vl_Recebimento,")
        SQL.AppendLine("       Recebimento.Ds_Autorizacao,")
        SQL.AppendLine("       Recebimento.Cd_CaixaOrigem,")
        SQL.AppendLine("       Recebimento.Vl_Tarifa,")
        SQL.AppendLine("       Recebimento.No_Transacao,")
        SQL.AppendLine("       Recebimento.Ic_TransacaoTEF,")
        SQL.AppendLine("       RecebimentoNotaSaida.Cd_TipoNF,")
        SQL.AppendLine("       RecebimentoNotaSaida.No_Nota,")
        SQL.AppendLine("       BandeiraCartao.Cd_BandeiraCartao,")
        SQL.AppendLine("       BandeiraCartao.Qt_Parcelas,")
        SQL.AppendLine("       BandeiraCartao.Qt_PrazoRecebimento,")
        SQL.AppendLine("       BandeiraCartao.No_TipoBandeiraCartao,")
        SQL.AppendLine("       Caixa.Cd_Funcionario,")
        SQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_Funcionario,")
        ' Turns the numeric Tp_DocDebito into a display label in the query itself. Codes other
        ' than the three listed get an empty string, not NULL.
        SQL.AppendLine("       Case Tp_DocDebito When 10 Then 'RECEBIMENTO CONTAS' When 20 Then 'RECEBIMENTO VENDAS' When 31 Then 'TROCA DINHEIRO POR VALE' Else '' End As OrigemRecebimento,")
        SQL.AppendLine("       TipoRecebimento.Nm_TipoRecebimento,")
        SQL.AppendLine("       TipoRecebimento.Cd_GrupoTipoRecebimento,")
        ' Style 103 formats the date as dd/mm/yyyy and style 114 formats the time as hh:mi:ss:mmm.
        ' Ds_Abertura is therefore one text such as 05/03/2020 14:30:00:000. When there is no
        ' matching Caixa row, the LEFT JOIN leaves these columns NULL and the whole expression is
        ' NULL.
        SQL.AppendLine("       Convert(Varchar,Caixa.Dt_Abertura,103) + ' ' + Convert(Varchar,Caixa.Hr_Abertura,114) As Ds_Abertura,")
        SQL.AppendLine("       Caixa.No_Sequencial,")
        ' BINARY_CHECKSUM(*) is computed over every column of every table in the FROM clause, not
        ' just Recebimento. A change to a joined TipoRecebimento, Caixa or Pessoa row therefore
        ' also changes No_CheckSum.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Recebimento")
        ' The INNER JOIN drops receipts whose type has no TipoRecebimento row for the same
        ' Cd_PessoaUsuaria. The later LEFT JOINs keep receipts that have no note, card brand,
        ' caixa or cashier, and fill those columns with NULL.
        SQL.AppendLine("       INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                 And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        ' If a receipt is linked to more than one RecebimentoNotaSaida row, it appears once per
        ' link in the result.
        SQL.AppendLine("       LEFT JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                     And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        ' The card brand is reached through the receipt type, not through the receipt. Every
        ' receipt of a given type therefore shows that type's brand.
        SQL.AppendLine("       LEFT JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                               And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        SQL.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                 And Caixa.Cd_Caixa = Recebimento.Cd_Caixa")
        SQL.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")

        ' Worked trace: with CdCaixa = 7, NoRecebimento = 12 and all other arguments at their
        ' defaults, the Cd_Caixa test writes WHERE and Recebimento.Cd_Caixa=@CdCaixa. The later
        ' NoRecebimento test writes And and Recebimento.No_Recebimento=@NoRecebimento. ORDER BY
        ' Recebimento.No_Recebimento then ends the text. With every argument at its default, no
        ' WHERE is written and all rows are returned.
        IcPrimeiroParametro = True
        If CdCaixa <> 0 Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Recebimento.Cd_Caixa=@CdCaixa")
        End If

        ' Trim is called on CdCmc7Rec, so the argument must be a string object; Nothing raises an
        ' exception here. The comparison uses LIKE against the bound value, so any wildcard
        ' characters must already be in the value the caller binds. The column is upper-cased
        ' first, so a matching bound value should be upper case.
        If CdCmc7Rec.Trim <> "" Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(Recebimento.Cd_Cmc7Rec) Like @CdCmc7Rec")
        End If

        If CdContaAReceber <> 0 Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Recebimento.Cd_ContaAReceber=@CdContaAReceber")
        End If

        If CdPessoaUsuaria <> 0 Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Recebimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdSequencialCartaFrete <> 0 Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Recebimento.Cd_SequencialCartaFrete=@CdSequencialCartaFrete")
        End If

        If CdTipoRecebimento <> 0 Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Recebimento.Cd_TipoRecebimento=@CdTipoRecebimento")
        End If

        ' A date range is applied only when both ends are set. A Date left as Nothing is the zero
        ' date 1/1/0001, so if either end is left at that value the range is skipped entirely, not
        ' made open-ended. BETWEEN includes both ends.
        If DtLancamentoInicial <> Nothing And DtLancamentoFinal <> Nothing Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Recebimento.Dt_Lancamento Between @DtLancamentoInicial AND @DtLancamentoFinal")
        End If

        If DtRecebimentoInicial <> Nothing And DtRecebimentoFinal <> Nothing Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Recebimento.Dt_Recebimento Between @DtRecebimentoInicial AND @DtRecebimentoFinal")
        End If

        If NoLancamentoCaixaGeral <> 0 Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Recebimento.No_LancamentoCaixaGeral=@NoLancamentoCaixaGeral")
        End If

        If NoLanCcBancaria <> 0 Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Recebimento.No_LanCcBancaria=@NoLanCcBancaria")
        End If

        If NoRecebimento <> 0 Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Recebimento.No_Recebimento=@NoRecebimento")
        End If

        ' In Visual Basic, a string comparison treats Nothing as equal to String.Empty. A Nothing
        ' NmFuncionario therefore adds no filter and, unlike the Trim call above, raises no error.
        ' The filter matches the cashier name from the Pessoa join, so receipts without a Caixa or
        ' Pessoa row cannot match.
        If NmFuncionario <> String.Empty Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Pessoa.Nm_Pessoa Like @NmFuncionario")
        End If

        If CdBancoRec <> 0 Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Recebimento.Cd_BancoRec=@CdBancoRec")
        End If

        If NmIdDocumentoRec <> String.Empty Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Recebimento.Nm_IdDocumentoRec=@NmIdDocumentoRec")
        End If

        If VlRecebimento <> 0 Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Recebimento.Vl_Recebimento=@VlRecebimento")
        End If

        ' This flag adds no parameter. It limits results to receipt types flagged as cheque and
        ' not flagged as returned change cheque, using an IN subquery on TipoRecebimento, so the
        ' caller has nothing extra to bind.
        If IcResgateCheque Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Recebimento.Cd_TipoRecebimento IN (SELECT TipoRecebimento.Cd_TipoRecebimento")
            SQL.AppendLine("                                   FROM TipoRecebimento")
            SQL.AppendLine("                                   WHERE TipoRecebimento.Fl_eCheque = 1")
            SQL.AppendLine("                                         And TipoRecebimento.Fl_eChequeTrocoRetornado= 0)")
        End If

        ' IcDepositado and IcSuprimento use -1 as "no filter" because 0 is a meaningful value to
        ' search for. Passing 0 returns rows where the flag is 0, and passing 1 returns rows where
        ' it is 1.
        If IcDepositado <> -1 Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Recebimento.Ic_Depositado = @IcDepositado")
        End If

        If IcSuprimento <> -1 Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Recebimento.Ic_Suprimento = @IcSuprimento")
        End If

        ' A caller-supplied sort field passes through _campoOrderBy, which either returns a
        ' bracketed identifier with an optional direction or throws. An invalid sort field
        ' therefore raises ArgumentException while the text is being built, not when it runs.
        ' Append is used here without a newline, which is harmless because this is the last text
        ' in the statement.
        If DsCampoOrderBy <> String.Empty Then
            SQL.Append("ORDER BY Recebimento." + _campoOrderBy(DsCampoOrderBy))
        Else
            SQL.AppendLine("ORDER BY Recebimento.No_Recebimento ")
        End If

        Return SQL.ToString()
    End Function

    ''' <summary>Monta o campo de ordenação como identificador delimitado, com direção opcional (ASC/DESC)</summary>
    Private Shared Function _campoOrderBy(ByVal DsCampoOrderBy As String) As String
        ' Splits on spaces, tabs, carriage returns and line feeds, and drops empty pieces. Runs of
        ' whitespace therefore count as one separator: "Dt_Recebimento   desc" gives two parts.
        Dim Partes As String() = DsCampoOrderBy.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        ' Exactly one or two parts are accepted. A value made only of whitespace gives zero parts,
        ' and something like "a b c" gives three, and both throw. The caller checks only for
        ' String.Empty, so a blank-but-not-empty value reaches this check.
        If Partes.Length = 0 OrElse Partes.Length > 2 Then
            Throw New ArgumentException("Campo de ordenação inválido.", "DsCampoOrderBy")
        End If
        ' The field is wrapped in square brackets, and any closing bracket inside it is doubled.
        ' This keeps the whole name as a single identifier. For example, Vl]x becomes [Vl]]x]. The
        ' result is placed after "Recebimento.", so the name must be a column of that table.
        Dim Resultado As String = "[" & Partes(0).Replace("]", "]]") & "]"
        If Partes.Length = 2 Then
            ' The direction is compared case-insensitively after conversion to upper case. For
            ' example, "desc" becomes DESC. Any word other than ASC or DESC throws.
            Dim Direcao As String = Partes(1).ToUpperInvariant()
            If Direcao <> "ASC" AndAlso Direcao <> "DESC" Then
                Throw New ArgumentException("Campo de ordenação inválido.", "DsCampoOrderBy")
            End If
            Resultado &= " " & Direcao
        End If
        Return Resultado
    End Function

    ''' <summary>Obtém Select parametrizável para a consulta singular de Identificador único</summary>
    ''' <param name="CdPessoaUsuaria">Object correspondente ao parâmetro CdPessoaUsuaria da tabela de banco de dados: </param>
    ''' <param name="NoRecebimento">Object correspondente ao parâmetro NoRecebimento da tabela de banco de dados: </param>
    ''' <returns>query String</returns>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer) As String

        ' Builds the single-receipt query with the same columns and joins as the list query,
        ' except for the note columns. It has no ORDER BY. The two key arguments are ByRef but are
        ' only read, never assigned.
        Dim SQL As New StringBuilder
        Dim IcPrimeiroParametro As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Recebimento.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Recebimento.Cd_AgenciaRec,")
        SQL.AppendLine("       Recebimento.Cd_BancoRec,")
        SQL.AppendLine("       Recebimento.Cd_Caixa,")
        SQL.AppendLine("       Recebimento.Cd_CgcCpf0,")
        SQL.AppendLine("       Recebimento.Cd_CgcCpf1,")
        SQL.AppendLine("       Recebimento.Cd_Cmc7Rec,")
        SQL.AppendLine("       Recebimento.Cd_ContaAReceber,")
        SQL.AppendLine("       Recebimento.Cd_ContaRec,")
        SQL.AppendLine("       Recebimento.Cd_SequencialCartaFrete,")
        SQL.AppendLine("       Recebimento.Cd_Tipo0,")
        SQL.AppendLine("       Recebimento.Cd_Tipo1,")
        SQL.AppendLine("       Recebimento.Cd_TipoRecebimento,")
        SQL.AppendLine("       Recebimento.Dt_Lancamento,")
        SQL.AppendLine("       Recebimento.Dt_Recebimento,")
        SQL.AppendLine("       Recebimento.Ic_AjusteTipoRecebimento,")
        SQL.AppendLine("       Recebimento.Ic_Depositado,")
        SQL.AppendLine("       Recebimento.Ic_Recebido,")
        SQL.AppendLine("       Recebimento.Ic_Sincronizado,")
        SQL.AppendLine("       Recebimento.Ic_Suprimento,")
        SQL.AppendLine("       Recebimento.Nm_IdDocumentoRec,")
        SQL.AppendLine("       Recebimento.No_LancamentoCaixaGeral,")
        SQL.AppendLine("       Recebimento.No_LanCcBancaria,")
        SQL.AppendLine("       Recebimento.No_Recebimento,")
        SQL.AppendLine("       Recebimento.No_Sangria,")
        SQL.AppendLine("       Recebimento.Qt_DiasAtraso,")
        SQL.AppendLine("       Recebimento.Tp_DocDebito,")
        SQL.AppendLine("       Recebimento.Tp_Operacao,")
        SQL.AppendLine("       Recebimento.Tx_MoraRec,")
        SQL.AppendLine("       Recebimento.Vl_Amortizacao,")
        SQL.AppendLine("       Recebimento.Vl_JurosRec,")
        SQL.AppendLine("       Recebimento.Vl_Recebimento,")
        SQL.AppendLine("       Recebimento.Ds_Autorizacao,")
        SQL.AppendLine("       Recebimento.Cd_CaixaOrigem,")
        SQL.AppendLine("       Recebimento.Vl_Tarifa,")
        SQL.AppendLine("       Recebimento.No_Transacao,")
        SQL.AppendLine("       Recebimento.Ic_TransacaoTEF,")
        SQL.AppendLine("       BandeiraCartao.Cd_BandeiraCartao,")
        SQL.AppendLine("       BandeiraCartao.Qt_Parcelas,")
        SQL.AppendLine("       BandeiraCartao.Qt_PrazoRecebimento,")
        SQL.AppendLine("       BandeiraCartao.No_TipoBandeiraCartao,")
        SQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_Funcionario,")
        SQL.AppendLine("       Caixa.Cd_Funcionario,")
        SQL.AppendLine("       Case Tp_DocDebito When 10 Then 'RECEBIMENTO CONTAS' When 20 Then 'RECEBIMENTO VENDAS' When 31 Then 'TROCA DINHEIRO POR VALE' Else '' End As OrigemRecebimento,")
        SQL.AppendLine("       TipoRecebimento.Nm_TipoRecebimento,")
        SQL.AppendLine("       TipoRecebimento.Cd_GrupoTipoRecebimento,")
        SQL.AppendLine("       Convert(Varchar,Caixa.Dt_Abertura,103) + ' ' + Convert(Varchar,Caixa.Hr_Abertura,114) As Ds_Abertura,")
        SQL.AppendLine("       Caixa.No_Sequencial,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Recebimento")
        SQL.AppendLine("       INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                 And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("       LEFT JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                     And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("       LEFT JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                               And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        SQL.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                 And Caixa.Cd_Caixa = Recebimento.Cd_Caixa")
        SQL.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")

        IcPrimeiroParametro = True
        ' For an Integer, <> Nothing means <> 0. A zero key therefore drops its condition. If both
        ' keys are zero, no WHERE is written and every receipt is returned, not a single one.
        If CdPessoaUsuaria <> Nothing Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Recebimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoRecebimento <> Nothing Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Recebimento.No_Recebimento=@NoRecebimento")
        End If

        Return SQL.ToString()
    End Function


    ''' <summary>Obtém Select parametrizável para a consulta singular de Identificador único</summary>
    ''' <param name="CdPessoaUsuaria">Object correspondente ao parâmetro CdPessoaUsuaria da tabela de banco de dados: </param>
    ''' <param name="NoRecebimento">Object correspondente ao parâmetro NoRecebimento da tabela de banco de dados: </param>
    ''' <returns>query String</returns>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer) As String

        ' Builds a query over Recebimento alone, with no joins, for testing whether a receipt
        ' exists. Unlike _obterSQLSelect, a receipt is not lost here when its type row is missing.
        Dim SQL As New StringBuilder
        Dim IcPrimeiroParametro As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Recebimento.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Recebimento.Cd_AgenciaRec,")
        SQL.AppendLine("       Recebimento.Cd_BancoRec,")
        SQL.AppendLine("       Recebimento.Cd_Caixa,")
        SQL.AppendLine("       Recebimento.Cd_CgcCpf0,")
        SQL.AppendLine("       Recebimento.Cd_CgcCpf1,")
        SQL.AppendLine("       Recebimento.Cd_Cmc7Rec,")
        SQL.AppendLine("       Recebimento.Cd_ContaAReceber,")
        SQL.AppendLine("       Recebimento.Cd_ContaRec,")
        SQL.AppendLine("       Recebimento.Cd_SequencialCartaFrete,")
        SQL.AppendLine("       Recebimento.Cd_Tipo0,")
        SQL.AppendLine("       Recebimento.Cd_Tipo1,")
        SQL.AppendLine("       Recebimento.Cd_TipoRecebimento,")
        SQL.AppendLine("       Recebimento.Dt_Lancamento,")
        SQL.AppendLine("       Recebimento.Dt_Recebimento,")
        SQL.AppendLine("       Recebimento.Ic_AjusteTipoRecebimento,")
        SQL.AppendLine("       Recebimento.Ic_Depositado,")
        SQL.AppendLine("       Recebimento.Ic_Recebido,")
        SQL.AppendLine("       Recebimento.Ic_Sincronizado,")
        SQL.AppendLine("       Recebimento.Ic_Suprimento,")
        SQL.AppendLine("       Recebimento.Nm_IdDocumentoRec,")
        SQL.AppendLine("       Recebimento.No_LancamentoCaixaGeral,")
        SQL.AppendLine("       Recebimento.No_LanCcBancaria,")
        SQL.AppendLine("       Recebimento.No_Recebimento,")
        SQL.AppendLine("       Recebimento.No_Sangria,")
        SQL.AppendLine("       Recebimento.Qt_DiasAtraso,")
        SQL.AppendLine("       Recebimento.Tp_DocDebito,")
        SQL.AppendLine("       Recebimento.Tp_Operacao,")
        SQL.AppendLine("       Recebimento.Tx_MoraRec,")
        SQL.AppendLine("       Recebimento.Vl_Amortizacao,")
        SQL.AppendLine("       Recebimento.Vl_JurosRec,")
        SQL.AppendLine("       Recebimento.Vl_Recebimento,")
        SQL.AppendLine("       Recebimento.Ds_Autorizacao,")
        SQL.AppendLine("       Recebimento.Cd_CaixaOrigem,")
        SQL.AppendLine("       Recebimento.Vl_Tarifa,")
        SQL.AppendLine("       Recebimento.No_Transacao,")
        SQL.AppendLine("       Recebimento.Ic_TransacaoTEF")
        SQL.AppendLine("FROM   Recebimento")

        IcPrimeiroParametro = True
        If CdPessoaUsuaria <> Nothing Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Recebimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' The receipt-number condition is skipped only for -1. A value of 0 still filters on
        ' No_Recebimento = 0. This differs from the company-code test above, which skips on 0.
        If NoRecebimento <> -1 Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Recebimento.No_Recebimento=@NoRecebimento")
        End If

        Return SQL.ToString()
    End Function

    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer) As String

        ' Selects only BINARY_CHECKSUM(*) over the same FROM and joins as _obterSQLSelect. For
        ' unchanged data across those same tables, the value equals the No_CheckSum that
        ' _obterSQLSelect returned. Comparing the two shows whether the receipt or any joined row
        ' has changed since it was read. The key rules are the same: 0 for either key drops that
        ' condition.
        Dim SQL As New StringBuilder
        Dim IcPrimeiroParametro As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Recebimento")
        SQL.AppendLine("       INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                 And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("       LEFT JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                     And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("       LEFT JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                               And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        SQL.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                      And Caixa.Cd_Caixa = Recebimento.Cd_Caixa")
        SQL.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")

        IcPrimeiroParametro = True
        If CdPessoaUsuaria <> Nothing Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Recebimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoRecebimento <> Nothing Then
            If IcPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                IcPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Recebimento.No_Recebimento=@NoRecebimento")
        End If

        Return SQL.ToString()
    End Function

    ''' <summary>Obtém Insert parametrizável para a tabela de banco de dados: Recebimento </summary>
    ''' <returns>query String</returns>
    Friend Shared Function _consultarSQLInsert() As String
        ' The insert writes every listed column from a parameter of the same name with an @
        ' prefix, including No_Recebimento. The key is not generated here, so the caller must bind
        ' a receipt number. _consultarSQLSelectIdentificador is the method in this class that
        ' draws new values for that attribute.
        Dim SQL As New StringBuilder

        SQL.AppendLine("INSERT INTO Recebimento")
        SQL.AppendLine("           (Cd_AgenciaRec")
        SQL.AppendLine("           ,Cd_BancoRec")
        SQL.AppendLine("           ,Cd_Caixa")
        SQL.AppendLine("           ,Cd_CgcCpf0")
        SQL.AppendLine("           ,Cd_CgcCpf1")
        SQL.AppendLine("           ,Cd_Cmc7Rec")
        SQL.AppendLine("           ,Cd_ContaAReceber")
        SQL.AppendLine("           ,Cd_ContaRec")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_SequencialCartaFrete")
        SQL.AppendLine("           ,Cd_Tipo0")
        SQL.AppendLine("           ,Cd_Tipo1")
        SQL.AppendLine("           ,Cd_TipoRecebimento")
        SQL.AppendLine("           ,Dt_Lancamento")
        SQL.AppendLine("           ,Dt_Recebimento")
        SQL.AppendLine("           ,Ic_AjusteTipoRecebimento")
        SQL.AppendLine("           ,Ic_Depositado")
        SQL.AppendLine("           ,Ic_Recebido")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Ic_Suprimento")
        SQL.AppendLine("           ,Nm_IdDocumentoRec")
        SQL.AppendLine("           ,No_LancamentoCaixaGeral")
        SQL.AppendLine("           ,No_LanCcBancaria")
        SQL.AppendLine("           ,No_Recebimento")
        SQL.AppendLine("           ,No_Sangria")
        SQL.AppendLine("           ,Qt_DiasAtraso")
        SQL.AppendLine("           ,Tp_DocDebito")
        SQL.AppendLine("           ,Tp_Operacao")
        SQL.AppendLine("           ,Tx_MoraRec")
        SQL.AppendLine("           ,Vl_Amortizacao")
        SQL.AppendLine("           ,Vl_JurosRec")
        SQL.AppendLine("           ,Vl_Recebimento")
        SQL.AppendLine("           ,Ds_Autorizacao")
        SQL.AppendLine("           ,Cd_CaixaOrigem")
        SQL.AppendLine("           ,Vl_Tarifa")
        SQL.AppendLine("           ,No_Transacao")
        SQL.AppendLine("           ,Ic_TransacaoTEF)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_AgenciaRec")
        SQL.AppendLine("           ,@Cd_BancoRec")
        SQL.AppendLine("           ,@Cd_Caixa")
        SQL.AppendLine("           ,@Cd_CgcCpf0")
        SQL.AppendLine("           ,@Cd_CgcCpf1")
        SQL.AppendLine("           ,@Cd_Cmc7Rec")
        SQL.AppendLine("           ,@Cd_ContaAReceber")
        SQL.AppendLine("           ,@Cd_ContaRec")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Cd_SequencialCartaFrete")
        SQL.AppendLine("           ,@Cd_Tipo0")
        SQL.AppendLine("           ,@Cd_Tipo1")
        SQL.AppendLine("           ,@Cd_TipoRecebimento")
        SQL.AppendLine("           ,@Dt_Lancamento")
        SQL.AppendLine("           ,@Dt_Recebimento")
        SQL.AppendLine("           ,@Ic_AjusteTipoRecebimento")
        SQL.AppendLine("           ,@Ic_Depositado")
        SQL.AppendLine("           ,@Ic_Recebido")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Ic_Suprimento")
        SQL.AppendLine("           ,@Nm_IdDocumentoRec")
        SQL.AppendLine("           ,@No_LancamentoCaixaGeral")
        SQL.AppendLine("           ,@No_LanCcBancaria")
        SQL.AppendLine("           ,@No_Recebimento")
        SQL.AppendLine("           ,@No_Sangria")
        SQL.AppendLine("           ,@Qt_DiasAtraso")
        SQL.AppendLine("           ,@Tp_DocDebito")
        SQL.AppendLine("           ,@Tp_Operacao")
        SQL.AppendLine("           ,@Tx_MoraRec")
        SQL.AppendLine("           ,@Vl_Amortizacao")
        SQL.AppendLine("           ,@Vl_JurosRec")
        SQL.AppendLine("           ,@Vl_Recebimento")
        SQL.AppendLine("           ,@Ds_Autorizacao")
        SQL.AppendLine("           ,@Cd_CaixaOrigem")
        SQL.AppendLine("           ,@Vl_Tarifa")
        SQL.AppendLine("           ,@No_Transacao")
        SQL.AppendLine("           ,@Ic_TransacaoTEF)")

        Return SQL.ToString()
    End Function


    ''' <summary>Obtém Update parametrizável para a tabela de banco de dados: Recebimento</summary>
    ''' <returns>query String</returns>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Overwrites every non-key column from parameters. Values the caller does not mean to
        ' change must still be bound with their current contents. Cd_PessoaUsuaria and
        ' No_Recebimento appear only in the WHERE clause, so this statement never changes a
        ' receipt's key.
        Dim SQL As New StringBuilder

        SQL.AppendLine("Update Recebimento")
        SQL.AppendLine("SET    Cd_AgenciaRec = @Cd_AgenciaRec")
        SQL.AppendLine("      ,Cd_BancoRec = @Cd_BancoRec")
        SQL.AppendLine("      ,Cd_Caixa = @Cd_Caixa")
        SQL.AppendLine("      ,Cd_CgcCpf0 = @Cd_CgcCpf0")
        SQL.AppendLine("      ,Cd_CgcCpf1 = @Cd_CgcCpf1")
        SQL.AppendLine("      ,Cd_Cmc7Rec = @Cd_Cmc7Rec")
        SQL.AppendLine("      ,Cd_ContaAReceber = @Cd_ContaAReceber")
        SQL.AppendLine("      ,Cd_ContaRec = @Cd_ContaRec")
        SQL.AppendLine("      ,Cd_SequencialCartaFrete = @Cd_SequencialCartaFrete")
        SQL.AppendLine("      ,Cd_Tipo0 = @Cd_Tipo0")
        SQL.AppendLine("      ,Cd_Tipo1 = @Cd_Tipo1")
        SQL.AppendLine("      ,Cd_TipoRecebimento = @Cd_TipoRecebimento")
        SQL.AppendLine("      ,Dt_Lancamento = @Dt_Lancamento")
        SQL.AppendLine("      ,Dt_Recebimento = @Dt_Recebimento")
        SQL.AppendLine("      ,Ic_AjusteTipoRecebimento = @Ic_AjusteTipoRecebimento")
        SQL.AppendLine("      ,Ic_Depositado = @Ic_Depositado")
        SQL.AppendLine("      ,Ic_Recebido = @Ic_Recebido")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Ic_Suprimento = @Ic_Suprimento")
        SQL.AppendLine("      ,Nm_IdDocumentoRec = @Nm_IdDocumentoRec")
        SQL.AppendLine("      ,No_LancamentoCaixaGeral = @No_LancamentoCaixaGeral")
        SQL.AppendLine("      ,No_LanCcBancaria = @No_LanCcBancaria")
        SQL.AppendLine("      ,No_Sangria = @No_Sangria")
        SQL.AppendLine("      ,Qt_DiasAtraso = @Qt_DiasAtraso")
        SQL.AppendLine("      ,Tp_DocDebito = @Tp_DocDebito")
        SQL.AppendLine("      ,Tp_Operacao = @Tp_Operacao")
        SQL.AppendLine("      ,Tx_MoraRec = @Tx_MoraRec")
        SQL.AppendLine("      ,Vl_Amortizacao = @Vl_Amortizacao")
        SQL.AppendLine("      ,Vl_JurosRec = @Vl_JurosRec")
        SQL.AppendLine("      ,Vl_Recebimento = @Vl_Recebimento")
        SQL.AppendLine("      ,Ds_Autorizacao =@Ds_Autorizacao")
        SQL.AppendLine("      ,Cd_CaixaOrigem =@Cd_CaixaOrigem")
        SQL.AppendLine("      ,Vl_Tarifa = @Vl_Tarifa")
        SQL.AppendLine("      ,No_Transacao = @No_Transacao")
        SQL.AppendLine("      ,Ic_TransacaoTEF = @Ic_TransacaoTEF")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Recebimento = @No_Recebimento")

        Return SQL.ToString()
    End Function


    ''' <summary>Obtém Delete parametrizável para a tabela de banco de dados: Recebimento </summary>
    ''' <returns>query String</returns>
    Friend Shared Function _consultarSQLDelete() As String
        ' Removes one receipt by its two-part key. Rows in other tables that refer to it are not
        ' touched here; ValidarExclusaoDoRecebimentoSQL lists those links.
        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   Recebimento")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Recebimento = @No_Recebimento")

        Return SQL.ToString()
    End Function

    ''' <summary>Select para obter o número de um recebimento pelo código do conta a receber</summary>
    ''' <returns>query String</returns>
    Friend Shared Function SelectObterRecebimentoPeloCdContaAReceberSQL() As String

        ' Returns one row per receipt linked to the account, so an account paid in several
        ' receipts yields several numbers.
        Dim SQL As New StringBuilder


        SQL.AppendLine("Select No_Recebimento")
        SQL.AppendLine("From   Recebimento")
        SQL.AppendLine("Where  Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("       And Cd_ContaAReceber =@CdContaAReceber")

        Return SQL.ToString()
    End Function

    ''' <summary>Select para obter a soma do valor de recebimento pelo código do conta a receber</summary>
    ''' <returns>query String</returns>
    Friend Shared Function SelectObterValorDoRecebimentoPeloCdContaAReceberSQL() As String

        Dim SQL As New StringBuilder

        ' Sum returns NULL when no rows match, and IsNull turns that into 0. The query therefore
        ' yields exactly one row, with 0 for an account that has no receipts.
        SQL.AppendLine("Select IsNull(Sum(Vl_Recebimento),0) As VlTotalRecebimento")
        SQL.AppendLine("From   Recebimento")
        SQL.AppendLine("Where  Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("       And Cd_ContaAReceber =@CdContaAReceber")

        Return SQL.ToString()
    End Function

    ''' <summary>Select para validar a exclusão de recebimentos</summary>
    ''' <returns>query String</returns>
    Friend Shared Function ValidarExclusaoDoRecebimentoSQL() As String

        ' Builds a UNION of checks. Each branch returns a readable message for each record that
        ' ties the receipt to other data. An empty result means none of the listed links or states
        ' apply. UNION removes identical messages, so two links that would produce the same text
        ' are reported once. Every branch filters on @CdPessoaUsuaria and @NoRecebimento.
        Dim SQL As New StringBuilder

        ' Convert(Varchar, ...) without a length uses the default of 30 characters, which is
        ' enough for int codes. Every branch builds its message the same way.
        SQL.AppendLine("SELECT 'RECEBIMENTO DE CÓD: ' + Convert(Varchar,Recebimento.No_Recebimento) + ' ; ESTÁ RELACIONADO A VENDA CARTÃO DE CÓD: ' + Convert(Varchar,VendaCartao.Cd_VendaCartao)")
        SQL.AppendLine("FROM   Recebimento")
        SQL.AppendLine("       INNER JOIN VendaCartao ON VendaCartao.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And VendaCartao.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Recebimento.No_Recebimento = @NoRecebimento")

        SQL.AppendLine("UNION")

        SQL.AppendLine("SELECT 'RECEBIMENTO DE CÓD: ' + Convert(Varchar,Recebimento.No_Recebimento) + ' ; ESTÁ RELACIONADO A CHEQUE EM DEPOSITO CC. BANCARIA DE CÓD: ' + Convert(Varchar,ChequeEmDepositoCCBancaria.Cd_DepositoCCBancaria)")
        SQL.AppendLine("FROM   Recebimento")
        SQL.AppendLine("       INNER JOIN ChequeEmDepositoCCBancaria  ON ChequeEmDepositoCCBancaria.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ChequeEmDepositoCCBancaria.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Recebimento.No_Recebimento = @NoRecebimento")

        SQL.AppendLine("UNION")

        SQL.AppendLine("SELECT 'RECEBIMENTO DE CÓD: ' + Convert(Varchar,Recebimento.No_Recebimento) + ' ; ESTÁ RELACIONADO A RESGATE DE CHEQUE DE CÓD: ' + Convert(Varchar,ResgateDeCheque.Cd_ResgateDeCheque)")
        SQL.AppendLine("FROM   Recebimento")
        SQL.AppendLine("       INNER JOIN ResgateDeCheque ON ResgateDeCheque.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ResgateDeCheque.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Recebimento.No_Recebimento = @NoRecebimento")

        SQL.AppendLine("UNION")

        SQL.AppendLine("SELECT 'RECEBIMENTO DE CÓD: ' + Convert(Varchar,Recebimento.No_Recebimento) + ' ; ESTÁ RELACIONADO A HAVER DE CÓD: ' + Convert(Varchar,Haver.Cd_Haver)")
        SQL.AppendLine("FROM   Recebimento")
        ' Matches Haver rows that name the receipt either in No_RecebimentoEmitido or in
        ' No_RecebimentoRecebido.
        SQL.AppendLine("       INNER JOIN Haver ON Haver.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And Haver.No_RecebimentoEmitido = Recebimento.No_Recebimento")
        SQL.AppendLine("				  Or Haver.No_RecebimentoRecebido = Recebimento.No_Recebimento")
        SQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Recebimento.No_Recebimento = @NoRecebimento")

        SQL.AppendLine("UNION")

        SQL.AppendLine("SELECT 'RECEBIMENTO DE CÓD: ' + Convert(Varchar,Recebimento.No_Recebimento) + ' ; ESTÁ RELACIONADO A RECEBIMENTO PELO ECF DE CÓD: ' + Convert(Varchar,RecebimentoPeloECF.No_RecebimentoPeloECF)")
        SQL.AppendLine("FROM   Recebimento")
        SQL.AppendLine("       INNER JOIN RecebimentoPeloECF ON RecebimentoPeloECF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And RecebimentoPeloECF.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Recebimento.No_Recebimento = @NoRecebimento")

        SQL.AppendLine("UNION")

        SQL.AppendLine("SELECT 'RECEBIMENTO DE CÓD: ' + Convert(Varchar,Recebimento.No_Recebimento) + ' ; ESTÁ RELACIONADO A RECEBIMENTO CUPOM DE CÓD: ' + Convert(Varchar,RecebimentoCupom.No_CupomFiscal)")
        SQL.AppendLine("FROM   Recebimento")
        SQL.AppendLine("       INNER JOIN RecebimentoCupom ON RecebimentoCupom.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And RecebimentoCupom.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Recebimento.No_Recebimento = @NoRecebimento")

        SQL.AppendLine("UNION")

        SQL.AppendLine("SELECT 'RECEBIMENTO DE CÓD: ' + Convert(Varchar,Recebimento.No_Recebimento) + ' ; ESTÁ RELACIONADO A RECEBIMENTO POR LAN. CC. BANCARIA DE CÓD: ' + Convert(Varchar,RecebimentoPorLanCcBancaria.No_LanCcBancaria)")
        SQL.AppendLine("FROM   Recebimento")
        SQL.AppendLine("       INNER JOIN RecebimentoPorLanCcBancaria ON RecebimentoPorLanCcBancaria.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And RecebimentoPorLanCcBancaria.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Recebimento.No_Recebimento = @NoRecebimento")

        SQL.AppendLine("UNION")

        SQL.AppendLine("SELECT 'RECEBIMENTO DE CÓD: ' + Convert(Varchar,Recebimento.No_Recebimento) + ' ; ESTÁ RELACIONADO A RECEBIMENTO POR CAIXA DE CÓD: ' + Convert(Varchar,RecebimentoPorCaixa.No_LancamentoCaixaGeral)")
        SQL.AppendLine("FROM   Recebimento")
        SQL.AppendLine("       INNER JOIN RecebimentoPorCaixa ON RecebimentoPorCaixa.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And RecebimentoPorCaixa.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Recebimento.No_Recebimento = @NoRecebimento")


        SQL.AppendLine("UNION")

        SQL.AppendLine("SELECT 'RECEBIMENTO DE CÓD: ' + Convert(Varchar,Recebimento.No_Recebimento) + ' ; ESTÁ RELACIONADO A RECEBIMENTO DE RECEITA DE CÓD: ' + Convert(Varchar,RecebimentoDeReceita.No_Receita)")
        SQL.AppendLine("FROM   Recebimento")
        SQL.AppendLine("       INNER JOIN RecebimentoDeReceita ON RecebimentoDeReceita.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And RecebimentoDeReceita.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Recebimento.No_Recebimento = @NoRecebimento")

        SQL.AppendLine("UNION")

        ' This link is reported only when the freight letter's situation equals
        ' enuSituacaoCartaFrete.Faturada. Freight letters in any other situation do not appear
        ' here. RTrim removes padding from the description and the client name.
        SQL.AppendLine("SELECT 'RECEBIMENTO DE CÓD: ' + Convert(Varchar,Recebimento.No_Recebimento) + ' ; ESTÁ RELACIONADO A CARTA FRETE DE CÓD: ' + RTrim(CartaFrete.Ds_CartaFrete) + ', CLIENTE: ' + RTrim(Pessoa.Nm_Pessoa) + ', ESSA CARTA FRETE FOI FATURADA'")
        SQL.AppendLine("FROM   Recebimento")
        SQL.AppendLine("       INNER JOIN CartaFrete ON CartaFrete.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And CartaFrete.Cd_SequencialCartaFrete = Recebimento.Cd_SequencialCartaFrete")
        SQL.AppendLine("	   INNER JOIN TipoCartaFrete ON TipoCartaFrete.Cd_TipoCartaFrete = CartaFrete.Cd_TipoCartaFrete")
        SQL.AppendLine("	   INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = CartaFrete.Cd_Cliente")
        SQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Recebimento.No_Recebimento = @NoRecebimento")
        ' The enumeration value goes straight into the SQL text through Append after a line break,
        ' instead of being bound as a parameter.
        SQL.AppendLine("	   And CartaFrete.No_SituacaoCartaFrete =").Append(enuSituacaoCartaFrete.Faturada)

        SQL.AppendLine("UNION")

        ' A Vale tied to the receipt is reported only when its Cd_ContaAReceber is set.
        SQL.AppendLine("SELECT 'RECEBIMENTO DE CÓD: ' + Convert(Varchar,Recebimento.No_Recebimento) + ' ; ESTÁ RELACIONADO AO VALE DE CÓD: ' + Convert(Varchar,Vale.Cd_Vale) + ', CLIENTE : ' + RTrim(Pessoa.Nm_Pessoa) + ', ESSE VALE JÁ FOI FATURADO'")
        SQL.AppendLine("FROM   Recebimento")
        SQL.AppendLine("       INNER JOIN Vale ON Vale.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And Vale.No_RecebimentoContrapartida = Recebimento.No_Recebimento")
        SQL.AppendLine("	   INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = Vale.Cd_Cliente")
        SQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Recebimento.No_Recebimento = @NoRecebimento")
        SQL.AppendLine("	   And (NOT Vale.Cd_ContaAReceber IS NULL)")

        SQL.AppendLine("UNION")

        ' Reports a Vale tied to the receipt when the receipt's caixa has Cd_Situacao equal to
        ' enuSituacaoCaixa.Recebido. The next branch applies the same caixa test without requiring
        ' a Vale.
        SQL.AppendLine("SELECT 'RECEBIMENTO DE CÓD: ' + Convert(Varchar,Recebimento.No_Recebimento) + ' ; ESTÁ RELACIONADO AO VALE DE CÓD: ' + Convert(Varchar,Vale.Cd_Vale) + ', CLIENTE: ' + RTrim(Pessoa.Nm_Pessoa) + ', O CAIXA CORRESPONDENTE NÃO ESTÁ ABERTO'")
        SQL.AppendLine("FROM   Recebimento")
        SQL.AppendLine("       INNER JOIN Vale ON Vale.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And Vale.No_RecebimentoContrapartida = Recebimento.No_Recebimento")
        SQL.AppendLine("	   INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = Vale.Cd_Cliente")
        SQL.AppendLine("	   INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And Caixa.Cd_Caixa = Recebimento.Cd_Caixa")
        SQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Recebimento.No_Recebimento = @NoRecebimento")
        SQL.AppendLine("	   And Caixa.Cd_Situacao =").Append(enuSituacaoCaixa.Recebido)

        SQL.AppendLine("UNION")

        SQL.AppendLine("SELECT 'RECEBIMENTO DE CÓD: ' + Convert(Varchar,Recebimento.No_Recebimento) + ' ; ESTÁ RELACIONADO AO CAIXA DO FUNCIONÁRIO ' + RTrim(Pessoa.Nm_Pessoa) + ' ABERTO EM ' + Convert(Varchar,Caixa.Dt_Abertura,103) + ', SEQUENCIAL ' + Convert(Varchar,Caixa.No_Sequencial) +  ', ESSE CAIXA JÁ FOI CONFERIDO'")
        SQL.AppendLine("FROM   Recebimento")
        SQL.AppendLine("	   INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And Caixa.Cd_Caixa = Recebimento.Cd_Caixa")
        SQL.AppendLine("	   INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        SQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Recebimento.No_Recebimento = @NoRecebimento")
        SQL.AppendLine("	   And Caixa.Cd_Situacao =").Append(enuSituacaoCaixa.Recebido)

        SQL.AppendLine("UNION")

        ' Reports the receipt's general cash entry when its Ic_Conciliado flag is anything other
        ' than 0.
        SQL.AppendLine("SELECT 'RECEBIMENTO DE CÓD: ' + Convert(Varchar,Recebimento.No_Recebimento) + ' ; ESTÁ RELACIONADO A LANCAMENTO NO CAIXA GERAL  DE CÓD: ' + Convert(Varchar,LanCaixaGeral.No_LancamentoCaixaGeral) + ', ESSE LANÇAMENTO JÁ FOI CONCILIADO'")
        SQL.AppendLine("FROM   Recebimento")
        SQL.AppendLine("	   INNER JOIN LanCaixaGeral ON LanCaixaGeral.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And LanCaixaGeral.No_LancamentoCaixaGeral = Recebimento.No_LancamentoCaixaGeral")
        SQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Recebimento.No_Recebimento = @NoRecebimento")
        SQL.AppendLine("	   And LanCaixaGeral.Ic_Conciliado <> 0")

        Return SQL.ToString()
    End Function


    ''' <summary>Select para atualizar o CheckSum de registro da tabela para o PAF-ECF</summary>
    ''' <returns>query String</returns>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        ' Returns an UPDATE that stores, in No_CheckSumPAF, a BINARY_CHECKSUM computed over a
        ' leading literal and a fixed list of columns of one receipt.
        ' _selectValidarCheckSumDeRegistroPAFSQL recomputes the same expression. The literal, the
        ' column list and the column order must stay identical in both methods, because
        ' BINARY_CHECKSUM depends on order.
        Dim SQL As New StringBuilder()

        SQL.AppendLine("Update Recebimento")
        ' Cd_PessoaUsuaria, No_Recebimento, No_LancamentoCaixaGeral, Ds_Autorizacao,
        ' Cd_CaixaOrigem, Vl_Tarifa, No_Transacao and Ic_TransacaoTEF are not in the list, so
        ' updates to those columns leave the stored value matching. _mudarTipoRecebimentoSQL,
        ' _atualizarSituacaoRecebimentoChequeSQL and _atualizarRecebimentoComCdSangriaSQL change
        ' covered columns. After them, the register check shows a difference until this statement
        ' runs again.
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('SALT_PLACEHOLDER'Cd_AgenciaRec")
        SQL.AppendLine("      ,Cd_BancoRec")
        SQL.AppendLine("      ,Cd_Caixa")
        SQL.AppendLine("      ,Cd_CgcCpf0")
        SQL.AppendLine("      ,Cd_CgcCpf1")
        SQL.AppendLine("      ,Cd_Cmc7Rec")
        SQL.AppendLine("      ,Cd_ContaRec")
        SQL.AppendLine("      ,Cd_SequencialCartaFrete")
        SQL.AppendLine("      ,Cd_Tipo0")
        SQL.AppendLine("      ,Cd_Tipo1")
        SQL.AppendLine("      ,Cd_TipoRecebimento")
        SQL.AppendLine("      ,Dt_Lancamento")
        SQL.AppendLine("      ,Dt_Recebimento")
        SQL.AppendLine("      ,Ic_AjusteTipoRecebimento")
        SQL.AppendLine("      ,Ic_Depositado")
        SQL.AppendLine("      ,Ic_Recebido")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Ic_Suprimento")
        SQL.AppendLine("      ,Nm_IdDocumentoRec")
        SQL.AppendLine("      ,Cd_ContaAReceber")
        SQL.AppendLine("      ,No_LanCcBancaria")
        SQL.AppendLine("      ,No_Sangria")
        SQL.AppendLine("      ,Qt_DiasAtraso")
        SQL.AppendLine("      ,Tp_DocDebito")
        SQL.AppendLine("      ,Tp_Operacao")
        SQL.AppendLine("      ,Tx_MoraRec")
        SQL.AppendLine("      ,Vl_Amortizacao")
        SQL.AppendLine("      ,Vl_JurosRec")
        SQL.AppendLine("      ,Vl_Recebimento")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Recebimento = @No_Recebimento")

        Return SQL.ToString()

    End Function

    ''' <summary>Select para atualizar o CheckSum de tabela para o PAF-ECF</summary>
    ''' <returns>query String</returns>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        ' Records the current number of Recebimento rows as the table checksum in the
        ' CheckSumTabela row named 'Recebimento'. It is a row count, not a hash, so it changes
        ' only when rows are added or removed.
        Dim SQL As New StringBuilder()

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Recebimento")
        SQL.AppendLine("WHERE  Nm_Tabela = 'Recebimento'")

        Return SQL.ToString()

    End Function

    ''' <summary>Select para verificar se existe alguma divergência de CheckSum geral para o PAF-ECF</summary>
    ''' <returns>query String</returns>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        ' Returns the current row count minus the count stored by
        ' _selectUpDateCheckSumDeTabelaPAFSQL. For example, stored 120 and current 123 give 3, and
        ' zero means the count is unchanged. Edits that keep the row count the same are not
        ' detected by this check.
        Dim SQL As New StringBuilder()

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'Recebimento') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROMRecebimento")

        Return SQL.ToString()

    End Function

    ''' <summary>Select para verificar se existe alguma divergência de CheckSum de registro para o PAF-ECF</summary>
    ''' <returns>query String</returns>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        ' Subtracts a freshly computed checksum from the stored No_ChecksumPAF for one receipt. A
        ' result of zero means the covered columns match what was stored. This query uses the
        ' underscored parameter names @Cd_PessoaUsuaria and @No_Recebimento.
        Dim SQL As New StringBuilder()

        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('SALT_PLACEHOLDER'Cd_AgenciaRec")
        SQL.AppendLine("      ,Cd_BancoRec")
        SQL.AppendLine("      ,Cd_Caixa")
        SQL.AppendLine("      ,Cd_CgcCpf0")
        SQL.AppendLine("      ,Cd_CgcCpf1")
        SQL.AppendLine("      ,Cd_Cmc7Rec")
        SQL.AppendLine("      ,Cd_ContaRec")
        SQL.AppendLine("      ,Cd_SequencialCartaFrete")
        SQL.AppendLine("      ,Cd_Tipo0")
        SQL.AppendLine("      ,Cd_Tipo1")
        SQL.AppendLine("      ,Cd_TipoRecebimento")
        SQL.AppendLine("      ,Dt_Lancamento")
        SQL.AppendLine("      ,Dt_Recebimento")
        SQL.AppendLine("      ,Ic_AjusteTipoRecebimento")
        SQL.AppendLine("      ,Ic_Depositado")
        SQL.AppendLine("      ,Ic_Recebido")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Ic_Suprimento")
        SQL.AppendLine("      ,Nm_IdDocumentoRec")
        SQL.AppendLine("      ,Cd_ContaAReceber")
        SQL.AppendLine("      ,No_LanCcBancaria")
        SQL.AppendLine("      ,No_Sangria")
        SQL.AppendLine("      ,Qt_DiasAtraso")
        SQL.AppendLine("      ,Tp_DocDebito")
        SQL.AppendLine("      ,Tp_Operacao")
        SQL.AppendLine("      ,Tx_MoraRec")
        SQL.AppendLine("      ,Vl_Amortizacao")
        SQL.AppendLine("      ,Vl_JurosRec")
        SQL.AppendLine("      ,Vl_Recebimento")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Recebimento = @No_Recebimento")

        Return SQL.ToString()

    End Function

    Friend Shared Function _recebimentoTransferenciaBancoSQL(CdPessoaUsuaria As Integer, CdCaixa As Integer, IcRecebimentoTransferenciaBancoNaoGerado As Boolean) As String

        ' Lists the caixa's receipts whose type is flagged as bank transfer. Each row carries any
        ' linked No_LanCcBancaria and the name of the account-receivable holder. The
        ' CdPessoaUsuaria and CdCaixa arguments are not written into the text, so the caller must
        ' still bind @CdPessoaUsuaria and @CdCaixa.
        Dim SQL As New StringBuilder()

        SQL.AppendLine("SELECT Recebimento.*,")
        SQL.AppendLine("       RecebimentoPorLanCcBancaria.No_LanCcBancaria,")
        SQL.AppendLine("       Pessoa.Nm_Pessoa")
        SQL.AppendLine("FROM   Recebimento")
        SQL.AppendLine("       LEFT JOIN RecebimentoPorLanCcBancaria On RecebimentoPorLanCcBancaria.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And RecebimentoPorLanCcBancaria.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("       INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                 And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("       LEFT JOIN  ContaAReceber On ContaAReceber.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And ContaAReceber.Cd_ContaAReceber = Recebimento.Cd_ContaAReceber")
        SQL.AppendLine("       LEFT JOIN  Pessoa On Pessoa.Cd_Pessoa = ContaAReceber.Cd_Pessoa")
        SQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Recebimento.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("       And TipoRecebimento.Fl_eTransferenciaBanco = 1")
        ' With the flag set, the LEFT JOIN plus IS NULL keeps only receipts that have no
        ' RecebimentoPorLanCcBancaria row yet. This works as an anti-join. Without the flag,
        ' linked and unlinked receipts are both returned.
        If IcRecebimentoTransferenciaBancoNaoGerado Then
            SQL.AppendLine("       And RecebimentoPorLanCcBancaria.No_LanCcBancaria Is Null")
        End If

        Return SQL.ToString()

    End Function

    Friend Shared Function _conBanEmRecebimentoTransferenciaBancoSQL(CdPessoaUsuaria As Integer, CdCaixa As Integer) As String

        ' Returns the distinct bank accounts behind the caixa's bank-transfer receipts. GROUP BY
        ' collapses receipts that point at the same account into one row. The columns are aliased
        ' to the Recebimento names Cd_BancoRec, Cd_AgenciaRec and Cd_ContaRec so the result lines
        ' up with receipt fields. As in the previous method, the arguments are not written into
        ' the text.
        Dim SQL As New StringBuilder()

        SQL.AppendLine("SELECT   ConBan.Cd_PessoaUsuaria,")
        SQL.AppendLine("         ConBan.Cd_Banco As Cd_BancoRec,")
        SQL.AppendLine("         ConBan.Cd_Agencia As Cd_AgenciaRec,")
        SQL.AppendLine("         ConBan.Cd_Conta As Cd_ContaRec")
        SQL.AppendLine("FROM     Recebimento")
        SQL.AppendLine("         INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                 And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("         INNER JOIN ConBan ON ConBan.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And ConBan.Cd_Banco = Recebimento.Cd_BancoRec")
        SQL.AppendLine("                    And ConBan.Cd_Agencia = Recebimento.Cd_AgenciaRec")
        ' ConBan.Cd_Conta is converted to text before it is compared with Cd_ContaRec, so the
        ' account must match Cd_ContaRec character for character. Leading zeros or spaces on
        ' either side stop a match.
        SQL.AppendLine("                    And Convert(Varchar,ConBan.Cd_Conta) = Recebimento.Cd_ContaRec")
        SQL.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("         And TipoRecebimento.Fl_eTransferenciaBanco = 1")
        SQL.AppendLine("GROUP BY ConBan.Cd_PessoaUsuaria,")
        SQL.AppendLine("         ConBan.Cd_Banco,")
        SQL.AppendLine("         ConBan.Cd_Agencia,")
        SQL.AppendLine("         ConBan.Cd_Conta")

        Return SQL.ToString()

    End Function

    Friend Shared Function _recebimentoPorCartaoNaoFaturadoSQL(CdPessoaUsuaria As Integer, CdCaixa As Integer) As String

        ' Lists the caixa's card receipts that have no VendaCartao row yet. The INNER JOIN to
        ' BandeiraCartao limits results to types that have a card brand. The LEFT JOIN to
        ' VendaCartao plus IS NULL drops receipts already linked to a card sale. The arguments are
        ' not written into the text, so parameters must be bound.
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT   Recebimento.No_Recebimento,")
        SQL.AppendLine("         Recebimento.Cd_PessoaUsuaria,")
        SQL.AppendLine("         BandeiraCartao.Cd_BandeiraCartao,")
        SQL.AppendLine("         Recebimento.Vl_Recebimento,")
        SQL.AppendLine("         BandeiraCartao.Qt_Parcelas,")
        SQL.AppendLine("         BandeiraCartao.Qt_PrazoRecebimento,")
        SQL.AppendLine("         Recebimento.Dt_Recebimento")
        SQL.AppendLine("FROM     Recebimento")
        SQL.AppendLine("         INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                 And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("         INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                               And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        SQL.AppendLine("         LEFT  JOIN VendaCartao ON VendaCartao.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And VendaCartao.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("         And VendaCartao.No_Recebimento Is Null")

        Return SQL.ToString()

    End Function

    Friend Shared Function _obterAcumulosRecebimentoEmChequeSQL(CdCgcCpfEmitente As String, CdCgcCpfTerceiro As String, DtRecebimento As Date) As String

        ' Totals receipt values from @DtRecebimento onward, split by whether the type is a cheque.
        ' An issuer document filter is added when CdCgcCpfEmitente is given. Convert(Date, ...)
        ' drops the time part, so every receipt on the start day counts. For example, 10/03 08:00
        ' is included when @DtRecebimento is 10/03.
        Dim SQL As New StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       TipoRecebimento.Fl_eCheque,")
        SQL.AppendLine("       Sum(Recebimento.Vl_Recebimento) AS SomaDeVl_Recebimento")
        SQL.AppendLine("FROM   Recebimento")
        ' Although TipoRecebimento is the preserved side of the RIGHT JOIN, the WHERE test on
        ' Recebimento.Dt_Recebimento discards rows with no receipt. Only Fl_eCheque groups that
        ' have receipts in range appear.
        SQL.AppendLine("       RIGHT JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                 AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("WHERE Convert(Date,Recebimento.Dt_Recebimento) >= @DtRecebimento")
        ' The issuer document takes priority. The third-party document is used only when the
        ' issuer document is empty. When both are empty, every document is totalled. Only the
        ' chosen condition's parameter needs binding.
        If CdCgcCpfEmitente <> String.Empty Then
            SQL.AppendLine("AND Recebimento.Cd_CgcCpf0 = @CdCgcCpfEmitente")
        Else
            If CdCgcCpfTerceiro <> String.Empty Then
                SQL.AppendLine("AND Recebimento.Cd_CgcCpf1 = @CdCgcCpfTerceiro")
            End If
        End If
        SQL.AppendLine("GROUP BY TipoRecebimento.Fl_eCheque")

        Return SQL.ToString()

    End Function

    Friend Shared Function _obterRecebimentoPeloContaAReceberSQL(CdPessoaUsuaria As Integer, CdContaAReceber As Integer) As String

        ' IsNull guards only a NULL receipt number inside an existing row. If no receipt matches
        ' the account, the query returns no row at all, not a row holding 0.
        Dim SQL As New StringBuilder

        SQL.AppendLine("Select IsNull(No_Recebimento,0) As No_Recebimento")
        SQL.AppendLine("From   Recebimento")
        SQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Cd_ContaAReceber = @CdContaAReceber")

        Return SQL.ToString()

    End Function

    Friend Shared Function _consultarRecebimentoNotaSaidaSQ(CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As String

        ' Lists receipts linked to output notes, with the same kind of detail columns as the main
        ' list. The INNER JOIN on RecebimentoNotaSaida excludes receipts without a note. Each
        ' nonzero argument adds one condition in the same WHERE/And pattern. With all three at
        ' zero, every receipt linked to any note is returned.
        Dim SQL As New StringBuilder
        Dim BoPrimeiroParametro As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Recebimento.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Recebimento.Cd_AgenciaRec,")
        SQL.AppendLine("       Recebimento.Cd_BancoRec,")
        SQL.AppendLine("       Recebimento.Cd_Caixa,")
        SQL.AppendLine("       Recebimento.Cd_CgcCpf0,")
        SQL.AppendLine("       Recebimento.Cd_CgcCpf1,")
        SQL.AppendLine("       Recebimento.Cd_Cmc7Rec,")
        SQL.AppendLine("       Recebimento.Cd_ContaAReceber,")
        SQL.AppendLine("       Recebimento.Cd_ContaRec,")
        SQL.AppendLine("       Recebimento.Cd_SequencialCartaFrete,")
        SQL.AppendLine("       Recebimento.Cd_Tipo0,")
        SQL.AppendLine("       Recebimento.Cd_Tipo1,")
        SQL.AppendLine("       Recebimento.Cd_TipoRecebimento,")
        SQL.AppendLine("       Recebimento.Dt_Lancamento,")
        SQL.AppendLine("       Recebimento.Dt_Recebimento,")
        SQL.AppendLine("       Recebimento.Ic_AjusteTipoRecebimento,")
        SQL.AppendLine("       Recebimento.Ic_Depositado,")
        SQL.AppendLine("       Recebimento.Ic_Recebido,")
        SQL.AppendLine("       Recebimento.Ic_Sincronizado,")
        SQL.AppendLine("       Recebimento.Ic_Suprimento,")
        SQL.AppendLine("       Recebimento.Nm_IdDocumentoRec,")
        SQL.AppendLine("       Recebimento.No_LancamentoCaixaGeral,")
        SQL.AppendLine("       Recebimento.No_LanCcBancaria,")
        SQL.AppendLine("       Recebimento.No_Recebimento,")
        SQL.AppendLine("       Recebimento.No_Sangria,")
        SQL.AppendLine("       Recebimento.Qt_DiasAtraso,")
        SQL.AppendLine("       Recebimento.Tp_DocDebito,")
        SQL.AppendLine("       Recebimento.Tp_Operacao,")
        SQL.AppendLine("       Recebimento.Tx_MoraRec,")
        SQL.AppendLine("       Recebimento.Vl_Amortizacao,")
        SQL.AppendLine("       Recebimento.Vl_JurosRec,")
        SQL.AppendLine("       Recebimento.Vl_Recebimento,")
        SQL.AppendLine("       Recebimento.Ds_Autorizacao,")
        SQL.AppendLine("       Recebimento.Cd_CaixaOrigem,")
        SQL.AppendLine("       Recebimento.Vl_Tarifa,")
        SQL.AppendLine("       BandeiraCartao.Cd_BandeiraCartao,")
        SQL.AppendLine("       BandeiraCartao.Qt_Parcelas,")
        SQL.AppendLine("       BandeiraCartao.Qt_PrazoRecebimento,")
        SQL.AppendLine("       Caixa.Cd_Funcionario,")
        SQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_Funcionario,")
        SQL.AppendLine("       Case Tp_DocDebito When 10 Then 'RECEBIMENTO CONTAS' When 20 Then 'RECEBIMENTO VENDAS' When 31 Then 'TROCA DINHEIRO POR VALE' Else '' End As OrigemRecebimento,")
        SQL.AppendLine("       TipoRecebimento.Nm_TipoRecebimento,")
        SQL.AppendLine("       Convert(Varchar,Caixa.Dt_Abertura,103) + ' ' + Convert(Varchar,Caixa.Hr_Abertura,114) As Ds_Abertura,")
        SQL.AppendLine("       Caixa.No_Sequencial,")
        ' This checksum covers this query's own join order and columns. Its value is not meant to
        ' be compared with the No_CheckSum of the other select methods.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Recebimento")
        SQL.AppendLine("       INNER JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                      And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("       INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                 And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("       LEFT JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                               And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        SQL.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                 And Caixa.Cd_Caixa = Recebimento.Cd_Caixa")
        SQL.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")

        BoPrimeiroParametro = True
        If CdPessoaUsuaria <> 0 Then
            If BoPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                BoPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RecebimentoNotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoNF <> 0 Then
            If BoPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                BoPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RecebimentoNotaSaida.Cd_TipoNF=@CdTipoNF")
        End If
        If NoNota <> 0 Then
            If BoPrimeiroParametro Then
                SQL.AppendLine("WHERE    ")
                BoPrimeiroParametro = False
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RecebimentoNotaSaida.No_Nota=@NoNota")
        End If

        Return SQL.ToString()

    End Function

    Friend Shared Function _consultarRecebimentoContaAReceberSQL() As String

        ' Lists the receipts of one account receivable, together with any Haver issued by each
        ' receipt. A receipt with no Haver gets NULL in those two columns. A receipt that issued
        ' several Haver rows appears once per Haver.
        Dim SQL As New StringBuilder()

        SQL.AppendLine("Select  Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("       ,Recebimento.No_Recebimento")
        SQL.AppendLine("       ,Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("       ,Recebimento.Dt_Recebimento")
        SQL.AppendLine("       ,Recebimento.Vl_Recebimento")
        SQL.AppendLine("       ,Recebimento.Cd_ContaAReceber")
        SQL.AppendLine("       ,Haver.Cd_Haver")
        SQL.AppendLine("       ,Haver.Ds_Haver")
        SQL.AppendLine("From    Recebimento")
        SQL.AppendLine("        LEFT JOIN Haver On Haver.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                        And Haver.No_RecebimentoEmitido  = Recebimento.No_Recebimento")
        SQL.AppendLine("Where   Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("        And Recebimento.Cd_ContaAReceber = @CdContaAReceber")

        Return SQL.ToString()

    End Function

    Friend Shared Function _recebimentosPorGrupoSQL(CdPessoaUsuaria As Integer, CdCaixa As Integer) As String

        ' Returns one total per payment group for a caixa. Which of two layouts is used depends on
        ' a setting read from Contexto.EmpresaUsuariaBO when the text is built. Changing that
        ' setting affects only text built afterwards.
        Dim SQL As New StringBuilder()

        ' With sangria collection enabled, receipts of type code 5 are left out of the group
        ' totals. The UNION then adds one row per sangria type, labelled 'SANGRIA ' plus the type
        ' name. In the other layout, all receipts are grouped and no sangria rows are added.
        If Contexto.EmpresaUsuariaBO.IcUtilizaColetaDeSangria Then

            SQL.AppendLine("SELECT   Case when TipoRecebimento.No_TipoPagamento = 0 then 'OUTROS'")
            SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 1 then 'CRÉDITO'")
            SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 2 then 'CHEQUE'")
            SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 3 then 'DINHEIRO'")
            SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 4 then 'CARTAO CREDITO'")
            SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 5 then 'CARTAO DEBITO'")
            SQL.AppendLine("            Else ''")
            SQL.AppendLine("         End As Nm_GrupoRecebimento,")
            SQL.AppendLine("         SUM(Recebimento.Vl_Recebimento) As SomaDeVl_Recebimento")
            SQL.AppendLine("FROM     Recebimento")
            SQL.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            SQL.AppendLine("                                   AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
            SQL.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            SQL.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
            ' No_TipoPagamento values outside 0 to 5 fall through to an empty label. Several such
            ' codes all show the same empty label while still forming separate rows.
            SQL.AppendLine("         And Recebimento.Cd_TipoRecebimento <> 5")
            SQL.AppendLine("GROUP BY TipoRecebimento.No_TipoPagamento")
            SQL.AppendLine("")
            ' UNION removes duplicate rows. A group row and a sangria row that had the same label
            ' and the same total would be merged into one.
            SQL.AppendLine("UNION")
            SQL.AppendLine("")
            SQL.AppendLine("SELECT   'SANGRIA '+ Nm_TipoSangria As Nm_GrupoRecebimento,")
            SQL.AppendLine("         SUM(Sangria.Vl_Sangria) As SomaDeVl_Recebimento")
            SQL.AppendLine("FROM     Sangria")
            SQL.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
            SQL.AppendLine("                                   AND TipoRecebimento.Cd_TipoRecebimento = Sangria.Cd_TipoRecebimento")
            SQL.AppendLine("         INNER JOIN TipoSangria ON TipoSangria.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
            SQL.AppendLine("                                   AND TipoSangria.Cd_TipoSangria = Sangria.Cd_TipoSangria")
            SQL.AppendLine("WHERE    Sangria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            SQL.AppendLine("         And Sangria.Cd_Caixa = @CdCaixa")
            SQL.AppendLine("GROUP BY Nm_TipoSangria")
            ' ORDER BY 1 sorts the combined result by the label column, so the rows come out
            ' alphabetically.
            SQL.AppendLine("ORDER BY 1")

        Else

            SQL.AppendLine("")
            SQL.AppendLine("SELECT   Case when TipoRecebimento.No_TipoPagamento = 0 then 'Outros'")
            SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 1 then 'Crédito'")
            SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 2 then 'Cheque'")
            SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 3 then 'Dinheiro'")
            SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 4 then 'Cartao Credito'")
            SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 5 then 'Cartao Debito'")
            SQL.AppendLine("            Else ''")
            SQL.AppendLine("         End As Nm_GrupoRecebimento,")
            SQL.AppendLine("         SUM(Recebimento.Vl_Recebimento) As SomaDeVl_Recebimento")
            SQL.AppendLine("FROM     Recebimento")
            SQL.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            SQL.AppendLine("                                   AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
            SQL.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            SQL.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
            SQL.AppendLine("GROUP BY TipoRecebimento.No_TipoPagamento")
            SQL.AppendLine("ORDER BY 1")
            SQL.AppendLine("")

        End If

        Return SQL.ToString()

    End Function

    Friend Shared Function _recebimentosSinteticoSQL(CdPessoaUsuaria As Integer, CdCaixa As Integer, NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer, IcAgruparPorSangria As Boolean) As String

        ' Builds the summary of the caixa's receipts by type, with a count and a total per group.
        ' The shape depends on NoModoCalculoDinheiroNoCaixaVendasRecebimentos and, in the non-2
        ' modes, on IcAgruparPorSangria.
        Dim SQL As New StringBuilder

        ' In mode 2, receipts of type code 5 are replaced by sangria rows from the Sangria table.
        ' This UNION has eight columns on each side, so any column added to one side must also be
        ' added to the other, in the same position.
        If NoModoCalculoDinheiroNoCaixaVendasRecebimentos = 2 Then

            ' This CASE has no branch for No_TipoPagamento 3, so such receipts get an empty group
            ' label in this mode.
            SQL.AppendLine("SELECT   Case when TipoRecebimento.No_TipoPagamento = 0 then 'OUTROS'")
            SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 1 then 'CREDITO'")
            SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 2 then 'CHEQUE'")
            SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 4 then 'CARTAO CREDITO'")
            SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 5 then 'CARTAO DEBITO'")
            SQL.AppendLine("            Else ''")
            SQL.AppendLine("         End As Nm_GrupoRecebimento,")
            SQL.AppendLine("         Recebimento.Cd_TipoRecebimento,")
            SQL.AppendLine("         TipoRecebimento.Nm_TipoRecebimento,")
            SQL.AppendLine("         TipoRecebimento.Fl_eChequeTroco,")
            SQL.AppendLine("         COUNT(Recebimento.No_Recebimento) AS ContarDeNo_Recebimento,")
            SQL.AppendLine("         SUM(Recebimento.Vl_Recebimento) AS SomaDeVl_Recebimento,")
            SQL.AppendLine("         Recebimento.Cd_Caixa,")
            SQL.AppendLine("         TipoRecebimento.Fl_eChequeTrocoRetornado")
            SQL.AppendLine("FROM     Recebimento")
            SQL.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            SQL.AppendLine("                                   AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
            SQL.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            SQL.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
            SQL.AppendLine("         And Recebimento.Cd_TipoRecebimento <> 5")
            SQL.AppendLine("GROUP BY TipoRecebimento.No_TipoPagamento,")
            SQL.AppendLine("         TipoRecebimento.Nm_TipoRecebimento,")
            SQL.AppendLine("         Recebimento.Cd_TipoRecebimento,")
            SQL.AppendLine("         TipoRecebimento.Fl_eChequeTroco,")
            SQL.AppendLine("         Recebimento.Cd_Caixa,")
            SQL.AppendLine("         TipoRecebimento.Fl_eChequeTrocoRetornado")
            SQL.AppendLine("")
            ' The sangria side fills the receipt-only columns with constants: type 5, and 0 for
            ' both change-cheque flags. The count is taken from Sangria.No_Coo, so sangria rows
            ' with a NULL No_Coo are not counted.
            SQL.AppendLine("UNION")
            SQL.AppendLine("")
            SQL.AppendLine("SELECT   'SANGRIA' As Nm_GrupoRecebimento,")
            SQL.AppendLine("         5 As Cd_TipoRecebimento,")
            SQL.AppendLine("         'SANGRIA '+ Nm_TipoSangria As Nm_TipoRecebimento,")
            SQL.AppendLine("         0 As Fl_eChequeTroco,")
            SQL.AppendLine("         COUNT(Sangria.No_Coo) AS ContarDeNo_Recebimento,")
            SQL.AppendLine("         SUM(Sangria.Vl_Sangria) AS SomaDeVl_Recebimento,")
            SQL.AppendLine("         Sangria.Cd_Caixa,")
            SQL.AppendLine("         0 As Fl_eChequeTrocoRetornado")
            SQL.AppendLine("FROM     Sangria")
            SQL.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
            SQL.AppendLine("                                   AND TipoRecebimento.Cd_TipoRecebimento = Sangria.Cd_TipoRecebimento")
            SQL.AppendLine("         INNER JOIN TipoSangria ON TipoSangria.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
            SQL.AppendLine("                                   AND TipoSangria.Cd_TipoSangria = Sangria.Cd_TipoSangria")
            SQL.AppendLine("WHERE    Sangria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            SQL.AppendLine("         And Sangria.Cd_Caixa = @CdCaixa")
            SQL.AppendLine("         And Sangria.Cd_TipoRecebimento = 5")
            SQL.AppendLine("GROUP BY Nm_TipoSangria,")
            SQL.AppendLine("         Sangria.Cd_Caixa")
            SQL.AppendLine("ORDER BY 1")


        Else

            ' When grouping by sangria, No_Sangria is the first column and the first GROUP BY key.
            ' This gives nine columns and one row per sangria batch and type. Rows with NULL and
            ' with 0 in No_Sangria form separate groups, even though both show 0. This branch has
            ' no ORDER BY.
            If IcAgruparPorSangria Then
                SQL.AppendLine("SELECT   IsNull(Recebimento.No_Sangria,0) As  No_Sangria,")
                SQL.AppendLine("         Case when TipoRecebimento.No_TipoPagamento = 0 then 'OUTROS'")
            Else
                SQL.AppendLine("SELECT   Case when TipoRecebimento.No_TipoPagamento = 0 then 'OUTROS'")
            End If
            SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 1 then 'CREDITO'")
            SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 2 then 'CHEQUE'")
            SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 3 then 'DINHEIRO'")
            SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 4 then 'CARTAO CREDITO'")
            SQL.AppendLine("              when TipoRecebimento.No_TipoPagamento = 5 then 'CARTAO DEBITO'")
            SQL.AppendLine("            Else ''")
            SQL.AppendLine("         end As Nm_GrupoRecebimento,")
            SQL.AppendLine("         Recebimento.Cd_TipoRecebimento,")
            SQL.AppendLine("         TipoRecebimento.Nm_TipoRecebimento,")
            SQL.AppendLine("         TipoRecebimento.Fl_eChequeTroco,")
            SQL.AppendLine("         COUNT(Recebimento.No_Recebimento) AS ContarDeNo_Recebimento,")
            SQL.AppendLine("         SUM(Recebimento.Vl_Recebimento) AS SomaDeVl_Recebimento,")
            SQL.AppendLine("         Recebimento.Cd_Caixa,")
            SQL.AppendLine("         TipoRecebimento.Fl_eChequeTrocoRetornado")
            SQL.AppendLine("FROM     Recebimento")
            SQL.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            SQL.AppendLine("                                   AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
            SQL.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            SQL.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")

            If IcAgruparPorSangria Then
                SQL.AppendLine("GROUP BY Recebimento.No_Sangria,")
                SQL.AppendLine("         TipoRecebimento.No_TipoPagamento,")
            Else
                SQL.AppendLine("GROUP BY TipoRecebimento.No_TipoPagamento,")
            End If

            SQL.AppendLine("         TipoRecebimento.Nm_TipoRecebimento,")
            SQL.AppendLine("         Recebimento.Cd_TipoRecebimento,")
            SQL.AppendLine("         TipoRecebimento.Fl_eChequeTroco,")
            SQL.AppendLine("         Recebimento.Cd_Caixa,")
            SQL.AppendLine("         TipoRecebimento.Fl_eChequeTrocoRetornado")
        End If

        Return SQL.ToString()

    End Function

    Friend Shared Function _recebimentoAnaliticoSQL(CdPessoaUsuaria As Integer, CdCaixa As Integer) As String

        ' Returns a multi-statement batch that fills a temporary table and then selects from it.
        ' Cash receipts of type code 5 are summed by document label, and all other receipts are
        ' listed one row per receipt number. The arguments are not written into the text, so
        ' @CdPessoaUsuaria and @CdCaixa must be bound.
        Dim SQL As New StringBuilder

        Dim IcPrimeiroRegistro As Boolean = True

        ' #ResumoVendas is a session-local temporary table. The column types limit what can be
        ' stored: type names to 40 characters and document ids to 20.
        SQL.AppendLine("CREATE TABLE #ResumoVendas(")
        SQL.AppendLine("    Nm_TipoRecebimento varchar(40) NULL,")
        SQL.AppendLine("    No_Recebimento int NULL,")
        SQL.AppendLine("    Nm_IdDocumentoRec varchar(20) NULL,")
        SQL.AppendLine("    Vl_Recebimento Money NULL)")
        SQL.AppendLine("")

        IcPrimeiroRegistro = False

        ' The table has just been created, so this DELETE finds no rows. It leaves the table empty
        ' before the two inserts.
        SQL.AppendLine("Delete")
        SQL.AppendLine("FROM     #ResumoVendas")
        SQL.AppendLine("")

        ' Cash rows get the fixed name 'Dinheiro' and a NULL receipt number. An empty document id
        ' is shown as 'RECEBIDO', and a NULL document id stays NULL. For example, three cash
        ' receipts of 10, 20 and 5 with empty ids become a single 'RECEBIDO' row of 35.
        SQL.AppendLine("INSERT INTO #ResumoVendas")
        SQL.AppendLine("SELECT   'Dinheiro',")
        SQL.AppendLine("         NULL As No_Recebimento,")
        SQL.AppendLine("         Case When Recebimento.Nm_IdDocumentoRec = '' Then 'RECEBIDO'")
        SQL.AppendLine("              Else Recebimento.Nm_IdDocumentoRec")
        SQL.AppendLine("         End As Nm_IdDocumentoRec,")
        SQL.AppendLine("         SUM(Vl_Recebimento) As Vl_Recebimento")
        SQL.AppendLine("FROM     Recebimento")
        SQL.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("         And Recebimento.Cd_TipoRecebimento = 5")
        SQL.AppendLine("GROUP BY Recebimento.Nm_IdDocumentoRec")
        SQL.AppendLine("")

        ' Non-cash receipts keep their own receipt number. Grouping by receipt number together
        ' with type name and document means each receipt gives one row summing only its own value.
        SQL.AppendLine("INSERT INTO #ResumoVendas")
        SQL.AppendLine("SELECT   TipoRecebimento.Nm_TipoRecebimento,")
        SQL.AppendLine("         Recebimento.No_Recebimento,")
        SQL.AppendLine("         Recebimento.Nm_IdDocumentoRec,")
        SQL.AppendLine("         SUM(Vl_Recebimento) As Vl_Recebimento")
        SQL.AppendLine("FROM     Recebimento")
        SQL.AppendLine("         INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                   And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("         And Recebimento.Cd_TipoRecebimento <> 5")
        SQL.AppendLine("GROUP BY TipoRecebimento.Nm_TipoRecebimento,")
        SQL.AppendLine("         Recebimento.Nm_IdDocumentoRec,")
        SQL.AppendLine("         Recebimento.No_Recebimento")
        SQL.AppendLine("ORDER BY TipoRecebimento.Nm_TipoRecebimento,")
        SQL.AppendLine("         Recebimento.No_Recebimento")
        SQL.AppendLine("")

        ' The ORDER BY inside the INSERT does not fix the order of the stored rows. This final
        ' SELECT is what sorts the output by type name and then receipt number.
        SQL.AppendLine("SELECT   *")
        SQL.AppendLine("FROM     #ResumoVendas")
        SQL.AppendLine("ORDER BY Nm_TipoRecebimento,")
        SQL.AppendLine("         No_Recebimento")
        SQL.AppendLine("")

        Return SQL.ToString()

    End Function

    Friend Shared Function _resumoDinheiroSQL(CdPessoaUsuaria As Integer, CdCaixa As Integer) As String

        ' Returns lettered lines summarising cash (type code 5) for one caixa. Worked example:
        ' supply 100, cash sales 500, change -30, shortfall 10, surplus 5, and sangria 400 give A
        ' 100, B 500, C -30, D 570, E -10, F 5, G 565, H 400 and I 165. There is no ORDER BY, so
        ' the letter at the start of each Ds_Valor is what a caller can sort on.
        Dim SQL As New StringBuilder

        ' A, B, C, D and H are aggregates with no GROUP BY, so each returns one row, showing 0
        ' when nothing matches. E and F return no row when the Caixa row is missing.
        SQL.AppendLine("SELECT   'A - SUPRIMENTO' As Ds_Valor,")
        SQL.AppendLine("         IsNull(Sum(Recebimento.Vl_Recebimento), 0) As Vl_Soma")
        SQL.AppendLine("FROM     Recebimento")
        SQL.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("         And Recebimento.Cd_TipoRecebimento = 5")
        SQL.AppendLine("         And Recebimento.Ic_Suprimento <> 0")
        SQL.AppendLine()

        SQL.AppendLine("")
        SQL.AppendLine("Union")
        SQL.AppendLine("")
        SQL.AppendLine()

        SQL.AppendLine("SELECT   'B - VENDA EM DINHEIRO' As Ds_Valor,")
        SQL.AppendLine("         IsNull(Sum(Recebimento.Vl_Recebimento), 0) As Vl_Soma")
        SQL.AppendLine("FROM     Recebimento")
        SQL.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Recebimento.Cd_Caixa =  @CdCaixa")
        SQL.AppendLine("         And Recebimento.Cd_TipoRecebimento = 5")
        SQL.AppendLine("         And Recebimento.Ic_Suprimento = 0")
        SQL.AppendLine("         And Recebimento.Vl_Recebimento > 0")
        SQL.AppendLine()

        SQL.AppendLine("")
        SQL.AppendLine("Union")
        SQL.AppendLine("")
        SQL.AppendLine()

        SQL.AppendLine("SELECT   'C - TROCO VENDA' As Ds_Valor,")
        SQL.AppendLine("         IsNull(Sum(Recebimento.Vl_Recebimento), 0) As Vl_Soma")
        SQL.AppendLine("FROM     Recebimento")
        SQL.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Recebimento.Cd_Caixa =  @CdCaixa")
        SQL.AppendLine("         And Recebimento.Cd_TipoRecebimento = 5")
        SQL.AppendLine("         And Recebimento.Ic_Suprimento = 0")
        SQL.AppendLine("         And Recebimento.Vl_Recebimento < 0")
        SQL.AppendLine()

        SQL.AppendLine("")
        SQL.AppendLine("Union")
        SQL.AppendLine("")
        SQL.AppendLine()

        ' D sums all cash receipts directly. Change rows are stored as negative values, so A + B +
        ' C already equals the label's A + B - C. For example, 100 + 500 + (-30) = 570.
        SQL.AppendLine("SELECT   'D - DINHEIRO SEM CONSIDERAR FALTA OU SOBRA (= A + B - C)' As Ds_Valor,")
        SQL.AppendLine("         IsNull(Sum(Recebimento.Vl_Recebimento), 0) As Vl_Soma")
        SQL.AppendLine("FROM     Recebimento")
        SQL.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Recebimento.Cd_Caixa =  @CdCaixa")
        SQL.AppendLine("         And Recebimento.Cd_TipoRecebimento = 5")
        SQL.AppendLine()

        SQL.AppendLine("")
        ' UNION ALL keeps this pair of rows even if they were identical, while the other joins use
        ' UNION. The lines carry distinct letters, so no line is lost either way.
        SQL.AppendLine("Union All")
        SQL.AppendLine("")
        SQL.AppendLine()

        ' The shortfall is multiplied by -1, so a shortfall of 10 is shown as -10.
        SQL.AppendLine("SELECT   'E - FALTA CAIXA' As Ds_Valor,")
        SQL.AppendLine("         IsNull(Caixa.Vl_FaltaSangria * -1, 0) As Vl_Soma")
        SQL.AppendLine("FROM     Caixa")
        SQL.AppendLine("WHERE    Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Caixa.Cd_Caixa =  @CdCaixa")
        SQL.AppendLine()

        SQL.AppendLine("")
        SQL.AppendLine("UNION")
        SQL.AppendLine("")
        SQL.AppendLine()

        SQL.AppendLine("SELECT   'F - SOBRA CAIXA' As Ds_Valor,")
        SQL.AppendLine("         IsNull(Caixa.Vl_SobraSangria, 0) As Vl_Soma")
        SQL.AppendLine("FROM     Caixa")
        SQL.AppendLine("WHERE    Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Caixa.Cd_Caixa =  @CdCaixa")
        SQL.AppendLine()

        SQL.AppendLine("")
        SQL.AppendLine("UNION")
        SQL.AppendLine("")
        SQL.AppendLine()

        ' G adds the caixa's surplus and subtracts its shortfall from the cash total. Because of
        ' the GROUP BY, G returns no row when the caixa has no cash receipts. If either Caixa
        ' value is NULL, G is NULL.
        SQL.AppendLine("SELECT   'G - DINHEIRO CONSIDERANDO FALTA OU SOBRA (= D - E + F)' As Ds_Valor,")
        SQL.AppendLine("         IsNull(SUM(Recebimento.Vl_Recebimento),0) + Caixa.Vl_SobraSangria - Caixa.Vl_FaltaSangria As Vl_Soma")
        SQL.AppendLine("FROM     Recebimento")
        SQL.AppendLine("         INNER JOIN Caixa ON Recebimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And Recebimento.Cd_Caixa = Caixa.Cd_Caixa")
        SQL.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Recebimento.Cd_Caixa =  @CdCaixa")
        SQL.AppendLine("         And Recebimento.Cd_TipoRecebimento = 5")
        SQL.AppendLine("GROUP BY Caixa.Vl_SobraSangria,")
        SQL.AppendLine("         Caixa.Vl_FaltaSangria")
        SQL.AppendLine()

        SQL.AppendLine("")
        SQL.AppendLine("Union")
        SQL.AppendLine("")
        SQL.AppendLine()

        ' Only sangrias that have a matching LanCaixaGeral row are counted. Sangrias not yet
        ' posted to the general cash are left out of H, and so also out of I.
        SQL.AppendLine("SELECT   'H - SANGRIA LANÇADA NO CAIXA GERAL' As Ds_Valor,")
        SQL.AppendLine("         IsNull(Sum(Sangria.Vl_Sangria), 0) As Vl_Soma")
        SQL.AppendLine("FROM     Sangria")
        SQL.AppendLine("         INNER JOIN LanCaixaGeral ON LanCaixaGeral.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And LanCaixaGeral.No_LancamentoCaixaGeral = Sangria.No_LancamentoCaixaGeral")
        SQL.AppendLine("WHERE    Sangria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Sangria.Cd_Caixa =  @CdCaixa")
        SQL.AppendLine()

        SQL.AppendLine("")
        SQL.AppendLine("Union")
        SQL.AppendLine("")
        SQL.AppendLine()

        SQL.AppendLine("SELECT   'I - DINHEIRO NÃO SANGRADO (= G - H)' As Ds_Valor,")
        SQL.AppendLine("         IsNull(SUM(Recebimento.Vl_Recebimento),0) +")
        SQL.AppendLine("         Caixa.Vl_SobraSangria -")
        SQL.AppendLine("         Caixa.Vl_FaltaSangria -")
        SQL.AppendLine("         (SELECT   IsNull(Sum(Sangria.Vl_Sangria),0)")
        SQL.AppendLine("          FROM Sangria")
        SQL.AppendLine("                   INNER JOIN LanCaixaGeral ON LanCaixaGeral.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        SQL.AppendLine("                              And LanCaixaGeral.No_LancamentoCaixaGeral = Sangria.No_LancamentoCaixaGeral")
        SQL.AppendLine("          WHERE Sangria.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And Sangria.Cd_Caixa = Recebimento.Cd_Caixa)As Vl_Soma")
        SQL.AppendLine("FROM     Recebimento")
        SQL.AppendLine("         INNER JOIN Caixa ON Recebimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And Recebimento.Cd_Caixa = Caixa.Cd_Caixa")
        SQL.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Recebimento.Cd_Caixa =  @CdCaixa")
        SQL.AppendLine("         And Recebimento.Cd_TipoRecebimento = 5")
        SQL.AppendLine("GROUP BY Caixa.Vl_SobraSangria,")
        SQL.AppendLine("         Caixa.Vl_FaltaSangria,")
        SQL.AppendLine("         Recebimento.Cd_PessoaUsuaria,")
        SQL.AppendLine("         Recebimento.Cd_Caixa")


        Return SQL.ToString()

    End Function

    Friend Shared Function _atualizarNoTransacaoNoRecebimemtoSQL(CdPessoaUsuaria As Integer, NoRecebimento As Integer, NoTransacao As Long) As String

        ' Sets only the transaction number of one receipt. The arguments are not written into the
        ' text, so @NoTransacao, @CdPessoaUsuaria and @NoRecebimento must be bound.
        Dim SQL As New StringBuilder

        SQL.AppendLine("UpDate Recebimento")
        SQL.AppendLine("Set    No_Transacao = @NoTransacao")
        SQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And No_Recebimento = @NoRecebimento")

        Return SQL.ToString()

    End Function

    Friend Shared Function _corrigirTipoRecebimentoSQL() As String

        ' Reassigns receipts to the receipt type configured in ParametroRecebimentoTEF for the
        ' acquirer network and card brand of their TEF purchase. Cancelled purchases, identified
        ' by a set No_TransacaoTEFDeCancelamento, are skipped, and so are receipts already on the
        ' target type. Only receipts whose current type code is in the listed set are changed. If
        ' several parameter rows match one receipt, UPDATE ... FROM applies one of them, and which
        ' one is not defined.
        Dim SQL As New StringBuilder()

        SQL.AppendLine("UPDATE Recebimento")
        SQL.AppendLine("SET    Cd_TipoRecebimento = ParametroRecebimentoTEF.Cd_TipoRecebimento")
        SQL.AppendLine("From   Recebimento")
        SQL.AppendLine("       INNER JOIN TransacaoTef ON TransacaoTef.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And TransacaoTef.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("       INNER JOIN ParametroRecebimentoTEF ON ParametroRecebimentoTEF.Cd_PessoaUsuaria = TransacaoTef.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And ParametroRecebimentoTEF.Nm_Adquirente = TransacaoTef.Nm_Rede")
        SQL.AppendLine("                  And ParametroRecebimentoTEF.Nm_Bandeira = TransacaoTef.Nm_Bandeira")
        SQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' The transaction type is written into the text from enuTipoTransacaoTEF.Compra, not bound
        ' as a parameter.
        SQL.AppendLine("       And TransacaoTef.No_TipoTransacao =").Append(enuTipoTransacaoTEF.Compra)
        SQL.AppendLine("       And TransacaoTef.No_TransacaoTEFDeCancelamento Is NULL")
        SQL.AppendLine("       And Recebimento.Cd_TipoRecebimento <> ParametroRecebimentoTEF.Cd_TipoRecebimento")
        SQL.AppendLine("       And Recebimento.Cd_TipoRecebimento In (194,196,197)")
        SQL.AppendLine("")

        Return SQL.ToString()

    End Function

    Friend Shared Function _obterRecebimentoPeloCodigoAbastecimentoSQL() As String

        ' Lists the receipts tied to one fuel dispensing (@CdAbastecimento). All the joins are
        ' INNER, so a receipt without a TransacaoTEF row is left out. A receipt with several TEF
        ' rows appears once per TEF row.
        Dim SQL As New StringBuilder

        SQL.AppendLine("Select  Recebimento.Cd_TipoRecebimento,")
        SQL.AppendLine("        TipoRecebimento.Nm_TipoRecebimento,")
        SQL.AppendLine("        Recebimento.No_Recebimento,")
        SQL.AppendLine("        Recebimento.Vl_Recebimento,")
        SQL.AppendLine("        Recebimento.Dt_Recebimento,")
        SQL.AppendLine("        TransacaoTEF.No_Transacao,")
        SQL.AppendLine("        TransacaoTEF.No_TransacaoTEF,")
        SQL.AppendLine("        Recebimento.Nm_IdDocumentoRec")
        SQL.AppendLine("From    Recebimento")
        SQL.AppendLine("        INNER JOIN TipoRecebimento  On TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                   And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("        INNER JOIN Abastecimento On Abastecimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                 And Abastecimento.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("        INNER JOIN TransacaoTEF On TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                 And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("Where  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Abastecimento.Cd_Abastecimento  = @CdAbastecimento")

        Return SQL.ToString()

    End Function

    Friend Shared Function _obterRecebimentoDaNotaSaidaSQL() As String

        ' Lists the card receipts of one output note. The INNER JOIN to BandeiraCartao drops
        ' receipt types that have no card brand. The type's brand code is returned under the alias
        ' No_TipoBandeiraCartao.
        Dim SQL As New StringBuilder

        SQL.AppendLine("Select Recebimento.Cd_TipoRecebimento,")
        SQL.AppendLine("       TipoRecebimento.Nm_TipoRecebimento,")
        SQL.AppendLine("       Recebimento.No_Recebimento,")
        SQL.AppendLine("       Recebimento.Vl_Recebimento,")
        SQL.AppendLine("       Recebimento.Dt_Recebimento,")
        SQL.AppendLine("       TipoRecebimento.Cd_GrupoTipoRecebimento,")
        SQL.AppendLine("       TipoRecebimento.Cd_BandeiraCartao As No_TipoBandeiraCartao,")
        SQL.AppendLine("       BandeiraCartao.Nm_BandeiraCartao")
        SQL.AppendLine("From   Recebimento")
        SQL.AppendLine("        INNER JOIN TipoRecebimento  On TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                   And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("       INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        SQL.AppendLine("       INNER JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                       And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("Where  RecebimentoNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And RecebimentoNotaSaida.Cd_TipoNF = @CdTipoNF")
        SQL.AppendLine("	   And RecebimentoNotaSaida.No_Nota = @NoNota")

        Return SQL.ToString()

    End Function


    Friend Shared Function _mudarTipoRecebimentoSQL() As String

        ' Changes only the type of one receipt. Cd_TipoRecebimento is part of the PAF register
        ' checksum, so the stored No_CheckSumPAF no longer matches after this runs until it is
        ' recomputed.
        Dim SQL As New StringBuilder

        SQL.AppendLine("UpDate Recebimento")
        SQL.AppendLine("Set    Cd_TipoRecebimento = @CdTipoRecebimento")
        SQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And No_Recebimento = @NoRecebimento")

        Return SQL.ToString()

    End Function

    '--- Importação Cartão
    Friend Shared Function _consultarRecebimentosNaoSangradosDoCaixaSQL() As String

        ' Lists the caixa's receipts of one type that are linked to a note and not yet assigned to
        ' a sangria. Assigned receipts carry a nonzero No_Sangria. A NULL No_Sangria does not
        ' equal 0, so such receipts are not returned. Rows come out in receipt-number order.
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("      ,Recebimento.No_Recebimento")
        SQL.AppendLine("      ,Recebimento.Tp_DocDebito")
        SQL.AppendLine("      ,Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("      ,Recebimento.Cd_Cmc7Rec")
        SQL.AppendLine("      ,Recebimento.Cd_BancoRec")
        SQL.AppendLine("      ,Recebimento.Cd_AgenciaRec")
        SQL.AppendLine("      ,Recebimento.Cd_ContaRec")
        SQL.AppendLine("      ,Recebimento.Nm_IdDocumentoRec")
        SQL.AppendLine("      ,Recebimento.Tp_Operacao")
        SQL.AppendLine("      ,Recebimento.Cd_Tipo0")
        SQL.AppendLine("      ,Recebimento.Cd_Tipo1")
        SQL.AppendLine("      ,Recebimento.Cd_CgcCpf0")
        SQL.AppendLine("      ,Recebimento.Cd_CgcCpf1")
        SQL.AppendLine("      ,Recebimento.Dt_Recebimento")
        SQL.AppendLine("      ,Recebimento.Vl_Recebimento")
        SQL.AppendLine("      ,Recebimento.Qt_DiasAtraso")
        SQL.AppendLine("      ,Recebimento.Vl_Amortizacao")
        SQL.AppendLine("      ,Recebimento.Vl_JurosRec")
        SQL.AppendLine("      ,Recebimento.Tx_MoraRec")
        SQL.AppendLine("      ,Recebimento.Dt_Lancamento")
        SQL.AppendLine("      ,Recebimento.Cd_Caixa")
        SQL.AppendLine("      ,Recebimento.No_Sangria")
        SQL.AppendLine("      ,Recebimento.Ic_Suprimento")
        SQL.AppendLine("      ,Recebimento.Ic_AjusteTipoRecebimento")
        SQL.AppendLine("      ,Recebimento.Cd_SequencialCartaFrete")
        SQL.AppendLine("      ,Recebimento.Ic_Recebido")
        SQL.AppendLine("      ,Recebimento.Ic_Depositado")
        SQL.AppendLine("      ,Recebimento.No_LanCcBancaria")
        SQL.AppendLine("      ,Recebimento.No_LancamentoCaixaGeral")
        SQL.AppendLine("      ,Recebimento.Cd_ContaAReceber")
        SQL.AppendLine("      ,Recebimento.Ds_Autorizacao")
        SQL.AppendLine("      ,Recebimento.Cd_CaixaOrigem")
        SQL.AppendLine("      ,Recebimento.Vl_Tarifa")
        SQL.AppendLine("      ,Recebimento.No_Transacao")
        SQL.AppendLine("FROM   Recebimento")
        SQL.AppendLine("       INNER JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria ")
        SQL.AppendLine("			                          And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Recebimento.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("       And Recebimento.No_Sangria = 0")
        SQL.AppendLine("       And Recebimento.Cd_TipoRecebimento = @CdTipoRecebimento")
        SQL.AppendLine("ORDER BY  Recebimento.No_Recebimento")
        SQL.AppendLine("")

        Return SQL.ToString()

    End Function

    Friend Shared Function _atualizarRecebimentoComCdSangriaSQL() As String

        ' Assigns a sangria to a receipt only while its No_Sangria is still 0. Running it again
        ' for a receipt that is already assigned changes nothing and affects zero rows, so an
        ' earlier assignment is never overwritten.
        Dim SQL As New StringBuilder

        SQL.AppendLine("UpDate Recebimento")
        SQL.AppendLine("Set    No_Sangria = @CdSangria")
        SQL.AppendLine("FROM   Recebimento")
        SQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Recebimento.No_Recebimento = @NoRecebimento")
        SQL.AppendLine("       And Recebimento.No_Sangria = 0")
        SQL.AppendLine("")

        Return SQL.ToString()

    End Function

    Friend Shared Function _verificarSeJaHouveSangriaDoRecebimentoDaNotaSaidaSQL() As String

        ' Returns the receipt numbers of a note whose receipts point to an existing Sangria row.
        ' An empty result means none of the note's receipts has been collected in a sangria.
        Dim SQL As New StringBuilder

        SQL.AppendLine("Select RecebimentoNotaSaida.No_Recebimento")
        SQL.AppendLine("From   RecebimentoNotaSaida")
        SQL.AppendLine("       INNER Join Recebimento On Recebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                             And Recebimento.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
        SQL.AppendLine("       INNER Join Sangria On Sangria.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                         And Sangria.Cd_Sangria = Recebimento.No_Sangria")
        SQL.AppendLine("Where  RecebimentoNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And RecebimentoNotaSaida.Cd_TipoNF = @CdTipoNF")
        SQL.AppendLine("	   And RecebimentoNotaSaida.No_Nota = @NoNota")
        SQL.AppendLine("")

        Return SQL.ToString()

    End Function

    Friend Shared Function _desvincularRecebimentoDoChequeTrocoExcluirRecebimentoNotaSaidaSQL() As String

        ' Runs three statements in order. The first two clear references from ChequeTroco rows to
        ' the receipt, setting a different No_Estado depending on which reference was cleared. The
        ' third deletes the receipt's links to notes. The Recebimento row itself is not deleted
        ' here.
        Dim SQL As New StringBuilder

        SQL.AppendLine("UpDate ChequeTroco")
        SQL.AppendLine("Set    No_RecebimentoSuprimento = NULL")
        SQL.AppendLine("      ,No_Estado = 2")
        SQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And No_RecebimentoSuprimento = @NoRecebimento")
        SQL.AppendLine("")
        SQL.AppendLine("UpDate ChequeTroco")
        SQL.AppendLine("Set    No_RecebimentoTroco = NULL")
        SQL.AppendLine("      ,No_Estado = 3")
        SQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And No_RecebimentoTroco = @NoRecebimento")
        SQL.AppendLine("")
        SQL.AppendLine("Delete RecebimentoNotaSaida")
        SQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And No_Recebimento = @NoRecebimento")
        SQL.AppendLine("")

        Return SQL.ToString()

    End Function

    Friend Shared Function _verificarSeRecebimentoETransacaoTEFSQL() As String

        ' Returns rows when the receipt has a TEF transaction of type 1 with no cancellation
        ' recorded. An empty result means no such transaction exists.
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT *")
        SQL.AppendLine("From   Recebimento")
        SQL.AppendLine("       INNER JOIN TransacaoTef ON TransacaoTef.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                              AND TransacaoTef.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       AND Recebimento.No_Recebimento = @NoRecebimento")
        SQL.AppendLine("       AND TransacaoTef.No_TipoTransacao = 1")
        SQL.AppendLine("       AND TransacaoTef.No_TransacaoTEFDeCancelamento IS NULL")
        SQL.AppendLine("")

        Return SQL.ToString()

    End Function

    Friend Shared Function _excluirTransacaoTEFDeTransacaoSAGEAlteradaParaDinheiroSQL() As String

        ' Deletes the receipt's type-1 TEF transactions, but only when the receipt's current type
        ' code is 195. For any other receipt type, nothing is removed.
        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE TransacaoTef")
        SQL.AppendLine("From   Recebimento")
        SQL.AppendLine("       INNER JOIN TransacaoTef ON TransacaoTef.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And TransacaoTef.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Recebimento.No_Recebimento = @NoRecebimento")
        SQL.AppendLine("       And TransacaoTef.No_TipoTransacao = 1")
        SQL.AppendLine("       And Recebimento.Cd_TipoRecebimento = 195")

        Return SQL.ToString()

    End Function

    Friend Shared Function _verificaQuantidadeRecebimentoMesmoCmc7SQL() As String

        ' Counts other receipts with the same CMC7 code. The receipt itself is excluded, so
        ' editing an existing cheque does not count itself. For a new receipt, binding a number
        ' not yet in the table counts every match.
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT COUNT(*) As QtRecebimento")
        SQL.AppendLine("FROM   Recebimento")
        SQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Recebimento.No_Recebimento <> @NoRecebimento")
        SQL.AppendLine("       And Recebimento.Cd_Cmc7Rec = @CdCmc7Rec")
        SQL.AppendLine("")

        Return SQL.ToString()

    End Function

    Friend Shared Function _verificarSeChequeJaFoiDepositadoSQL() As String

        ' Returns the receipt number when the receipt is a regular cheque, meaning neither change
        ' flag is set, and it counts as deposited. A cheque counts as deposited if Ic_Depositado
        ' is 1 or a ChequeEmDepositoCCBancaria row refers to it. Either condition is enough.
        Dim SQL As New StringBuilder

        SQL.AppendLine("Select Recebimento.No_Recebimento")
        SQL.AppendLine("From Recebimento")
        SQL.AppendLine("INNER Join TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Recebimento.No_Recebimento = @NoRecebimento")
        SQL.AppendLine("         And TipoRecebimento.Fl_eCheque = 1")
        SQL.AppendLine("         And TipoRecebimento.Fl_eChequeTroco = 0")
        SQL.AppendLine("         And TipoRecebimento.Fl_eChequeTrocoRetornado = 0")
        SQL.AppendLine("         And (Recebimento.Ic_Depositado = 1 Or Exists(SELECT *")
        SQL.AppendLine("                                                      From ChequeEmDepositoCCBancaria")
        SQL.AppendLine("                                                      Where ChequeEmDepositoCCBancaria.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                                             And ChequeEmDepositoCCBancaria.No_Recebimento = Recebimento.No_Recebimento))")
        SQL.AppendLine("")

        Return SQL.ToString()

    End Function

    Friend Shared Function _consultarChequeNoDepositoSQL(CdPessoaUsuaria As Integer, CdDeposito As Integer) As String

        ' Lists the cheques included in one bank deposit, with their type name. The two numbers
        ' are written straight into the text, so this query needs no parameters bound.
        Dim SQL As New StringBuilder

        SQL.AppendLine("")
        SQL.AppendLine("Select ChequeEmDepositoCCBancaria.Cd_DepositoCCBancaria")
        SQL.AppendLine("      ,TipoRecebimento.Nm_TipoRecebimento")
        SQL.AppendLine("      ,Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("      ,Recebimento.No_Recebimento")
        SQL.AppendLine("      ,Recebimento.Tp_DocDebito")
        SQL.AppendLine("      ,Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("      ,Recebimento.Cd_Cmc7Rec")
        SQL.AppendLine("      ,Recebimento.Cd_BancoRec")
        SQL.AppendLine("      ,Recebimento.Cd_AgenciaRec")
        SQL.AppendLine("      ,Recebimento.Cd_ContaRec")
        SQL.AppendLine("      ,Recebimento.Nm_IdDocumentoRec")
        SQL.AppendLine("      ,Recebimento.Tp_Operacao")
        SQL.AppendLine("      ,Recebimento.Cd_Tipo0")
        SQL.AppendLine("      ,Recebimento.Cd_Tipo1")
        SQL.AppendLine("      ,Recebimento.Cd_CgcCpf0")
        SQL.AppendLine("      ,Recebimento.Cd_CgcCpf1")
        SQL.AppendLine("      ,Recebimento.Dt_Recebimento")
        SQL.AppendLine("      ,Recebimento.Vl_Recebimento")
        SQL.AppendLine("      ,Recebimento.Vl_Amortizacao")
        SQL.AppendLine("      ,Recebimento.Dt_Lancamento")
        SQL.AppendLine("      ,Recebimento.Cd_Caixa")
        SQL.AppendLine("      ,Recebimento.Ic_Depositado")
        SQL.AppendLine("      ,Recebimento.Cd_CaixaOrigem")
        SQL.AppendLine("From Recebimento")
        SQL.AppendLine("       INNER Join ChequeEmDepositoCCBancaria ON ChequeEmDepositoCCBancaria.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And ChequeEmDepositoCCBancaria.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("	   INNER Join TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        SQL.Append("WHERE Recebimento.Cd_PessoaUsuaria = ").AppendLine(CdPessoaUsuaria)
        SQL.Append("      And ChequeEmDepositoCCBancaria.Cd_DepositoCCBancaria = ").AppendLine(CdDeposito)

        Return SQL.ToString()

    End Function

    Friend Shared Function _consultarChequeEmCarteiraSQL(CdPessoaUsuaria As Integer, _
                                                         NoRecebimento As Integer, _
                                                         VlRecebimento As Decimal, _
                                                         NoCheque As Integer, _
                                                         DtInicial As Date, _
                                                         DtFinal As Date) As String

        ' Lists cheques still held: regular cheque types with Ic_Depositado = 0, oldest receipt
        ' date first. Every filter value is written into the text, and only values above zero add
        ' their condition. Passing 0 for the number, value or cheque therefore leaves that filter
        ' out.
        Dim SQL As New StringBuilder

        SQL.AppendLine("")
        SQL.AppendLine("Select TipoRecebimento.Nm_TipoRecebimento")
        SQL.AppendLine("      ,Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("      ,Recebimento.No_Recebimento")
        SQL.AppendLine("      ,Recebimento.Tp_DocDebito")
        SQL.AppendLine("      ,Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("      ,Recebimento.Cd_Cmc7Rec")
        SQL.AppendLine("      ,Recebimento.Cd_BancoRec")
        SQL.AppendLine("      ,Recebimento.Cd_AgenciaRec")
        SQL.AppendLine("      ,Recebimento.Cd_ContaRec")
        SQL.AppendLine("      ,Recebimento.Nm_IdDocumentoRec")
        SQL.AppendLine("      ,Recebimento.Tp_Operacao")
        SQL.AppendLine("      ,Recebimento.Cd_Tipo0")
        SQL.AppendLine("      ,Recebimento.Cd_Tipo1")
        SQL.AppendLine("      ,Recebimento.Cd_CgcCpf0")
        SQL.AppendLine("      ,Recebimento.Cd_CgcCpf1")
        SQL.AppendLine("      ,Recebimento.Dt_Recebimento")
        SQL.AppendLine("      ,Recebimento.Vl_Recebimento")
        SQL.AppendLine("      ,Recebimento.Vl_Amortizacao")
        SQL.AppendLine("      ,Recebimento.Dt_Lancamento")
        SQL.AppendLine("      ,Recebimento.Cd_Caixa")
        SQL.AppendLine("      ,Recebimento.Ic_Depositado")
        SQL.AppendLine("      ,Recebimento.Cd_CaixaOrigem")
        SQL.AppendLine("From Recebimento")
        SQL.AppendLine("     INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        SQL.Append("WHERE Recebimento.Cd_PessoaUsuaria = ").AppendLine(CdPessoaUsuaria)
        SQL.AppendLine("       And TipoRecebimento.Fl_eCheque = 1")
        SQL.AppendLine("       And TipoRecebimento.Fl_eChequeTrocoRetornado = 0")
        SQL.AppendLine("	   And TipoRecebimento.Fl_eChequeTroco = 0")
        SQL.AppendLine("       And Recebimento.Ic_Depositado = 0")
        If NoRecebimento > 0 Then
            SQL.Append("       And Recebimento.No_Recebimento = ").AppendLine(NoRecebimento)
        End If
        If VlRecebimento > 0 Then
            ' The decimal is turned into text using the current culture and then commas are
            ' replaced by dots. For example, 150.5 under a comma-decimal culture becomes "150,5"
            ' and then "150.5", which SQL Server reads as a number.
            SQL.Append("       And Recebimento.Vl_Recebimento = ").AppendLine(Replace(VlRecebimento, ",", "."))
        End If
        If NoCheque > 0 Then
            ' The cheque number is matched anywhere inside the document id. For example, 123 also
            ' matches documents such as 51230.
            SQL.Append("       And Recebimento.Nm_IdDocumentoRec LIKE '%").Append(NoCheque).AppendLine("%'")
        End If
        ' Both dates must differ from the zero Date value for the range to be added. They are
        ' written in the default text form of Date, and CONVERT(Date, ...) drops the time of day,
        ' so both end days are included.
        If DtInicial <> Nothing AndAlso DtFinal <> Nothing Then
            SQL.Append("       And CONVERT(Date, Recebimento.Dt_Recebimento) Between '").Append(DtInicial).Append("' And '").Append(DtFinal).AppendLine("'")
        End If
        SQL.AppendLine("ORDER BY Recebimento.Dt_Recebimento")

        Return SQL.ToString()

    End Function

    Friend Shared Function _atualizarSituacaoRecebimentoChequeSQL() As String

        ' Sets the deposited flag of one receipt from @IcDepositado. Ic_Depositado is part of the
        ' PAF register checksum, so the stored value no longer matches after this changes it.
        Dim SQL As New StringBuilder

        SQL.AppendLine("UPDATE Recebimento")
        SQL.AppendLine("SET    Ic_Depositado= @IcDepositado")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria  = @CdPessoaUsuaria")
        SQL.AppendLine("       And No_Recebimento  = @NoRecebimento")
        SQL.AppendLine("")

        Return SQL.ToString()

    End Function

    Friend Shared Function _transformarRecebimentoDaTransacaoParaDinheiroSQL() As String

        ' Switches receipts from the loyalty-discount type to the default cash type. Only receipts
        ' linked to notes that carry a discount from the bound administrator
        ' (@CdDescontoFidelidadeAdministradora) are changed. Receipts of other types on those
        ' notes are not changed.
        Dim SQL As New StringBuilder

        SQL.AppendLine("UpDate Recebimento")
        ' Both receipt types come from enuModeloDinheiroDefault and are written into the text. The
        ' empty AppendLine calls end each line after the appended value.
        SQL.Append("Set    Cd_TipoRecebimento = ").Append(enuModeloDinheiroDefault.Dinheiro)
        SQL.AppendLine("")
        SQL.AppendLine("From   Recebimento")
        SQL.AppendLine("       INNER JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria ")
        SQL.AppendLine("	                                   And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("       INNER JOIN DescontoFidelidadeAdministradoraNotaSaida On DescontoFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("	                                                       And DescontoFidelidadeAdministradoraNotaSaida.Cd_TipoNF = RecebimentoNotaSaida.Cd_TipoNF")
        SQL.AppendLine("									                       And DescontoFidelidadeAdministradoraNotaSaida.No_Nota  = RecebimentoNotaSaida.No_Nota")
        SQL.AppendLine("Where  DescontoFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And DescontoFidelidadeAdministradoraNotaSaida.Cd_DescontoFidelidadeAdministradora = @CdDescontoFidelidadeAdministradora")
        SQL.Append("	   And Recebimento.Cd_TipoRecebimento =").Append(enuModeloDinheiroDefault.DescontoFidelidade)
        SQL.AppendLine("")

        Return SQL.ToString()

    End Function

#End Region 'Métodos

End Class
