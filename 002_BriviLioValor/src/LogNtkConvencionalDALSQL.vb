' Builds the T-SQL text for reading, inserting, updating and deleting rows of LogNtkConvencional,
' plus one batch that hands out the next number from SequenciadorGeral. Nothing here opens a
' connection or binds values, so callers must supply every @ parameter named in the returned text.
' The four select builders share one pattern: a fixed column list, then optional filters on
' Cd_PessoaUsuaria and No_LogNtkConvencional, where a zero argument drops its filter. The selects
' bind @CdPessoaUsuaria and @NoLogNtkConvencional. Insert, update and delete bind underscore names
' that mirror the columns, and update and delete select their row by the pair Cd_PessoaUsuaria
' plus No_LogNtkConvencional.
Imports System.Text

''' <summary>
''' Holds no fields and only Shared builders. Each call creates its own StringBuilder, so calls do
''' not share or affect any state. The returned strings are meant to be run by other code against
''' the database.
''' </summary>
Friend Class LogNtkConvencionalDALSQL
#Region "Select 'ConsultarSQL'"
    ''' <summary>
    ''' Returns a batch of four statements that both reads the current counter for this table and
    ''' advances it by one. The caller gets the value as the batch's only result set.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sbSQL As New StringBuilder
        ' Unlike the other builders, this batch takes no parameters; the attribute name is
        ' written into the text in both statements and must match in each.
        ' The read and the increment share one transaction, and the SELECT takes an update lock
        ' held until COMMIT, so a concurrent batch waits instead of reading the same value.
        sbSQL.AppendLine("BEGIN TRANSACTION")
        ' The value read is the one before the increment. For example, a stored 41 is returned to
        ' the caller and the row is left at 42, so the next run returns 42. If no row carries this
        ' attribute name, the SELECT yields no rows and the UPDATE changes nothing, so the counter
        ' is never created here.
        sbSQL.AppendLine("Select  SequenciadorGeral.No_Sequencial")
        sbSQL.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK)")
        sbSQL.AppendLine("WHERE   Nm_Atributo = 'No_LogNtkConvencional'")
        ' Placed after the SELECT on purpose. Moving it above the SELECT would make the batch
        ' return the already-incremented number and skip one value per call.
        sbSQL.AppendLine("UPDATE SequenciadorGeral ")
        sbSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sbSQL.AppendLine("WHERE  Nm_Atributo = 'No_LogNtkConvencional'")
        sbSQL.AppendLine("COMMIT TRANSACTION")
        Return sbSQL.ToString
    End Function
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoLogNtkConvencional As Integer = 0) As String
        Dim sbSQL As New StringBuilder
        sbSQL.AppendLine("SELECT ")
        sbSQL.AppendLine("       LogNtkConvencional.C000_Comando,")
        sbSQL.AppendLine("       LogNtkConvencional.C001_Identificacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C002_DocumentoFiscal,")
        sbSQL.AppendLine("       LogNtkConvencional.C003_ValorTotal,")
        sbSQL.AppendLine("       LogNtkConvencional.C004_TipoMoeda,")
        sbSQL.AppendLine("       LogNtkConvencional.C007_IdentificacaoCliente,")
        sbSQL.AppendLine("       LogNtkConvencional.C009_StatusTransacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C010_RedeAdquirente,")
        sbSQL.AppendLine("       LogNtkConvencional.C011_TipoTransacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C012_NSURedeAdquirente,")
        sbSQL.AppendLine("       LogNtkConvencional.C013_CodigoAutorizacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C017_TipoParcelamento,")
        sbSQL.AppendLine("       LogNtkConvencional.C018_NoParcelas,")
        sbSQL.AppendLine("       LogNtkConvencional.C022_DataComprovante,")
        sbSQL.AppendLine("       LogNtkConvencional.C023_HoraComprovante,")
        sbSQL.AppendLine("       LogNtkConvencional.C025_NSUOriginal,")
        sbSQL.AppendLine("       LogNtkConvencional.C026_DataTransacaoOriginal,")
        sbSQL.AppendLine("       LogNtkConvencional.C027_CodControlePayGo,")
        sbSQL.AppendLine("       LogNtkConvencional.C030_MensagemOperador,")
        sbSQL.AppendLine("       LogNtkConvencional.C040_NomeCartaoAdm,")
        sbSQL.AppendLine("       LogNtkConvencional.C706_CapacidadeAutomacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C707_ValorOriginal,")
        sbSQL.AppendLine("       LogNtkConvencional.C708_ValorTroco,")
        sbSQL.AppendLine("       LogNtkConvencional.C709_ValorDesconto,")
        sbSQL.AppendLine("       LogNtkConvencional.C716_NomeEmpresaAutomacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C717_DataHoraCupomFiscal,")
        sbSQL.AppendLine("       LogNtkConvencional.C718_NoTerminal,")
        sbSQL.AppendLine("       LogNtkConvencional.C719_CodEstabelecimento,")
        sbSQL.AppendLine("       LogNtkConvencional.C729_StatusConfirmacaoTransacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C730_Operacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C731_TipoCartao,")
        sbSQL.AppendLine("       LogNtkConvencional.C732_TipoFinanciamento,")
        sbSQL.AppendLine("       LogNtkConvencional.C733_VersaoInterface,")
        sbSQL.AppendLine("       LogNtkConvencional.C735_NomeAplicacaoAutomacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C736_VersaoAplicacaoAutomacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C737_TipoImpressaoViasComprovante,")
        sbSQL.AppendLine("       LogNtkConvencional.C738_RegistroCertificacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C739_CodRedeAdquirente,")
        sbSQL.AppendLine("       LogNtkConvencional.C740_NumCartao,")
        sbSQL.AppendLine("       LogNtkConvencional.C741_NomeCliente,")
        sbSQL.AppendLine("       LogNtkConvencional.C742_NomeCartao,")
        sbSQL.AppendLine("       LogNtkConvencional.C743_ValorDevido,")
        sbSQL.AppendLine("       LogNtkConvencional.C744_ValorReajustado,")
        sbSQL.AppendLine("       LogNtkConvencional.C999_RegistroFinalizador,")
        sbSQL.AppendLine("       LogNtkConvencional.Cd_PessoaUsuaria,")
        sbSQL.AppendLine("       LogNtkConvencional.Ic_Sincronizado,")
        sbSQL.AppendLine("       LogNtkConvencional.No_BDFezAtualizacao,")
        sbSQL.AppendLine("       LogNtkConvencional.No_LogNtkConvencional,")
        sbSQL.AppendLine("       LogNtkConvencional.No_TransacaoTEF,")
        ' BINARY_CHECKSUM(*) hashes every column of the row into one integer, returned as
        ' No_CheckSum. A different value shows the row changed. An equal value does not prove it
        ' is unchanged, because two different rows can hash alike.
        sbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sbSQL.AppendLine("FROM   LogNtkConvencional")
        ' Tracks whether WHERE has been written yet. The first active filter opens the clause and
        ' any later one is joined with And, so the text stays valid whichever subset of filters is
        ' present.
        Dim psClausulaWhereOccorreu As Boolean
        ' Comparing an Integer with Nothing compares it with 0. A user code of 0 can therefore
        ' never be filtered on; it is treated as absent.
        If CdPessoaUsuaria <> Nothing Then
            If Not psClausulaWhereOccorreu Then
                sbSQL.AppendLine("WHERE    ")
                psClausulaWhereOccorreu = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            ' The keyword and the condition go on separate lines. SQL treats the line break as
            ' ordinary whitespace, so "WHERE" followed by this line reads as one clause.
            sbSQL.AppendLine("LogNtkConvencional.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' Same test for the log number. Worked example: CdPessoaUsuaria = 7 and
        ' NoLogNtkConvencional = 3 produce "WHERE", the user condition, "And", then this
        ' condition. With CdPessoaUsuaria = 0 and NoLogNtkConvencional = 3, only "WHERE" and this
        ' condition are written.
        If NoLogNtkConvencional <> Nothing Then
            If Not psClausulaWhereOccorreu Then
                sbSQL.AppendLine("WHERE    ")
                psClausulaWhereOccorreu = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            sbSQL.AppendLine("LogNtkConvencional.No_LogNtkConvencional=@NoLogNtkConvencional")
        End If
        ' With both arguments at 0, the text ends at the FROM line and matches all rows.
        Return sbSQL.ToString
    End Function
    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, including the checksum column and the
    ''' zero-means-absent filters. Here both arguments are required. They are declared ByRef, but
    ''' this method only reads them and never assigns them.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkConvencional As Integer) As String
        Dim sbSQL As New StringBuilder
        sbSQL.AppendLine("SELECT ")
        sbSQL.AppendLine("       LogNtkConvencional.C000_Comando,")
        sbSQL.AppendLine("       LogNtkConvencional.C001_Identificacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C002_DocumentoFiscal,")
        sbSQL.AppendLine("       LogNtkConvencional.C003_ValorTotal,")
        sbSQL.AppendLine("       LogNtkConvencional.C004_TipoMoeda,")
        sbSQL.AppendLine("       LogNtkConvencional.C007_IdentificacaoCliente,")
        sbSQL.AppendLine("       LogNtkConvencional.C009_StatusTransacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C010_RedeAdquirente,")
        sbSQL.AppendLine("       LogNtkConvencional.C011_TipoTransacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C012_NSURedeAdquirente,")
        sbSQL.AppendLine("       LogNtkConvencional.C013_CodigoAutorizacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C017_TipoParcelamento,")
        sbSQL.AppendLine("       LogNtkConvencional.C018_NoParcelas,")
        sbSQL.AppendLine("       LogNtkConvencional.C022_DataComprovante,")
        sbSQL.AppendLine("       LogNtkConvencional.C023_HoraComprovante,")
        sbSQL.AppendLine("       LogNtkConvencional.C025_NSUOriginal,")
        sbSQL.AppendLine("       LogNtkConvencional.C026_DataTransacaoOriginal,")
        sbSQL.AppendLine("       LogNtkConvencional.C027_CodControlePayGo,")
        sbSQL.AppendLine("       LogNtkConvencional.C030_MensagemOperador,")
        sbSQL.AppendLine("       LogNtkConvencional.C040_NomeCartaoAdm,")
        sbSQL.AppendLine("       LogNtkConvencional.C706_CapacidadeAutomacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C707_ValorOriginal,")
        sbSQL.AppendLine("       LogNtkConvencional.C708_ValorTroco,")
        sbSQL.AppendLine("       LogNtkConvencional.C709_ValorDesconto,")
        sbSQL.AppendLine("       LogNtkConvencional.C716_NomeEmpresaAutomacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C717_DataHoraCupomFiscal,")
        sbSQL.AppendLine("       LogNtkConvencional.C718_NoTerminal,")
        sbSQL.AppendLine("       LogNtkConvencional.C719_CodEstabelecimento,")
        sbSQL.AppendLine("       LogNtkConvencional.C729_StatusConfirmacaoTransacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C730_Operacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C731_TipoCartao,")
        sbSQL.AppendLine("       LogNtkConvencional.C732_TipoFinanciamento,")
        sbSQL.AppendLine("       LogNtkConvencional.C733_VersaoInterface,")
        sbSQL.AppendLine("       LogNtkConvencional.C735_NomeAplicacaoAutomacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C736_VersaoAplicacaoAutomacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C737_TipoImpressaoViasComprovante,")
        sbSQL.AppendLine("       LogNtkConvencional.C738_RegistroCertificacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C739_CodRedeAdquirente,")
        sbSQL.AppendLine("       LogNtkConvencional.C740_NumCartao,")
        sbSQL.AppendLine("       LogNtkConvencional.C741_NomeCliente,")
        sbSQL.AppendLine("       LogNtkConvencional.C742_NomeCartao,")
        sbSQL.AppendLine("       LogNtkConvencional.C743_ValorDevido,")
        sbSQL.AppendLine("       LogNtkConvencional.C744_ValorReajustado,")
        sbSQL.AppendLine("       LogNtkConvencional.C999_RegistroFinalizador,")
        sbSQL.AppendLine("       LogNtkConvencional.Cd_PessoaUsuaria,")
        sbSQL.AppendLine("       LogNtkConvencional.Ic_Sincronizado,")
        sbSQL.AppendLine("       LogNtkConvencional.No_BDFezAtualizacao,")
        sbSQL.AppendLine("       LogNtkConvencional.No_LogNtkConvencional,")
        sbSQL.AppendLine("       LogNtkConvencional.No_TransacaoTEF,")
        sbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sbSQL.AppendLine("FROM   LogNtkConvencional")
        Dim psClausulaWhereOccorreu As Boolean
        ' As in the other builders, 0 suppresses this filter. A caller that wants one specific row
        ' must pass nonzero values for both keys.
        If CdPessoaUsuaria <> Nothing Then
            If Not psClausulaWhereOccorreu Then
                sbSQL.AppendLine("WHERE    ")
                psClausulaWhereOccorreu = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            sbSQL.AppendLine("LogNtkConvencional.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoLogNtkConvencional <> Nothing Then
            If Not psClausulaWhereOccorreu Then
                sbSQL.AppendLine("WHERE    ")
                psClausulaWhereOccorreu = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            sbSQL.AppendLine("LogNtkConvencional.No_LogNtkConvencional=@NoLogNtkConvencional")
        End If
        Return sbSQL.ToString
    End Function
    ''' <summary>
    ''' Same column list and filters as the other full selects but without No_CheckSum. The rows
    ''' carry only the table's own columns, which is enough for a caller that just tests whether
    ''' matching rows come back. Its ByRef arguments are only read.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkConvencional As Integer) As String
        Dim sbSQL As New StringBuilder
        sbSQL.AppendLine("SELECT ")
        sbSQL.AppendLine("       LogNtkConvencional.C000_Comando,")
        sbSQL.AppendLine("       LogNtkConvencional.C001_Identificacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C002_DocumentoFiscal,")
        sbSQL.AppendLine("       LogNtkConvencional.C003_ValorTotal,")
        sbSQL.AppendLine("       LogNtkConvencional.C004_TipoMoeda,")
        sbSQL.AppendLine("       LogNtkConvencional.C007_IdentificacaoCliente,")
        sbSQL.AppendLine("       LogNtkConvencional.C009_StatusTransacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C010_RedeAdquirente,")
        sbSQL.AppendLine("       LogNtkConvencional.C011_TipoTransacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C012_NSURedeAdquirente,")
        sbSQL.AppendLine("       LogNtkConvencional.C013_CodigoAutorizacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C017_TipoParcelamento,")
        sbSQL.AppendLine("       LogNtkConvencional.C018_NoParcelas,")
        sbSQL.AppendLine("       LogNtkConvencional.C022_DataComprovante,")
        sbSQL.AppendLine("       LogNtkConvencional.C023_HoraComprovante,")
        sbSQL.AppendLine("       LogNtkConvencional.C025_NSUOriginal,")
        sbSQL.AppendLine("       LogNtkConvencional.C026_DataTransacaoOriginal,")
        sbSQL.AppendLine("       LogNtkConvencional.C027_CodControlePayGo,")
        sbSQL.AppendLine("       LogNtkConvencional.C030_MensagemOperador,")
        sbSQL.AppendLine("       LogNtkConvencional.C040_NomeCartaoAdm,")
        sbSQL.AppendLine("       LogNtkConvencional.C706_CapacidadeAutomacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C707_ValorOriginal,")
        sbSQL.AppendLine("       LogNtkConvencional.C708_ValorTroco,")
        sbSQL.AppendLine("       LogNtkConvencional.C709_ValorDesconto,")
        sbSQL.AppendLine("       LogNtkConvencional.C716_NomeEmpresaAutomacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C717_DataHoraCupomFiscal,")
        sbSQL.AppendLine("       LogNtkConvencional.C718_NoTerminal,")
        sbSQL.AppendLine("       LogNtkConvencional.C719_CodEstabelecimento,")
        sbSQL.AppendLine("       LogNtkConvencional.C729_StatusConfirmacaoTransacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C730_Operacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C731_TipoCartao,")
        sbSQL.AppendLine("       LogNtkConvencional.C732_TipoFinanciamento,")
        sbSQL.AppendLine("       LogNtkConvencional.C733_VersaoInterface,")
        sbSQL.AppendLine("       LogNtkConvencional.C735_NomeAplicacaoAutomacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C736_VersaoAplicacaoAutomacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C737_TipoImpressaoViasComprovante,")
        sbSQL.AppendLine("       LogNtkConvencional.C738_RegistroCertificacao,")
        sbSQL.AppendLine("       LogNtkConvencional.C739_CodRedeAdquirente,")
        sbSQL.AppendLine("       LogNtkConvencional.C740_NumCartao,")
        sbSQL.AppendLine("       LogNtkConvencional.C741_NomeCliente,")
        sbSQL.AppendLine("       LogNtkConvencional.C742_NomeCartao,")
        sbSQL.AppendLine("       LogNtkConvencional.C743_ValorDevido,")
        sbSQL.AppendLine("       LogNtkConvencional.C744_ValorReajustado,")
        sbSQL.AppendLine("       LogNtkConvencional.C999_RegistroFinalizador,")
        sbSQL.AppendLine("       LogNtkConvencional.Cd_PessoaUsuaria,")
        sbSQL.AppendLine("       LogNtkConvencional.Ic_Sincronizado,")
        sbSQL.AppendLine("       LogNtkConvencional.No_BDFezAtualizacao,")
        sbSQL.AppendLine("       LogNtkConvencional.No_LogNtkConvencional,")
        ' Now the last item in the list, so it carries no trailing comma. Appending another column
        ' after it needs a comma added here first, or the statement will not parse.
        sbSQL.AppendLine("       LogNtkConvencional.No_TransacaoTEF")
        sbSQL.AppendLine("FROM   LogNtkConvencional")
        Dim psClausulaWhereOccorreu As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not psClausulaWhereOccorreu Then
                sbSQL.AppendLine("WHERE    ")
                psClausulaWhereOccorreu = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            sbSQL.AppendLine("LogNtkConvencional.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoLogNtkConvencional <> Nothing Then
            If Not psClausulaWhereOccorreu Then
                sbSQL.AppendLine("WHERE    ")
                psClausulaWhereOccorreu = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            sbSQL.AppendLine("LogNtkConvencional.No_LogNtkConvencional=@NoLogNtkConvencional")
        End If
        Return sbSQL.ToString
    End Function
    ''' <summary>
    ''' Returns only No_CheckSum for the matching rows, using the same BINARY_CHECKSUM(*) expression
    ''' as the full selects. A value obtained here can therefore be compared with one read earlier
    ''' through _consultarSQLSelect or _obterSQLSelect for the same row, without fetching every
    ''' column again. Zero arguments drop their filters here too, so with both at 0 the result holds
    ''' one checksum per row of the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkConvencional As Integer) As String
        Dim sbSQL As New StringBuilder
        sbSQL.AppendLine("SELECT ")
        sbSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sbSQL.AppendLine("FROM   LogNtkConvencional")
        Dim psClausulaWhereOccorreu As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not psClausulaWhereOccorreu Then
                sbSQL.AppendLine("WHERE    ")
                psClausulaWhereOccorreu = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            sbSQL.AppendLine("LogNtkConvencional.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoLogNtkConvencional <> Nothing Then
            If Not psClausulaWhereOccorreu Then
                sbSQL.AppendLine("WHERE    ")
                psClausulaWhereOccorreu = True
            Else
                sbSQL.AppendLine("         And ")
            End If
            sbSQL.AppendLine("LogNtkConvencional.No_LogNtkConvencional=@NoLogNtkConvencional")
        End If
        Return sbSQL.ToString
    End Function
#End Region
#Region "Insert 'ConsultarSQL'"
    ''' <summary>
    ''' Builds a parameterised INSERT that writes all 49 listed columns, and each value comes from a
    ''' parameter named like its column with an @ prefix. The caller must bind every one of the 49
    ''' names, including the key columns, or the command fails when run.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sbSQL As New StringBuilder
        sbSQL.AppendLine("INSERT INTO LogNtkConvencional")
        sbSQL.AppendLine("           (C000_Comando")
        sbSQL.AppendLine("           ,C001_Identificacao")
        sbSQL.AppendLine("           ,C002_DocumentoFiscal")
        sbSQL.AppendLine("           ,C003_ValorTotal")
        sbSQL.AppendLine("           ,C004_TipoMoeda")
        sbSQL.AppendLine("           ,C007_IdentificacaoCliente")
        sbSQL.AppendLine("           ,C009_StatusTransacao")
        sbSQL.AppendLine("           ,C010_RedeAdquirente")
        sbSQL.AppendLine("           ,C011_TipoTransacao")
        sbSQL.AppendLine("           ,C012_NSURedeAdquirente")
        sbSQL.AppendLine("           ,C013_CodigoAutorizacao")
        sbSQL.AppendLine("           ,C017_TipoParcelamento")
        sbSQL.AppendLine("           ,C018_NoParcelas")
        sbSQL.AppendLine("           ,C022_DataComprovante")
        sbSQL.AppendLine("           ,C023_HoraComprovante")
        sbSQL.AppendLine("           ,C025_NSUOriginal")
        sbSQL.AppendLine("           ,C026_DataTransacaoOriginal")
        sbSQL.AppendLine("           ,C027_CodControlePayGo")
        sbSQL.AppendLine("           ,C030_MensagemOperador")
        sbSQL.AppendLine("           ,C040_NomeCartaoAdm")
        sbSQL.AppendLine("           ,C706_CapacidadeAutomacao")
        sbSQL.AppendLine("           ,C707_ValorOriginal")
        sbSQL.AppendLine("           ,C708_ValorTroco")
        sbSQL.AppendLine("           ,C709_ValorDesconto")
        sbSQL.AppendLine("           ,C716_NomeEmpresaAutomacao")
        sbSQL.AppendLine("           ,C717_DataHoraCupomFiscal")
        sbSQL.AppendLine("           ,C718_NoTerminal")
        sbSQL.AppendLine("           ,C719_CodEstabelecimento")
        sbSQL.AppendLine("           ,C729_StatusConfirmacaoTransacao")
        sbSQL.AppendLine("           ,C730_Operacao")
        sbSQL.AppendLine("           ,C731_TipoCartao")
        sbSQL.AppendLine("           ,C732_TipoFinanciamento")
        sbSQL.AppendLine("           ,C733_VersaoInterface")
        sbSQL.AppendLine("           ,C735_NomeAplicacaoAutomacao")
        sbSQL.AppendLine("           ,C736_VersaoAplicacaoAutomacao")
        sbSQL.AppendLine("           ,C737_TipoImpressaoViasComprovante")
        sbSQL.AppendLine("           ,C738_RegistroCertificacao")
        sbSQL.AppendLine("           ,C739_CodRedeAdquirente")
        sbSQL.AppendLine("           ,C740_NumCartao")
        sbSQL.AppendLine("           ,C741_NomeCliente")
        sbSQL.AppendLine("           ,C742_NomeCartao")
        sbSQL.AppendLine("           ,C743_ValorDevido")
        sbSQL.AppendLine("           ,C744_ValorReajustado")
        sbSQL.AppendLine("           ,C999_RegistroFinalizador")
        sbSQL.AppendLine("           ,Cd_PessoaUsuaria")
        sbSQL.AppendLine("           ,Ic_Sincronizado")
        sbSQL.AppendLine("           ,No_BDFezAtualizacao")
        ' The log number is supplied by the caller, not generated by the statement. The sequence
        ' batch at the top of this class is the builder here that yields such a number. Inserting
        ' a pair of keys that already exists in the table will be rejected only if the database
        ' enforces a key on them.
        sbSQL.AppendLine("           ,No_LogNtkConvencional")
        sbSQL.AppendLine("           ,No_TransacaoTEF)")
        ' Values are matched to columns by position, not by name. Adding, removing or reordering a
        ' column above must be repeated at the same place below, or values land in the wrong
        ' columns.
        sbSQL.AppendLine("VALUES")
        sbSQL.AppendLine("           (@C000_Comando")
        sbSQL.AppendLine("           ,@C001_Identificacao")
        sbSQL.AppendLine("           ,@C002_DocumentoFiscal")
        sbSQL.AppendLine("           ,@C003_ValorTotal")
        sbSQL.AppendLine("           ,@C004_TipoMoeda")
        sbSQL.AppendLine("           ,@C007_IdentificacaoCliente")
        sbSQL.AppendLine("           ,@C009_StatusTransacao")
        sbSQL.AppendLine("           ,@C010_RedeAdquirente")
        sbSQL.AppendLine("           ,@C011_TipoTransacao")
        sbSQL.AppendLine("           ,@C012_NSURedeAdquirente")
        sbSQL.AppendLine("           ,@C013_CodigoAutorizacao")
        sbSQL.AppendLine("           ,@C017_TipoParcelamento")
        sbSQL.AppendLine("           ,@C018_NoParcelas")
        sbSQL.AppendLine("           ,@C022_DataComprovante")
        sbSQL.AppendLine("           ,@C023_HoraComprovante")
        sbSQL.AppendLine("           ,@C025_NSUOriginal")
        sbSQL.AppendLine("           ,@C026_DataTransacaoOriginal")
        sbSQL.AppendLine("           ,@C027_CodControlePayGo")
        sbSQL.AppendLine("           ,@C030_MensagemOperador")
        sbSQL.AppendLine("           ,@C040_NomeCartaoAdm")
        sbSQL.AppendLine("           ,@C706_CapacidadeAutomacao")
        sbSQL.AppendLine("           ,@C707_ValorOriginal")
        sbSQL.AppendLine("           ,@C708_ValorTroco")
        sbSQL.AppendLine("           ,@C709_ValorDesconto")
        sbSQL.AppendLine("           ,@C716_NomeEmpresaAutomacao")
        sbSQL.AppendLine("           ,@C717_DataHoraCupomFiscal")
        sbSQL.AppendLine("           ,@C718_NoTerminal")
        sbSQL.AppendLine("           ,@C719_CodEstabelecimento")
        sbSQL.AppendLine("           ,@C729_StatusConfirmacaoTransacao")
        sbSQL.AppendLine("           ,@C730_Operacao")
        sbSQL.AppendLine("           ,@C731_TipoCartao")
        sbSQL.AppendLine("           ,@C732_TipoFinanciamento")
        sbSQL.AppendLine("           ,@C733_VersaoInterface")
        sbSQL.AppendLine("           ,@C735_NomeAplicacaoAutomacao")
        sbSQL.AppendLine("           ,@C736_VersaoAplicacaoAutomacao")
        sbSQL.AppendLine("           ,@C737_TipoImpressaoViasComprovante")
        sbSQL.AppendLine("           ,@C738_RegistroCertificacao")
        sbSQL.AppendLine("           ,@C739_CodRedeAdquirente")
        sbSQL.AppendLine("           ,@C740_NumCartao")
        sbSQL.AppendLine("           ,@C741_NomeCliente")
        sbSQL.AppendLine("           ,@C742_NomeCartao")
        sbSQL.AppendLine("           ,@C743_ValorDevido")
        sbSQL.AppendLine("           ,@C744_ValorReajustado")
        sbSQL.AppendLine("           ,@C999_RegistroFinalizador")
        sbSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        sbSQL.AppendLine("           ,@Ic_Sincronizado")
        sbSQL.AppendLine("           ,@No_BDFezAtualizacao")
        sbSQL.AppendLine("           ,@No_LogNtkConvencional")
        sbSQL.AppendLine("           ,@No_TransacaoTEF)")
        Return sbSQL.ToString
    End Function
#End Region
#Region "Update 'ConsultarSQL'"
    ''' <summary>
    ''' Overwrites all 47 non-key columns of one row with parameter values, so a caller that wants
    ''' to change a single field must still bind the current values of the rest. Cd_PessoaUsuaria
    ''' and No_LogNtkConvencional are not set; they only choose the row, which means this statement
    ''' cannot change a row's keys.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sbSQL As New StringBuilder
        sbSQL.AppendLine("Update LogNtkConvencional")
        sbSQL.AppendLine("SET    C000_Comando = @C000_Comando")
        sbSQL.AppendLine("      ,C001_Identificacao = @C001_Identificacao")
        sbSQL.AppendLine("      ,C002_DocumentoFiscal = @C002_DocumentoFiscal")
        sbSQL.AppendLine("      ,C003_ValorTotal = @C003_ValorTotal")
        sbSQL.AppendLine("      ,C004_TipoMoeda = @C004_TipoMoeda")
        sbSQL.AppendLine("      ,C007_IdentificacaoCliente = @C007_IdentificacaoCliente")
        sbSQL.AppendLine("      ,C009_StatusTransacao = @C009_StatusTransacao")
        sbSQL.AppendLine("      ,C010_RedeAdquirente = @C010_RedeAdquirente")
        sbSQL.AppendLine("      ,C011_TipoTransacao = @C011_TipoTransacao")
        sbSQL.AppendLine("      ,C012_NSURedeAdquirente = @C012_NSURedeAdquirente")
        sbSQL.AppendLine("      ,C013_CodigoAutorizacao = @C013_CodigoAutorizacao")
        sbSQL.AppendLine("      ,C017_TipoParcelamento = @C017_TipoParcelamento")
        sbSQL.AppendLine("      ,C018_NoParcelas = @C018_NoParcelas")
        sbSQL.AppendLine("      ,C022_DataComprovante = @C022_DataComprovante")
        sbSQL.AppendLine("      ,C023_HoraComprovante = @C023_HoraComprovante")
        sbSQL.AppendLine("      ,C025_NSUOriginal = @C025_NSUOriginal")
        sbSQL.AppendLine("      ,C026_DataTransacaoOriginal = @C026_DataTransacaoOriginal")
        sbSQL.AppendLine("      ,C027_CodControlePayGo = @C027_CodControlePayGo")
        sbSQL.AppendLine("      ,C030_MensagemOperador = @C030_MensagemOperador")
        sbSQL.AppendLine("      ,C040_NomeCartaoAdm = @C040_NomeCartaoAdm")
        sbSQL.AppendLine("      ,C706_CapacidadeAutomacao = @C706_CapacidadeAutomacao")
        sbSQL.AppendLine("      ,C707_ValorOriginal = @C707_ValorOriginal")
        sbSQL.AppendLine("      ,C708_ValorTroco = @C708_ValorTroco")
        sbSQL.AppendLine("      ,C709_ValorDesconto = @C709_ValorDesconto")
        sbSQL.AppendLine("      ,C716_NomeEmpresaAutomacao = @C716_NomeEmpresaAutomacao")
        sbSQL.AppendLine("      ,C717_DataHoraCupomFiscal = @C717_DataHoraCupomFiscal")
        sbSQL.AppendLine("      ,C718_NoTerminal = @C718_NoTerminal")
        sbSQL.AppendLine("      ,C719_CodEstabelecimento = @C719_CodEstabelecimento")
        sbSQL.AppendLine("      ,C729_StatusConfirmacaoTransacao = @C729_StatusConfirmacaoTransacao")
        sbSQL.AppendLine("      ,C730_Operacao = @C730_Operacao")
        sbSQL.AppendLine("      ,C731_TipoCartao = @C731_TipoCartao")
        sbSQL.AppendLine("      ,C732_TipoFinanciamento = @C732_TipoFinanciamento")
        sbSQL.AppendLine("      ,C733_VersaoInterface = @C733_VersaoInterface")
        sbSQL.AppendLine("      ,C735_NomeAplicacaoAutomacao = @C735_NomeAplicacaoAutomacao")
        sbSQL.AppendLine("      ,C736_VersaoAplicacaoAutomacao = @C736_VersaoAplicacaoAutomacao")
        sbSQL.AppendLine("      ,C737_TipoImpressaoViasComprovante = @C737_TipoImpressaoViasComprovante")
        sbSQL.AppendLine("      ,C738_RegistroCertificacao = @C738_RegistroCertificacao")
        sbSQL.AppendLine("      ,C739_CodRedeAdquirente = @C739_CodRedeAdquirente")
        sbSQL.AppendLine("      ,C740_NumCartao = @C740_NumCartao")
        sbSQL.AppendLine("      ,C741_NomeCliente = @C741_NomeCliente")
        sbSQL.AppendLine("      ,C742_NomeCartao = @C742_NomeCartao")
        sbSQL.AppendLine("      ,C743_ValorDevido = @C743_ValorDevido")
        sbSQL.AppendLine("      ,C744_ValorReajustado = @C744_ValorReajustado")
        sbSQL.AppendLine("      ,C999_RegistroFinalizador = @C999_RegistroFinalizador")
        ' Ic_Sincronizado and No_BDFezAtualizacao are rewritten like every other column, so
        ' whatever the caller binds here replaces the stored values.
        sbSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sbSQL.AppendLine("      ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
        sbSQL.AppendLine("      ,No_TransacaoTEF = @No_TransacaoTEF")
        ' Uses @Cd_PessoaUsuaria and @No_LogNtkConvencional, the same names the insert uses, not
        ' the select builders' @CdPessoaUsuaria and @NoLogNtkConvencional. If no row matches the
        ' pair, SQL Server updates zero rows and raises no error, so a caller must check the
        ' affected-row count to detect a missing row.
        sbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sbSQL.AppendLine("       And No_LogNtkConvencional = @No_LogNtkConvencional")
        Return sbSQL.ToString
    End Function
#End Region
#Region "Delete 'ConsultarSQL'"
    Friend Shared Function _consultarSQLDelete() As String
        Dim sbSQL As New StringBuilder
        sbSQL.AppendLine("DELETE ")
        sbSQL.AppendLine("FROM   LogNtkConvencional")
        sbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sbSQL.AppendLine("       And No_LogNtkConvencional = @No_LogNtkConvencional")
        Return sbSQL.ToString
    End Function
#End Region
End Class
