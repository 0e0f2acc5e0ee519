' Builds the SQL Server statement text for reading, checking, inserting, updating and deleting
' rows of the LogNtkPosWeb table. It also builds one batch that hands out the next number from a
' shared counter table. Every function is Shared and returns a new string; none of them runs SQL
' or keeps state, so the caller opens the connection, binds the named @ parameters and executes.
' The filtered SELECTs add a condition only for each argument that is not zero, while the UPDATE
' and DELETE always key on the pair Cd_PessoaUsuaria and No_LogNtkPosWeb. The SELECT filters use
' parameter names without underscores, unlike the write statements, so callers bind two different
' sets of names.
Imports BriviLio.Valor.Comum


''' <summary>
''' The class holds no fields, and each function starts from its own empty StringBuilder, so calls
''' are independent of each other and can be made in any order.
''' </summary>
Friend Class LogNtkPosWebDALSQL

    ''' <summary>
    ''' Returns a batch rather than a single statement. The SELECT yields the number as
    ''' No_Sequencial, and the UPDATE and COMMIT after it yield no rows, so the caller reads the
    ''' first result set. It takes no parameters because the attribute name is fixed in the text.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        ' AppendLine ends each piece with a line break, so keywords on separate pieces, such as
        ' the end of one statement and the start of the next, stay apart without explicit spaces
        ' or semicolons.
        Dim Sql As New System.Text.StringBuilder


        ' The current counter is read before the UPDATE below raises it, so this returns the
        ' value before the increment. The counter digits and Parametro.No_BD are joined as
        ' text and then read as one integer: a counter of 57 and No_BD of 3 give "573", which
        ' is 573. The conversion fails if the joined digits go past the integer range of
        ' 2147483647.
        ' The read and the increment run in one transaction, and the counter row stays locked
        ' from the SELECT until the COMMIT.
        Sql.AppendLine("BEGIN TRANSACTION")
        ' SequenciadorGeral and Parametro are listed with no join condition. The SELECT therefore
        ' returns one row for each Parametro row paired with the matching counter row, and the
        ' caller gets a single number only when Parametro has a single row.
        Sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' Because UPDLOCK is held until the COMMIT, a second caller running the same batch waits
        ' at this SELECT instead of reading the same counter value. Without it, two callers could
        ' read the counter before either UPDATE ran, and both would receive the same number.
        Sql.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro")
        ' If no SequenciadorGeral row has this attribute name, the SELECT returns no rows and the
        ' UPDATE changes nothing. The counter is not created here, and the caller receives an
        ' empty result.
        Sql.AppendLine("WHERE  Nm_Atributo = 'No_LogNtkPosWeb'")
        ' The UPDATE repeats the same filter, so it raises the very row that was just read.
        ' Continuing the example above, the counter goes from 57 to 58, and the next caller then
        ' gets "583", which is 583.
        Sql.AppendLine("UPDATE SequenciadorGeral ")
        Sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        Sql.AppendLine("WHERE  Nm_Atributo = 'No_LogNtkPosWeb'")
        Sql.AppendLine("COMMIT TRANSACTION")


        ' The text carries no parameters, so it can be executed as it is. Each execution hands out
        ' a new number; two runs in a row with No_BD 3 and a starting counter of 57 give 573 and
        ' then 583.
        Return Sql.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = Nothing _
                                        , Optional ByVal NoLogNtkPosWeb As Integer = Nothing _
                                        , Optional ByVal NoTransacaoTEF As Integer = Nothing _
                                        ) As String

        Dim Sql As New System.Text.StringBuilder


        ' The same column list is repeated in _obterSQLSelect and, without the checksum, in
        ' _existeSQLSelect. A column added to the table appears in query results only once it is
        ' added to each copy.
        Sql.AppendLine("SELECT ")

        Sql.AppendLine("       LogNtkPosWeb.AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente,")
        Sql.AppendLine("       LogNtkPosWeb.AUTHCODE_CodigoDeAutorizacao,")
        Sql.AppendLine("       LogNtkPosWeb.AUTHSYST_NomeAdquirente,")
        Sql.AppendLine("       LogNtkPosWeb.AUTLOCREF_IdentificadorTransacaoExclusivoSistema,")
        Sql.AppendLine("       LogNtkPosWeb.AUTMERCHID_IdentificadorComercianteAdquirente,")
        Sql.AppendLine("       LogNtkPosWeb.AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador,")
        Sql.AppendLine("       LogNtkPosWeb.BOARDINGTAX_ValorDaTaxaEmbarque,")
        Sql.AppendLine("       LogNtkPosWeb.CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback,")
        Sql.AppendLine("       LogNtkPosWeb.CARDNAME_NomeDoCartaoOuEmissor,")
        Sql.AppendLine("       LogNtkPosWeb.CARDPARCPAN_NumeroCartaoMascarado,")
        Sql.AppendLine("       LogNtkPosWeb.CARDTYPE_ModalidadeTransacaoCartao,")
        Sql.AppendLine("       LogNtkPosWeb.CASHBACKAMT_ValorDoSaqueTroco,")
        Sql.AppendLine("       LogNtkPosWeb.Cd_PessoaUsuaria,")
        Sql.AppendLine("       LogNtkPosWeb.CHOLDVERIF_verificaçãoOfflineDaSenha,")
        Sql.AppendLine("       LogNtkPosWeb.CURRENCY_CodigoDeMoeda,")
        Sql.AppendLine("       LogNtkPosWeb.DATETIME_DataHoraTransacao,")
        Sql.AppendLine("       LogNtkPosWeb.DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor,")
        Sql.AppendLine("       LogNtkPosWeb.DUEAMNT_ValorPeloUsuario,")
        Sql.AppendLine("       LogNtkPosWeb.FINTYPE_ModalidadeFinanciamentoDaTransacao,")
        Sql.AppendLine("       LogNtkPosWeb.FISCALREF_NumeroDaFatura,")
        Sql.AppendLine("       LogNtkPosWeb.Ic_Sincronizado,")
        Sql.AppendLine("       LogNtkPosWeb.INSTALLMDATE_DadosVencimentoPrimeiraParcela,")
        Sql.AppendLine("       LogNtkPosWeb.INSTALLMENTS_QuantidadeDeParcelas,")
        Sql.AppendLine("       LogNtkPosWeb.LANGUAGE_IdiomaUsadoParaInterfaceComCliente,")
        Sql.AppendLine("       LogNtkPosWeb.MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial,")
        Sql.AppendLine("       LogNtkPosWeb.MERCHADDDATA2_NiveisAdicionaisNegocio,")
        Sql.AppendLine("       LogNtkPosWeb.MERCHADDDATA3_DadosAdicionaisNegocio,")
        Sql.AppendLine("       LogNtkPosWeb.MERCHADDDATA4_DadosAdicionaisNegocio,")
        Sql.AppendLine("       LogNtkPosWeb.MERCHANTCNPJCPF_CnpjOuCPF,")
        Sql.AppendLine("       LogNtkPosWeb.No_BDFezAtualizacao,")
        Sql.AppendLine("       LogNtkPosWeb.No_LogNtkPosWeb,")
        Sql.AppendLine("       LogNtkPosWeb.No_TransacaoTEF,")
        Sql.AppendLine("       LogNtkPosWeb.OPERATION_TransacaoRealizada,")
        Sql.AppendLine("       LogNtkPosWeb.PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente,")
        Sql.AppendLine("       LogNtkPosWeb.PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente,")
        Sql.AppendLine("       LogNtkPosWeb.PNDAUTLOCREF_ReferenciaParaOrganizacaoErro,")
        Sql.AppendLine("       LogNtkPosWeb.PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente,")
        Sql.AppendLine("       LogNtkPosWeb.PRODUCTNAME_NomeTipoProdutoUtilizado,")
        Sql.AppendLine("       LogNtkPosWeb.RCPTCHOLDER_ComprovanteViaPortador,")
        Sql.AppendLine("       LogNtkPosWeb.RCPTCHSHORT_ComprovanteViaReduzida,")
        Sql.AppendLine("       LogNtkPosWeb.RCPTFULL_ComprovanteViaCompleta,")
        Sql.AppendLine("       LogNtkPosWeb.RCPTMERCH_ComprovanteViaEstabelecimento,")
        Sql.AppendLine("       LogNtkPosWeb.READJUSTEDAMNT_ValorTotalDaTransacaoReajustado,")
        Sql.AppendLine("       LogNtkPosWeb.REQNUM_IdentificadorExclusivoTransacao,")
        Sql.AppendLine("       LogNtkPosWeb.RESULT_CasoSejaExecutadoFuncaoRetornada,")
        Sql.AppendLine("       LogNtkPosWeb.RESULTMSG_CodigoDeErro,")
        Sql.AppendLine("       LogNtkPosWeb.TIPAMOUNT_ValorDaTaxaDeServico,")
        Sql.AppendLine("       LogNtkPosWeb.TOTAMNT_ValorFinalTransacao,")
        Sql.AppendLine("       LogNtkPosWeb.TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal,")
        Sql.AppendLine("       LogNtkPosWeb.TRNORIGDATE_DataTransacaoOriginal,")
        Sql.AppendLine("       LogNtkPosWeb.TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal,")
        Sql.AppendLine("       LogNtkPosWeb.TRNORIGTIME_HorarioTransacaoOriginal,")
        Sql.AppendLine("       LogNtkPosWeb.VIRTMERCH_IdentificadorComercianteSistema,")
        ' BINARY_CHECKSUM(*) is computed over every column of the row, not just the columns listed
        ' above. Changing a column value usually changes the number, but two different rows can
        ' share a checksum. Columns of types such as text, ntext, image and xml are left out of
        ' the computation.
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   LogNtkPosWeb")


        ' Where starts as False. The tests below compare it with Nothing, which for a Boolean is
        ' False, so the first active filter writes WHERE and sets the flag, and each later active
        ' filter writes And instead.
        Dim Where As Boolean

        ' For an Integer, comparing with Nothing means comparing with 0, so any nonzero value adds
        ' the condition, including a negative one.
        If CdPessoaUsuaria <> Nothing Then
            If Where = Nothing Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("LogNtkPosWeb.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' The order of these blocks only sets the order of the conditions in the text. All
        ' conditions are joined with And, so the matching rows are the same whichever condition
        ' comes first.
        If NoLogNtkPosWeb <> Nothing Then
            If Where = Nothing Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("LogNtkPosWeb.No_LogNtkPosWeb=@NoLogNtkPosWeb")
        End If

        ' NoTransacaoTEF is a filter that only this builder offers; the other SELECT builders
        ' filter on the user and log number alone.
        If NoTransacaoTEF <> Nothing Then
            If Where = Nothing Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("LogNtkPosWeb.No_TransacaoTEF=@NoTransacaoTEF")
        End If


        Return Sql.ToString

    End Function

    ''' <summary>
    ''' Builds the same column list and checksum as _consultarSQLSelect, filtered only by the user
    ''' and the log number. The arguments are ByRef but are only read, so the caller's variables are
    ''' left unchanged. With both arguments nonzero, the filter uses the same pair of columns that
    ''' the UPDATE and DELETE below use. With both at 0, the query reads the whole table.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkPosWeb As Integer) As String
        Dim Sql As New System.Text.StringBuilder


        Sql.AppendLine("SELECT ")

        Sql.AppendLine("       LogNtkPosWeb.AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente,")
        Sql.AppendLine("       LogNtkPosWeb.AUTHCODE_CodigoDeAutorizacao,")
        Sql.AppendLine("       LogNtkPosWeb.AUTHSYST_NomeAdquirente,")
        Sql.AppendLine("       LogNtkPosWeb.AUTLOCREF_IdentificadorTransacaoExclusivoSistema,")
        Sql.AppendLine("       LogNtkPosWeb.AUTMERCHID_IdentificadorComercianteAdquirente,")
        Sql.AppendLine("       LogNtkPosWeb.AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador,")
        Sql.AppendLine("       LogNtkPosWeb.BOARDINGTAX_ValorDaTaxaEmbarque,")
        Sql.AppendLine("       LogNtkPosWeb.CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback,")
        Sql.AppendLine("       LogNtkPosWeb.CARDNAME_NomeDoCartaoOuEmissor,")
        Sql.AppendLine("       LogNtkPosWeb.CARDPARCPAN_NumeroCartaoMascarado,")
        Sql.AppendLine("       LogNtkPosWeb.CARDTYPE_ModalidadeTransacaoCartao,")
        Sql.AppendLine("       LogNtkPosWeb.CASHBACKAMT_ValorDoSaqueTroco,")
        Sql.AppendLine("       LogNtkPosWeb.Cd_PessoaUsuaria,")
        Sql.AppendLine("       LogNtkPosWeb.CHOLDVERIF_verificaçãoOfflineDaSenha,")
        Sql.AppendLine("       LogNtkPosWeb.CURRENCY_CodigoDeMoeda,")
        Sql.AppendLine("       LogNtkPosWeb.DATETIME_DataHoraTransacao,")
        Sql.AppendLine("       LogNtkPosWeb.DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor,")
        Sql.AppendLine("       LogNtkPosWeb.DUEAMNT_ValorPeloUsuario,")
        Sql.AppendLine("       LogNtkPosWeb.FINTYPE_ModalidadeFinanciamentoDaTransacao,")
        Sql.AppendLine("       LogNtkPosWeb.FISCALREF_NumeroDaFatura,")
        Sql.AppendLine("       LogNtkPosWeb.Ic_Sincronizado,")
        Sql.AppendLine("       LogNtkPosWeb.INSTALLMDATE_DadosVencimentoPrimeiraParcela,")
        Sql.AppendLine("       LogNtkPosWeb.INSTALLMENTS_QuantidadeDeParcelas,")
        Sql.AppendLine("       LogNtkPosWeb.LANGUAGE_IdiomaUsadoParaInterfaceComCliente,")
        Sql.AppendLine("       LogNtkPosWeb.MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial,")
        Sql.AppendLine("       LogNtkPosWeb.MERCHADDDATA2_NiveisAdicionaisNegocio,")
        Sql.AppendLine("       LogNtkPosWeb.MERCHADDDATA3_DadosAdicionaisNegocio,")
        Sql.AppendLine("       LogNtkPosWeb.MERCHADDDATA4_DadosAdicionaisNegocio,")
        Sql.AppendLine("       LogNtkPosWeb.MERCHANTCNPJCPF_CnpjOuCPF,")
        Sql.AppendLine("       LogNtkPosWeb.No_BDFezAtualizacao,")
        Sql.AppendLine("       LogNtkPosWeb.No_LogNtkPosWeb,")
        Sql.AppendLine("       LogNtkPosWeb.No_TransacaoTEF,")
        Sql.AppendLine("       LogNtkPosWeb.OPERATION_TransacaoRealizada,")
        Sql.AppendLine("       LogNtkPosWeb.PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente,")
        Sql.AppendLine("       LogNtkPosWeb.PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente,")
        Sql.AppendLine("       LogNtkPosWeb.PNDAUTLOCREF_ReferenciaParaOrganizacaoErro,")
        Sql.AppendLine("       LogNtkPosWeb.PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente,")
        Sql.AppendLine("       LogNtkPosWeb.PRODUCTNAME_NomeTipoProdutoUtilizado,")
        Sql.AppendLine("       LogNtkPosWeb.RCPTCHOLDER_ComprovanteViaPortador,")
        Sql.AppendLine("       LogNtkPosWeb.RCPTCHSHORT_ComprovanteViaReduzida,")
        Sql.AppendLine("       LogNtkPosWeb.RCPTFULL_ComprovanteViaCompleta,")
        Sql.AppendLine("       LogNtkPosWeb.RCPTMERCH_ComprovanteViaEstabelecimento,")
        Sql.AppendLine("       LogNtkPosWeb.READJUSTEDAMNT_ValorTotalDaTransacaoReajustado,")
        Sql.AppendLine("       LogNtkPosWeb.REQNUM_IdentificadorExclusivoTransacao,")
        Sql.AppendLine("       LogNtkPosWeb.RESULT_CasoSejaExecutadoFuncaoRetornada,")
        Sql.AppendLine("       LogNtkPosWeb.RESULTMSG_CodigoDeErro,")
        Sql.AppendLine("       LogNtkPosWeb.TIPAMOUNT_ValorDaTaxaDeServico,")
        Sql.AppendLine("       LogNtkPosWeb.TOTAMNT_ValorFinalTransacao,")
        Sql.AppendLine("       LogNtkPosWeb.TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal,")
        Sql.AppendLine("       LogNtkPosWeb.TRNORIGDATE_DataTransacaoOriginal,")
        Sql.AppendLine("       LogNtkPosWeb.TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal,")
        Sql.AppendLine("       LogNtkPosWeb.TRNORIGTIME_HorarioTransacaoOriginal,")
        Sql.AppendLine("       LogNtkPosWeb.VIRTMERCH_IdentificadorComercianteSistema,")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   LogNtkPosWeb")

        ' The flag is local, so each call starts with no WHERE written, whatever earlier calls
        ' produced.
        Dim Where As Boolean

        ' As in _consultarSQLSelect, 0 means no filter here. A caller passing 0 for NoLogNtkPosWeb
        ' gets every row of that user, not an empty result.
        If CdPessoaUsuaria <> Nothing Then
            If Where = Nothing Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("LogNtkPosWeb.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoLogNtkPosWeb <> Nothing Then
            If Where = Nothing Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("LogNtkPosWeb.No_LogNtkPosWeb=@NoLogNtkPosWeb")
        End If


        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Builds the same filtered SELECT as _obterSQLSelect but without the No_CheckSum column. It
    ''' returns whole rows rather than a count, so the presence of a record is read from whether the
    ''' result has any row. With both arguments at 0, every row of the table qualifies.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkPosWeb As Integer) As String
        Dim Sql As New System.Text.StringBuilder


        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       LogNtkPosWeb.AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente,")
        Sql.AppendLine("       LogNtkPosWeb.AUTHCODE_CodigoDeAutorizacao,")
        Sql.AppendLine("       LogNtkPosWeb.AUTHSYST_NomeAdquirente,")
        Sql.AppendLine("       LogNtkPosWeb.AUTLOCREF_IdentificadorTransacaoExclusivoSistema,")
        Sql.AppendLine("       LogNtkPosWeb.AUTMERCHID_IdentificadorComercianteAdquirente,")
        Sql.AppendLine("       LogNtkPosWeb.AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador,")
        Sql.AppendLine("       LogNtkPosWeb.BOARDINGTAX_ValorDaTaxaEmbarque,")
        Sql.AppendLine("       LogNtkPosWeb.CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback,")
        Sql.AppendLine("       LogNtkPosWeb.CARDNAME_NomeDoCartaoOuEmissor,")
        Sql.AppendLine("       LogNtkPosWeb.CARDPARCPAN_NumeroCartaoMascarado,")
        Sql.AppendLine("       LogNtkPosWeb.CARDTYPE_ModalidadeTransacaoCartao,")
        Sql.AppendLine("       LogNtkPosWeb.CASHBACKAMT_ValorDoSaqueTroco,")
        Sql.AppendLine("       LogNtkPosWeb.Cd_PessoaUsuaria,")
        Sql.AppendLine("       LogNtkPosWeb.CHOLDVERIF_verificaçãoOfflineDaSenha,")
        Sql.AppendLine("       LogNtkPosWeb.CURRENCY_CodigoDeMoeda,")
        Sql.AppendLine("       LogNtkPosWeb.DATETIME_DataHoraTransacao,")
        Sql.AppendLine("       LogNtkPosWeb.DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor,")
        Sql.AppendLine("       LogNtkPosWeb.DUEAMNT_ValorPeloUsuario,")
        Sql.AppendLine("       LogNtkPosWeb.FINTYPE_ModalidadeFinanciamentoDaTransacao,")
        Sql.AppendLine("       LogNtkPosWeb.FISCALREF_NumeroDaFatura,")
        Sql.AppendLine("       LogNtkPosWeb.Ic_Sincronizado,")
        Sql.AppendLine("       LogNtkPosWeb.INSTALLMDATE_DadosVencimentoPrimeiraParcela,")
        Sql.AppendLine("       LogNtkPosWeb.INSTALLMENTS_QuantidadeDeParcelas,")
        Sql.AppendLine("       LogNtkPosWeb.LANGUAGE_IdiomaUsadoParaInterfaceComCliente,")
        Sql.AppendLine("       LogNtkPosWeb.MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial,")
        Sql.AppendLine("       LogNtkPosWeb.MERCHADDDATA2_NiveisAdicionaisNegocio,")
        Sql.AppendLine("       LogNtkPosWeb.MERCHADDDATA3_DadosAdicionaisNegocio,")
        Sql.AppendLine("       LogNtkPosWeb.MERCHADDDATA4_DadosAdicionaisNegocio,")
        Sql.AppendLine("       LogNtkPosWeb.MERCHANTCNPJCPF_CnpjOuCPF,")
        Sql.AppendLine("       LogNtkPosWeb.No_BDFezAtualizacao,")
        Sql.AppendLine("       LogNtkPosWeb.No_LogNtkPosWeb,")
        Sql.AppendLine("       LogNtkPosWeb.No_TransacaoTEF,")
        Sql.AppendLine("       LogNtkPosWeb.OPERATION_TransacaoRealizada,")
        Sql.AppendLine("       LogNtkPosWeb.PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente,")
        Sql.AppendLine("       LogNtkPosWeb.PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente,")
        Sql.AppendLine("       LogNtkPosWeb.PNDAUTLOCREF_ReferenciaParaOrganizacaoErro,")
        Sql.AppendLine("       LogNtkPosWeb.PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente,")
        Sql.AppendLine("       LogNtkPosWeb.PRODUCTNAME_NomeTipoProdutoUtilizado,")
        Sql.AppendLine("       LogNtkPosWeb.RCPTCHOLDER_ComprovanteViaPortador,")
        Sql.AppendLine("       LogNtkPosWeb.RCPTCHSHORT_ComprovanteViaReduzida,")
        Sql.AppendLine("       LogNtkPosWeb.RCPTFULL_ComprovanteViaCompleta,")
        Sql.AppendLine("       LogNtkPosWeb.RCPTMERCH_ComprovanteViaEstabelecimento,")
        Sql.AppendLine("       LogNtkPosWeb.READJUSTEDAMNT_ValorTotalDaTransacaoReajustado,")
        Sql.AppendLine("       LogNtkPosWeb.REQNUM_IdentificadorExclusivoTransacao,")
        Sql.AppendLine("       LogNtkPosWeb.RESULT_CasoSejaExecutadoFuncaoRetornada,")
        Sql.AppendLine("       LogNtkPosWeb.RESULTMSG_CodigoDeErro,")
        Sql.AppendLine("       LogNtkPosWeb.TIPAMOUNT_ValorDaTaxaDeServico,")
        Sql.AppendLine("       LogNtkPosWeb.TOTAMNT_ValorFinalTransacao,")
        Sql.AppendLine("       LogNtkPosWeb.TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal,")
        Sql.AppendLine("       LogNtkPosWeb.TRNORIGDATE_DataTransacaoOriginal,")
        Sql.AppendLine("       LogNtkPosWeb.TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal,")
        Sql.AppendLine("       LogNtkPosWeb.TRNORIGTIME_HorarioTransacaoOriginal,")
        ' This column has no trailing comma because it is the last item here. In the other two
        ' SELECT builders the checksum follows it, so a column moved to the end of this list must
        ' drop its comma.
        Sql.AppendLine("       LogNtkPosWeb.VIRTMERCH_IdentificadorComercianteSistema")

        Sql.AppendLine("FROM   LogNtkPosWeb")

        Dim Where As Boolean

        If CdPessoaUsuaria <> Nothing Then
            If Where = Nothing Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("LogNtkPosWeb.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoLogNtkPosWeb <> Nothing Then
            If Where = Nothing Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("LogNtkPosWeb.No_LogNtkPosWeb=@NoLogNtkPosWeb")
        End If

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the BINARY_CHECKSUM of each matching row, one number per row, using the same
    ''' filter rules as _obterSQLSelect. Because the expression and filters are the same, an
    ''' unchanged row gives the same No_CheckSum that _obterSQLSelect returned. A different number
    ''' means some column value changed in between, while an equal number does not fully prove that
    ''' nothing changed.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkPosWeb As Integer) As String
        Dim Sql As New System.Text.StringBuilder


        Sql.AppendLine("SELECT ")

        ' Here * still covers every column of LogNtkPosWeb even though no column is listed. That
        ' is why this value can be compared with the one computed in the full SELECTs.
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   LogNtkPosWeb")


        Dim Where As Boolean

        If CdPessoaUsuaria <> Nothing Then
            If Where = Nothing Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("LogNtkPosWeb.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoLogNtkPosWeb <> Nothing Then
            If Where = Nothing Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("LogNtkPosWeb.No_LogNtkPosWeb=@NoLogNtkPosWeb")
        End If

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Builds an INSERT of one LogNtkPosWeb row with one named parameter per column, each named @
    ''' followed by the column name. The column list and the VALUES list are matched by position,
    ''' not by name. A column added or removed must therefore change both lists at the same place;
    ''' otherwise values land in the wrong columns or fail on type conversion.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim Sql As New System.Text.StringBuilder

        Sql.AppendLine("INSERT INTO LogNtkPosWeb")
        Sql.AppendLine("           (AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente")
        Sql.AppendLine("           ,AUTHCODE_CodigoDeAutorizacao")
        Sql.AppendLine("           ,AUTHSYST_NomeAdquirente")
        Sql.AppendLine("           ,AUTLOCREF_IdentificadorTransacaoExclusivoSistema")
        Sql.AppendLine("           ,AUTMERCHID_IdentificadorComercianteAdquirente")
        Sql.AppendLine("           ,AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador")
        Sql.AppendLine("           ,BOARDINGTAX_ValorDaTaxaEmbarque")
        Sql.AppendLine("           ,CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback")
        Sql.AppendLine("           ,CARDNAME_NomeDoCartaoOuEmissor")
        Sql.AppendLine("           ,CARDPARCPAN_NumeroCartaoMascarado")
        Sql.AppendLine("           ,CARDTYPE_ModalidadeTransacaoCartao")
        Sql.AppendLine("           ,CASHBACKAMT_ValorDoSaqueTroco")
        Sql.AppendLine("           ,Cd_PessoaUsuaria")
        Sql.AppendLine("           ,CHOLDVERIF_verificaçãoOfflineDaSenha")
        Sql.AppendLine("           ,CURRENCY_CodigoDeMoeda")
        Sql.AppendLine("           ,DATETIME_DataHoraTransacao")
        Sql.AppendLine("           ,DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor")
        Sql.AppendLine("           ,DUEAMNT_ValorPeloUsuario")
        Sql.AppendLine("           ,FINTYPE_ModalidadeFinanciamentoDaTransacao")
        Sql.AppendLine("           ,FISCALREF_NumeroDaFatura")
        Sql.AppendLine("           ,Ic_Sincronizado")
        Sql.AppendLine("           ,INSTALLMDATE_DadosVencimentoPrimeiraParcela")
        Sql.AppendLine("           ,INSTALLMENTS_QuantidadeDeParcelas")
        Sql.AppendLine("           ,LANGUAGE_IdiomaUsadoParaInterfaceComCliente")
        Sql.AppendLine("           ,MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial")
        Sql.AppendLine("           ,MERCHADDDATA2_NiveisAdicionaisNegocio")
        Sql.AppendLine("           ,MERCHADDDATA3_DadosAdicionaisNegocio")
        Sql.AppendLine("           ,MERCHADDDATA4_DadosAdicionaisNegocio")
        Sql.AppendLine("           ,MERCHANTCNPJCPF_CnpjOuCPF")
        Sql.AppendLine("           ,No_BDFezAtualizacao")
        ' No_LogNtkPosWeb is supplied by the caller, not generated by this statement, so its value
        ' must be known before the insert runs. _consultarSQLSelectIdentificador is the number
        ' source this class offers.
        Sql.AppendLine("           ,No_LogNtkPosWeb")
        Sql.AppendLine("           ,No_TransacaoTEF")
        Sql.AppendLine("           ,OPERATION_TransacaoRealizada")
        Sql.AppendLine("           ,PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente")
        Sql.AppendLine("           ,PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente")
        Sql.AppendLine("           ,PNDAUTLOCREF_ReferenciaParaOrganizacaoErro")
        Sql.AppendLine("           ,PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente")
        Sql.AppendLine("           ,PRODUCTNAME_NomeTipoProdutoUtilizado")
        Sql.AppendLine("           ,RCPTCHOLDER_ComprovanteViaPortador")
        Sql.AppendLine("           ,RCPTCHSHORT_ComprovanteViaReduzida")
        Sql.AppendLine("           ,RCPTFULL_ComprovanteViaCompleta")
        Sql.AppendLine("           ,RCPTMERCH_ComprovanteViaEstabelecimento")
        Sql.AppendLine("           ,READJUSTEDAMNT_ValorTotalDaTransacaoReajustado")
        Sql.AppendLine("           ,REQNUM_IdentificadorExclusivoTransacao")
        Sql.AppendLine("           ,RESULT_CasoSejaExecutadoFuncaoRetornada")
        Sql.AppendLine("           ,RESULTMSG_CodigoDeErro")
        Sql.AppendLine("           ,TIPAMOUNT_ValorDaTaxaDeServico")
        Sql.AppendLine("           ,TOTAMNT_ValorFinalTransacao")
        Sql.AppendLine("           ,TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal")
        Sql.AppendLine("           ,TRNORIGDATE_DataTransacaoOriginal")
        Sql.AppendLine("           ,TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal")
        Sql.AppendLine("           ,TRNORIGTIME_HorarioTransacaoOriginal")
        Sql.AppendLine("           ,VIRTMERCH_IdentificadorComercianteSistema)")
        Sql.AppendLine("VALUES")
        ' These parameter names keep the underscores of the column names, such as
        ' @Cd_PessoaUsuaria, while the SELECT builders use @CdPessoaUsuaria. A caller reusing one
        ' parameter set for both kinds of statement has to bind both spellings.
        Sql.AppendLine("           (@AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente")
        Sql.AppendLine("           ,@AUTHCODE_CodigoDeAutorizacao")
        Sql.AppendLine("           ,@AUTHSYST_NomeAdquirente")
        Sql.AppendLine("           ,@AUTLOCREF_IdentificadorTransacaoExclusivoSistema")
        Sql.AppendLine("           ,@AUTMERCHID_IdentificadorComercianteAdquirente")
        Sql.AppendLine("           ,@AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador")
        Sql.AppendLine("           ,@BOARDINGTAX_ValorDaTaxaEmbarque")
        Sql.AppendLine("           ,@CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback")
        Sql.AppendLine("           ,@CARDNAME_NomeDoCartaoOuEmissor")
        Sql.AppendLine("           ,@CARDPARCPAN_NumeroCartaoMascarado")
        Sql.AppendLine("           ,@CARDTYPE_ModalidadeTransacaoCartao")
        Sql.AppendLine("           ,@CASHBACKAMT_ValorDoSaqueTroco")
        Sql.AppendLine("           ,@Cd_PessoaUsuaria")
        Sql.AppendLine("           ,@CHOLDVERIF_verificaçãoOfflineDaSenha")
        Sql.AppendLine("           ,@CURRENCY_CodigoDeMoeda")
        Sql.AppendLine("           ,@DATETIME_DataHoraTransacao")
        Sql.AppendLine("           ,@DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor")
        Sql.AppendLine("           ,@DUEAMNT_ValorPeloUsuario")
        Sql.AppendLine("           ,@FINTYPE_ModalidadeFinanciamentoDaTransacao")
        Sql.AppendLine("           ,@FISCALREF_NumeroDaFatura")
        Sql.AppendLine("           ,@Ic_Sincronizado")
        Sql.AppendLine("           ,@INSTALLMDATE_DadosVencimentoPrimeiraParcela")
        Sql.AppendLine("           ,@INSTALLMENTS_QuantidadeDeParcelas")
        Sql.AppendLine("           ,@LANGUAGE_IdiomaUsadoParaInterfaceComCliente")
        Sql.AppendLine("           ,@MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial")
        Sql.AppendLine("           ,@MERCHADDDATA2_NiveisAdicionaisNegocio")
        Sql.AppendLine("           ,@MERCHADDDATA3_DadosAdicionaisNegocio")
        Sql.AppendLine("           ,@MERCHADDDATA4_DadosAdicionaisNegocio")
        Sql.AppendLine("           ,@MERCHANTCNPJCPF_CnpjOuCPF")
        Sql.AppendLine("           ,@No_BDFezAtualizacao")
        Sql.AppendLine("           ,@No_LogNtkPosWeb")
        Sql.AppendLine("           ,@No_TransacaoTEF")
        Sql.AppendLine("           ,@OPERATION_TransacaoRealizada")
        Sql.AppendLine("           ,@PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente")
        Sql.AppendLine("           ,@PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente")
        Sql.AppendLine("           ,@PNDAUTLOCREF_ReferenciaParaOrganizacaoErro")
        Sql.AppendLine("           ,@PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente")
        Sql.AppendLine("           ,@PRODUCTNAME_NomeTipoProdutoUtilizado")
        Sql.AppendLine("           ,@RCPTCHOLDER_ComprovanteViaPortador")
        Sql.AppendLine("           ,@RCPTCHSHORT_ComprovanteViaReduzida")
        Sql.AppendLine("           ,@RCPTFULL_ComprovanteViaCompleta")
        Sql.AppendLine("           ,@RCPTMERCH_ComprovanteViaEstabelecimento")
        Sql.AppendLine("           ,@READJUSTEDAMNT_ValorTotalDaTransacaoReajustado")
        Sql.AppendLine("           ,@REQNUM_IdentificadorExclusivoTransacao")
        Sql.AppendLine("           ,@RESULT_CasoSejaExecutadoFuncaoRetornada")
        Sql.AppendLine("           ,@RESULTMSG_CodigoDeErro")
        Sql.AppendLine("           ,@TIPAMOUNT_ValorDaTaxaDeServico")
        Sql.AppendLine("           ,@TOTAMNT_ValorFinalTransacao")
        Sql.AppendLine("           ,@TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal")
        Sql.AppendLine("           ,@TRNORIGDATE_DataTransacaoOriginal")
        Sql.AppendLine("           ,@TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal")
        Sql.AppendLine("           ,@TRNORIGTIME_HorarioTransacaoOriginal")
        Sql.AppendLine("           ,@VIRTMERCH_IdentificadorComercianteSistema)")

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Builds an UPDATE that overwrites every non-key column of the matching row from parameters.
    ''' Since every such column is assigned, a caller changing one field still binds all of them,
    ''' carrying the unchanged values over. Cd_PessoaUsuaria and No_LogNtkPosWeb appear only in the
    ''' WHERE clause, so this statement never moves a row to another user or number. If nothing
    ''' matches, no row changes and the statement itself raises no error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim Sql As New System.Text.StringBuilder

        Sql.AppendLine("Update LogNtkPosWeb")
        Sql.AppendLine("SET    AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente = @AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente")
        Sql.AppendLine("      ,AUTHCODE_CodigoDeAutorizacao = @AUTHCODE_CodigoDeAutorizacao")
        Sql.AppendLine("      ,AUTHSYST_NomeAdquirente = @AUTHSYST_NomeAdquirente")
        Sql.AppendLine("      ,AUTLOCREF_IdentificadorTransacaoExclusivoSistema = @AUTLOCREF_IdentificadorTransacaoExclusivoSistema")
        Sql.AppendLine("      ,AUTMERCHID_IdentificadorComercianteAdquirente = @AUTMERCHID_IdentificadorComercianteAdquirente")
        Sql.AppendLine("      ,AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador = @AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador")
        Sql.AppendLine("      ,BOARDINGTAX_ValorDaTaxaEmbarque = @BOARDINGTAX_ValorDaTaxaEmbarque")
        Sql.AppendLine("      ,CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback = @CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback")
        Sql.AppendLine("      ,CARDNAME_NomeDoCartaoOuEmissor = @CARDNAME_NomeDoCartaoOuEmissor")
        Sql.AppendLine("      ,CARDPARCPAN_NumeroCartaoMascarado = @CARDPARCPAN_NumeroCartaoMascarado")
        Sql.AppendLine("      ,CARDTYPE_ModalidadeTransacaoCartao = @CARDTYPE_ModalidadeTransacaoCartao")
        Sql.AppendLine("      ,CASHBACKAMT_ValorDoSaqueTroco = @CASHBACKAMT_ValorDoSaqueTroco")
        Sql.AppendLine("      ,CHOLDVERIF_verificaçãoOfflineDaSenha = @CHOLDVERIF_verificaçãoOfflineDaSenha")
        Sql.AppendLine("      ,CURRENCY_CodigoDeMoeda = @CURRENCY_CodigoDeMoeda")
        Sql.AppendLine("      ,DATETIME_DataHoraTransacao = @DATETIME_DataHoraTransacao")
        Sql.AppendLine("      ,DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor = @DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor")
        Sql.AppendLine("      ,DUEAMNT_ValorPeloUsuario = @DUEAMNT_ValorPeloUsuario")
        Sql.AppendLine("      ,FINTYPE_ModalidadeFinanciamentoDaTransacao = @FINTYPE_ModalidadeFinanciamentoDaTransacao")
        Sql.AppendLine("      ,FISCALREF_NumeroDaFatura = @FISCALREF_NumeroDaFatura")
        Sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        Sql.AppendLine("      ,INSTALLMDATE_DadosVencimentoPrimeiraParcela = @INSTALLMDATE_DadosVencimentoPrimeiraParcela")
        Sql.AppendLine("      ,INSTALLMENTS_QuantidadeDeParcelas = @INSTALLMENTS_QuantidadeDeParcelas")
        Sql.AppendLine("      ,LANGUAGE_IdiomaUsadoParaInterfaceComCliente = @LANGUAGE_IdiomaUsadoParaInterfaceComCliente")
        Sql.AppendLine("      ,MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial = @MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial")
        Sql.AppendLine("      ,MERCHADDDATA2_NiveisAdicionaisNegocio = @MERCHADDDATA2_NiveisAdicionaisNegocio")
        Sql.AppendLine("      ,MERCHADDDATA3_DadosAdicionaisNegocio = @MERCHADDDATA3_DadosAdicionaisNegocio")
        Sql.AppendLine("      ,MERCHADDDATA4_DadosAdicionaisNegocio = @MERCHADDDATA4_DadosAdicionaisNegocio")
        Sql.AppendLine("      ,MERCHANTCNPJCPF_CnpjOuCPF = @MERCHANTCNPJCPF_CnpjOuCPF")
        Sql.AppendLine("      ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
        Sql.AppendLine("      ,No_TransacaoTEF = @No_TransacaoTEF")
        Sql.AppendLine("      ,OPERATION_TransacaoRealizada = @OPERATION_TransacaoRealizada")
        Sql.AppendLine("      ,PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente = @PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente")
        Sql.AppendLine("      ,PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente = @PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente")
        Sql.AppendLine("      ,PNDAUTLOCREF_ReferenciaParaOrganizacaoErro = @PNDAUTLOCREF_ReferenciaParaOrganizacaoErro")
        Sql.AppendLine("      ,PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente = @PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente")
        Sql.AppendLine("      ,PRODUCTNAME_NomeTipoProdutoUtilizado = @PRODUCTNAME_NomeTipoProdutoUtilizado")
        Sql.AppendLine("      ,RCPTCHOLDER_ComprovanteViaPortador = @RCPTCHOLDER_ComprovanteViaPortador")
        Sql.AppendLine("      ,RCPTCHSHORT_ComprovanteViaReduzida = @RCPTCHSHORT_ComprovanteViaReduzida")
        Sql.AppendLine("      ,RCPTFULL_ComprovanteViaCompleta = @RCPTFULL_ComprovanteViaCompleta")
        Sql.AppendLine("      ,RCPTMERCH_ComprovanteViaEstabelecimento = @RCPTMERCH_ComprovanteViaEstabelecimento")
        Sql.AppendLine("      ,READJUSTEDAMNT_ValorTotalDaTransacaoReajustado = @READJUSTEDAMNT_ValorTotalDaTransacaoReajustado")
        Sql.AppendLine("      ,REQNUM_IdentificadorExclusivoTransacao = @REQNUM_IdentificadorExclusivoTransacao")
        Sql.AppendLine("      ,RESULT_CasoSejaExecutadoFuncaoRetornada = @RESULT_CasoSejaExecutadoFuncaoRetornada")
        Sql.AppendLine("      ,RESULTMSG_CodigoDeErro = @RESULTMSG_CodigoDeErro")
        Sql.AppendLine("      ,TIPAMOUNT_ValorDaTaxaDeServico = @TIPAMOUNT_ValorDaTaxaDeServico")
        Sql.AppendLine("      ,TOTAMNT_ValorFinalTransacao = @TOTAMNT_ValorFinalTransacao")
        Sql.AppendLine("      ,TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal = @TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal")
        Sql.AppendLine("      ,TRNORIGDATE_DataTransacaoOriginal = @TRNORIGDATE_DataTransacaoOriginal")
        Sql.AppendLine("      ,TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal = @TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal")
        Sql.AppendLine("      ,TRNORIGTIME_HorarioTransacaoOriginal = @TRNORIGTIME_HorarioTransacaoOriginal")
        Sql.AppendLine("      ,VIRTMERCH_IdentificadorComercianteSistema = @VIRTMERCH_IdentificadorComercianteSistema")
        ' Both keys must match, and there is no zero-skipping here as in the SELECT builders. A
        ' pair that matches nothing updates zero rows, which shows only in the affected-row count.
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Sql.AppendLine("       And No_LogNtkPosWeb = @No_LogNtkPosWeb")

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Builds a DELETE for rows matching both Cd_PessoaUsuaria and No_LogNtkPosWeb. Unlike the
    ''' SELECT builders, both conditions are always present. Binding 0 therefore deletes only rows
    ''' whose key really is 0, rather than widening the delete to the whole table.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim Sql As New System.Text.StringBuilder

        Sql.AppendLine("DELETE ")
        Sql.AppendLine("FROM   LogNtkPosWeb")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Sql.AppendLine("       And No_LogNtkPosWeb = @No_LogNtkPosWeb")

        Return Sql.ToString
    End Function


End Class
