' Builds SQL text for reading and changing Boleto rows on SQL Server; no method here opens a
' connection or runs anything, and each one only returns a string for a caller to execute. The
' joined read queries link each Boleto to its ContaAReceber, Pessoa, CarteiraBoleto and ConBan
' rows. They add a WHERE clause only for the filters the caller set, using a Boolean flag so the
' first filter gets WHERE and later ones get And. Every placeholder in the returned text must be
' bound by the caller under the same name, and the names differ between the filter queries
' (@CdContaAReceber) and the write statements (@Cd_ContaAReceber). A BINARY_CHECKSUM column is
' computed the same way in the joined reads and in the checksum-only query, so a value read
' earlier can be compared with a fresh one.
Imports System.Data.SqlClient
Imports System.Text

''' <summary>
''' Holds only Shared functions and no fields, so nothing carries over between calls and they can be
''' made in any order without creating an instance.
''' </summary>
Friend Class BoletoDALSQL

#Region "Consultar"


    ''' <summary>
    ''' Despite the Select in its name, returns an UPDATE that adds 1 to No_ProximoNossoNumero in
    ''' CarteiraBoleto; it has no placeholders, so the caller binds no parameters, and running it
    ''' returns no rows.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("UPDATE CarteiraBoleto")
        SQL.AppendLine("Set    No_ProximoNossoNumero =  No_ProximoNossoNumero + 1")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Builds the general search query; each optional argument left at its default adds no clause,
    ''' so a call with no arguments returns every joined Boleto. Defaults act as "not set" markers:
    ''' 0 for the integer keys, -1 for IcAceite, NoSituacao and NoAndamentoBoleto, blank for the
    ''' strings, and Nothing for the dates. The text arguments other than NmPessoa are trimmed
    ''' before testing, so they must not be Nothing or Trim would throw.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdAgencia As Integer = 0,
     Optional ByVal CdBanco As Integer = 0,
     Optional ByVal CdConta As Integer = 0,
     Optional ByVal CdContaAReceber As Integer = 0,
     Optional ByVal CdPessoaUsuaria As Integer = 0,
     Optional ByVal IcAceite As Integer = -1,
     Optional ByVal NmCarteiraBoleto As String = "",
     Optional ByVal DsDocumento As String = "",
     Optional ByVal DsNossoNumero As String = "",
     Optional ByVal DtGeracaoBoletoInicial As Date = Nothing,
     Optional ByVal DtGeracaoBoletoFinal As Date = Nothing,
     Optional ByVal DtGeracaoRemessaInicial As Date = Nothing,
     Optional ByVal DtGeracaoRemessaFinal As Date = Nothing,
     Optional ByVal CdCarteiraBoleto As Integer = 0,
     Optional ByVal NoSituacao As Integer = -1,
     Optional ByVal NoAndamentoBoleto As Integer = -1,
     Optional ByVal NmPessoa As String = "") As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Boleto.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Boleto.Cd_ContaAReceber,")
        SQL.AppendLine("       Boleto.Cd_Banco,")
        SQL.AppendLine("       Boleto.Cd_Agencia,")
        SQL.AppendLine("       Boleto.Cd_Conta,")
        SQL.AppendLine("       Boleto.Cd_CarteiraBoleto,")
        SQL.AppendLine("       Boleto.Dt_GeracaoBoleto,")
        SQL.AppendLine("       Boleto.Dt_GeracaoRemessa,")
        SQL.AppendLine("       Boleto.Dt_Vencimento,")
        SQL.AppendLine("       Boleto.Ds_NossoNumero,")
        SQL.AppendLine("       Boleto.Ds_Documento,")
        SQL.AppendLine("       Boleto.Vl_MoraDia,")
        SQL.AppendLine("       Boleto.Vl_Multa,")
        SQL.AppendLine("       Boleto.Ic_Aceite,")
        SQL.AppendLine("       Boleto.No_Situacao,")
        ' Turns the status code into a label; a No_Situacao outside 1 to 3 matches no When branch
        ' and yields NULL in Ds_Situacao rather than an error.
        SQL.AppendLine("       Case Boleto.No_Situacao When 1 Then 'DIGITADA'")
        SQL.AppendLine("                               When 2 Then 'GERADO REMESSA'")
        SQL.AppendLine("                               When 3 Then 'IMPRESSA'")
        SQL.AppendLine("       End As Ds_Situacao,")
        SQL.AppendLine("       Boleto.No_AndamentoBoleto,")
        ' Same pattern for the progress code: only 1 to 4 get a label, and any other value,
        ' including NULL, gives a NULL Ds_AndamentoBoleto.
        SQL.AppendLine("       Case Boleto.No_AndamentoBoleto When 1 Then 'AGUARDANDO'")
        SQL.AppendLine("                                      When 2 Then 'REJEITADO'")
        SQL.AppendLine("                                      When 3 Then 'BAIXADO'")
        SQL.AppendLine("                                      When 4 Then 'PAGO'")
        SQL.AppendLine("       End As Ds_AndamentoBoleto,")
        SQL.AppendLine("       Boleto.Ic_Sincronizado,")
        SQL.AppendLine("       Pessoa.Nm_Pessoa,")
        SQL.AppendLine("       Pessoa.Cd_CgcCpf,")
        SQL.AppendLine("       Pessoa.Cd_IEstRg,")
        SQL.AppendLine("       CarteiraBoleto.Nm_CarteiraBoleto,")
        SQL.AppendLine("       CarteiraBoleto.Ds_NumeroConvenio,")
        SQL.AppendLine("       CarteiraBoleto.Ds_PrimeiraInstrucaoBoleto,")
        SQL.AppendLine("       CarteiraBoleto.Ds_SegundaInstrucaoBoleto,")
        SQL.AppendLine("       CarteiraBoleto.Ds_LocalPagamento,")
        SQL.AppendLine("       CarteiraBoleto.Ic_GerarMensagemVariavelRemessa,")
        SQL.AppendLine("       CarteiraBoleto.Tx_DeJurosAposVencimento,")
        SQL.AppendLine("       CarteiraBoleto.Tx_DeMultaAposVencimento,")
        SQL.AppendLine("       ContaAReceber.Vl_Debito,")
        SQL.AppendLine("       ConBan.Dv_Agencia,")
        SQL.AppendLine("       ConBan.Dv_Conta,")
        ' BINARY_CHECKSUM(*) covers every column of every table in the FROM clause, so a change to
        ' the Boleto or to any of its four joined rows changes No_CheckSum, though different rows
        ' can still produce equal checksums.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Boleto")
        ' All joins are INNER, so a Boleto whose receivable, person, wallet or ConBan row is
        ' absent drops out of the result entirely instead of appearing with NULL columns.
        SQL.AppendLine("       INNER JOIN ContaAReceber ON ContaAReceber.Cd_PessoaUsuaria = Boleto.Cd_PessoaUsuaria")
        SQL.AppendLine("                                AND ContaAReceber.Cd_ContaAReceber = Boleto.Cd_ContaAReceber")
        SQL.AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = ContaAReceber.Cd_Pessoa")
        SQL.AppendLine("       INNER JOIN CarteiraBoleto ON CarteiraBoleto.Cd_PessoaUsuaria = Boleto.Cd_PessoaUsuaria")
        SQL.AppendLine("                                AND CarteiraBoleto.Cd_Banco = Boleto.Cd_Banco")
        SQL.AppendLine("                                AND CarteiraBoleto.Cd_Agencia = Boleto.Cd_Agencia")
        SQL.AppendLine("                                AND CarteiraBoleto.Cd_Conta = Boleto.Cd_Conta")
        SQL.AppendLine("                                AND CarteiraBoleto.Cd_CarteiraBoleto = Boleto.Cd_CarteiraBoleto")
        SQL.AppendLine("       INNER JOIN ConBan ON ConBan.Cd_PessoaUsuaria = Boleto.Cd_PessoaUsuaria")
        SQL.AppendLine("                        AND ConBan.Cd_Banco = Boleto.Cd_Banco")
        SQL.AppendLine("                        AND ConBan.Cd_Agencia = Boleto.Cd_Agencia")
        SQL.AppendLine("                        AND ConBan.Cd_Conta = Boleto.Cd_Conta")

        ' Starts False by Visual Basic's default, so the first filter that applies writes WHERE
        ' and flips it, and every later filter writes And. Example: CdBanco = 1 and NoSituacao =
        ' 2, with everything else at its default, produce "WHERE Boleto.Cd_Banco=@CdBanco And
        ' Boleto.No_Situacao=@NoSituacao", with each piece on its own line.
        Dim CriouCriterio As Boolean

        ' Each clause names a parameter the command will need, so the caller must add @CdAgencia
        ' under exactly the same test, nonzero CdAgencia, and likewise for every filter below.
        If CdAgencia <> 0 Then
            If CriouCriterio = False Then
                SQL.AppendLine("WHERE    ")
                CriouCriterio = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Boleto.Cd_Agencia=@CdAgencia")
        End If

        If CdBanco <> 0 Then
            If CriouCriterio = False Then
                SQL.AppendLine("WHERE    ")
                CriouCriterio = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Boleto.Cd_Banco=@CdBanco")
        End If

        If CdConta <> 0 Then
            If CriouCriterio = False Then
                SQL.AppendLine("WHERE    ")
                CriouCriterio = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Boleto.Cd_Conta=@CdConta")
        End If

        If CdContaAReceber <> 0 Then
            If CriouCriterio = False Then
                SQL.AppendLine("WHERE    ")
                CriouCriterio = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Boleto.Cd_ContaAReceber=@CdContaAReceber")
        End If

        If CdPessoaUsuaria <> 0 Then
            If CriouCriterio = False Then
                SQL.AppendLine("WHERE    ")
                CriouCriterio = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Boleto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' -1 is the "not set" marker here, so passing 0 filters on a stored value of 0.
        If IcAceite <> -1 Then
            If CriouCriterio = False Then
                SQL.AppendLine("WHERE    ")
                CriouCriterio = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' Upper is applied to the column only; the bound value is compared as given, so the
            ' caller supplies any wildcard characters and the matching case for a partial match.
            SQL.AppendLine("Upper(Boleto.Ic_Aceite) Like @IcAceite")
        End If

        ' Because of Trim, a whitespace-only value counts as empty, so "   " adds no clause.
        If NmCarteiraBoleto.Trim <> "" Then
            If CriouCriterio = False Then
                SQL.AppendLine("WHERE    ")
                CriouCriterio = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(Boleto.NmCarteiraBoleto) Like @NmCarteiraBoleto")
        End If

        If DsDocumento.Trim <> "" Then
            If CriouCriterio = False Then
                SQL.AppendLine("WHERE    ")
                CriouCriterio = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(Boleto.Ds_Documento) Like @DsDocumento")
        End If

        If DsNossoNumero.Trim <> "" Then
            If CriouCriterio = False Then
                SQL.AppendLine("WHERE    ")
                CriouCriterio = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(Boleto.Ds_NossoNumero) Like @DsNossoNumero")
        End If

        ' Both ends must be set for the range to apply; with only one date given, the filter is
        ' left out rather than made open-ended. A Date left at Nothing holds DateTime.MinValue,
        ' which is what these comparisons test against. And evaluates both sides, which does no
        ' harm here because neither side has side effects.
        If (DtGeracaoBoletoInicial <> Nothing) And (DtGeracaoBoletoFinal <> Nothing) Then
            If CriouCriterio = False Then
                SQL.AppendLine("WHERE    ")
                CriouCriterio = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' Converting to Date drops the time part, so Between includes whole days at both ends:
            ' a boleto generated in the afternoon of the final day still matches a range ending on
            ' that day.
            SQL.AppendLine("Convert(Date,Boleto.Dt_GeracaoBoleto) Between @DtGeracaoBoletoInicial AND @DtGeracaoBoletoFinal")
        End If

        If (DtGeracaoRemessaInicial <> Nothing) And (DtGeracaoRemessaFinal <> Nothing) Then
            If CriouCriterio = False Then
                SQL.AppendLine("WHERE    ")
                CriouCriterio = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Convert(Date,Boleto.Dt_GeracaoRemessa) Between @DtGeracaoRemessaInicial AND @DtGeracaoRemessaFinal")
        End If

        If CdCarteiraBoleto <> 0 Then
            If CriouCriterio = False Then
                SQL.AppendLine("WHERE    ")
                CriouCriterio = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Boleto.Cd_CarteiraBoleto=@CdCarteiraBoleto")
        End If

        ' As with IcAceite, -1 means no filter, and 0 is a real status to match.
        If NoSituacao <> -1 Then
            If CriouCriterio = False Then
                SQL.AppendLine("WHERE    ")
                CriouCriterio = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Boleto.No_Situacao=@NoSituacao")
        End If

        If NoAndamentoBoleto <> -1 Then
            If CriouCriterio = False Then
                SQL.AppendLine("WHERE    ")
                CriouCriterio = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Boleto.No_AndamentoBoleto=@NoAndamentoBoleto")
        End If

        ' Unlike the other text filters, this one is not trimmed and the column is not
        ' upper-cased, so a name of only spaces still adds a clause, and case handling falls to
        ' the column's collation. Visual Basic's string comparison treats Nothing as equal to
        ' String.Empty, so Nothing adds no clause here and does not throw.
        If NmPessoa <> String.Empty Then
            If CriouCriterio = False Then
                SQL.AppendLine("WHERE    ")
                CriouCriterio = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Pessoa.Nm_Pessoa Like @NmPessoa")
        End If

        ' The text is returned unexecuted; with every argument at its default, it ends right after
        ' the last join line.
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Fetches one receivable's boleto with the same columns and joins as the general search,
    ''' filtered only by the two keys that identify it. The arguments are ByRef but only read, so
    ''' the caller's variables are not changed. If both are 0, no WHERE is written and every joined
    ''' Boleto comes back.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdContaAReceber As Integer,
   ByRef CdPessoaUsuaria As Integer) As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Boleto.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Boleto.Cd_ContaAReceber,")
        SQL.AppendLine("       Boleto.Cd_Banco,")
        SQL.AppendLine("       Boleto.Cd_Agencia,")
        SQL.AppendLine("       Boleto.Cd_Conta,")
        SQL.AppendLine("       Boleto.Cd_CarteiraBoleto,")
        SQL.AppendLine("       Boleto.Dt_GeracaoBoleto,")
        SQL.AppendLine("       Boleto.Dt_Vencimento,")
        SQL.AppendLine("       Boleto.Ds_NossoNumero,")
        SQL.AppendLine("       Boleto.Ds_Documento,")
        SQL.AppendLine("       Boleto.Vl_MoraDia,")
        SQL.AppendLine("       Boleto.Vl_Multa,")
        ' Dt_GeracaoRemessa comes after Vl_Multa here but right after Dt_GeracaoBoleto in the
        ' general search, so code that reads both results by ordinal position cannot share column
        ' indexes; reading by column name avoids that.
        SQL.AppendLine("       Boleto.Dt_GeracaoRemessa,")
        SQL.AppendLine("       Boleto.Ic_Aceite,")
        SQL.AppendLine("       Boleto.No_Situacao,")
        SQL.AppendLine("       Case Boleto.No_Situacao When 1 Then 'DIGITADA'")
        SQL.AppendLine("                               When 2 Then 'GERADO REMESSA'")
        SQL.AppendLine("                               When 3 Then 'IMPRESSA'")
        SQL.AppendLine("       End As Ds_Situacao,")
        SQL.AppendLine("       Boleto.No_AndamentoBoleto,")
        SQL.AppendLine("       Case Boleto.No_AndamentoBoleto When 1 Then 'AGUARDANDO'")
        SQL.AppendLine("                                      When 2 Then 'REJEITADO'")
        SQL.AppendLine("                                      When 3 Then 'BAIXADO'")
        SQL.AppendLine("                                      When 4 Then 'PAGO'")
        SQL.AppendLine("       End As Ds_AndamentoBoleto,")
        SQL.AppendLine("       Boleto.Ic_Sincronizado,")
        SQL.AppendLine("       Pessoa.Nm_Pessoa,")
        SQL.AppendLine("       Pessoa.Cd_CgcCpf,")
        SQL.AppendLine("       Pessoa.Cd_IEstRg,")
        SQL.AppendLine("       CarteiraBoleto.Nm_CarteiraBoleto,")
        SQL.AppendLine("       CarteiraBoleto.Ds_NumeroConvenio,")
        SQL.AppendLine("       CarteiraBoleto.Ds_PrimeiraInstrucaoBoleto,")
        SQL.AppendLine("       CarteiraBoleto.Ds_SegundaInstrucaoBoleto,")
        SQL.AppendLine("       CarteiraBoleto.Ds_LocalPagamento,")
        SQL.AppendLine("       CarteiraBoleto.Ic_GerarMensagemVariavelRemessa,")
        SQL.AppendLine("       CarteiraBoleto.Tx_DeJurosAposVencimento,")
        SQL.AppendLine("       CarteiraBoleto.Tx_DeMultaAposVencimento,")
        SQL.AppendLine("       ContaAReceber.Vl_Debito,")
        SQL.AppendLine("       ConBan.Dv_Agencia,")
        SQL.AppendLine("       ConBan.Dv_Conta,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Boleto")
        SQL.AppendLine("       INNER JOIN ContaAReceber On ContaAReceber.Cd_PessoaUsuaria = Boleto.Cd_PessoaUsuaria")
        SQL.AppendLine("                                And ContaAReceber.Cd_ContaAReceber = Boleto.Cd_ContaAReceber")
        SQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ContaAReceber.Cd_Pessoa")
        SQL.AppendLine("       INNER JOIN CarteiraBoleto On CarteiraBoleto.Cd_PessoaUsuaria = Boleto.Cd_PessoaUsuaria")
        SQL.AppendLine("                                And CarteiraBoleto.Cd_Banco = Boleto.Cd_Banco")
        SQL.AppendLine("                                And CarteiraBoleto.Cd_Agencia = Boleto.Cd_Agencia")
        SQL.AppendLine("                                And CarteiraBoleto.Cd_Conta = Boleto.Cd_Conta")
        SQL.AppendLine("                                And CarteiraBoleto.Cd_CarteiraBoleto = Boleto.Cd_CarteiraBoleto")
        SQL.AppendLine("       INNER JOIN ConBan ON ConBan.Cd_PessoaUsuaria = Boleto.Cd_PessoaUsuaria")
        SQL.AppendLine("                        AND ConBan.Cd_Banco = Boleto.Cd_Banco")
        SQL.AppendLine("                        AND ConBan.Cd_Agencia = Boleto.Cd_Agencia")
        SQL.AppendLine("                        AND ConBan.Cd_Conta = Boleto.Cd_Conta")

        ' Same WHERE/And flag as the general search; with both keys set, the result is "WHERE
        ' Boleto.Cd_ContaAReceber=@CdContaAReceber And Boleto.Cd_PessoaUsuaria=@CdPessoaUsuaria".
        Dim CriouCriterio As Boolean


        If CdContaAReceber <> 0 Then
            If CriouCriterio = False Then
                SQL.AppendLine("WHERE    ")
                CriouCriterio = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Boleto.Cd_ContaAReceber=@CdContaAReceber")
        End If

        If CdPessoaUsuaria <> 0 Then
            If CriouCriterio = False Then
                SQL.AppendLine("WHERE    ")
                CriouCriterio = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Boleto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Reads Boleto alone, with no joins, so a row is found even when its receivable, person,
    ''' wallet or ConBan row is missing, which the joined queries would hide. It returns the stored
    ''' columns as they are, including No_BDFezAtualizacao, with no labels, related-table fields or
    ''' checksum.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdContaAReceber As Integer,
  ByRef CdPessoaUsuaria As Integer) As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Boleto.Cd_Agencia,")
        SQL.AppendLine("       Boleto.Cd_Banco,")
        SQL.AppendLine("       Boleto.Cd_CarteiraBoleto,")
        SQL.AppendLine("       Boleto.Cd_Conta,")
        SQL.AppendLine("       Boleto.Cd_ContaAReceber,")
        SQL.AppendLine("       Boleto.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Boleto.Ds_Documento,")
        SQL.AppendLine("       Boleto.Ds_NossoNumero,")
        SQL.AppendLine("       Boleto.Dt_GeracaoBoleto,")
        SQL.AppendLine("       Boleto.Dt_GeracaoRemessa,")
        SQL.AppendLine("       Boleto.Dt_Vencimento,")
        SQL.AppendLine("       Boleto.Ic_Aceite,")
        SQL.AppendLine("       Boleto.Ic_Sincronizado,")
        ' No_BDFezAtualizacao appears only in this query and in the write statements, not in the
        ' joined reads.
        SQL.AppendLine("       Boleto.No_BDFezAtualizacao,")
        SQL.AppendLine("       Boleto.No_Situacao,")
        SQL.AppendLine("       Boleto.No_AndamentoBoleto,")
        SQL.AppendLine("       Boleto.Vl_MoraDia,")
        SQL.AppendLine("       Boleto.Vl_Multa")
        SQL.AppendLine("FROM   Boleto")

        ' If both keys are 0, no clause is written and every Boleto row is returned, which a
        ' caller testing for a row's presence would read as a match.
        Dim CriouCriterio As Boolean


        If CdContaAReceber <> 0 Then
            If CriouCriterio = False Then
                SQL.AppendLine("WHERE    ")
                CriouCriterio = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Boleto.Cd_ContaAReceber=@CdContaAReceber")
        End If

        If CdPessoaUsuaria <> 0 Then
            If CriouCriterio = False Then
                SQL.AppendLine("WHERE    ")
                CriouCriterio = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Boleto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString
    End Function


    ''' <summary>
    ''' Returns only the checksum, using the same joins and key filters as the single-boleto query,
    ''' so its No_CheckSum is computed over the same set of columns as the one read there. A caller
    ''' can compare the two values to tell whether any of those rows changed in between.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdContaAReceber As Integer,
ByRef CdPessoaUsuaria As Integer) As String

        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("SELECT ")
        ' When the keys match no joined row, the query returns no rows rather than a NULL
        ' checksum, so the caller must handle an empty result.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Boleto")
        SQL.AppendLine("       INNER JOIN ContaAReceber On ContaAReceber.Cd_PessoaUsuaria = Boleto.Cd_PessoaUsuaria")
        SQL.AppendLine("                                And ContaAReceber.Cd_ContaAReceber = Boleto.Cd_ContaAReceber")
        SQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ContaAReceber.Cd_Pessoa")
        SQL.AppendLine("       INNER JOIN CarteiraBoleto On CarteiraBoleto.Cd_PessoaUsuaria = Boleto.Cd_PessoaUsuaria")
        SQL.AppendLine("                                And CarteiraBoleto.Cd_Banco = Boleto.Cd_Banco")
        SQL.AppendLine("                                And CarteiraBoleto.Cd_Agencia = Boleto.Cd_Agencia")
        SQL.AppendLine("                                And CarteiraBoleto.Cd_Conta = Boleto.Cd_Conta")
        SQL.AppendLine("                                And CarteiraBoleto.Cd_CarteiraBoleto = Boleto.Cd_CarteiraBoleto")
        SQL.AppendLine("       INNER JOIN ConBan ON ConBan.Cd_PessoaUsuaria = Boleto.Cd_PessoaUsuaria")
        SQL.AppendLine("                        AND ConBan.Cd_Banco = Boleto.Cd_Banco")
        SQL.AppendLine("                        AND ConBan.Cd_Agencia = Boleto.Cd_Agencia")
        SQL.AppendLine("                        AND ConBan.Cd_Conta = Boleto.Cd_Conta")

        Dim CriouCriterio As Boolean


        If CdContaAReceber <> 0 Then
            If CriouCriterio = False Then
                SQL.AppendLine("WHERE    ")
                CriouCriterio = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Boleto.Cd_ContaAReceber=@CdContaAReceber")
        End If

        If CdPessoaUsuaria <> 0 Then
            If CriouCriterio = False Then
                SQL.AppendLine("WHERE    ")
                CriouCriterio = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Boleto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString
    End Function


#End Region

#Region "Manipular"

    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("INSERT INTO Boleto")
        SQL.AppendLine("           (Cd_Agencia")
        SQL.AppendLine("           ,Cd_Banco")
        SQL.AppendLine("           ,Cd_CarteiraBoleto")
        SQL.AppendLine("           ,Cd_Conta")
        SQL.AppendLine("           ,Cd_ContaAReceber")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Ds_Documento")
        SQL.AppendLine("           ,Ds_NossoNumero")
        SQL.AppendLine("           ,Dt_GeracaoBoleto")
        SQL.AppendLine("           ,Dt_Vencimento")
        SQL.AppendLine("           ,Dt_GeracaoRemessa")
        SQL.AppendLine("           ,Ic_Aceite")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_BDFezAtualizacao")
        SQL.AppendLine("           ,No_Situacao")
        SQL.AppendLine("           ,Vl_MoraDia")
        SQL.AppendLine("           ,Vl_Multa")
        SQL.AppendLine("           ,No_AndamentoBoleto)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Agencia")
        SQL.AppendLine("           ,@Cd_Banco")
        SQL.AppendLine("           ,@Cd_CarteiraBoleto")
        SQL.AppendLine("           ,@Cd_Conta")
        SQL.AppendLine("           ,@Cd_ContaAReceber")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Ds_Documento")
        SQL.AppendLine("           ,@Ds_NossoNumero")
        SQL.AppendLine("           ,@Dt_GeracaoBoleto")
        SQL.AppendLine("           ,@Dt_Vencimento")
        SQL.AppendLine("           ,@Dt_GeracaoRemessa")
        SQL.AppendLine("           ,@Ic_Aceite")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@No_BDFezAtualizacao")
        SQL.AppendLine("           ,@No_Situacao")
        SQL.AppendLine("           ,@Vl_MoraDia")
        SQL.AppendLine("           ,@Vl_Multa")
        SQL.AppendLine("           ,@No_AndamentoBoleto)")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Rewrites all 16 non-key columns of the boleto identified by Cd_ContaAReceber and
    ''' Cd_PessoaUsuaria. Every placeholder must be bound, 18 in all, so a column that is not meant
    ''' to change still has to be sent with its current value.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("Update Boleto")
        SQL.AppendLine("SET    Cd_Agencia = @Cd_Agencia")
        SQL.AppendLine("      ,Cd_Banco = @Cd_Banco")
        SQL.AppendLine("      ,Cd_CarteiraBoleto = @Cd_CarteiraBoleto")
        SQL.AppendLine("      ,Cd_Conta = @Cd_Conta")
        SQL.AppendLine("      ,Ds_Documento = @Ds_Documento")
        SQL.AppendLine("      ,Ds_NossoNumero = @Ds_NossoNumero")
        SQL.AppendLine("      ,Dt_GeracaoBoleto = @Dt_GeracaoBoleto")
        SQL.AppendLine("      ,Dt_GeracaoRemessa = @Dt_GeracaoRemessa")
        SQL.AppendLine("      ,Dt_Vencimento = @Dt_Vencimento")
        SQL.AppendLine("      ,Ic_Aceite = @Ic_Aceite")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
        SQL.AppendLine("      ,No_Situacao = @No_Situacao")
        SQL.AppendLine("      ,Vl_MoraDia = @Vl_MoraDia")
        SQL.AppendLine("      ,Vl_Multa = @Vl_Multa")
        SQL.AppendLine("      ,No_AndamentoBoleto = @No_AndamentoBoleto")
        ' The two key columns appear only in the WHERE clause, not in SET, so an update can change
        ' Cd_Banco, Cd_Agencia, Cd_Conta and Cd_CarteiraBoleto but never the pair that locates the
        ' row.
        SQL.AppendLine("WHERE  Cd_ContaAReceber = @Cd_ContaAReceber")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Deletes by the same two-column key the update uses; both parameters must be bound, and a
    ''' pair that matches nothing deletes nothing and raises no error.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As StringBuilder = New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   Boleto")
        SQL.AppendLine("WHERE  Cd_ContaAReceber = @Cd_ContaAReceber")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQL.ToString
    End Function

#End Region

End Class
