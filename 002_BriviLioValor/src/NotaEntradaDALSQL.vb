Friend Class NotaEntradaDALSQL

    ''' <summary>
    ''' Returns a batch that both reads and advances the 'No_Entrada' counter. Each execution
    ''' therefore uses up one value, even when the caller discards the result.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sSQL As New System.Text.StringBuilder


        ' The caller receives the value as it stands before the UPDATE below. That value has
        ' Parametro.No_BD appended as digits and is read back as an integer. For example,
        ' sequencer 57 and No_BD 3 give '57' + '3' = 573. The join with Parametro has no
        ' condition, so each Parametro row returns its own line. A joined text longer than the
        ' integer range makes the conversion fail.
        ' Both statements run in one transaction and the SELECT holds an update lock on the
        ' counter row, so another session waits until the increment is committed.
        sSQL.AppendLine("BEGIN TRANSACTION")
        sSQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        sSQL.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
        sSQL.AppendLine("WHERE  Nm_Atributo = 'No_Entrada'")

        ' This runs after the SELECT inside the same transaction, so the following execution reads
        ' 58 and, with No_BD still 3, returns 583.
        sSQL.AppendLine("UPDATE SequenciadorGeral ")
        sSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sSQL.AppendLine("WHERE  Nm_Atributo = 'No_Entrada'")
        sSQL.AppendLine("COMMIT TRANSACTION")

        Return sSQL.ToString


    End Function

    ''' <summary>
    ''' Proposes the next note number for one user and note type: one more than the highest No_Nota
    ''' across both NotaSaida and NotaEntrada, so a number already used in either table is not
    ''' offered. Nothing is reserved; the value changes only once a note with that number is saved.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificadorNotaSaida() As String

        Dim sSQL As New System.Text.StringBuilder

        ' OBJECT_ID resolves the name to this session's own temporary table. Dropping first lets
        ' the batch run again on a connection that still holds #NoNota from an earlier call.
        sSQL.AppendLine("If Object_Id('tempdb..#NoNota') Is Not Null")
        sSQL.AppendLine("DROP TABLE #NoNota")
        sSQL.AppendLine("")
        ' IsNull maps an empty match to 0, so a user and type with no notes yet start at 1. SELECT
        ' INTO creates #NoNota with this first candidate row.
        sSQL.AppendLine("SELECT IsNull(MAX(No_Nota),0) + 1 As ProximoNo_Nota")
        sSQL.AppendLine("INTO   #NoNota")
        sSQL.AppendLine("FROM   NotaSaida")
        sSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sSQL.AppendLine("       And Cd_TipoNF = @CdTipoNF")
        sSQL.AppendLine("")
        ' The second candidate comes from the entry table with the same two parameters. With a
        ' highest exit number of 40 and a highest entry number of 55, #NoNota now holds 41 and 56.
        sSQL.AppendLine("INSERT INTO #NoNota")
        sSQL.AppendLine("SELECT IsNull(MAX(No_Nota),0) + 1 As ProximoNo_Nota")
        sSQL.AppendLine("FROM   NotaEntrada")
        sSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sSQL.AppendLine("       And Cd_TipoNF = @CdTipoNF")
        sSQL.AppendLine("")
        ' Only this statement returns a result set: one row with the larger candidate, 56 in the
        ' example above. #NoNota stays in the session until the next run drops it.
        sSQL.AppendLine("SELECT Max(ProximoNo_Nota) As ProximoNo_Nota")
        sSQL.AppendLine("FROM   #NoNota")
        sSQL.AppendLine("")

        Return sSQL.ToString


    End Function

    ''' <summary>
    ''' Builds the note search for any mix of filters. Each argument left at its default (0, empty
    ''' string or Nothing) adds no condition, so with every argument at its default the query
    ''' returns every note. The caller must add an @ parameter for each filter that was appended,
    ''' under the names used below; these are written without the underscore that the insert and
    ''' update parameters use.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdFornecedor As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Integer = 0, _
                                               Optional ByVal DsChaveNfe As String = "", Optional ByVal DtEmissaoInicial As Date = Nothing, Optional DtEmissaoFinal As Date = Nothing, _
                                               Optional ByVal DtEntregaInicial As Date = Nothing, Optional DtEntregaFinal As Date = Nothing, Optional ByVal DtSaidaInicial As Date = Nothing, _
                                               Optional ByVal DtSaidaFinal As Date = Nothing, Optional ByVal NoDespesa As Integer = 0, Optional ByVal NoEntrada As Integer = 0, _
                                               Optional NoNota As Integer = 0, Optional NoTipoEntrada As Integer = Nothing, Optional ByVal NmFornecedor As String = "", Optional ByVal CdTransportador As Integer = 0, Optional ByVal CdCgcCpf As String = "") As String

        Dim sSQL As New System.Text.StringBuilder

        ' The column list, the Ds_Operacao expression and the two joins are repeated in
        ' _obterSQLSelect. Both methods return rows of the same shape only while the two copies
        ' stay identical.
        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       NotaEntrada.Cd_Cfop,")
        sSQL.AppendLine("       NotaEntrada.Cd_ForFrete,")
        sSQL.AppendLine("       NotaEntrada.Cd_Fornecedor,")
        sSQL.AppendLine("       NotaEntrada.Cd_Operacao,")
        ' Ds_Operacao labels the note by the operation code of one of its items, picked by TOP 1
        ' with no ORDER BY, so a note whose items carry different codes may show any of their
        ' labels. A note with no items yields NULL, which matches no WHEN; codes not listed also
        ' fall to the ELSE, and both cases give an empty string.
        sSQL.AppendLine("       Case (Select Top 1 Cd_Operacao")
        sSQL.AppendLine("             From ItemNotaEntrada")
        sSQL.AppendLine("             Where ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("                   And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada)")
        sSQL.AppendLine("              When 0 Then 'OPERAÇÃO ENTRADA INDEFINIDA'")
        sSQL.AppendLine("              When 10 Then 'ENTRADA COMPRA PARA COMERCIALIZAÇÃO'")
        sSQL.AppendLine("              When 12 Then 'TRANSFERENCIA ENTRE FILIAL'")
        sSQL.AppendLine("              When 20 Then 'ENTRADA BONIFICAÇÃO DOAÇÃO BRINDE'")
        sSQL.AppendLine("              When 21 Then 'REMESSA BEM POR COMODATO'")
        sSQL.AppendLine("              When 32 Then 'ENTRADA MERCADORIA PARA DEMONSTRAÇÃO'")
        sSQL.AppendLine("              When 40 Then 'ENTRADA COMPRA PARA CONSUMO'")
        sSQL.AppendLine("              When 41 Then 'ENTRADA COMPRA ATIVO IMOBILIZADO'")
        sSQL.AppendLine("              When 50 Then 'ENTRADA TROCAS EMEMISSÃO NF DEVOLUCAO ANTERIOR'")
        sSQL.AppendLine("              When 90 Then 'ENTRADA MATERIAL PARA PROMOÇÃO VENDA'")
        sSQL.AppendLine("              When 93 Then 'ENTRADA RETORNO REMESSA CONSERTO'")
        sSQL.AppendLine("              When 96 Then 'RESTITUIÇÃO DE ICMS ST ASPECTO QUANTITATIVO'")
        sSQL.AppendLine("              When 97 Then 'COMPLEMENTO DE ICMS ST ASPECTO QUANTITATIVO'")
        sSQL.AppendLine("              When 98 Then 'DEVOLUÇÃO DE VENDA'")
        sSQL.AppendLine("       Else '' End As Ds_Operacao,")
        sSQL.AppendLine("       NotaEntrada.Cd_PessoaUsuaria,")
        sSQL.AppendLine("       NotaEntrada.Cd_TipoNF,")
        sSQL.AppendLine("       NotaEntrada.Cd_Veiculo1,")
        sSQL.AppendLine("       NotaEntrada.Cd_Veiculo2,")
        sSQL.AppendLine("       NotaEntrada.Ds_ChaveNfe,")
        sSQL.AppendLine("       NotaEntrada.Ds_Serie,")
        sSQL.AppendLine("       NotaEntrada.Dt_Emissao,")
        sSQL.AppendLine("       NotaEntrada.Dt_Entrega,")
        sSQL.AppendLine("       NotaEntrada.Dt_Saida,")
        sSQL.AppendLine("       NotaEntrada.Ic_Concluido,")
        sSQL.AppendLine("       NotaEntrada.Ic_NotaAvulsa,")
        sSQL.AppendLine("       NotaEntrada.Ic_Sincronizado,")
        sSQL.AppendLine("       NotaEntrada.No_ConhFrete,")
        sSQL.AppendLine("       NotaEntrada.No_Despesa,")
        sSQL.AppendLine("       NotaEntrada.No_Entrada,")
        sSQL.AppendLine("       NotaEntrada.No_Nota,")
        sSQL.AppendLine("       NotaEntrada.No_TipoEntrada,")
        sSQL.AppendLine("       NotaEntrada.No_TipoFrete,")
        sSQL.AppendLine("       NotaEntrada.Vl_AcrescimoGeral,")
        sSQL.AppendLine("       NotaEntrada.Vl_BasCalIcms,")
        sSQL.AppendLine("       NotaEntrada.Vl_BasCalIcmsST,")
        sSQL.AppendLine("       NotaEntrada.Vl_BCCofins,")
        sSQL.AppendLine("       NotaEntrada.Vl_BCPis,")
        sSQL.AppendLine("       NotaEntrada.Vl_DescontoGeral,")
        sSQL.AppendLine("       NotaEntrada.Vl_Frete,")
        sSQL.AppendLine("       NotaEntrada.Vl_FreteCTRC,")
        sSQL.AppendLine("       NotaEntrada.Vl_Icms,")
        sSQL.AppendLine("       NotaEntrada.Vl_IcmsST,")
        sSQL.AppendLine("       NotaEntrada.Vl_IPI,")
        sSQL.AppendLine("       NotaEntrada.Vl_OutrasDespesas,")
        sSQL.AppendLine("       NotaEntrada.Vl_Seguro,")
        sSQL.AppendLine("       NotaEntrada.Vl_Total,")
        sSQL.AppendLine("       NotaEntrada.Vl_TotProd,")
        sSQL.AppendLine("       NotaEntrada.Ds_ChaveNfeOrigem,")
        sSQL.AppendLine("       NotaEntrada.Ds_MotivoRejeicao,")
        sSQL.AppendLine("       NotaEntrada.Ds_ProtocoloCancelamento,")
        sSQL.AppendLine("       NotaEntrada.Ds_ProtocoloNfe,")
        sSQL.AppendLine("       NotaEntrada.Ic_Cancelada,")
        sSQL.AppendLine("       NotaEntrada.Nm_Observacao,")
        sSQL.AppendLine("       NotaEntrada.No_StatusNFe,")
        sSQL.AppendLine("       NotaEntrada.Vl_FCP,")
        sSQL.AppendLine("       NotaEntrada.Vl_FCPST,")
        sSQL.AppendLine("       NotaEntrada.Vl_FCPSTRet,")
        sSQL.AppendLine("       NotaEntrada.Ds_MesAnoReferencia,")
        sSQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_Fornecedor,")
        sSQL.AppendLine("       Transportador.Nm_Pessoa As Nm_Transportador,")
        ' BINARY_CHECKSUM(*) covers every column of the joined row, both Pessoa rows included, so
        ' a change to the note or to the supplier's or carrier's row changes it.
        ' _obterNoCheckSumSQLSelect computes it over the same FROM and joins, so for an unchanged
        ' row both queries give the same number.
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   NotaEntrada")
        ' The LEFT JOINs keep notes whose supplier or carrier has no Pessoa row; Nm_Fornecedor or
        ' Nm_Transportador is then NULL.
        sSQL.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = NotaEntrada.Cd_Fornecedor")
        sSQL.AppendLine("       LEFT JOIN Pessoa As Transportador On Transportador.Cd_Pessoa = NotaEntrada.Cd_ForFrete")

        ' sWhere starts False, so the first filter that applies writes WHERE and each later one
        ' writes And in front of its condition. Every block below repeats this pattern; their
        ' order changes only the order of the terms, not the result.
        Dim sWhere As Boolean
        If CdFornecedor <> 0 Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("NotaEntrada.Cd_Fornecedor=@CdFornecedor")
        End If
        If CdPessoaUsuaria <> 0 Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("NotaEntrada.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdTipoNF <> 0 Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("NotaEntrada.Cd_TipoNF=@CdTipoNF")
        End If
        ' DsChaveNfe must not be Nothing, because .Trim is called on it. A key of only spaces
        ' counts as empty and adds no filter. The value bound to @DsChaveNfe is used as a LIKE
        ' pattern, so % and _ act as wildcards.
        If DsChaveNfe.Trim <> "" Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            ' Only the column side passes through Upper; the parameter is compared exactly as
            ' bound.
            sSQL.AppendLine("Upper(NotaEntrada.Ds_ChaveNfe) Like @DsChaveNfe")
        End If
        ' A date filter is added only when both of its bounds are given, since Nothing for a Date
        ' is its minimum value. A range with one bound left out is skipped entirely, not treated
        ' as open-ended.
        If DtEmissaoInicial <> Nothing And DtEmissaoFinal <> Nothing Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            ' CONVERT(Date, ...) cuts both bounds to midnight, so a stored Dt_Emissao with a time
            ' later than midnight on the final day falls outside the range, while one at midnight
            ' falls inside. The delivery and exit ranges below follow the same rule.
            sSQL.AppendLine("NotaEntrada.Dt_Emissao Between CONVERT(Date, @DtEmissaoInicial) AND CONVERT(Date, @DtEmissaoFinal)")
        End If
        If DtEntregaInicial <> Nothing And DtEntregaFinal <> Nothing Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("NotaEntrada.Dt_Entrega Between CONVERT(Date, @DtEntregaInicial) AND CONVERT(Date, @DtEntregaFinal)")
        End If
        If DtSaidaInicial <> Nothing And DtSaidaFinal <> Nothing Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("NotaEntrada.Dt_Saida Between CONVERT(Date, @DtSaidaInicial) AND CONVERT(Date, @DtSaidaFinal)")
        End If
        If NoDespesa <> 0 Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("NotaEntrada.No_Despesa=@NoDespesa")
        End If
        If NoEntrada <> 0 Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("NotaEntrada.No_Entrada=@NoEntrada")
        End If
        If NoNota <> 0 Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("NotaEntrada.No_Nota=@NoNota")
        End If
        ' NoTipoEntrada defaults to Nothing, which for an Integer is 0, so leaving it out behaves
        ' like the other numeric filters.
        If NoTipoEntrada <> 0 Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("NotaEntrada.No_TipoEntrada=@NoTipoEntrada")
        End If
        ' In Visual Basic, comparing with String.Empty treats Nothing as empty. NmFornecedor and
        ' CdCgcCpf may therefore be passed as Nothing to skip their filters, unlike DsChaveNfe.
        If NmFornecedor <> String.Empty Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            ' This condition and the Cd_CgcCpf one test the supplier's Pessoa row from the LEFT
            ' JOIN. When either is set, notes with no such row drop out, because NULL never
            ' matches.
            sSQL.AppendLine("Pessoa.Nm_Pessoa Like @NmFornecedor")
        End If

        If CdTransportador <> 0 Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            ' The carrier filter tests Cd_ForFrete, the same column the Transportador join uses.
            sSQL.AppendLine("NotaEntrada.Cd_ForFrete = @CdTransportador")
        End If

        If CdCgcCpf <> String.Empty Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            ' Unlike the name filter, the document number must match exactly; no pattern is
            ' applied.
            sSQL.AppendLine("Pessoa.Cd_CgcCpf = @CdCgcCpf")
        End If


        Return sSQL.ToString

    End Function
    ''' <summary>
    ''' Returns the same row shape as _consultarSQLSelect but filters only by the four columns that
    ''' update and delete use in their WHERE clause, so it matches the rows those statements would
    ''' touch. With all four arguments at zero there is no WHERE and every note comes back. The
    ''' ByRef arguments are only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Integer, ByRef NoNota As Integer) As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       NotaEntrada.Cd_Cfop,")
        sSQL.AppendLine("       NotaEntrada.Cd_ForFrete,")
        sSQL.AppendLine("       NotaEntrada.Cd_Fornecedor,")
        sSQL.AppendLine("       NotaEntrada.Cd_Operacao,")
        sSQL.AppendLine("       Case (Select Top 1 Cd_Operacao")
        sSQL.AppendLine("             From ItemNotaEntrada")
        sSQL.AppendLine("             Where ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("                   And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada)")
        sSQL.AppendLine("              When 0 Then 'OPERAÇÃO ENTRADA INDEFINIDA'")
        sSQL.AppendLine("              When 10 Then 'ENTRADA COMPRA PARA COMERCIALIZAÇÃO'")
        sSQL.AppendLine("              When 12 Then 'TRANSFERENCIA ENTRE FILIAL'")
        sSQL.AppendLine("              When 20 Then 'ENTRADA BONIFICAÇÃO DOAÇÃO BRINDE'")
        sSQL.AppendLine("              When 21 Then 'REMESSA BEM POR COMODATO'")
        sSQL.AppendLine("              When 32 Then 'ENTRADA MERCADORIA PARA DEMONSTRAÇÃO'")
        sSQL.AppendLine("              When 40 Then 'ENTRADA COMPRA PARA CONSUMO'")
        sSQL.AppendLine("              When 41 Then 'ENTRADA COMPRA ATIVO IMOBILIZADO'")
        sSQL.AppendLine("              When 50 Then 'ENTRADA TROCAS EMEMISSÃO NF DEVOLUCAO ANTERIOR'")
        sSQL.AppendLine("              When 90 Then 'ENTRADA MATERIAL PARA PROMOÇÃO VENDA'")
        sSQL.AppendLine("              When 93 Then 'ENTRADA RETORNO REMESSA CONSERTO'")
        sSQL.AppendLine("              When 96 Then 'RESTITUIÇÃO DE ICMS ST ASPECTO QUANTITATIVO'")
        sSQL.AppendLine("              When 97 Then 'COMPLEMENTO DE ICMS ST ASPECTO QUANTITATIVO'")
        sSQL.AppendLine("              When 98 Then 'DEVOLUÇÃO DE VENDA'")
        sSQL.AppendLine("       Else '' End As Ds_Operacao,")
        sSQL.AppendLine("       NotaEntrada.Cd_PessoaUsuaria,")
        sSQL.AppendLine("       NotaEntrada.Cd_TipoNF,")
        sSQL.AppendLine("       NotaEntrada.Cd_Veiculo1,")
        sSQL.AppendLine("       NotaEntrada.Cd_Veiculo2,")
        sSQL.AppendLine("       NotaEntrada.Ds_ChaveNfe,")
        sSQL.AppendLine("       NotaEntrada.Ds_Serie,")
        sSQL.AppendLine("       NotaEntrada.Dt_Emissao,")
        sSQL.AppendLine("       NotaEntrada.Dt_Entrega,")
        sSQL.AppendLine("       NotaEntrada.Dt_Saida,")
        sSQL.AppendLine("       NotaEntrada.Ic_Concluido,")
        sSQL.AppendLine("       NotaEntrada.Ic_NotaAvulsa,")
        sSQL.AppendLine("       NotaEntrada.Ic_Sincronizado,")
        sSQL.AppendLine("       NotaEntrada.No_ConhFrete,")
        sSQL.AppendLine("       NotaEntrada.No_Despesa,")
        sSQL.AppendLine("       NotaEntrada.No_Entrada,")
        sSQL.AppendLine("       NotaEntrada.No_Nota,")
        sSQL.AppendLine("       NotaEntrada.No_TipoEntrada,")
        sSQL.AppendLine("       NotaEntrada.No_TipoFrete,")
        sSQL.AppendLine("       NotaEntrada.Vl_AcrescimoGeral,")
        sSQL.AppendLine("       NotaEntrada.Vl_BasCalIcms,")
        sSQL.AppendLine("       NotaEntrada.Vl_BasCalIcmsST,")
        sSQL.AppendLine("       NotaEntrada.Vl_BCCofins,")
        sSQL.AppendLine("       NotaEntrada.Vl_BCPis,")
        sSQL.AppendLine("       NotaEntrada.Vl_DescontoGeral,")
        sSQL.AppendLine("       NotaEntrada.Vl_Frete,")
        sSQL.AppendLine("       NotaEntrada.Vl_FreteCTRC,")
        sSQL.AppendLine("       NotaEntrada.Vl_Icms,")
        sSQL.AppendLine("       NotaEntrada.Vl_IcmsST,")
        sSQL.AppendLine("       NotaEntrada.Vl_IPI,")
        sSQL.AppendLine("       NotaEntrada.Vl_OutrasDespesas,")
        sSQL.AppendLine("       NotaEntrada.Vl_Seguro,")
        sSQL.AppendLine("       NotaEntrada.Vl_Total,")
        sSQL.AppendLine("       NotaEntrada.Vl_TotProd,")
        sSQL.AppendLine("       NotaEntrada.Ds_ChaveNfeOrigem,")
        sSQL.AppendLine("       NotaEntrada.Ds_MotivoRejeicao,")
        sSQL.AppendLine("       NotaEntrada.Ds_ProtocoloCancelamento,")
        sSQL.AppendLine("       NotaEntrada.Ds_ProtocoloNfe,")
        sSQL.AppendLine("       NotaEntrada.Ic_Cancelada,")
        sSQL.AppendLine("       NotaEntrada.Nm_Observacao,")
        sSQL.AppendLine("       NotaEntrada.No_StatusNFe,")
        sSQL.AppendLine("       NotaEntrada.Vl_FCP,")
        sSQL.AppendLine("       NotaEntrada.Vl_FCPST,")
        sSQL.AppendLine("       NotaEntrada.Vl_FCPSTRet,")
        sSQL.AppendLine("       NotaEntrada.Ds_MesAnoReferencia,")
        sSQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_Fornecedor,")
        sSQL.AppendLine("       Transportador.Nm_Pessoa As Nm_Transportador,")
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   NotaEntrada")
        sSQL.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = NotaEntrada.Cd_Fornecedor")
        sSQL.AppendLine("       LEFT JOIN Pessoa As Transportador On Transportador.Cd_Pessoa = NotaEntrada.Cd_ForFrete")

        Dim sWhere As Boolean
        If CdFornecedor <> 0 Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("NotaEntrada.Cd_Fornecedor=@CdFornecedor")
        End If

        If CdPessoaUsuaria <> 0 Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("NotaEntrada.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdTipoNF <> 0 Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("NotaEntrada.Cd_TipoNF=@CdTipoNF")
        End If


        If NoNota <> 0 Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("NotaEntrada.No_Nota=@NoNota")
        End If

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Reads the NotaEntrada columns alone, without the Pessoa joins, Ds_Operacao or the checksum,
    ''' using the same four optional key filters. An empty result means no note matches the given
    ''' keys.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Integer, ByRef NoNota As Integer) As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       NotaEntrada.Cd_PessoaUsuaria,")
        sSQL.AppendLine("       NotaEntrada.Cd_Cfop,")
        sSQL.AppendLine("       NotaEntrada.Cd_ForFrete,")
        sSQL.AppendLine("       NotaEntrada.Cd_Fornecedor,")
        sSQL.AppendLine("       NotaEntrada.Cd_Operacao,")
        sSQL.AppendLine("       NotaEntrada.Cd_TipoNF,")
        sSQL.AppendLine("       NotaEntrada.Cd_Veiculo1,")
        sSQL.AppendLine("       NotaEntrada.Cd_Veiculo2,")
        sSQL.AppendLine("       NotaEntrada.Ds_ChaveNfe,")
        sSQL.AppendLine("       NotaEntrada.Ds_Serie,")
        sSQL.AppendLine("       NotaEntrada.Dt_Emissao,")
        sSQL.AppendLine("       NotaEntrada.Dt_Entrega,")
        sSQL.AppendLine("       NotaEntrada.Dt_Saida,")
        sSQL.AppendLine("       NotaEntrada.Ic_Concluido,")
        sSQL.AppendLine("       NotaEntrada.Ic_NotaAvulsa,")
        sSQL.AppendLine("       NotaEntrada.Ic_Sincronizado,")
        sSQL.AppendLine("       NotaEntrada.No_ConhFrete,")
        sSQL.AppendLine("       NotaEntrada.No_Despesa,")
        sSQL.AppendLine("       NotaEntrada.No_Entrada,")
        sSQL.AppendLine("       NotaEntrada.No_Nota,")
        sSQL.AppendLine("       NotaEntrada.No_TipoEntrada,")
        sSQL.AppendLine("       NotaEntrada.No_TipoFrete,")
        sSQL.AppendLine("       NotaEntrada.Vl_AcrescimoGeral,")
        sSQL.AppendLine("       NotaEntrada.Vl_BasCalIcms,")
        sSQL.AppendLine("       NotaEntrada.Vl_BasCalIcmsST,")
        sSQL.AppendLine("       NotaEntrada.Vl_BCCofins,")
        sSQL.AppendLine("       NotaEntrada.Vl_BCPis,")
        sSQL.AppendLine("       NotaEntrada.Vl_DescontoGeral,")
        sSQL.AppendLine("       NotaEntrada.Vl_Frete,")
        sSQL.AppendLine("       NotaEntrada.Vl_FreteCTRC,")
        sSQL.AppendLine("       NotaEntrada.Vl_Icms,")
        sSQL.AppendLine("       NotaEntrada.Vl_IcmsST,")
        sSQL.AppendLine("       NotaEntrada.Vl_IPI,")
        sSQL.AppendLine("       NotaEntrada.Vl_OutrasDespesas,")
        sSQL.AppendLine("       NotaEntrada.Vl_Seguro,")
        sSQL.AppendLine("       NotaEntrada.Vl_Total,")
        sSQL.AppendLine("       NotaEntrada.Vl_TotProd,")
        sSQL.AppendLine("       NotaEntrada.Ds_ChaveNfeOrigem,")
        sSQL.AppendLine("       NotaEntrada.Ds_MotivoRejeicao,")
        sSQL.AppendLine("       NotaEntrada.Ds_ProtocoloCancelamento,")
        sSQL.AppendLine("       NotaEntrada.Ds_ProtocoloNfe,")
        sSQL.AppendLine("       NotaEntrada.Ic_Cancelada,")
        sSQL.AppendLine("       NotaEntrada.Nm_Observacao,")
        sSQL.AppendLine("       NotaEntrada.No_StatusNFe,")
        sSQL.AppendLine("       NotaEntrada.Vl_FCP,")
        sSQL.AppendLine("       NotaEntrada.Vl_FCPST,")
        sSQL.AppendLine("       NotaEntrada.Vl_FCPSTRet,")
        sSQL.AppendLine("       NotaEntrada.Ds_MesAnoReferencia")
        sSQL.AppendLine("FROM   NotaEntrada")

        Dim sWhere As Boolean
        If CdFornecedor <> 0 Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("NotaEntrada.Cd_Fornecedor=@CdFornecedor")
        End If

        If CdPessoaUsuaria <> 0 Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("NotaEntrada.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdTipoNF <> 0 Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("NotaEntrada.Cd_TipoNF=@CdTipoNF")
        End If


        If NoNota <> 0 Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("NotaEntrada.No_Nota=@NoNota")
        End If

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Returns only No_CheckSum for the matching notes, over the same joins as the full selects.
    ''' For an unchanged row it equals the No_CheckSum read earlier through _consultarSQLSelect or
    ''' _obterSQLSelect. Without key filters it returns one checksum per note.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Integer, ByRef NoNota As Integer) As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   NotaEntrada")
        sSQL.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = NotaEntrada.Cd_Fornecedor")
        sSQL.AppendLine("       LEFT JOIN Pessoa As Transportador On Transportador.Cd_Pessoa = NotaEntrada.Cd_ForFrete")

        Dim sWhere As Boolean
        If CdFornecedor <> 0 Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("NotaEntrada.Cd_Fornecedor=@CdFornecedor")
        End If

        If CdPessoaUsuaria <> 0 Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("NotaEntrada.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdTipoNF <> 0 Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("NotaEntrada.Cd_TipoNF=@CdTipoNF")
        End If


        If NoNota <> 0 Then
            If sWhere = False Then
                sWhere = True
                sSQL.AppendLine("WHERE    ")
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("NotaEntrada.No_Nota=@NoNota")
        End If

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Writes one note with 48 columns, each fed by the parameter of the same name prefixed with @,
    ''' in the same order in both lists. No_CheckSumPAF is not among them;
    ''' _selectUpDateCheckSumDeRegistroPAFSQL fills it for the row's key.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("INSERT INTO NotaEntrada")
        sSQL.AppendLine("           (Cd_Cfop")
        sSQL.AppendLine("           ,Cd_ForFrete")
        sSQL.AppendLine("           ,Cd_Fornecedor")
        sSQL.AppendLine("           ,Cd_Operacao")
        sSQL.AppendLine("           ,Cd_PessoaUsuaria")
        sSQL.AppendLine("           ,Cd_TipoNF")
        sSQL.AppendLine("           ,Cd_Veiculo1")
        sSQL.AppendLine("           ,Cd_Veiculo2")
        sSQL.AppendLine("           ,Ds_ChaveNfe")
        sSQL.AppendLine("           ,Ds_Serie")
        sSQL.AppendLine("           ,Dt_Emissao")
        sSQL.AppendLine("           ,Dt_Entrega")
        sSQL.AppendLine("           ,Dt_Saida")
        sSQL.AppendLine("           ,Ic_Concluido")
        sSQL.AppendLine("           ,Ic_NotaAvulsa")
        sSQL.AppendLine("           ,Ic_Sincronizado")
        sSQL.AppendLine("           ,No_ConhFrete")
        sSQL.AppendLine("           ,No_Despesa")
        sSQL.AppendLine("           ,No_Entrada")
        sSQL.AppendLine("           ,No_Nota")
        sSQL.AppendLine("           ,No_TipoEntrada")
        sSQL.AppendLine("           ,No_TipoFrete")
        sSQL.AppendLine("           ,Vl_AcrescimoGeral")
        sSQL.AppendLine("           ,Vl_BasCalIcms")
        sSQL.AppendLine("           ,Vl_BasCalIcmsST")
        sSQL.AppendLine("           ,Vl_BCCofins")
        sSQL.AppendLine("           ,Vl_BCPis")
        sSQL.AppendLine("           ,Vl_DescontoGeral")
        sSQL.AppendLine("           ,Vl_Frete")
        sSQL.AppendLine("           ,Vl_FreteCTRC")
        sSQL.AppendLine("           ,Vl_Icms")
        sSQL.AppendLine("           ,Vl_IcmsST")
        sSQL.AppendLine("           ,Vl_IPI")
        sSQL.AppendLine("           ,Vl_OutrasDespesas")
        sSQL.AppendLine("           ,Vl_Seguro")
        sSQL.AppendLine("           ,Vl_Total")
        sSQL.AppendLine("           ,Vl_TotProd")
        sSQL.AppendLine("           ,Ds_ChaveNfeOrigem")
        sSQL.AppendLine("           ,Ds_MotivoRejeicao")
        sSQL.AppendLine("           ,Ds_ProtocoloCancelamento")
        sSQL.AppendLine("           ,Ds_ProtocoloNfe")
        sSQL.AppendLine("           ,Ic_Cancelada")
        sSQL.AppendLine("           ,Nm_Observacao")
        sSQL.AppendLine("           ,No_StatusNFe")
        sSQL.AppendLine("           ,Vl_FCP")
        sSQL.AppendLine("           ,Vl_FCPST")
        sSQL.AppendLine("           ,Vl_FCPSTRet")
        sSQL.AppendLine("           ,Ds_MesAnoReferencia)")
        sSQL.AppendLine("VALUES")
        sSQL.AppendLine("           (@Cd_Cfop")
        sSQL.AppendLine("           ,@Cd_ForFrete")
        sSQL.AppendLine("           ,@Cd_Fornecedor")
        sSQL.AppendLine("           ,@Cd_Operacao")
        sSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        sSQL.AppendLine("           ,@Cd_TipoNF")
        sSQL.AppendLine("           ,@Cd_Veiculo1")
        sSQL.AppendLine("           ,@Cd_Veiculo2")
        sSQL.AppendLine("           ,@Ds_ChaveNfe")
        sSQL.AppendLine("           ,@Ds_Serie")
        sSQL.AppendLine("           ,@Dt_Emissao")
        sSQL.AppendLine("           ,@Dt_Entrega")
        sSQL.AppendLine("           ,@Dt_Saida")
        sSQL.AppendLine("           ,@Ic_Concluido")
        sSQL.AppendLine("           ,@Ic_NotaAvulsa")
        sSQL.AppendLine("           ,@Ic_Sincronizado")
        sSQL.AppendLine("           ,@No_ConhFrete")
        sSQL.AppendLine("           ,@No_Despesa")
        sSQL.AppendLine("           ,@No_Entrada")
        sSQL.AppendLine("           ,@No_Nota")
        sSQL.AppendLine("           ,@No_TipoEntrada")
        sSQL.AppendLine("           ,@No_TipoFrete")
        sSQL.AppendLine("           ,@Vl_AcrescimoGeral")
        sSQL.AppendLine("           ,@Vl_BasCalIcms")
        sSQL.AppendLine("           ,@Vl_BasCalIcmsST")
        sSQL.AppendLine("           ,@Vl_BCCofins")
        sSQL.AppendLine("           ,@Vl_BCPis")
        sSQL.AppendLine("           ,@Vl_DescontoGeral")
        sSQL.AppendLine("           ,@Vl_Frete")
        sSQL.AppendLine("           ,@Vl_FreteCTRC")
        sSQL.AppendLine("           ,@Vl_Icms")
        sSQL.AppendLine("           ,@Vl_IcmsST")
        sSQL.AppendLine("           ,@Vl_IPI")
        sSQL.AppendLine("           ,@Vl_OutrasDespesas")
        sSQL.AppendLine("           ,@Vl_Seguro")
        sSQL.AppendLine("           ,@Vl_Total")
        sSQL.AppendLine("           ,@Vl_TotProd")
        sSQL.AppendLine("           ,@Ds_ChaveNfeOrigem")
        sSQL.AppendLine("           ,@Ds_MotivoRejeicao")
        sSQL.AppendLine("           ,@Ds_ProtocoloCancelamento")
        sSQL.AppendLine("           ,@Ds_ProtocoloNfe")
        sSQL.AppendLine("           ,@Ic_Cancelada")
        sSQL.AppendLine("           ,@Nm_Observacao")
        sSQL.AppendLine("           ,@No_StatusNFe")
        sSQL.AppendLine("           ,@Vl_FCP")
        sSQL.AppendLine("           ,@Vl_FCPST")
        sSQL.AppendLine("           ,@Vl_FCPSTRet")
        sSQL.AppendLine("           ,@Ds_MesAnoReferencia)")


        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Rewrites every non-key column of one note, using parameters named like those of the insert.
    ''' The four WHERE columns (supplier, user, note type, note number) are not in the SET list, so
    ''' this statement cannot move a note to another key; No_Entrada, however, is overwritten.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("Update NotaEntrada")
        sSQL.AppendLine("SET    Cd_Cfop = @Cd_Cfop")
        sSQL.AppendLine("      ,Cd_ForFrete = @Cd_ForFrete")
        sSQL.AppendLine("      ,Cd_Operacao = @Cd_Operacao")
        sSQL.AppendLine("      ,Cd_Veiculo1 = @Cd_Veiculo1")
        sSQL.AppendLine("      ,Cd_Veiculo2 = @Cd_Veiculo2")
        sSQL.AppendLine("      ,Ds_ChaveNfe = @Ds_ChaveNfe")
        sSQL.AppendLine("      ,Ds_Serie = @Ds_Serie")
        sSQL.AppendLine("      ,Dt_Emissao = @Dt_Emissao")
        sSQL.AppendLine("      ,Dt_Entrega = @Dt_Entrega")
        sSQL.AppendLine("      ,Dt_Saida = @Dt_Saida")
        sSQL.AppendLine("      ,Ic_Concluido = @Ic_Concluido")
        sSQL.AppendLine("      ,Ic_NotaAvulsa = @Ic_NotaAvulsa")
        sSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sSQL.AppendLine("      ,No_ConhFrete = @No_ConhFrete")
        sSQL.AppendLine("      ,No_Despesa = @No_Despesa")
        sSQL.AppendLine("      ,No_Entrada = @No_Entrada")
        sSQL.AppendLine("      ,No_TipoEntrada = @No_TipoEntrada")
        sSQL.AppendLine("      ,No_TipoFrete = @No_TipoFrete")
        sSQL.AppendLine("      ,Vl_AcrescimoGeral = @Vl_AcrescimoGeral")
        sSQL.AppendLine("      ,Vl_BasCalIcms = @Vl_BasCalIcms")
        sSQL.AppendLine("      ,Vl_BasCalIcmsST = @Vl_BasCalIcmsST")
        sSQL.AppendLine("      ,Vl_BCCofins = @Vl_BCCofins")
        sSQL.AppendLine("      ,Vl_BCPis = @Vl_BCPis")
        sSQL.AppendLine("      ,Vl_DescontoGeral = @Vl_DescontoGeral")
        sSQL.AppendLine("      ,Vl_Frete = @Vl_Frete")
        sSQL.AppendLine("      ,Vl_FreteCTRC = @Vl_FreteCTRC")
        sSQL.AppendLine("      ,Vl_Icms = @Vl_Icms")
        sSQL.AppendLine("      ,Vl_IcmsST = @Vl_IcmsST")
        sSQL.AppendLine("      ,Vl_IPI = @Vl_IPI")
        sSQL.AppendLine("      ,Vl_OutrasDespesas = @Vl_OutrasDespesas")
        sSQL.AppendLine("      ,Vl_Seguro = @Vl_Seguro")
        sSQL.AppendLine("      ,Vl_Total = @Vl_Total")
        sSQL.AppendLine("      ,Vl_TotProd = @Vl_TotProd")
        sSQL.AppendLine("      ,Ds_ChaveNfeOrigem =@Ds_ChaveNfeOrigem")
        sSQL.AppendLine("      ,Ds_MotivoRejeicao =@Ds_MotivoRejeicao")
        sSQL.AppendLine("      ,Ds_ProtocoloCancelamento =@Ds_ProtocoloCancelamento")
        sSQL.AppendLine("      ,Ds_ProtocoloNfe =@Ds_ProtocoloNfe")
        sSQL.AppendLine("      ,Ic_Cancelada =@Ic_Cancelada")
        sSQL.AppendLine("      ,Nm_Observacao =@Nm_Observacao")
        sSQL.AppendLine("      ,No_StatusNFe =@No_StatusNFe")
        sSQL.AppendLine("      ,Vl_FCP =@Vl_FCP")
        sSQL.AppendLine("      ,Vl_FCPST =@Vl_FCPST")
        sSQL.AppendLine("      ,Vl_FCPSTRet = @Vl_FCPSTRet")
        sSQL.AppendLine("      ,Ds_MesAnoReferencia = @Ds_MesAnoReferencia")
        sSQL.AppendLine("WHERE  Cd_Fornecedor = @Cd_Fornecedor")
        sSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sSQL.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        sSQL.AppendLine("       And No_Nota = @No_Nota")

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Deletes the notes matching the same four-column key as the update. This statement touches
    ''' only NotaEntrada.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("DELETE ")
        sSQL.AppendLine("FROM   NotaEntrada")
        sSQL.AppendLine("WHERE  Cd_Fornecedor = @Cd_Fornecedor")
        sSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sSQL.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        sSQL.AppendLine("       And No_Nota = @No_Nota")

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Stores in No_CheckSumPAF a checksum of the row's non-key columns, which
    ''' _selectValidarCheckSumDeRegistroPAFSQL recomputes later. Ic_NotaAvulsa, Vl_FCP, Vl_FCPST and
    ''' Vl_FCPSTRet are not in the list, so a change to only those columns still leaves the stored
    ''' value matching.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("Update NotaEntrada")
        ' The fixed literal comes first and the columns follow in a fixed order, and
        ' BINARY_CHECKSUM depends on both. This list and the literal must stay identical to those
        ' in the validation query, or every row reports a difference.
        sSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Cfop")
        sSQL.AppendLine("      ,Cd_ForFrete")
        sSQL.AppendLine("      ,Cd_Operacao")
        sSQL.AppendLine("      ,Cd_Veiculo1")
        sSQL.AppendLine("      ,Cd_Veiculo2")
        sSQL.AppendLine("      ,Ds_ChaveNfe")
        sSQL.AppendLine("      ,Ds_Serie")
        sSQL.AppendLine("      ,Dt_Emissao")
        sSQL.AppendLine("      ,Dt_Entrega")
        sSQL.AppendLine("      ,Dt_Saida")
        sSQL.AppendLine("      ,Ic_Concluido")
        sSQL.AppendLine("      ,Ic_Sincronizado")
        sSQL.AppendLine("      ,No_ConhFrete")
        sSQL.AppendLine("      ,No_Despesa")
        sSQL.AppendLine("      ,No_Entrada")
        sSQL.AppendLine("      ,No_TipoEntrada")
        sSQL.AppendLine("      ,No_TipoFrete")
        sSQL.AppendLine("      ,Vl_AcrescimoGeral")
        sSQL.AppendLine("      ,Vl_BasCalIcms")
        sSQL.AppendLine("      ,Vl_BasCalIcmsST")
        sSQL.AppendLine("      ,Vl_BCCofins")
        sSQL.AppendLine("      ,Vl_BCPis")
        sSQL.AppendLine("      ,Vl_DescontoGeral")
        sSQL.AppendLine("      ,Vl_Frete")
        sSQL.AppendLine("      ,Vl_FreteCTRC")
        sSQL.AppendLine("      ,Vl_Icms")
        sSQL.AppendLine("      ,Vl_IcmsST")
        sSQL.AppendLine("      ,Vl_IPI")
        sSQL.AppendLine("      ,Vl_OutrasDespesas")
        sSQL.AppendLine("      ,Vl_Seguro")
        sSQL.AppendLine("      ,Vl_Total")
        sSQL.AppendLine("      ,Vl_TotProd")
        sSQL.AppendLine("      ,Ds_ChaveNfeOrigem")
        sSQL.AppendLine("      ,Ds_MotivoRejeicao")
        sSQL.AppendLine("      ,Ds_ProtocoloCancelamento")
        sSQL.AppendLine("      ,Ds_ProtocoloNfe")
        sSQL.AppendLine("      ,Ic_Cancelada")
        sSQL.AppendLine("      ,Nm_Observacao")
        sSQL.AppendLine("      ,No_StatusNFe")
        sSQL.AppendLine("      ,Ds_MesAnoReferencia)")
        sSQL.AppendLine("WHERE Cd_Fornecedor = @Cd_Fornecedor")
        sSQL.AppendLine("      And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sSQL.AppendLine("      And Cd_TipoNF = @Cd_TipoNF")
        sSQL.AppendLine("      And No_Nota = @No_Nota")

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Saves the current row count of NotaEntrada as the table-level value in CheckSumTabela. Only
    ''' an existing 'NotaEntrada' row is updated; nothing is inserted when that row is missing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("UPDATE CheckSumTabela")
        sSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM NotaEntrada)")
        sSQL.AppendLine("WHERE  Nm_Tabela = 'NotaEntrada'")

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Returns the live row count minus the count saved by _selectUpDateCheckSumDeTabelaPAFSQL.
    ''' With 120 saved, three new notes give 3, one deleted note gives -1, and 0 means the count is
    ''' unchanged since the last save. When CheckSumTabela has no 'NotaEntrada' row, the subquery is
    ''' NULL and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sSQL.AppendLine("                             FROM   CheckSumTabela")
        sSQL.AppendLine("                            WHERE  Nm_Tabela = 'NotaEntrada') As Qt_DiferencaCheckSum")
        sSQL.AppendLine("FROM   NotaEntrada")

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Returns, for each note with the key, the stored No_ChecksumPAF minus a fresh checksum over
    ''' the same literal and columns: 0 when the columns still agree with what was stored, non-zero
    ''' otherwise. A NULL stored value gives NULL, and no matching note gives no row. As with any
    ''' checksum, a change can rarely produce the same value and go unseen.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Cfop")
        sSQL.AppendLine("      ,Cd_ForFrete")
        sSQL.AppendLine("      ,Cd_Operacao")
        sSQL.AppendLine("      ,Cd_Veiculo1")
        sSQL.AppendLine("      ,Cd_Veiculo2")
        sSQL.AppendLine("      ,Ds_ChaveNfe")
        sSQL.AppendLine("      ,Ds_Serie")
        sSQL.AppendLine("      ,Dt_Emissao")
        sSQL.AppendLine("      ,Dt_Entrega")
        sSQL.AppendLine("      ,Dt_Saida")
        sSQL.AppendLine("      ,Ic_Concluido")
        sSQL.AppendLine("      ,Ic_Sincronizado")
        sSQL.AppendLine("      ,No_ConhFrete")
        sSQL.AppendLine("      ,No_Despesa")
        sSQL.AppendLine("      ,No_Entrada")
        sSQL.AppendLine("      ,No_TipoEntrada")
        sSQL.AppendLine("      ,No_TipoFrete")
        sSQL.AppendLine("      ,Vl_AcrescimoGeral")
        sSQL.AppendLine("      ,Vl_BasCalIcms")
        sSQL.AppendLine("      ,Vl_BasCalIcmsST")
        sSQL.AppendLine("      ,Vl_BCCofins")
        sSQL.AppendLine("      ,Vl_BCPis")
        sSQL.AppendLine("      ,Vl_DescontoGeral")
        sSQL.AppendLine("      ,Vl_Frete")
        sSQL.AppendLine("      ,Vl_FreteCTRC")
        sSQL.AppendLine("      ,Vl_Icms")
        sSQL.AppendLine("      ,Vl_IcmsST")
        sSQL.AppendLine("      ,Vl_IPI")
        sSQL.AppendLine("      ,Vl_OutrasDespesas")
        sSQL.AppendLine("      ,Vl_Seguro")
        sSQL.AppendLine("      ,Vl_Total")
        sSQL.AppendLine("      ,Vl_TotProd")
        sSQL.AppendLine("      ,Ds_ChaveNfeOrigem")
        sSQL.AppendLine("      ,Ds_MotivoRejeicao")
        sSQL.AppendLine("      ,Ds_ProtocoloCancelamento")
        sSQL.AppendLine("      ,Ds_ProtocoloNfe")
        sSQL.AppendLine("      ,Ic_Cancelada")
        sSQL.AppendLine("      ,Nm_Observacao")
        sSQL.AppendLine("      ,No_StatusNFe")
        sSQL.AppendLine("      ,Ds_MesAnoReferencia)")
        sSQL.AppendLine("FROM   NotaEntrada")
        sSQL.AppendLine("WHERE  Cd_Fornecedor = @Cd_Fornecedor")
        sSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sSQL.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        sSQL.AppendLine("       And No_Nota = @No_Nota")

        Return sSQL.ToString

    End Function


    ''' <summary>
    ''' Counts how many different operation codes the items of one note carry. For example, the
    ''' count is 1 when every item has code 10, and 2 when items mix codes 10 and 41.
    ''' </summary>
    Friend Shared Function _obterQtTipoOperacaoItemNotaEntradaSQL(ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Integer, ByRef NoNota As Integer) As String

        Dim sSQL As New System.Text.StringBuilder

        ' Dropping an existing #TempItemNotaEntrada first lets the batch run again on a connection
        ' that still holds one.
        sSQL.AppendLine("If Object_Id('tempdb..#TempItemNotaEntrada') Is Not Null DROP TABLE #TempItemNotaEntrada")
        sSQL.AppendLine("")
        sSQL.AppendLine("Select  Distinct")
        sSQL.AppendLine("        ItemNotaEntrada.Cd_Operacao")
        ' DISTINCT keeps one row per operation code, so the count below is of codes, not of items.
        sSQL.AppendLine("INTO    #TempItemNotaEntrada")
        sSQL.AppendLine("FROM    NotaEntrada")
        sSQL.AppendLine("        INNER JOIN ItemNotaEntrada  On ItemNotaEntrada.Cd_PessoaUsuaria  = NotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("	                               And ItemNotaEntrada.No_Entrada  = NotaEntrada.No_Entrada")
        sSQL.AppendLine("WHERE   NotaEntrada.Cd_Fornecedor = @CdFornecedor")
        sSQL.AppendLine("        And NotaEntrada.Cd_PessoaUsuaria= @CdPessoaUsuaria")
        sSQL.AppendLine("        And NotaEntrada.Cd_TipoNF =@CdTipoNF")
        sSQL.AppendLine("        And NotaEntrada.No_Nota= @NoNota")
        sSQL.AppendLine("")
        ' Only this SELECT returns a result set. With no items, or no note for the key, the count
        ' is 0.
        sSQL.AppendLine("Select Count(*) As QtItemNotaEntrada")
        sSQL.AppendLine("From   #TempItemNotaEntrada")
        sSQL.AppendLine("")
        sSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#TempItemNotaEntrada%') DROP TABLE #TempItemNotaEntrada")

        Return sSQL.ToString

    End Function

    Friend Shared Function _atualizarAndamentoNotaDeEntradaSQL(Optional ByVal DsChaveNfe As String = "", Optional ByVal DsProtocoloNfe As String = "", _
                                                               Optional ByVal DsProtocoloCancelamento As String = "", Optional ByVal NoStatusNFe As Comum.Enumerador.StatusNFE = Comum.Enumerador.StatusNFE.Indefinido) As String

        Dim sSQL As New System.Text.StringBuilder


        sSQL.AppendLine("UpDate NotaEntrada")
        sSQL.AppendLine("Set    Ds_MotivoRejeicao =@DsMotivoRejeicao")

        ' An empty argument leaves that column as stored rather than clearing it. A call with all
        ' defaults changes only Ds_MotivoRejeicao.
        If DsChaveNfe <> String.Empty Then sSQL.AppendLine("      ,Ds_ChaveNfe =@DsChaveNfe")
        If DsProtocoloNfe <> String.Empty Then sSQL.AppendLine("      ,Ds_ProtocoloNfe =@DsProtocoloNfe")
        If DsProtocoloCancelamento <> String.Empty Then sSQL.AppendLine("     ,Ds_ProtocoloCancelamento =@DsProtocoloCancelamento")
        If NoStatusNFe <> Comum.Enumerador.StatusNFE.Indefinido Then sSQL.AppendLine("       ,No_StatusNFe =@NoStatusNFe")
        ' The row is chosen by user and note number alone, so every note of that user with that
        ' number is updated, whatever its supplier or note type.
        sSQL.AppendLine("Where Cd_PessoaUsuaria =@CdPessoaUsuaria")
        sSQL.AppendLine("      And No_Nota =@NoNota")


        Return sSQL.ToString

    End Function


    ''' <summary>
    ''' Lists, for one user and a delivery period, the items whose tax situation code is in the list
    ''' below, with the header fields and values needed for each item line. The inner joins leave
    ''' out items that lack a Kardex row or a matching IcmsStDoKardex row.
    ''' </summary>
    Friend Shared Function _registro88STITNFSQL() As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("SELECT TipoNF.Ds_ModeloNF,")
        sSQL.AppendLine("       NotaEntrada.Ds_Serie,")
        sSQL.AppendLine("       NotaEntrada.No_Nota,")
        sSQL.AppendLine("       ItemNotaEntrada.Cd_CfopItem,")
        sSQL.AppendLine("       ItemNotaEntrada.No_SitTributaria,")
        sSQL.AppendLine("       ItemNotaEntrada.No_Item,")
        sSQL.AppendLine("       NotaEntrada.Dt_Entrega,")
        sSQL.AppendLine("       ItemNotaEntrada.Cd_ProdutoItem,")
        sSQL.AppendLine("       ItemNotaEntrada.Qt_UnidadeItem,")
        ' Vl_Total is recomputed as quantity times the note's unit price, rounded to cents, rather
        ' than read from Vl_TotalItem. Vl_Desconto is always 0.
        sSQL.AppendLine("       Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_UnitNota,2) As Vl_Total,")
        sSQL.AppendLine("       0 As Vl_Desconto,")
        sSQL.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoIcms,")
        ' The ST base adds the previous base to the item's own base. Tx_IcmsST divides the two ST
        ' amounts by that sum and rounds to a whole percent: bases 40 and 60 with ST 12 and
        ' previous ST 6 give 18 / 100 * 100 = 18. The CASE returns 0 when the base sum is not
        ' positive, which also keeps the division from running on zero.
        sSQL.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoIcmsStAnterior + ItemNotaEntrada.Vl_BaseCalculoIcmsSt As Vl_BaseCalculoIcmsSt,")
        sSQL.AppendLine("       Case When (ItemNotaEntrada.Vl_BaseCalculoIcmsStAnterior + ItemNotaEntrada.Vl_BaseCalculoIcmsSt) > 0 then")
        sSQL.AppendLine("                  Round((ItemNotaEntrada.Vl_IcmsSTItem + ItemNotaEntrada.Vl_IcmsStAnterior) / (ItemNotaEntrada.Vl_BaseCalculoIcmsStAnterior + ItemNotaEntrada.Vl_BaseCalculoIcmsSt) * 100,0)")
        sSQL.AppendLine("            Else 0")
        sSQL.AppendLine("       End As Tx_IcmsST,")
        sSQL.AppendLine("       ItemNotaEntrada.Tx_Icms,")
        sSQL.AppendLine("       ItemNotaEntrada.Vl_IpiItem,")
        sSQL.AppendLine("       NotaEntrada.Ds_ChaveNfe")
        sSQL.AppendLine("FROM   NotaEntrada")
        sSQL.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        sSQL.AppendLine("       INNER JOIN ItemNotaEntrada On ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("                  And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        sSQL.AppendLine("       INNER JOIN Kardex On Kardex.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("                  And Kardex.Cd_Kardex = ItemNotaEntrada.Cd_Kardex")
        sSQL.AppendLine("       INNER JOIN IcmsStDoKardex On IcmsStDoKardex.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        sSQL.AppendLine("                  And IcmsStDoKardex.Cd_Kardex = Kardex.Cd_Kardex")
        sSQL.AppendLine("WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' BETWEEN includes both bounds, and they are compared as bound, with no conversion to
        ' date.
        sSQL.AppendLine("       And NotaEntrada.Dt_Entrega Between @DtInicial And @DtFinal")
        ' The accepted codes are the 24 three-digit values that end in 60, 10 or 30 and start with
        ' a digit from 0 to 7. They are compared as text, so a stored code must carry its leading
        ' zero to match.
        sSQL.AppendLine("       And ItemNotaEntrada.No_SitTributaria IN ('060','160','260','360','460','560','660','760',")
        sSQL.AppendLine("                                                '010','110','210','310','410','510','610','710',")
        sSQL.AppendLine("                                                '030','130','230','330','430','530','630','730')")
        sSQL.AppendLine("")

        Return sSQL.ToString

    End Function


    ''' <summary>
    ''' Builds a price suggestion for each item of one entry. The unit cost plus the product group's
    ''' expense gives the final cost, the group margin on that cost gives the proposed price, and
    ''' the current price is set against the final cost to give the margin now achieved. The work
    ''' happens in #PrecoNota so that the two derived columns can be filled by an UPDATE once the
    ''' base values exist.
    ''' </summary>
    Friend Shared Function _obterPrecoNotaSQL() As String

        Dim sSQL As New System.Text.StringBuilder

        ' OBJECT_ID finds this session's own temporary table, so the batch can run again on the
        ' same connection.
        sSQL.AppendLine("If Object_Id('tempdb..#PrecoNota') Is Not Null")
        sSQL.AppendLine("DROP TABLE #PrecoNota")
        sSQL.AppendLine("")
        sSQL.AppendLine("SELECT   ItemNotaEntrada.Cd_ProdutoItem,")
        sSQL.AppendLine("         Produto.Nm_Produto,")
        sSQL.AppendLine("         ItemNotaEntrada.Qt_UnidadeItem,")
        sSQL.AppendLine("         ItemNotaEntrada.Vl_UnitFinal,")
        ' Vl_Despesa is the group's percentage of the unit cost plus its fixed amount, rounded to
        ' 3 places: unit 10, rate 5 and fixed 0.2 give 0.5 + 0.2 = 0.7, and Vl_CustoFinal is 10 +
        ' 0.7 = 10.7. IsNull defaults only the rate to 0; the fixed amount is added as stored.
        sSQL.AppendLine("         Round((ItemNotaEntrada.Vl_UnitFinal * IsNull(GrupoProduto.Tx_Despesa,0) / 100) + GrupoProduto.Vl_Despesa,3) As Vl_Despesa,")
        sSQL.AppendLine("         Round(ItemNotaEntrada.Vl_UnitFinal + Round((ItemNotaEntrada.Vl_UnitFinal * IsNull(GrupoProduto.Tx_Despesa,0) / 100) + GrupoProduto.Vl_Despesa,3),3) As Vl_CustoFinal,")
        ' Convert(float, 0) creates float placeholder columns in #PrecoNota for the UPDATE below
        ' to fill.
        sSQL.AppendLine("         Convert(float,0) As Vl_PrecoProposto,")
        sSQL.AppendLine("         IsNull(GrupoProduto.Tx_Margem,0) As Tx_Margem,")
        sSQL.AppendLine("         PrecoProduto.Vl_Preco,")
        sSQL.AppendLine("          Convert(Float, 0) As Tx_MargemAtual")
        sSQL.AppendLine("INTO     #PrecoNota")
        sSQL.AppendLine("FROM     ItemNotaEntrada")
        sSQL.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("                    And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        sSQL.AppendLine("         INNER JOIN GrupoProduto ON GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
        ' The LEFT JOIN keeps products with no PrecoProduto row. Vl_Preco is then NULL, and so is
        ' Tx_MargemAtual.
        sSQL.AppendLine("         LEFT JOIN PrecoProduto On PrecoProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sSQL.AppendLine("                               And PrecoProduto.Cd_Produto = Produto.Cd_Produto")
        sSQL.AppendLine("WHERE    ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sSQL.AppendLine("         And ItemNotaEntrada.No_Entrada = @NoEntrada")
        sSQL.AppendLine("ORDER BY Produto.Nm_Produto")
        sSQL.AppendLine("")
        sSQL.AppendLine("UPDATE   #PrecoNota")
        ' With a final cost of 10.7 and a margin of 30, the proposed price is 10.7 + 3.21 = 13.91.
        sSQL.AppendLine("SET      Vl_PrecoProposto = Round(Vl_CustoFinal + (Vl_CustoFinal * IsNull(Tx_Margem,0) / 100),3),")
        ' The margin now achieved is the current price's gain over the final cost: a price of 13
        ' gives (13 - 10.7) / 10.7 * 100 = 21.50. A zero or NULL final cost gives 0 instead of a
        ' division by zero.
        sSQL.AppendLine("         Tx_MargemAtual = Case When IsNull(Vl_CustoFinal,0) = 0 Then 0")
        sSQL.AppendLine("                               Else Round((Vl_Preco - Vl_CustoFinal) / Vl_CustoFinal * 100, 2)")
        sSQL.AppendLine("                          End")
        sSQL.AppendLine("")
        ' The aliases drop the underscores, and Vl_CustoFinal becomes VlCustoFina, so the caller
        ' reads the columns by these names.
        sSQL.AppendLine("SELECT   Cd_ProdutoItem As CdProdutoItem,")
        sSQL.AppendLine("         Nm_Produto As NmProduto,")
        sSQL.AppendLine("		 Qt_UnidadeItem As QtUnidadeItem,")
        sSQL.AppendLine("		 Vl_UnitFinal AS VlUnitFinal,")
        sSQL.AppendLine("		 Vl_Despesa As VlDespesa,")
        sSQL.AppendLine("		 Vl_CustoFinal As VlCustoFina,")
        sSQL.AppendLine("		 Vl_PrecoProposto As VlPrecoProposto,")
        sSQL.AppendLine("		 Tx_Margem As TxMargem,")
        sSQL.AppendLine("		 Vl_Preco As VlPreco,")
        sSQL.AppendLine("		 Tx_MargemAtual As TxMargemAtual")
        sSQL.AppendLine("FROM     #PrecoNota")
        sSQL.AppendLine("")

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Recomputes the final unit cost of each item of one entry and copies it into the item's
    ''' Kardex row. The two UPDATEs run in this order because the second reads the Vl_UnitFinal the
    ''' first writes. _incluirLancamentoContaGerencialSQL values stock from Kardex.Vl_Unitario, so
    ''' it sees the new cost only after this batch has run.
    ''' </summary>
    Friend Shared Function _atualizarValorUnitarioFinalSQL() As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("Update ItemNotaEntrada")
        ' The final unit cost is the item's adjusted total divided by its quantity. Total 100, IPI
        ' 10, ICMS ST 5, quantity 2, a general discount share of 1 per unit, item discount 3,
        ' discount rate 10, expenses 4 and freight 0.5 per unit give (100 + 10 + 5 - 2 - 3 - 10 +
        ' 4 + 1) / 2 = 52.5. A zero quantity makes the division, and the statement, fail.
        sSQL.AppendLine("SET    Vl_UnitFinal = (Vl_TotalItem + Vl_IpiItem + Vl_IcmsStItem - (Qt_UnidadeItem * Vl_RateioDescontoGeral) +")
        sSQL.AppendLine("                      (Qt_UnidadeItem * Vl_RateioAcrescimoGeral) - Vl_DescontoItem - (Vl_TotalItem * Tx_DescontoItem / 100) + Vl_Despesas + (Qt_UnidadeItem * Vl_Frete)) / Qt_UnidadeItem")
        sSQL.AppendLine("FROM   ItemNotaEntrada")
        sSQL.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sSQL.AppendLine("       And ItemNotaEntrada.No_Entrada = @NoEntrada")
        ' Repeating the formula in the WHERE limits the write to items whose stored value differs,
        ' so items already up to date are not rewritten.
        sSQL.AppendLine("       And Vl_UnitFinal <> (Vl_TotalItem + Vl_IpiItem + Vl_IcmsStItem - (Qt_UnidadeItem * Vl_RateioDescontoGeral) +")
        sSQL.AppendLine("                           (Qt_UnidadeItem * Vl_RateioAcrescimoGeral) - Vl_DescontoItem - (Vl_TotalItem * Tx_DescontoItem / 100) + Vl_Despesas + (Qt_UnidadeItem * Vl_Frete)) / Qt_UnidadeItem")
        sSQL.AppendLine("")
        sSQL.AppendLine("Update Kardex")
        ' Rows whose Cd_Operacao is 20 or 32, codes the select labels as bonus or donation and as
        ' demonstration entries, get a unit value of 0; all others get the item's final unit cost.
        ' The codes are concatenated into the text as literals, so the batch binds only
        ' @CdPessoaUsuaria and @NoEntrada.
        sSQL.AppendLine("SET    Vl_Unitario = (Case When Cd_Operacao = " & CStr(20) & " Or Cd_Operacao = " & CStr(32) & " Then 0")
        sSQL.AppendLine("                           Else ItemNotaEntrada.Vl_UnitFinal")
        sSQL.AppendLine("                      End)")
        sSQL.AppendLine("FROM   ItemNotaEntrada")
        sSQL.AppendLine("       INNER JOIN Kardex ON Kardex.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("                  And Kardex.Cd_Kardex = ItemNotaEntrada.Cd_Kardex")
        sSQL.AppendLine("WHERE ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sSQL.AppendLine("       And ItemNotaEntrada.No_Entrada =@NoEntrada")
        ' As in the first UPDATE, only Kardex rows whose value differs are written.
        sSQL.AppendLine("       And Kardex.Vl_Unitario <> (Case When Cd_Operacao = " & CStr(20) & " Or Cd_Operacao = " & CStr(32) & " Then 0")
        sSQL.AppendLine("                                       Else ItemNotaEntrada.Vl_UnitFinal")
        sSQL.AppendLine("                                  End)")
        sSQL.AppendLine("")

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Lists the Kardex keys of one note's items whose movement date differs from the note's
    ''' delivery date. The note is selected by user, note type, entry number and supplier. An empty
    ''' result means every item's stock movement is dated on the delivery date.
    ''' </summary>
    Friend Shared Function _ItemNotaEntradaKardexDivergenteSQL() As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("SELECT Kardex.Cd_PessoaUsuaria,")
        sSQL.AppendLine("       Kardex.Cd_Kardex")
        sSQL.AppendLine("FROM   Kardex")
        sSQL.AppendLine("       INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        sSQL.AppendLine("                  And ItemNotaEntrada.Cd_Kardex = Kardex.Cd_Kardex")
        sSQL.AppendLine("       INNER JOIN NotaEntrada ON NotaEntrada.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("                  And NotaEntrada.No_Entrada = ItemNotaEntrada.No_Entrada")
        sSQL.AppendLine("WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sSQL.AppendLine("       And NotaEntrada.Cd_TipoNF = @CdTipoNF")
        sSQL.AppendLine("       And NotaEntrada.No_Entrada = @NoEntrada")
        sSQL.AppendLine("       And NotaEntrada.Cd_Fornecedor = @CdFornecedor")
        sSQL.AppendLine("       And Kardex.Dt_Movimento <> NotaEntrada.Dt_Entrega")
        sSQL.AppendLine("")

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' For each product on one note, copies onto Produto a per-unit ICMS ST base and a rate. Both
    ''' come from the qualifying item of that product with the latest Dt_Emissao, where qualifying
    ''' means tax code 060, 010 or 030 and a positive sum of previous ST, ST and ICMS base. The
    ''' subqueries look at every note of the user, so the values come from whichever note has that
    ''' latest emission date, not necessarily this one.
    ''' </summary>
    Friend Shared Function _atualizarIcmsStNoProdutoSQL()

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("UPDATE Produto")
        sSQL.AppendLine("SET    Vl_BaseCalculoIcmsStAnterior = (SELECT   TOP 1")
        ' The per-unit base adds both ST bases, divides by the quantity and rounds to 6 places:
        ' bases 0 and 200 over 10 units give 20. A zero quantity on the chosen item makes the
        ' division fail.
        sSQL.AppendLine("                                                Round((ItemNotaEntrada.Vl_BaseCalculoIcmsStAnterior + ItemNotaEntrada.Vl_BaseCalculoIcmsSt) / ItemNotaEntrada.Qt_UnidadeItem,6)")
        sSQL.AppendLine("                                       FROM     NotaEntrada")
        sSQL.AppendLine("                                                INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("                                                           And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        sSQL.AppendLine("                                       WHERE    NotaEntrada.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sSQL.AppendLine("                                                And ItemNotaEntrada.Cd_ProdutoItem = Produto.Cd_Produto")
        sSQL.AppendLine("                                                And ItemNotaEntrada.No_SitTributaria IN ('060','010','030')")
        sSQL.AppendLine("                                                And (ItemNotaEntrada.Vl_IcmsStAnterior + ItemNotaEntrada.Vl_IcmsSTItem + Vl_BaseCalculoIcms) > 0")
        sSQL.AppendLine("                                       ORDER BY NotaEntrada.Dt_Emissao Desc),")
        ' The rate adds previous ST, the item's ST and the ICMS amount (base times Tx_Icms / 100),
        ' divides by both ST bases and rounds to a whole percent: 0 + 16 + 100 * 12 / 100 = 28
        ' over 200 gives 14. A non-positive base sum gives 0.
        sSQL.AppendLine("       Tx_IcmsStAnterior = (SELECT   TOP 1")
        sSQL.AppendLine("                                     Case When ItemNotaEntrada.Vl_BaseCalculoIcmsStAnterior + ItemNotaEntrada.Vl_BaseCalculoIcmsSt > 0 Then Round(((ItemNotaEntrada.Vl_IcmsStAnterior + ItemNotaEntrada.Vl_IcmsSTItem + (Vl_BaseCalculoIcms * Tx_Icms / 100)) / (ItemNotaEntrada.Vl_BaseCalculoIcmsStAnterior + ItemNotaEntrada.Vl_BaseCalculoIcmsSt)) * 100,0)")
        sSQL.AppendLine("                                          Else 0")
        sSQL.AppendLine("                                     End")
        sSQL.AppendLine("                            FROM     NotaEntrada")
        sSQL.AppendLine("                                     INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("                                                And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        sSQL.AppendLine("                            WHERE    NotaEntrada.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sSQL.AppendLine("                                     And ItemNotaEntrada.Cd_ProdutoItem = Produto.Cd_Produto")
        sSQL.AppendLine("                                     And ItemNotaEntrada.No_SitTributaria IN ('060','010','030')")
        sSQL.AppendLine("                                     And (ItemNotaEntrada.Vl_IcmsStAnterior + ItemNotaEntrada.Vl_IcmsSTItem + Vl_BaseCalculoIcms) > 0")
        sSQL.AppendLine("                            ORDER BY NotaEntrada.Dt_Emissao Desc)")
        ' The outer FROM limits the update to products on the note with the given user, note type,
        ' number and supplier. A product on several items of that note gets the same values each
        ' time, since the subqueries depend only on the product.
        sSQL.AppendLine("FROM   NotaEntrada")
        sSQL.AppendLine("       INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("                  And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        sSQL.AppendLine("       INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("                  And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        sSQL.AppendLine("WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sSQL.AppendLine("       And NotaEntrada.Cd_TipoNF = @CdTipoNF")
        sSQL.AppendLine("       And NotaEntrada.No_Nota = @NoNota")
        sSQL.AppendLine("       And NotaEntrada.Cd_Fornecedor = @CdFornecedor")


        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Posts one entry to the management accounts. Rows are gathered per process code in
    ''' #tempLanContaGerencial, the non-zero ones are numbered from the 'No_Lancamento' counter and
    ''' stamped with the current 'No_LoteLanContaGerencial' batch, and both counters are then
    ''' advanced. Stock and fixed-asset rows are negative and payable rows positive, so
    ''' _somarLancamentoContaGerencialSQL returns 0 when they balance.
    ''' </summary>
    Friend Shared Function _incluirLancamentoContaGerencialSQL() As String

        Dim sSQL As New System.Text.StringBuilder
        Dim Vl_Lancamento_Excluir As Decimal = 0

        ' The table is created here and dropped at the end of the batch, so the next call on the
        ' same connection can create it again. Its columns match the final insert except
        ' No_LoteLanContaGerencial, which is added during the copy.
        sSQL.AppendLine("CREATE TABLE #tempLanContaGerencial(")
        sSQL.AppendLine("    Cd_PessoaUsuaria int NOT NULL,")
        sSQL.AppendLine("    No_Lancamento int NOT NULL,")
        sSQL.AppendLine("    Cd_ContaGerencial int NOT NULL,")
        sSQL.AppendLine("    Dt_Lancamento datetime NOT NULL,")
        sSQL.AppendLine("    Nm_Historico varchar(80) NULL,")
        sSQL.AppendLine("    Vl_Lancamento money NULL,")
        sSQL.AppendLine("    Fl_IncluidoPorFecDiario bit NULL,")
        sSQL.AppendLine("    No_OrdemLancFecDiario tinyint NULL,")
        sSQL.AppendLine("    Cd_CentroDeResultado int NOT NULL,")
        sSQL.AppendLine("    Cd_Pessoa int NULL,")
        sSQL.AppendLine("    Cd_Caixa int NULL,")
        sSQL.AppendLine("    Cd_Produto int NULL,")
        sSQL.AppendLine("    Cd_ConBan int NULL,")
        sSQL.AppendLine("    No_Recebimento int NULL,")
        sSQL.AppendLine("    No_Entrada int NULL,")
        sSQL.AppendLine("    Cd_ProcessoContaGerencial int NULL)")
        sSQL.AppendLine("")
        sSQL.AppendLine("INSERT INTO #tempLanContaGerencial")
        sSQL.AppendLine("SELECT      NotaEntrada.Cd_PessoaUsuaria,")
        sSQL.AppendLine("            0 As No_Lancamento,")
        sSQL.AppendLine("            ParametroContaGerencial.Cd_ContaEstoque As Cd_ContaGerencial,")
        sSQL.AppendLine("            NotaEntrada.Dt_Entrega As Dt_Lancamento,")
        sSQL.AppendLine("            '' As Nm_Historico,")
        ' Stock rows are built one per product, from items with operation 10, which the select
        ' labels as purchase for resale. Each is valued from the Kardex as quantity times unit
        ' value, rounded to cents, then summed and negated: two items of one product worth 4 x
        ' 2.50 = 10.00 and 5.00 give -15.00. No_Lancamento is 0 here and is replaced when the rows
        ' are copied.
        sSQL.AppendLine("            Sum(Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,2)) * -1 As Vl_Lancamento,")
        sSQL.AppendLine("            0 As Fl_IncluidoPorFecDiario,")
        sSQL.AppendLine("            0 As No_OrdemLancFecDiario,")
        sSQL.AppendLine("            1 As Cd_CentroDeResultado,")
        sSQL.AppendLine("            NULL As Cd_Pessoa,")
        sSQL.AppendLine("            NULL As Cd_Caixa,")
        sSQL.AppendLine("            Produto.Cd_Produto As Cd_Produto,")
        sSQL.AppendLine("            NULL As Cd_ConBan,")
        sSQL.AppendLine("            NULL As No_Recebimento,")
        sSQL.AppendLine("            NotaEntrada.No_Entrada,")
        sSQL.AppendLine("            18 As Cd_ProcessoContaGerencial --COMPRA DE MERCADORIA PARA REVENDA")
        sSQL.AppendLine("FROM        NotaEntrada")
        sSQL.AppendLine("            INNER JOIN ParametroContaGerencial ON ParametroContaGerencial.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("            INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("                       And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        sSQL.AppendLine("            INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("                       And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        sSQL.AppendLine("            INNER JOIN Kardex ON Kardex.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("                       And Kardex.Cd_Kardex = ItemNotaEntrada.Cd_Kardex")
        sSQL.AppendLine("WHERE       NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sSQL.AppendLine("            And NotaEntrada.No_Entrada = @NoEntrada")
        sSQL.AppendLine("            And ItemNotaEntrada.Cd_Operacao = 10")
        sSQL.AppendLine("GROUP BY    NotaEntrada.Cd_PessoaUsuaria,")
        sSQL.AppendLine("            ParametroContaGerencial.Cd_ContaEstoque,")
        sSQL.AppendLine("            NotaEntrada.Dt_Entrega,")
        sSQL.AppendLine("            Produto.Cd_Produto,")
        sSQL.AppendLine("            NotaEntrada.No_Entrada")
        sSQL.AppendLine("")
        sSQL.AppendLine("INSERT INTO #tempLanContaGerencial")
        sSQL.AppendLine("SELECT      NotaEntrada.Cd_PessoaUsuaria,")
        sSQL.AppendLine("            0 As No_Lancamento,")
        sSQL.AppendLine("            ParametroContaGerencial.Cd_ContaAPagar As Cd_ContaGerencial,")
        sSQL.AppendLine("            NotaEntrada.Dt_Entrega As Dt_Lancamento,")
        sSQL.AppendLine("            '' As Nm_Historico,")
        ' Payable rows are built one per ContaAPagar linked to the note through
        ' ContaAPagarDeNotaEntrada on user, supplier, note type and note number. Each carries its
        ' Vl_Debito as stored and its Cd_Pessoa. A note with no payables adds nothing here.
        sSQL.AppendLine("            ContaAPagar.Vl_Debito As Vl_Lancamento,")
        sSQL.AppendLine("            0 As Fl_IncluidoPorFecDiario,")
        sSQL.AppendLine("            0 As No_OrdemLancFecDiario,")
        sSQL.AppendLine("            1 As Cd_CentroDeResultado,")
        sSQL.AppendLine("            ContaAPagar.Cd_Pessoa As Cd_Pessoa,")
        sSQL.AppendLine("            NULL As Cd_Caixa,")
        sSQL.AppendLine("            NULL Cd_Produto,")
        sSQL.AppendLine("            NULL As Cd_ConBan,")
        sSQL.AppendLine("            NULL As No_Recebimento,")
        sSQL.AppendLine("            NotaEntrada.No_Entrada,")
        sSQL.AppendLine("            19 As Cd_ProcessoContaGerencial --CONTA A PAGAR DE NOTA DE ENTRADA")
        sSQL.AppendLine("FROM        NotaEntrada")
        sSQL.AppendLine("            INNER JOIN ParametroContaGerencial ON ParametroContaGerencial.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("            INNER JOIN ContaAPagarDeNotaEntrada ON ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("                       And ContaAPagarDeNotaEntrada.Cd_Fornecedor = NotaEntrada.Cd_Fornecedor")
        sSQL.AppendLine("                       And ContaAPagarDeNotaEntrada.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        sSQL.AppendLine("                       And ContaAPagarDeNotaEntrada.No_Nota = NotaEntrada.No_Nota")
        sSQL.AppendLine("            INNER JOIN ContaAPagar ON ContaAPagar.Cd_PessoaUsuaria = ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("                       And ContaAPagar.No_ContasAPagar = ContaAPagarDeNotaEntrada.No_ContasAPagar")
        sSQL.AppendLine("WHERE       NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sSQL.AppendLine("            And NotaEntrada.No_Entrada = @NoEntrada")
        sSQL.AppendLine("")
        sSQL.AppendLine("INSERT INTO #tempLanContaGerencial")
        sSQL.AppendLine("SELECT      NotaEntrada.Cd_PessoaUsuaria,")
        sSQL.AppendLine("            0 As No_Lancamento,")
        ' Fixed-asset rows are built one per product, from items with operation 41, which the
        ' select labels as a fixed-asset purchase. Their value is summed from the item amounts
        ' rather than from the Kardex.
        sSQL.AppendLine("            ParametroContaGerencial.Cd_ContaAtivoImobilizado As Cd_ContaGerencial,")
        sSQL.AppendLine("            NotaEntrada.Dt_Entrega As Dt_Lancamento,")
        sSQL.AppendLine("            '' As Nm_Historico,")
        ' The fixed-asset value adds up, per product, each item's adjusted amount, then negates
        ' the result. For example, total 100, IPI 10 and quantity 2 with no other adjustments give
        ' 110, written as -110. Freight is not part of this sum.
        sSQL.AppendLine("            Sum((ItemNotaEntrada.Vl_TotalItem + ItemNotaEntrada.Vl_IpiItem +  ItemNotaEntrada.Vl_IcmsStItem - (ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_RateioDescontoGeral) + (ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_RateioAcrescimoGeral) - ItemNotaEntrada.Vl_DescontoItem - (ItemNotaEntrada.Vl_TotalItem * ItemNotaEntrada.Tx_DescontoItem / 100) + ItemNotaEntrada.Vl_Despesas)) * -1 As Vl_Lancamento,")
        sSQL.AppendLine("            0 As Fl_IncluidoPorFecDiario,")
        sSQL.AppendLine("            0 As No_OrdemLancFecDiario,")
        sSQL.AppendLine("            1 As Cd_CentroDeResultado,")
        sSQL.AppendLine("            NULL As Cd_Pessoa,")
        sSQL.AppendLine("            NULL As Cd_Caixa,")
        sSQL.AppendLine("            Produto.Cd_Produto As Cd_Produto,")
        sSQL.AppendLine("            NULL As Cd_ConBan,")
        sSQL.AppendLine("            NULL As No_Recebimento,")
        sSQL.AppendLine("            NotaEntrada.No_Entrada,")
        sSQL.AppendLine("            20 As Cd_ProcessoContaGerencial --COMPRA PARA O ATIVO IMOBILIZADO")
        sSQL.AppendLine("FROM        NotaEntrada")
        sSQL.AppendLine("            INNER JOIN ParametroContaGerencial ON ParametroContaGerencial.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("            INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("                       And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        sSQL.AppendLine("            INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("                       And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        sSQL.AppendLine("WHERE       NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sSQL.AppendLine("            And NotaEntrada.No_Entrada = @NoEntrada")
        sSQL.AppendLine("            And ItemNotaEntrada.Cd_Operacao = 41")
        sSQL.AppendLine("GROUP BY    NotaEntrada.Cd_PessoaUsuaria,")
        sSQL.AppendLine("            ParametroContaGerencial.Cd_ContaAtivoImobilizado,")
        sSQL.AppendLine("            NotaEntrada.Dt_Entrega,")
        sSQL.AppendLine("            Produto.Cd_Produto,")
        sSQL.AppendLine("            NotaEntrada.No_Entrada")
        sSQL.AppendLine("")
        ' Copies the gathered rows into LanContaGerencial, adding the final numbers and the batch
        ' number.
        sSQL.AppendLine("INSERT INTO LanContaGerencial(")
        sSQL.AppendLine("            Cd_PessoaUsuaria,")
        sSQL.AppendLine("            No_Lancamento,")
        sSQL.AppendLine("            Cd_ContaGerencial,")
        sSQL.AppendLine("            No_LoteLanContaGerencial,")
        sSQL.AppendLine("            Dt_Lancamento,")
        sSQL.AppendLine("            Nm_Historico,")
        sSQL.AppendLine("            Vl_Lancamento,")
        sSQL.AppendLine("            Fl_IncluidoPorFecDiario,")
        sSQL.AppendLine("            No_OrdemLancFecDiario,")
        sSQL.AppendLine("            Cd_CentroDeResultado,")
        sSQL.AppendLine("            Cd_Pessoa,")
        sSQL.AppendLine("            Cd_Caixa,")
        sSQL.AppendLine("            Cd_Produto,")
        sSQL.AppendLine("            Cd_ConBan,")
        sSQL.AppendLine("            No_Recebimento,")
        sSQL.AppendLine("            No_Entrada,")
        sSQL.AppendLine("            Cd_ProcessoContaGerencial)")
        sSQL.AppendLine("SELECT      Cd_PessoaUsuaria,")
        ' Each row gets the counter value plus its position when ordered by process code. With the
        ' counter at 500, two stock rows and one payable row get 501, 502 and 503. Rows with the
        ' same process code are numbered in no set order among themselves.
        sSQL.AppendLine("            SequenciadorGeral.No_Sequencial + ROW_NUMBER() OVER(ORDER BY Cd_ProcessoContaGerencial) As No_Lancamento,")
        sSQL.AppendLine("            Cd_ContaGerencial,")
        ' Every row of this run gets the same batch number, the counter's current value. That
        ' counter is advanced only after the insert.
        sSQL.AppendLine("            (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'No_LoteLanContaGerencial') As No_LoteLanContaGerencial,")
        sSQL.AppendLine("            Dt_Lancamento,")
        sSQL.AppendLine("            Nm_Historico,")
        sSQL.AppendLine("            Vl_Lancamento,")
        sSQL.AppendLine("            Fl_IncluidoPorFecDiario,")
        sSQL.AppendLine("            No_OrdemLancFecDiario,")
        sSQL.AppendLine("            Cd_CentroDeResultado,")
        sSQL.AppendLine("            Cd_Pessoa,")
        sSQL.AppendLine("            Cd_Caixa,")
        sSQL.AppendLine("            Cd_Produto,")
        sSQL.AppendLine("            Cd_ConBan,")
        sSQL.AppendLine("            No_Recebimento,")
        sSQL.AppendLine("            No_Entrada,")
        sSQL.AppendLine("            Cd_ProcessoContaGerencial")
        ' The cross join with SequenciadorGeral, filtered to the 'No_Lancamento' row, supplies the
        ' base number. If that counter row is missing, nothing is inserted.
        sSQL.AppendLine("FROM        #tempLanContaGerencial,SequenciadorGeral")
        sSQL.AppendLine("WHERE       SequenciadorGeral.Nm_Atributo = 'No_Lancamento'")
        ' Zero-value rows are left out before ROW_NUMBER is computed, so the numbers stay
        ' consecutive. Had the second stock row been 0, the remaining rows would get 501 and 502.
        sSQL.AppendLine("            And Vl_Lancamento <> 0")
        ' The counter is set to the highest No_Lancamento in the whole table, 503 in the example,
        ' rather than incremented. When nothing was inserted, it takes the table's existing
        ' maximum.
        sSQL.AppendLine("Update      SequenciadorGeral")
        sSQL.AppendLine("Set         No_Sequencial = (Select MAX(No_Lancamento) FROM LanContaGerencial)")
        sSQL.AppendLine("WHERE       Nm_Atributo = 'No_Lancamento'")
        sSQL.AppendLine("")
        ' The batch counter moves on by one on every call, even when no row was inserted.
        sSQL.AppendLine("Update      SequenciadorGeral")
        sSQL.AppendLine("SET         No_Sequencial = No_Sequencial + 1")
        sSQL.AppendLine("WHERE       Nm_Atributo = 'No_LoteLanContaGerencial'")
        sSQL.AppendLine("")
        sSQL.AppendLine("DROP TABLE #tempLanContaGerencial")
        sSQL.AppendLine("")

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Removes the entry's postings for process codes 18, 19 and 20, exactly the codes
    ''' _incluirLancamentoContaGerencialSQL writes. Running this first makes the insert replace the
    ''' entry's postings rather than add a second set. Postings of the entry under other process
    ''' codes stay.
    ''' </summary>
    Friend Shared Function _excluirLancamentoContaGerencialSQL() As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("DELETE")
        sSQL.AppendLine("FROM   LanContaGerencial")
        sSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sSQL.AppendLine("       And Cd_ProcessoContaGerencial IN(18,19,20)")
        sSQL.AppendLine("       And No_Entrada = @NoEntrada")

        Return sSQL.ToString

    End Function


    ''' <summary>
    ''' Sums every posting of the entry, whatever its process code, and gives 0 when there are none.
    ''' A stock row of -150 and a payable of 150, with no fixed-asset rows, give 0.
    ''' </summary>
    Friend Shared Function _somarLancamentoContaGerencialSQL() As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("SELECT  IsNull(Sum(Vl_Lancamento),0) As Vl_Lancamento")
        sSQL.AppendLine("FROM    LanContaGerencial")
        sSQL.AppendLine("WHERE   Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sSQL.AppendLine("        And No_Entrada = @NoEntrada")
        sSQL.AppendLine("")

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Returns, for each item number of one entry, the item's accounting value next to the sum of
    ''' its entry-register values (ICMS base, exempt or untaxed, and other), so the two can be
    ''' compared line by line.
    ''' </summary>
    Friend Shared Function _registroDeSaidaInconsistenteSQL() As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("SELECT   ItemNotaEntrada.No_Item,")
        ' The accounting value is the item total less the discounts plus ST, IPI, expenses per
        ' unit and FCP ST. Total 100, discount 2, rate 5 (5.00), general share 0.1 on 10 units
        ' (1.00), ST 3, IPI 4, expenses 0.2 on 10 units (2.00) and FCP ST 0.5 give 101.5.
        sSQL.AppendLine("         Sum(ItemNotaEntrada.Vl_TotalItem - ItemNotaEntrada.Vl_DescontoItem - Round((ItemNotaEntrada.Vl_TotalItem * ItemNotaEntrada.Tx_DescontoItem / 100), 2) - Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_RateioDescontoGeral, 2) + Round(ItemNotaEntrada.Vl_IcmsSTItem, 2) + Round(ItemNotaEntrada.Vl_IpiItem, 2) + Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_Despesas, 2) + ItemNotaEntrada.Vl_FCPSTItem) As Vl_Contabil,")
        ' With register values of 80, 21.5 and 0, the counterpart is 101.5 and matches the
        ' accounting value in the example above.
        sSQL.AppendLine("         Sum(ItemNotaEntrada.Vl_BaseCalculoICMSRegistroEntrada) +")
        sSQL.AppendLine("         Sum(ItemNotaEntrada.Vl_IsentasOuNaoTributadaRegistroEntrada) +")
        sSQL.AppendLine("         Sum(ItemNotaEntrada.Vl_OutrasRegistroEntrada) As Vl_Contrapartida")
        sSQL.AppendLine("FROM     NotaEntrada")
        sSQL.AppendLine("         INNER JOIN ItemNotaEntrada On ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("                    And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        ' The inner join to CFOP drops items whose Cd_CfopItem has no CFOP row.
        sSQL.AppendLine("         INNER JOIN CFOP On CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
        sSQL.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sSQL.AppendLine("         And NotaEntrada.No_Entrada = @NoEntrada")
        sSQL.AppendLine("GROUP BY ItemNotaEntrada.No_Item")
        sSQL.AppendLine("")

        Return sSQL.ToString

    End Function

    Friend Shared Function _obterValorItemPorOperacaoSQL() As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("SELECT IsNULL(Sum(Round(ItemNotaEntrada.Vl_TotalItem - ItemNotaEntrada.Vl_DescontoItem - Round((ItemNotaEntrada.Vl_TotalItem * ItemNotaEntrada.Tx_DescontoItem / 100), 2) - Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_RateioDescontoGeral, 2) + Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_Despesas, 2) + Round(ItemNotaEntrada.Vl_IcmsSTItem, 2) + Round(ItemNotaEntrada.Vl_FCPSTItem, 2) + Round(ItemNotaEntrada.Vl_IpiItem, 2),2)),0) As Vl_TotalProduto")
        sSQL.AppendLine("FROM   ItemNotaEntrada")
        sSQL.AppendLine("       INNER JOIN NotaEntrada ON NotaEntrada.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("                              And NotaEntrada.No_Entrada = ItemNotaEntrada.No_Entrada")
        sSQL.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sSQL.AppendLine("       And ItemNotaEntrada.No_Entrada = @NoEntrada")
        sSQL.AppendLine("       And ItemNotaEntrada.Cd_Operacao = @CdOperacao")

        Return sSQL.ToString

    End Function
    ''' <summary>
    ''' Sums the debit of every payable linked to one note by user, supplier, note type and note
    ''' number. IsNull returns 0 when the note has none.
    ''' </summary>
    Friend Shared Function _valorTotalContasAPagarSQL() As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("SELECT IsNull(Sum(ContaAPagar.Vl_Debito),0) As SomaDeVl_Debito")
        sSQL.AppendLine("FROM   ContaAPagarDeNotaEntrada")
        sSQL.AppendLine("       INNER JOIN ContaAPagar On ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria = ContaAPagar.Cd_PessoaUsuaria")
        sSQL.AppendLine("                  And ContaAPagarDeNotaEntrada.No_ContasAPagar = ContaAPagar.No_ContasAPagar")
        sSQL.AppendLine("WHERE  ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sSQL.AppendLine("       And ContaAPagarDeNotaEntrada.Cd_Fornecedor = @CdFornecedor")
        sSQL.AppendLine("       And ContaAPagarDeNotaEntrada.Cd_TipoNF = @CdTipoNF")
        sSQL.AppendLine("       And ContaAPagarDeNotaEntrada.No_Nota = @NoNota")

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Gives the same sum for payables linked to an expense number instead of a note, again 0 when
    ''' there are none.
    ''' </summary>
    Friend Shared Function _valorTotalContasAPagarDeDespesaSQL() As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("SELECT IsNull(Sum(ContaAPagar.Vl_Debito),0) As SomaDeVl_Debito")
        sSQL.AppendLine("FROM   ContaAPagarDeDespesa")
        sSQL.AppendLine("       INNER JOIN ContaAPagar On ContaAPagarDeDespesa.Cd_PessoaUsuaria = ContaAPagar.Cd_PessoaUsuaria")
        sSQL.AppendLine("                  And ContaAPagarDeDespesa.No_ContasAPagar = ContaAPagar.No_ContasAPagar")
        sSQL.AppendLine("WHERE  ContaAPagarDeDespesa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sSQL.AppendLine("       And ContaAPagarDeDespesa.No_Despesa = @NoDespesa")
        sSQL.AppendLine("")

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Sums the principal of the expense's payments that go through PagamentoPorCaixa and negates
    ''' the total. Payments of 100 and 50 give -150, and none give 0.
    ''' </summary>
    Friend Shared Function _valorTotalDeDespesaPagaPeloCaixaGeralSQL() As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("SELECT IsNull(Sum(Pagamento.Vl_Principal),0) * -1 As SomaDeVl_Debito")
        sSQL.AppendLine("FROM   PagamentoDeDespesa")
        sSQL.AppendLine("       INNER JOIN PagamentoPorCaixa On PagamentoPorCaixa.Cd_PessoaUsuaria = PagamentoDeDespesa.Cd_PessoaUsuaria")
        sSQL.AppendLine("                  And PagamentoPorCaixa.Cd_Pagamento = PagamentoDeDespesa.Cd_Pagamento")
        sSQL.AppendLine("       INNER JOIN Pagamento ON Pagamento.Cd_PessoaUsuaria = PagamentoPorCaixa.Cd_PessoaUsuaria")
        sSQL.AppendLine("                  And Pagamento.Cd_Pagamento = PagamentoPorCaixa.Cd_Pagamento")
        sSQL.AppendLine("WHERE  PagamentoDeDespesa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sSQL.AppendLine("       And PagamentoDeDespesa.No_Despesa = @NoDespesa")
        sSQL.AppendLine("")

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Lists each distinct item CFOP of one entry once. GROUP BY works like DISTINCT here, and an
    ''' entry with no items returns no rows.
    ''' </summary>
    Friend Shared Function _CFOPsItensSQL() As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("SELECT   ItemNotaEntrada.Cd_CfopItem As Cd_Cfop")
        sSQL.AppendLine("FROM     ItemNotaEntrada")
        sSQL.AppendLine("WHERE    ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sSQL.AppendLine("         And ItemNotaEntrada.No_Entrada = @NoEntrada")
        sSQL.AppendLine("GROUP BY ItemNotaEntrada.Cd_CfopItem")
        sSQL.AppendLine("")

        Return sSQL.ToString

    End Function


    Friend Shared Function _todasEntradasDeCombustivelForamConcluidasSQL() As String

        Dim sSQL As New System.Text.StringBuilder

        sSQL.AppendLine("SELECT *")
        sSQL.AppendLine("FROM   NotaEntrada")
        sSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sSQL.AppendLine("       AND Ic_Concluido = 0")
        sSQL.AppendLine("       AND Exists(SELECT *")
        sSQL.AppendLine("                  FROM   ItemNotaEntrada")
        sSQL.AppendLine("                         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("                                           AND Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        sSQL.AppendLine("                  WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sSQL.AppendLine("                         AND ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        sSQL.AppendLine("                         AND IsNull(Produto.Fl_VendBomba,0) <> 0)")
        ' Each stored date is cut to its date part before comparing, so its time of day does not
        ' prevent a match. A @DtFechamento bound with a time other than midnight matches nothing,
        ' since the date side compares at midnight.
        sSQL.AppendLine("       AND (Convert(Date,Dt_Entrega) = @DtFechamento")
        sSQL.AppendLine("            OR Convert(Date,Dt_Saida) = @DtFechamento")
        sSQL.AppendLine("            OR Convert(Date,Dt_Emissao) = @DtFechamento)")
        sSQL.AppendLine("")


        Return sSQL.ToString

    End Function

End Class
