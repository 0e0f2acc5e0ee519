' Builds the SQL text for the ResgateFidelidadeAdministradora table: sequence numbers, filtered
' lists, single-row reads, checksums, insert, update, delete and status changes. No method here
' runs a query or binds a value. Each one returns text with @-named placeholders, and the caller
' must supply parameters with exactly those names; the filter queries use names such as
' @CdPessoaUsuaria, while insert, update and delete use @Cd_PessoaUsuaria. The filter builders
' share one pattern: a local Where flag decides whether the next condition opens with WHERE or
' with And, and an argument left at its default drops its condition. Status numbers appear either
' as literals or as values from StatusTransacaoResgateCashback, and both must agree with the Case
' labels that turn 1 to 5 into text.
Imports System.Text
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' Every member is Shared and returns a String, so the class holds no state and can be called in
''' any order; the order of execution is set by whoever runs the returned text.
''' </summary>
Friend Class ResgateFidelidadeAdministradoraDALSQL

    ''' <summary>
    ''' Returns a self-contained batch that reads the next number for the
    ''' Cd_ResgateFidelidadeAdministradora attribute and advances the counter. It takes no
    ''' parameters, so it can be run as is.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New StringBuilder
        ' The read and the increment sit in one transaction so that the locks taken by the SELECT
        ' are held until the UPDATE has run.
        SQL.AppendLine("BEGIN TRANSACTION")
        ' Builds the number by joining digits as text, not by arithmetic. For example,
        ' No_Sequencial 57 and Parametro.No_BD 3 give '57' + '3' = '573', which converts to 573,
        ' and the next call gives 583. If the joined digits are larger than the integer maximum
        ' 2147483647, Convert(integer) raises an error.
        SQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' UPDLOCK with HOLDLOCK keeps the sequencer row locked from this read until COMMIT, so two
        ' concurrent callers cannot read the same No_Sequencial before either has incremented it.
        SQL.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_ResgateFidelidadeAdministradora'")
        ' The increment runs after the SELECT, so the caller receives the value from before the
        ' increment and the next caller receives the following one.
        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_ResgateFidelidadeAdministradora'")
        SQL.AppendLine("COMMIT TRANSACTION")


        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Builds a list query in which each argument left at its default (0, an empty string or an
    ''' unset Date) adds no condition. With every argument at its default, no WHERE is written and
    ''' every row is returned. Only the text is built here; the caller must bind a parameter for
    ''' each condition that was added, using the @ names that appear below.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdContaAReceber As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional CdProgramaFidelidadeAdministradora As Integer = 0, Optional CdResgateFidelidadeAdministradora As Integer = 0, Optional DsCPFCliente As String = "", Optional CdTipoNF As Integer = 0, Optional NoNota As Integer = 0, Optional NoRecebimento As Integer = 0, Optional NoAndamento As Integer = 0, Optional DsIdentificacaoVenda As String = "", Optional DsIdentificacaoRecebimento As String = "", Optional DtInicial As Date = Nothing, Optional DtFinal As Date = Nothing) As String
        Dim SQL As New StringBuilder
        ' False until the first condition is written. After that, each further condition is
        ' prefixed with And instead of WHERE, so the conditions can be added in any combination.
        Dim Where As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Cd_ContaAReceber,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Cd_ResgateFidelidadeAdministradora,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_CPFCliente,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_IdentificacaoRecebimento,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_IdentificacaoVenda,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_MensagemRetorno,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_NSU,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_StringEnviada,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_StringRecebida,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Dt_Fechamento,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Dt_ResgateFidelidadeAdministradora,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Dt_Vencimento,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ic_Fechada,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ic_Sincronizado,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.No_Andamento,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.No_Atualizacao,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.No_BDFezAtualizacao,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.No_Recebimento,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Vl_Compra,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Vl_Custo,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Vl_PagoPeloCliente,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Vl_ResgateFidelidadeAdministradora,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Cd_TipoNF,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.No_Nota,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Nm_Usuario,")
        ' Maps status codes 1 to 5 to text labels. Any other No_Andamento value, including NULL,
        ' yields NULL in Ds_Andamento because there is no ELSE branch.
        SQL.AppendLine("       Case No_Andamento When 1 Then 'PENDENTE'")
        SQL.AppendLine("                         When 2 Then 'NEGADO'")
        SQL.AppendLine("						 When 3 Then 'AUTORIZADO'")
        SQL.AppendLine("						 When 4 Then 'CANCELADO'")
        SQL.AppendLine("						 When 5 Then 'CONFIRMADO'")
        SQL.AppendLine("       End As Ds_Andamento,")
        ' BINARY_CHECKSUM(*) covers every column in the FROM clause, including those of the two
        ' LEFT JOINed tables. A change in a linked Recebimento or RecebimentoNotaSaida row
        ' therefore changes No_CheckSum too.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ResgateFidelidadeAdministradora")
        ' LEFT JOIN keeps resgate rows that have no matching Recebimento, for example when
        ' No_Recebimento is NULL; those rows get NULL in the joined columns.
        SQL.AppendLine("       LEFT JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = ResgateFidelidadeAdministradora.Cd_PessoaUsuaria")
        SQL.AppendLine("                             And Recebimento.No_Recebimento = ResgateFidelidadeAdministradora.No_Recebimento")
        SQL.AppendLine("       LEFT JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                      And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")

        ' In VB an Integer compared with Nothing is compared with 0, so a key value of 0 can never
        ' be used as a filter. The same holds for every Integer argument in these builders.
        If (CdContaAReceber <> Nothing) Then
        If Not Where Then
          SQL.AppendLine("WHERE    ")
          Where = True
        Else
          SQL.AppendLine("         And ")
        End If
          SQL.AppendLine("ResgateFidelidadeAdministradora.Cd_ContaAReceber=@CdContaAReceber")
        End If

        If (CdPessoaUsuaria <> Nothing) Then
        If Not Where Then
          SQL.AppendLine("WHERE    ")
          Where = True
        Else
          SQL.AppendLine("         And ")
        End If
          SQL.AppendLine("ResgateFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If (CdProgramaFidelidadeAdministradora <> Nothing) Then
        If Not Where Then
          SQL.AppendLine("WHERE    ")
          Where = True
        Else
          SQL.AppendLine("         And ")
        End If
          SQL.AppendLine("ResgateFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora=@CdProgramaFidelidadeAdministradora")
        End If

        If (CdResgateFidelidadeAdministradora <> Nothing) Then
        If Not Where Then
          SQL.AppendLine("WHERE    ")
          Where = True
        Else
          SQL.AppendLine("         And ")
        End If
          SQL.AppendLine("ResgateFidelidadeAdministradora.Cd_ResgateFidelidadeAdministradora=@CdResgateFidelidadeAdministradora")
        End If

        ' Trim makes a CPF argument made only of spaces count as absent. Any non-blank value adds
        ' the condition.
        If (DsCPFCliente.Trim() <> "") Then
        If Not Where Then
          SQL.AppendLine("WHERE    ")
          Where = True
        Else
          SQL.AppendLine("         And ")
        End If
          ' The comparison is LIKE, so any wildcards must be inside the bound @DsCPFCliente value.
          ' Only the column is upper-cased, not the parameter.
          SQL.AppendLine("Upper(ResgateFidelidadeAdministradora.Ds_CPFCliente) Like @DsCPFCliente")
        End If

        If (CdTipoNF <> Nothing) Then
        If Not Where Then
          SQL.AppendLine("WHERE    ")
          Where = True
        Else
          SQL.AppendLine("         And ")
        End If
          SQL.AppendLine("ResgateFidelidadeAdministradora.Cd_TipoNF=@CdTipoNF")
        End If

        If (NoNota <> Nothing) Then
        If Not Where Then
          SQL.AppendLine("WHERE    ")
          Where = True
        Else
          SQL.AppendLine("         And ")
        End If
          SQL.AppendLine("ResgateFidelidadeAdministradora.No_Nota=@NoNota")
        End If

        If (NoRecebimento <> Nothing) Then
        If Not Where Then
          SQL.AppendLine("WHERE    ")
          Where = True
        Else
          SQL.AppendLine("         And ")
        End If
          SQL.AppendLine("ResgateFidelidadeAdministradora.No_Recebimento=@NoRecebimento")
        End If

        If (NoAndamento <> Nothing) Then
        If Not Where Then
          SQL.AppendLine("WHERE    ")
          Where = True
        Else
          SQL.AppendLine("         And ")
        End If
          SQL.AppendLine("ResgateFidelidadeAdministradora.No_Andamento=@NoAndamento")
        End If

        ' In VB a String compared with String.Empty treats Nothing as equal to "", so a Nothing
        ' argument omits this condition just as an empty one does.
        If (DsIdentificacaoVenda <> String.Empty) Then
          If Not Where Then
            SQL.AppendLine("WHERE    ")
            Where = True
          Else
            SQL.AppendLine("         And ")
          End If
          SQL.AppendLine("ResgateFidelidadeAdministradora.Ds_IdentificacaoVenda = @DsIdentificacaoVenda")
        End If

        If (DsIdentificacaoRecebimento <> String.Empty) Then
          If Not Where Then
            SQL.AppendLine("WHERE    ")
            Where = True
          Else
            SQL.AppendLine("         And ")
          End If
          SQL.AppendLine("ResgateFidelidadeAdministradora.Ds_IdentificacaoRecebimento = @DsIdentificacaoRecebimento")
        End If

        ' The date range is added only when both ends are given. A Date compared with Nothing is
        ' compared with Date.MinValue, so setting only one end adds no date condition at all.
        If (DtInicial <> Nothing) AndAlso (DtFinal <> Nothing) Then
          If Not Where Then
            SQL.AppendLine("WHERE    ")
            Where = True
          Else
            SQL.AppendLine("         And ")
          End If
          ' Convert(Date, ...) drops the time part of Dt_Vencimento, and BETWEEN includes both
          ' ends, so a row due late in the day on @DtFinal still matches.
          SQL.AppendLine("Convert(Date,ResgateFidelidadeAdministradora.Dt_Vencimento) Between @DtInicial And @DtFinal")
        End If

        ' Argument values never go into the text; they only decide which conditions appear, so the
        ' same arguments must later be bound as parameters.
        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Lists notas with resgate rows for cancellation, one row per nota and sale identification,
    ''' with the total Vl_Compra. It uses the same skip-on-default rule as _consultarSQLSelect.
    ''' </summary>
    Friend Shared Function _consultarResgateFidelidadeAdministradoraParaCancelarSQL(Optional CdPessoaUsuaria As Integer = 0, Optional DsCPFCliente As String = "", Optional CdTipoNF As Integer = 0, Optional NoNota As Integer = 0, Optional NoAndamento As Integer = 0, Optional DsIdentificacaoVenda As String = "", Optional DtInicial As Date = Nothing, Optional DtFinal As Date = Nothing) As String
        Dim SQL As New StringBuilder
        Dim Where As Boolean

        SQL.AppendLine("Select NotaSaida.Cd_PessoaUsuaria,")
        SQL.AppendLine("       NotaSaida.Cd_TipoNF,")
        SQL.AppendLine("       NotaSaida.No_Nota,")
        ' The SUM adds up every resgate row that shares the grouped nota and
        ' Ds_IdentificacaoVenda. For example, two rows of 30 and 20 for the same sale give one row
        ' with Vl_Compra 50.
        SQL.AppendLine("	  Sum(ResgateFidelidadeAdministradora.Vl_Compra) As Vl_Compra,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_IdentificacaoVenda")
        SQL.AppendLine("From   ResgateFidelidadeAdministradora")
        ' INNER JOIN drops resgate rows whose Cd_PessoaUsuaria, Cd_TipoNF and No_Nota match no
        ' NotaSaida row.
        SQL.AppendLine("       INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ResgateFidelidadeAdministradora.Cd_PessoaUsuaria")
        SQL.AppendLine("                           And NotaSaida.Cd_TipoNF = ResgateFidelidadeAdministradora.Cd_TipoNF")
        SQL.AppendLine("           				   And NotaSaida.No_Nota = ResgateFidelidadeAdministradora.No_Nota")

        If (CdPessoaUsuaria <> Nothing) Then
        If Not Where Then
          SQL.AppendLine("WHERE    ")
          Where = True
        Else
          SQL.AppendLine("         And ")
        End If
          SQL.AppendLine("ResgateFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If (DsCPFCliente.Trim() <> "") Then
        If Not Where Then
          SQL.AppendLine("WHERE    ")
          Where = True
        Else
          SQL.AppendLine("         And ")
        End If
          SQL.AppendLine("Upper(ResgateFidelidadeAdministradora.Ds_CPFCliente) Like @DsCPFCliente")
        End If

        If (CdTipoNF <> Nothing) Then
        If Not Where Then
          SQL.AppendLine("WHERE    ")
          Where = True
        Else
          SQL.AppendLine("         And ")
        End If
          SQL.AppendLine("ResgateFidelidadeAdministradora.Cd_TipoNF=@CdTipoNF")
        End If

        If (NoNota <> Nothing) Then
        If Not Where Then
          SQL.AppendLine("WHERE    ")
          Where = True
        Else
          SQL.AppendLine("         And ")
        End If
          SQL.AppendLine("ResgateFidelidadeAdministradora.No_Nota=@NoNota")
        End If

        If (NoAndamento <> Nothing) Then
        If Not Where Then
          SQL.AppendLine("WHERE    ")
          Where = True
        Else
          SQL.AppendLine("         And ")
        End If
          SQL.AppendLine("ResgateFidelidadeAdministradora.No_Andamento=@NoAndamento")
        End If

        If (DsIdentificacaoVenda <> String.Empty) Then
          If Not Where Then
            SQL.AppendLine("WHERE    ")
            Where = True
          Else
            SQL.AppendLine("         And ")
          End If
          SQL.AppendLine("ResgateFidelidadeAdministradora.Ds_IdentificacaoVenda = @DsIdentificacaoVenda")
        End If

        ' Unlike the list query, this date range is applied to the nota's Dt_Emissao, not to
        ' Dt_Vencimento.
        If (DtInicial <> Nothing) AndAlso (DtFinal <> Nothing) Then
          If Not Where Then
            SQL.AppendLine("WHERE    ")
            Where = True
          Else
            SQL.AppendLine("         And ")
          End If
          SQL.AppendLine("Convert(Date,NotaSaida.Dt_Emissao) Between @DtInicial And @DtFinal")
        End If

        ' GROUP BY must come after every optional WHERE condition, which is why it is appended
        ' only after all the filters.
        SQL.AppendLine("Group By  NotaSaida.Cd_PessoaUsuaria,")
        SQL.AppendLine("          NotaSaida.Cd_TipoNF,")
        SQL.AppendLine("          NotaSaida.No_Nota,")
        SQL.AppendLine("          ResgateFidelidadeAdministradora.Ds_IdentificacaoVenda")

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' The arguments are ByRef but are only read, to decide which conditions appear. If both are 0,
    ''' no WHERE is written and the query returns every row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdResgateFidelidadeAdministradora As Integer) As String
        Dim SQL As New StringBuilder
        Dim Where As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Cd_ContaAReceber,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Cd_ResgateFidelidadeAdministradora,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_CPFCliente,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_IdentificacaoRecebimento,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_IdentificacaoVenda,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_MensagemRetorno,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_NSU,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_StringEnviada,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_StringRecebida,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Dt_Fechamento,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Dt_ResgateFidelidadeAdministradora,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Dt_Vencimento,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ic_Fechada,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ic_Sincronizado,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.No_Andamento,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.No_Atualizacao,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.No_BDFezAtualizacao,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.No_Recebimento,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Vl_Compra,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Vl_Custo,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Vl_PagoPeloCliente,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Vl_ResgateFidelidadeAdministradora,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Cd_TipoNF,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.No_Nota,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Nm_Usuario,")
        SQL.AppendLine("       Case No_Andamento When 1 Then 'PENDENTE'")
        SQL.AppendLine("                         When 2 Then 'NEGADO'")
        SQL.AppendLine("						 When 3 Then 'AUTORIZADO'")
        SQL.AppendLine("						 When 4 Then 'CANCELADO'")
        SQL.AppendLine("						 When 5 Then 'CONFIRMADO'")
        SQL.AppendLine("       End As Ds_Andamento,")
        ' Its FROM and joins match _obterNoCheckSumSQLSelect, so the checksum read here can be
        ' compared with the one that method reads.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ResgateFidelidadeAdministradora")
        SQL.AppendLine("       LEFT JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = ResgateFidelidadeAdministradora.Cd_PessoaUsuaria")
        SQL.AppendLine("                             And Recebimento.No_Recebimento = ResgateFidelidadeAdministradora.No_Recebimento")
        SQL.AppendLine("       LEFT JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                      And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")

        If (CdPessoaUsuaria <> Nothing) Then
        If Not Where Then
          SQL.AppendLine("WHERE    ")
          Where = True
        Else
          SQL.AppendLine("         And ")
        End If
          SQL.AppendLine("ResgateFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If (CdResgateFidelidadeAdministradora <> Nothing) Then
        If Not Where Then
          SQL.AppendLine("WHERE    ")
          Where = True
        Else
          SQL.AppendLine("         And ")
        End If
          SQL.AppendLine("ResgateFidelidadeAdministradora.Cd_ResgateFidelidadeAdministradora=@CdResgateFidelidadeAdministradora")
        End If

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Same columns as _obterSQLSelect, but without the joins, the Ds_Andamento label or the
    ''' checksum. It reads only the base table to check whether the keyed row is there.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdResgateFidelidadeAdministradora As Integer) As String
      Dim SQL As New StringBuilder
      Dim Where As Boolean

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.Cd_PessoaUsuaria,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.Cd_ContaAReceber,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.Cd_ResgateFidelidadeAdministradora,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_CPFCliente,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_IdentificacaoRecebimento,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_IdentificacaoVenda,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_MensagemRetorno,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_NSU,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_StringEnviada,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_StringRecebida,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.Dt_Fechamento,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.Dt_ResgateFidelidadeAdministradora,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.Dt_Vencimento,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.Ic_Fechada,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.Ic_Sincronizado,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.No_Andamento,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.No_Atualizacao,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.No_BDFezAtualizacao,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.No_Recebimento,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.Vl_Compra,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.Vl_Custo,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.Vl_PagoPeloCliente,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.Vl_ResgateFidelidadeAdministradora,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.Cd_TipoNF,")
      SQL.AppendLine("       ResgateFidelidadeAdministradora.No_Nota,")
      ' The last column has no trailing comma because no computed columns follow it in this query.
      SQL.AppendLine("       ResgateFidelidadeAdministradora.Nm_Usuario")
      SQL.AppendLine("FROM   ResgateFidelidadeAdministradora")

      If (CdPessoaUsuaria <> Nothing) Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
        SQL.AppendLine("ResgateFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
      End If

      If (CdResgateFidelidadeAdministradora <> Nothing) Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
        SQL.AppendLine("ResgateFidelidadeAdministradora.Cd_ResgateFidelidadeAdministradora=@CdResgateFidelidadeAdministradora")
      End If

      Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Returns only the checksum for the keyed row. A caller can compare it with No_CheckSum read
    ''' earlier to tell whether the row or its joined rows changed in between.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdResgateFidelidadeAdministradora As Integer) As String
      Dim SQL As New StringBuilder
      Dim Where As Boolean

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   ResgateFidelidadeAdministradora")
      ' These joins must stay the same as those in _consultarSQLSelect and _obterSQLSelect.
      ' BINARY_CHECKSUM(*) covers every joined column, so a different FROM clause would give
      ' values that never match.
      SQL.AppendLine("       LEFT JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = ResgateFidelidadeAdministradora.Cd_PessoaUsuaria")
      SQL.AppendLine("                             And Recebimento.No_Recebimento = ResgateFidelidadeAdministradora.No_Recebimento")
      SQL.AppendLine("       LEFT JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
      SQL.AppendLine("                                      And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")

      If (CdPessoaUsuaria <> Nothing) Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
        SQL.AppendLine("ResgateFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
      End If

      If (CdResgateFidelidadeAdministradora <> Nothing) Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
        SQL.AppendLine("ResgateFidelidadeAdministradora.Cd_ResgateFidelidadeAdministradora=@CdResgateFidelidadeAdministradora")
      End If

      Return SQL.ToString()
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("INSERT INTO ResgateFidelidadeAdministradora")
        SQL.AppendLine("           (Cd_ContaAReceber")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_ProgramaFidelidadeAdministradora")
        ' The key is supplied by the caller rather than generated here. The counter that
        ' _consultarSQLSelectIdentificador advances is the one keyed by this column's name.
        SQL.AppendLine("           ,Cd_ResgateFidelidadeAdministradora")
        SQL.AppendLine("           ,Ds_CPFCliente")
        SQL.AppendLine("           ,Ds_IdentificacaoRecebimento")
        SQL.AppendLine("           ,Ds_IdentificacaoVenda")
        SQL.AppendLine("           ,Ds_MensagemRetorno")
        SQL.AppendLine("           ,Ds_NSU")
        SQL.AppendLine("           ,Ds_StringEnviada")
        SQL.AppendLine("           ,Ds_StringRecebida")
        SQL.AppendLine("           ,Dt_Fechamento")
        SQL.AppendLine("           ,Dt_ResgateFidelidadeAdministradora")
        SQL.AppendLine("           ,Dt_Vencimento")
        SQL.AppendLine("           ,Ic_Fechada")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_Andamento")
        ' No_Atualizacao is read by the select queries but is not in this column list, so its
        ' value on insert is left to the table.
        SQL.AppendLine("           ,No_BDFezAtualizacao")
        SQL.AppendLine("           ,No_Recebimento")
        SQL.AppendLine("           ,Vl_Compra")
        SQL.AppendLine("           ,Vl_Custo")
        SQL.AppendLine("           ,Vl_PagoPeloCliente")
        SQL.AppendLine("           ,Vl_ResgateFidelidadeAdministradora")
        SQL.AppendLine("           ,Cd_TipoNF")
        SQL.AppendLine("           ,No_Nota")
        SQL.AppendLine("           ,Nm_Usuario)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_ContaAReceber")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Cd_ProgramaFidelidadeAdministradora")
        SQL.AppendLine("           ,@Cd_ResgateFidelidadeAdministradora")
        SQL.AppendLine("           ,@Ds_CPFCliente")
        SQL.AppendLine("           ,@Ds_IdentificacaoRecebimento")
        SQL.AppendLine("           ,@Ds_IdentificacaoVenda")
        SQL.AppendLine("           ,@Ds_MensagemRetorno")
        SQL.AppendLine("           ,@Ds_NSU")
        SQL.AppendLine("           ,@Ds_StringEnviada")
        SQL.AppendLine("           ,@Ds_StringRecebida")
        SQL.AppendLine("           ,@Dt_Fechamento")
        SQL.AppendLine("           ,@Dt_ResgateFidelidadeAdministradora")
        SQL.AppendLine("           ,@Dt_Vencimento")
        SQL.AppendLine("           ,@Ic_Fechada")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@No_Andamento")
        SQL.AppendLine("           ,@No_BDFezAtualizacao")
        SQL.AppendLine("           ,@No_Recebimento")
        SQL.AppendLine("           ,@Vl_Compra")
        SQL.AppendLine("           ,@Vl_Custo")
        SQL.AppendLine("           ,@Vl_PagoPeloCliente")
        SQL.AppendLine("           ,@Vl_ResgateFidelidadeAdministradora")
        SQL.AppendLine("           ,@Cd_TipoNF")
        SQL.AppendLine("           ,@No_Nota")
        SQL.AppendLine("           ,@Nm_Usuario)")


        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Overwrites every data column of the row chosen by its two key columns. A parameter left
    ''' unbound or set to NULL replaces the stored value rather than keeping it.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("Update ResgateFidelidadeAdministradora")
        SQL.AppendLine("SET    Cd_ContaAReceber = @Cd_ContaAReceber")
        SQL.AppendLine("      ,Cd_ProgramaFidelidadeAdministradora = @Cd_ProgramaFidelidadeAdministradora")
        SQL.AppendLine("      ,Ds_CPFCliente = @Ds_CPFCliente")
        SQL.AppendLine("      ,Ds_IdentificacaoRecebimento = @Ds_IdentificacaoRecebimento")
        SQL.AppendLine("      ,Ds_IdentificacaoVenda = @Ds_IdentificacaoVenda")
        SQL.AppendLine("      ,Ds_MensagemRetorno = @Ds_MensagemRetorno")
        SQL.AppendLine("      ,Ds_NSU = @Ds_NSU")
        SQL.AppendLine("      ,Ds_StringEnviada = @Ds_StringEnviada")
        SQL.AppendLine("      ,Ds_StringRecebida = @Ds_StringRecebida")
        SQL.AppendLine("      ,Dt_Fechamento = @Dt_Fechamento")
        SQL.AppendLine("      ,Dt_ResgateFidelidadeAdministradora = @Dt_ResgateFidelidadeAdministradora")
        SQL.AppendLine("      ,Dt_Vencimento = @Dt_Vencimento")
        SQL.AppendLine("      ,Ic_Fechada = @Ic_Fechada")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,No_Andamento = @No_Andamento")
        SQL.AppendLine("      ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
        SQL.AppendLine("      ,No_Recebimento = @No_Recebimento")
        SQL.AppendLine("      ,Vl_Compra = @Vl_Compra")
        SQL.AppendLine("      ,Vl_Custo = @Vl_Custo")
        SQL.AppendLine("      ,Vl_PagoPeloCliente = @Vl_PagoPeloCliente")
        SQL.AppendLine("      ,Vl_ResgateFidelidadeAdministradora = @Vl_ResgateFidelidadeAdministradora")
        SQL.AppendLine("      ,Cd_TipoNF =@Cd_TipoNF")
        SQL.AppendLine("      ,No_Nota =@No_Nota")
        SQL.AppendLine("      ,Nm_Usuario =@Nm_Usuario")
        ' Cd_PessoaUsuaria and Cd_ResgateFidelidadeAdministradora form the key used here and in
        ' _consultarSQLDelete. Neither column is in the SET list, so they cannot be changed
        ' through this statement.
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_ResgateFidelidadeAdministradora = @Cd_ResgateFidelidadeAdministradora")

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Deletes by the same two-column key as _consultarSQLUpdate, so it removes at most the rows
    ''' that match that pair.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   ResgateFidelidadeAdministradora")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_ResgateFidelidadeAdministradora = @Cd_ResgateFidelidadeAdministradora")


        Return SQL.ToString()
    End Function

    Friend Shared Function _atualizarResgateFidelidadeAdministradoraSQL(NoRecebimento As Integer, DsMensagemRetorno As String) As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("UpDate ResgateFidelidadeAdministradora")
        SQL.AppendLine("Set    No_Andamento = @NoAndamento")
        ' A NoRecebimento of 0 leaves the stored No_Recebimento unchanged, because the column is
        ' left out of the SET list.
        If NoRecebimento <> 0 Then
            SQL.AppendLine("     ,No_Recebimento = @NoRecebimento")
        End If
        ' An empty or Nothing message leaves Ds_MensagemRetorno unchanged, because VB treats
        ' Nothing as equal to String.Empty.
        If DsMensagemRetorno <> String.Empty Then
            SQL.AppendLine("     ,Ds_MensagemRetorno = @DsMensagemRetorno")
        End If
        ' The row key is not used here, so every row matching the nota and Ds_IdentificacaoVenda
        ' is updated, whatever its program or resgate number.
        SQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Cd_TipoNF = @CdTipoNF")
        SQL.AppendLine("	   And No_Nota = @NoNota")
        SQL.AppendLine("	   And Ds_IdentificacaoVenda = @DsIdentificacaoVenda")
        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Returns a batch of two UPDATE statements that close the resgates of one nota and sale.
    ''' Authorized rows that have a receipt identification become confirmed, and pending rows
    ''' without one become cancelled. Both statements use the same four parameters, so they are
    ''' bound once for the whole batch.
    ''' </summary>
    Friend Shared Function _finalizarResgateCashBackSQL() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("UpDate ResgateFidelidadeAdministradora")
        ' Append writes the enum value as a number on the same line, and the empty AppendLine that
        ' follows ends the line so that the next clause starts on its own line.
        SQL.Append("Set    No_Andamento =").Append(CInt(StatusTransacaoResgateCashback.Confirmado))
        SQL.AppendLine("")
        SQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Cd_TipoNF = @CdTipoNF")
        SQL.AppendLine("       And No_Nota = @NoNota")
        SQL.AppendLine("	   And Ds_IdentificacaoVenda = @DsIdentificacaoVenda")
        ' This first statement touches only rows with a non-empty receipt identification, still at
        ' Autorizado and with no No_Recebimento. Each row changes only once because its status
        ' leaves Autorizado.
        SQL.AppendLine("	   And (Ds_IdentificacaoRecebimento Is Not NULL")
        SQL.AppendLine("	        And Not Ds_IdentificacaoRecebimento = '')")
        SQL.Append("       And ResgateFidelidadeAdministradora.No_Andamento = ").Append(CInt(StatusTransacaoResgateCashback.Autorizado))
        SQL.AppendLine("")
        SQL.AppendLine("       And ResgateFidelidadeAdministradora.No_Recebimento Is NULL")
        ' The second statement's conditions exclude the first one's rows: it needs an empty or
        ' NULL receipt identification and the Pendente status. The order of the two statements
        ' therefore does not change which rows each one updates.
        SQL.AppendLine("UpDate ResgateFidelidadeAdministradora")
        SQL.Append("Set    No_Andamento =").Append(CInt(StatusTransacaoResgateCashback.Cancelado))
        SQL.AppendLine("")
        SQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Cd_TipoNF = @CdTipoNF")
        SQL.AppendLine("       And No_Nota = @NoNota")
        SQL.AppendLine("	   And Ds_IdentificacaoVenda = @DsIdentificacaoVenda")
        SQL.AppendLine("	   And (Ds_IdentificacaoRecebimento Is NULL")
        SQL.AppendLine("	        Or Ds_IdentificacaoRecebimento = '')")
        SQL.Append("       And ResgateFidelidadeAdministradora.No_Andamento = ").Append(CInt(StatusTransacaoResgateCashback.Pendente))
        SQL.AppendLine("")
        SQL.AppendLine("       And ResgateFidelidadeAdministradora.No_Recebimento Is NULL")

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Reads the full rows, with label and checksum, of a nota's resgates for one program that are
    ''' still waiting for a receipt. All four parameters are always part of the WHERE clause, so all
    ''' four must be bound.
    ''' </summary>
    Friend Shared Function _consultarTransacaoBeBlueEmAndamentoSQL() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Cd_ContaAReceber,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Cd_ResgateFidelidadeAdministradora,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_CPFCliente,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_IdentificacaoRecebimento,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_IdentificacaoVenda,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_MensagemRetorno,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_NSU,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_StringEnviada,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ds_StringRecebida,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Dt_Fechamento,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Dt_ResgateFidelidadeAdministradora,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Dt_Vencimento,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ic_Fechada,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Ic_Sincronizado,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.No_Andamento,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.No_Atualizacao,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.No_BDFezAtualizacao,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.No_Recebimento,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Vl_Compra,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Vl_Custo,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Vl_PagoPeloCliente,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Vl_ResgateFidelidadeAdministradora,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Cd_TipoNF,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.No_Nota,")
        SQL.AppendLine("       ResgateFidelidadeAdministradora.Nm_Usuario,")
        SQL.AppendLine("       Case No_Andamento When 1 Then 'PENDENTE'")
        SQL.AppendLine("                         When 2 Then 'NEGADO'")
        SQL.AppendLine("						 When 3 Then 'AUTORIZADO'")
        SQL.AppendLine("						 When 4 Then 'CANCELADO'")
        SQL.AppendLine("						 When 5 Then 'CONFIRMADO'")
        SQL.AppendLine("       End As Ds_Andamento,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ResgateFidelidadeAdministradora")
        SQL.AppendLine("       LEFT JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = ResgateFidelidadeAdministradora.Cd_PessoaUsuaria")
        SQL.AppendLine("                             And Recebimento.No_Recebimento = ResgateFidelidadeAdministradora.No_Recebimento")
        SQL.AppendLine("       LEFT JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                      And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        SQL.AppendLine("Where  ResgateFidelidadeAdministradora.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("        And ResgateFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora = @CdProgramaFidelidadeAdministradora")
        SQL.AppendLine("        And ResgateFidelidadeAdministradora.Cd_TipoNF = @CdTipoNF")
        SQL.AppendLine("        And ResgateFidelidadeAdministradora.No_Nota = @NoNota")
        SQL.AppendLine("	    And Ds_IdentificacaoRecebimento Is Not NULL")
        SQL.AppendLine("	    And (Not Ds_IdentificacaoRecebimento = ''")
        SQL.AppendLine("	         Or Ds_IdentificacaoRecebimento Is Not NULL)")
        ' 3 and 5 are the codes that the Case expression labels AUTORIZADO and CONFIRMADO.
        SQL.AppendLine("        And ResgateFidelidadeAdministradora.No_Andamento In (3,5)")
        ' A NULL No_Recebimento means no receipt has been linked yet. Once one is set, the row no
        ' longer counts as in progress.
        SQL.AppendLine("        And ResgateFidelidadeAdministradora.No_Recebimento Is NULL")

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Totals the amount of a nota's resgates that are authorized or confirmed, carry a non-empty
    ''' receipt identification and have no No_Recebimento yet. Unlike
    ''' _consultarTransacaoBeBlueEmAndamentoSQL, it does not filter by program.
    ''' </summary>
    Friend Shared Function _obterRecebimentoCashbackbeblueEmAndamentoSeExistirSQL() As String
        Dim SQL As New StringBuilder

        ' SUM over no rows gives NULL, and IsNull turns it into 0, so the query always returns
        ' exactly one row. The value summed is Vl_ResgateFidelidadeAdministradora, even though the
        ' alias is VlTotalCompra.
        SQL.AppendLine("Select IsNull(Sum(Vl_ResgateFidelidadeAdministradora), 0) As VlTotalCompra")
        SQL.AppendLine("From   ResgateFidelidadeAdministradora")
        SQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Cd_TipoNF = @CdTipoNF")
        SQL.AppendLine("       And No_Nota = @NoNota")
        SQL.AppendLine("	   And Ds_IdentificacaoRecebimento Is Not NULL")
        SQL.AppendLine("	   And Not Ds_IdentificacaoRecebimento = ''")
        ' The same literal codes 3 and 5 as in _consultarTransacaoBeBlueEmAndamentoSQL, matching
        ' the AUTORIZADO and CONFIRMADO labels.
        SQL.AppendLine("       And ResgateFidelidadeAdministradora.No_Andamento In (3,5)")
        SQL.AppendLine("       And ResgateFidelidadeAdministradora.No_Recebimento Is NULL")

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Returns the resgate numbers of one nota, program and status. Nothing here limits the result
    ''' to one row, so a nota with several matching resgates returns one row for each.
    ''' </summary>
    Friend Shared Function _obterCdResgateFidelidadeAdministradoraDaNotaEmAndamentoSeExistirSQL() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("Select Cd_ResgateFidelidadeAdministradora")
        SQL.AppendLine("From   ResgateFidelidadeAdministradora")
        SQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Cd_ProgramaFidelidadeAdministradora = @CdProgramaFidelidadeAdministradora")
        SQL.AppendLine("	   And Cd_TipoNF =@CdTipoNF")
        SQL.AppendLine("	   And No_Nota =@NoNota")
        ' The status is matched exactly through @NoAndamento, so the caller chooses which stage
        ' counts as in progress. The empty line appended after this condition adds nothing to the
        ' query.
        SQL.AppendLine("	   And No_Andamento =@NoAndamento")
        SQL.AppendLine("")

        Return SQL.ToString()
    End Function

End Class
