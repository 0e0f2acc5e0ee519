' Reads and writes rows of the LogNtkPosWeb table on SQL Server through ADO.NET commands,
' implementing ILogNtkPosWebDAL for a business layer that passes in a BancoDeDados whose Conexao
' carries every command. The SQL text always comes from LogNtkPosWebDALSQL. This class only
' attaches parameters, executes and returns readers, scalars or nothing. The read paths bind a
' parameter only for each nonzero filter. Insert and update first get a command whose parameters a
' builder method has already declared, then copy every LogNtkPosWebBO property into it. Every
' execution turns a SqlException into an ExecuteSqlException, and opening the connection is left
' to the caller.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
''' <summary>
''' Each member casts BDados.Conexao (or the connection passed in) to SqlConnection, so a connection
''' from another provider fails with InvalidCastException before any SQL runs. All members are
''' Private and are reached only through the ILogNtkPosWebDAL members they implement, so callers
''' hold this object as that interface. The class has no fields and every call builds a fresh
''' command, so an instance keeps no state between calls and can be reused freely.
''' </summary>
Public Class LogNtkPosWebDALSqlServer
    Implements ILogNtkPosWebDAL

#Region "Public Shared Functions"
    'Função abstrata necessária para executar os select.
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoLogNtkPosWeb As Integer = 0, Optional ByVal NoTransacaoTEF As Integer = 0) As System.Data.Common.DbDataReader Implements ILogNtkPosWebDAL._consultar
        'Passamos o SQL para a variável __SQL.
        Dim __SQL As String = LogNtkPosWebDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoLogNtkPosWeb, NoTransacaoTEF)
        'Carregamos a variável __SqlCommand com o SQL e a Conexão passados no Construtor.
        Dim __SqlCommand As New SqlClient.SqlCommand(__SQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        'Preenchemos os parametros não nulos.
        '@CdPessoaUsuaria.
        If CdPessoaUsuaria <> 0 Then
            ' A zero means "no filter": no parameter is added, so the SQL text that
            ' _consultarSQLSelect built from the same zero must leave @CdPessoaUsuaria out too, or
            ' SQL Server reports an undeclared variable. The select parameters are spelled without
            ' the underscore that the insert, update and delete commands use (@Cd_PessoaUsuaria),
            ' so the two families of names must not be mixed.
            With __SqlCommand
                ' The parameter is declared as SqlDbType.Int and only then given its value by
                ' name, so the server type is fixed explicitly instead of being inferred from the
                ' boxed Integer.
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        '@NoLogNtkPosWeb.
        If NoLogNtkPosWeb <> 0 Then
            ' The same zero-means-absent rule applies to the log number. For example,
            ' CdPessoaUsuaria=5, NoLogNtkPosWeb=0 and NoTransacaoTEF=12 give a command with only
            ' @CdPessoaUsuaria=5 and @NoTransacaoTEF=12 bound.
            With __SqlCommand
                .Parameters.Add("@NoLogNtkPosWeb", SqlDbType.Int)
                .Parameters("@NoLogNtkPosWeb").Value = NoLogNtkPosWeb
            End With
        End If

        '@NoTransacaoTEF.
        If NoTransacaoTEF <> 0 Then
            ' This is the third optional filter. Only zero is skipped, so a negative number is
            ' bound and sent as it is.
            With __SqlCommand
                .Parameters.Add("@NoTransacaoTEF", SqlDbType.Int)
                .Parameters("@NoTransacaoTEF").Value = NoTransacaoTEF
            End With
        End If
        ' By this point the parameter list is final. Execution is the only step left inside the
        ' Try, so any failure below comes from the server call itself.
        Try
            ' The open reader is handed to the caller, who owns it and has to close it.
            ' ExecuteReader needs BDados.Conexao to be open already. While this reader stays open,
            ' a SqlConnection without MARS cannot run another command, so the caller should finish
            ' reading before calling other members of this class on the same connection.
            Return __SqlCommand.ExecuteReader()
        Catch __SQLException As SqlClient.SqlException
            ' A database error is wrapped. The new message is built by
            ' Conversor.ParaString.MergeSqlEParametro from the failing command and the exception,
            ' and the original SqlException is kept as the inner exception so that its error
            ' number and server details stay reachable.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(__SqlCommand, __SQLException), __SQLException)
        Catch __Exception As Exception
            ' Any other failure, such as an InvalidOperationException from a connection that was
            ' never opened, is thrown again with its own type. Callers can therefore single out
            ' database errors by catching ExecuteSqlException alone.
            Throw __Exception
        End Try
    End Function

    'Função pública necessária para carregar o objeto único
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkPosWeb As Integer) As System.Data.Common.DbDataReader Implements ILogNtkPosWebDAL._obter
        'Passamos o SQL para a variável __SQL.
        Dim __SQL As String = LogNtkPosWebDALSQL._obterSQLSelect(CdPessoaUsuaria, NoLogNtkPosWeb)
        'Carregamos a variável __SqlCommand com o SQL e a Conexão passados no Construtor.
        Dim __SqlCommand As New SqlClient.SqlCommand(__SQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        'Preenchemos os parametros não nulos.
        '@CdPessoaUsuaria.
        If CdPessoaUsuaria <> 0 Then
            ' Both keys are ByRef but are never written, so the caller's variables come back
            ' unchanged. A zero key is not bound, so the text from _obterSQLSelect has to leave
            ' that placeholder out as well.
            With __SqlCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        '@NoLogNtkPosWeb.
        If NoLogNtkPosWeb <> 0 Then
            ' When both keys are nonzero, for example 7 and 1003, both parameters are bound. When
            ' one of them is zero, only the other reaches the server.
            With __SqlCommand
                .Parameters.Add("@NoLogNtkPosWeb", SqlDbType.Int)
                .Parameters("@NoLogNtkPosWeb").Value = NoLogNtkPosWeb
            End With
        End If

        ' This follows the same execution and error-handling pattern as _consultar, so the two
        ' methods must be changed together.
        Try
            ' An empty reader, not an exception, is what the caller gets when no row matches.
            ' Reading the row and closing the reader are left to the caller.
            Return __SqlCommand.ExecuteReader()
        Catch __SQLException As SqlClient.SqlException
            ' Server-side errors reach the caller only as ExecuteSqlException, with the original
            ' SqlException kept as the inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(__SqlCommand, __SQLException), __SQLException)
        Catch __Exception As Exception
            ' Any failure that is not a SqlException passes through with its type unchanged.
            Throw __Exception
        End Try
    End Function


    'função abstrata que incluirá o objeto na tabela do banco
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef LogNtkPosWebBO As LogNtkPosWebBO) Implements ILogNtkPosWebDAL._incluir

        ' The builder returns a command whose parameters are declared but hold no values yet.
        ' Every name assigned below must exist in _consultarComandoIncluir, because looking up an
        ' undeclared name in a SqlParameterCollection throws IndexOutOfRangeException.
        Dim cmdIncluir As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        ' Each property is copied with one of three null rules. Properties tested with IsNot
        ' Nothing become DBNull when they are Nothing. CdPessoaUsuaria, NoLogNtkPosWeb and
        ' NoTransacaoTEF become DBNull when they are zero. The rest become DBNull only when the
        ' property itself holds DBNull.Value, so a zero count or amount among them is stored as 0.
        With LogNtkPosWebBO
            '@AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente, Varchar(50), NULL
            If .AUTEXTREFIdentificadorTransacaoExclusivoAdquirente IsNot Nothing Then
                ' An empty string is not Nothing, so it is stored as an empty varchar rather than
                ' as NULL. The builder's size of 50 limits how many characters are transmitted.
                cmdIncluir.Parameters("@AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente").Value = .AUTEXTREFIdentificadorTransacaoExclusivoAdquirente
            Else
                ' DBNull.Value must be assigned rather than Nothing, because SqlClient treats a
                ' parameter whose Value is Nothing as not supplied at all.
                cmdIncluir.Parameters("@AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente").Value = DBNull.Value
            End If
            '@AUTHCODE_CodigoDeAutorizacao, Varchar(6), NULL
            If .AUTHCODECodigoDeAutorizacao IsNot Nothing Then
                ' The authorization code is declared with size 6, so that is the most the command
                ' sends for it.
                cmdIncluir.Parameters("@AUTHCODE_CodigoDeAutorizacao").Value = .AUTHCODECodigoDeAutorizacao
            Else
                cmdIncluir.Parameters("@AUTHCODE_CodigoDeAutorizacao").Value = DBNull.Value
            End If
            '@AUTHSYST_NomeAdquirente, Varchar(20), NULL
            If .AUTHSYSTNomeAdquirente IsNot Nothing Then
                ' The acquirer name follows the same Nothing-to-NULL rule, with a declared size of
                ' 20.
                cmdIncluir.Parameters("@AUTHSYST_NomeAdquirente").Value = .AUTHSYSTNomeAdquirente
            Else
                cmdIncluir.Parameters("@AUTHSYST_NomeAdquirente").Value = DBNull.Value
            End If
            '@AUTLOCREF_IdentificadorTransacaoExclusivoSistema, Varchar(50), NULL
            If .AUTLOCREFIdentificadorTransacaoExclusivoSistema IsNot Nothing Then
                ' The system-side transaction reference and the acquirer reference above it both
                ' have a declared size of 50, matching their comments.
                cmdIncluir.Parameters("@AUTLOCREF_IdentificadorTransacaoExclusivoSistema").Value = .AUTLOCREFIdentificadorTransacaoExclusivoSistema
            Else
                cmdIncluir.Parameters("@AUTLOCREF_IdentificadorTransacaoExclusivoSistema").Value = DBNull.Value
            End If
            '@AUTMERCHID_IdentificadorComercianteAdquirente, Varchar(50), NULL
            If .AUTMERCHIDIdentificadorComercianteAdquirente IsNot Nothing Then
                cmdIncluir.Parameters("@AUTMERCHID_IdentificadorComercianteAdquirente").Value = .AUTMERCHIDIdentificadorComercianteAdquirente
            Else
                cmdIncluir.Parameters("@AUTMERCHID_IdentificadorComercianteAdquirente").Value = DBNull.Value
            End If
            '@AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador, Varchar(3), NULL
            If .AUTRESPCODECasoTransacaoChegueSistemaAutorizador IsNot Nothing Then
                ' The response code has a declared size of 3. Any longer text the business object
                ' holds is cut by the parameter size before it reaches the server.
                cmdIncluir.Parameters("@AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador").Value = .AUTRESPCODECasoTransacaoChegueSistemaAutorizador
            Else
                cmdIncluir.Parameters("@AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador").Value = DBNull.Value
            End If
            '@BOARDINGTAX_ValorDaTaxaEmbarque, Varchar(12), NULL
            If .BOARDINGTAXValorDaTaxaEmbarque IsNot Nothing Then
                ' Amounts such as this one are stored as text (varchar 12). No numeric formatting
                ' or validation happens here, and whatever string the business object holds is
                ' sent.
                cmdIncluir.Parameters("@BOARDINGTAX_ValorDaTaxaEmbarque").Value = .BOARDINGTAXValorDaTaxaEmbarque
            Else
                cmdIncluir.Parameters("@BOARDINGTAX_ValorDaTaxaEmbarque").Value = DBNull.Value
            End If
            '@CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback, Varchar(4), NULL
            If .CARDENTMODEUmaTransacaoAtualRetornoDeUmFallback IsNot Nothing Then
                ' The card entry mode is a 4-character varchar and is sent as given, or as NULL
                ' when it is Nothing.
                cmdIncluir.Parameters("@CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback").Value = .CARDENTMODEUmaTransacaoAtualRetornoDeUmFallback
            Else
                cmdIncluir.Parameters("@CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback").Value = DBNull.Value
            End If
            '@CARDNAME_NomeDoCartaoOuEmissor, Varchar(12), NULL
            If .CARDNAMENomeDoCartaoOuEmissor IsNot Nothing Then
                cmdIncluir.Parameters("@CARDNAME_NomeDoCartaoOuEmissor").Value = .CARDNAMENomeDoCartaoOuEmissor
            Else
                cmdIncluir.Parameters("@CARDNAME_NomeDoCartaoOuEmissor").Value = DBNull.Value
            End If
            '@CARDPARCPAN_NumeroCartaoMascarado, Varchar(19), NULL
            If .CARDPARCPANNumeroCartaoMascarado IsNot Nothing Then
                ' Only what the business object already holds is written. This layer applies no
                ' masking of its own, and the declared size of 19 bounds the value sent.
                cmdIncluir.Parameters("@CARDPARCPAN_NumeroCartaoMascarado").Value = .CARDPARCPANNumeroCartaoMascarado
            Else
                cmdIncluir.Parameters("@CARDPARCPAN_NumeroCartaoMascarado").Value = DBNull.Value
            End If
            '@CARDTYPE_ModalidadeTransacaoCartao, Int, NOT NULL
            If Not IsDBNull(.CARDTYPEModalidadeTransacaoCartao) Then
                ' IsDBNull is true only when the property holds DBNull.Value itself. An ordinary
                ' numeric value, zero included, therefore goes to the parameter unchanged.
                cmdIncluir.Parameters("@CARDTYPE_ModalidadeTransacaoCartao").Value = .CARDTYPEModalidadeTransacaoCartao
            Else
                cmdIncluir.Parameters("@CARDTYPE_ModalidadeTransacaoCartao").Value = DBNull.Value
            End If
            '@CASHBACKAMT_ValorDoSaqueTroco, Varchar(12), NULL
            If .CASHBACKAMTValorDoSaqueTroco IsNot Nothing Then
                ' The cashback amount is text, like the other amount fields tested with IsNot
                ' Nothing.
                cmdIncluir.Parameters("@CASHBACKAMT_ValorDoSaqueTroco").Value = .CASHBACKAMTValorDoSaqueTroco
            Else
                cmdIncluir.Parameters("@CASHBACKAMT_ValorDoSaqueTroco").Value = DBNull.Value
            End If
            '@Cd_PessoaUsuaria, Int, NOT NULL
            If .CdPessoaUsuaria <> 0 Then
                ' The owner key uses the zero test instead. A 0 is written as NULL, and because
                ' the column is listed as NOT NULL, such an insert would be refused by the server
                ' and come back as ExecuteSqlException.
                cmdIncluir.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdIncluir.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            '@CHOLDVERIF_verificaçãoOfflineDaSenha, Varchar(1), NOT NULL
            If Not IsDBNull(.CHOLDVERIFverificaçãoOfflineDaSenha) Then
                ' This one-character varchar is tested with IsDBNull rather than IsNot Nothing.
                ' Only a property holding DBNull.Value is turned into NULL here.
                cmdIncluir.Parameters("@CHOLDVERIF_verificaçãoOfflineDaSenha").Value = .CHOLDVERIFverificaçãoOfflineDaSenha
            Else
                cmdIncluir.Parameters("@CHOLDVERIF_verificaçãoOfflineDaSenha").Value = DBNull.Value
            End If
            '@CURRENCY_CodigoDeMoeda, Int, NOT NULL
            If Not IsDBNull(.CURRENCYCodigoDeMoeda) Then
                ' The currency code is an Int under the IsDBNull rule, so a 0 is stored as 0.
                cmdIncluir.Parameters("@CURRENCY_CodigoDeMoeda").Value = .CURRENCYCodigoDeMoeda
            Else
                cmdIncluir.Parameters("@CURRENCY_CodigoDeMoeda").Value = DBNull.Value
            End If
            '@DATETIME_DataHoraTransacao, BigInt, NOT NULL
            If Not IsDBNull(.DATETIMEDataHoraTransacao) Then
                ' Date and time travel as a BigInt number, not as a DateTime. How that number is
                ' laid out is decided outside this class.
                cmdIncluir.Parameters("@DATETIME_DataHoraTransacao").Value = .DATETIMEDataHoraTransacao
            Else
                cmdIncluir.Parameters("@DATETIME_DataHoraTransacao").Value = DBNull.Value
            End If
            '@DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor, Varchar(3), NULL
            If .DISCOUNTAMTValorDescontoConcedidoPeloProvedor IsNot Nothing Then
                ' The discount is a varchar with a declared size of only 3, smaller than the 12
                ' used by the other amount fields.
                cmdIncluir.Parameters("@DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor").Value = .DISCOUNTAMTValorDescontoConcedidoPeloProvedor
            Else
                cmdIncluir.Parameters("@DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor").Value = DBNull.Value
            End If
            '@DUEAMNT_ValorPeloUsuario, Varchar(12), NULL
            If .DUEAMNTValorPeloUsuario IsNot Nothing Then
                cmdIncluir.Parameters("@DUEAMNT_ValorPeloUsuario").Value = .DUEAMNTValorPeloUsuario
            Else
                cmdIncluir.Parameters("@DUEAMNT_ValorPeloUsuario").Value = DBNull.Value
            End If
            '@FINTYPE_ModalidadeFinanciamentoDaTransacao, Int, NOT NULL
            If Not IsDBNull(.FINTYPEModalidadeFinanciamentoDaTransacao) Then
                ' The financing mode is an Int under the IsDBNull rule.
                cmdIncluir.Parameters("@FINTYPE_ModalidadeFinanciamentoDaTransacao").Value = .FINTYPEModalidadeFinanciamentoDaTransacao
            Else
                cmdIncluir.Parameters("@FINTYPE_ModalidadeFinanciamentoDaTransacao").Value = DBNull.Value
            End If
            '@FISCALREF_NumeroDaFatura, Varchar(12), NULL
            If .FISCALREFNumeroDaFatura IsNot Nothing Then
                ' The invoice number is text with a declared size of 12, so leading zeros in the
                ' string are kept as they are.
                cmdIncluir.Parameters("@FISCALREF_NumeroDaFatura").Value = .FISCALREFNumeroDaFatura
            Else
                cmdIncluir.Parameters("@FISCALREF_NumeroDaFatura").Value = DBNull.Value
            End If
            '@Ic_Sincronizado, Bit, NULL
            If Not IsDBNull(.IcSincronizado) Then
                ' The flag is a Bit. When the property holds a Boolean, SqlClient sends True as 1
                ' and False as 0.
                cmdIncluir.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdIncluir.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If
            '@INSTALLMDATE_DadosVencimentoPrimeiraParcela, Varchar(6), NULL
            If .INSTALLMDATEDadosVencimentoPrimeiraParcela IsNot Nothing Then
                ' The first-instalment date is a 6-character string, not a date type, so no date
                ' checking happens in this layer.
                cmdIncluir.Parameters("@INSTALLMDATE_DadosVencimentoPrimeiraParcela").Value = .INSTALLMDATEDadosVencimentoPrimeiraParcela
            Else
                cmdIncluir.Parameters("@INSTALLMDATE_DadosVencimentoPrimeiraParcela").Value = DBNull.Value
            End If
            '@INSTALLMENTS_QuantidadeDeParcelas, Int, NOT NULL
            If Not IsDBNull(.INSTALLMENTSQuantidadeDeParcelas) Then
                ' An instalment count of 0 is sent as 0, not as NULL, because only DBNull selects
                ' the NULL branch.
                cmdIncluir.Parameters("@INSTALLMENTS_QuantidadeDeParcelas").Value = .INSTALLMENTSQuantidadeDeParcelas
            Else
                cmdIncluir.Parameters("@INSTALLMENTS_QuantidadeDeParcelas").Value = DBNull.Value
            End If
            '@LANGUAGE_IdiomaUsadoParaInterfaceComCliente, Varchar(1), NOT NULL
            If Not IsDBNull(.LANGUAGEIdiomaUsadoParaInterfaceComCliente) Then
                ' The language field is another one-character varchar that uses the IsDBNull rule
                ' instead of the Nothing test.
                cmdIncluir.Parameters("@LANGUAGE_IdiomaUsadoParaInterfaceComCliente").Value = .LANGUAGEIdiomaUsadoParaInterfaceComCliente
            Else
                cmdIncluir.Parameters("@LANGUAGE_IdiomaUsadoParaInterfaceComCliente").Value = DBNull.Value
            End If
            '@MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial, Varchar(127), NULL
            If .MERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial IsNot Nothing Then
                ' This parameter name contains accented letters. It has to match the builder's
                ' name character for character, including the "ção", or the lookup throws.
                cmdIncluir.Parameters("@MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial").Value = .MERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial
            Else
                cmdIncluir.Parameters("@MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial").Value = DBNull.Value
            End If
            '@MERCHADDDATA2_NiveisAdicionaisNegocio, Varchar(127), NULL
            If .MERCHADDDATA2NiveisAdicionaisNegocio IsNot Nothing Then
                ' The four additional merchant-data fields (this one and the next two) each have a
                ' declared size of 127 and all follow the Nothing-to-NULL rule.
                cmdIncluir.Parameters("@MERCHADDDATA2_NiveisAdicionaisNegocio").Value = .MERCHADDDATA2NiveisAdicionaisNegocio
            Else
                cmdIncluir.Parameters("@MERCHADDDATA2_NiveisAdicionaisNegocio").Value = DBNull.Value
            End If
            '@MERCHADDDATA3_DadosAdicionaisNegocio, Varchar(127), NULL
            If .MERCHADDDATA3DadosAdicionaisNegocio IsNot Nothing Then
                cmdIncluir.Parameters("@MERCHADDDATA3_DadosAdicionaisNegocio").Value = .MERCHADDDATA3DadosAdicionaisNegocio
            Else
                cmdIncluir.Parameters("@MERCHADDDATA3_DadosAdicionaisNegocio").Value = DBNull.Value
            End If
            '@MERCHADDDATA4_DadosAdicionaisNegocio, Varchar(127), NULL
            If .MERCHADDDATA4DadosAdicionaisNegocio IsNot Nothing Then
                cmdIncluir.Parameters("@MERCHADDDATA4_DadosAdicionaisNegocio").Value = .MERCHADDDATA4DadosAdicionaisNegocio
            Else
                cmdIncluir.Parameters("@MERCHADDDATA4_DadosAdicionaisNegocio").Value = DBNull.Value
            End If
            '@MERCHANTCNPJCPF_CnpjOuCPF, Varchar(14), NULL
            If .MERCHANTCNPJCPFCnpjOuCPF IsNot Nothing Then
                ' The CNPJ or CPF is kept as a 14-character string. Punctuation, if present,
                ' counts toward those 14 characters.
                cmdIncluir.Parameters("@MERCHANTCNPJCPF_CnpjOuCPF").Value = .MERCHANTCNPJCPFCnpjOuCPF
            Else
                cmdIncluir.Parameters("@MERCHANTCNPJCPF_CnpjOuCPF").Value = DBNull.Value
            End If
            '@No_BDFezAtualizacao, Int, NULL
            If Not IsDBNull(.NoBDFezAtualizacao) Then
                ' This nullable Int is set to NULL only when the property carries DBNull.Value. An
                ' ordinary 0 is stored as 0.
                cmdIncluir.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                cmdIncluir.Parameters("@No_BDFezAtualizacao").Value = DBNull.Value
            End If
            '@No_LogNtkPosWeb, Int, NOT NULL
            If .NoLogNtkPosWeb <> 0 Then
                ' The log number is one of the two keys that _obter, _existe and _excluir take. A
                ' zero here is written as NULL, so the caller must set a nonzero number before
                ' inserting if the row is to be found by those methods later.
                cmdIncluir.Parameters("@No_LogNtkPosWeb").Value = .NoLogNtkPosWeb
            Else
                cmdIncluir.Parameters("@No_LogNtkPosWeb").Value = DBNull.Value
            End If
            '@No_TransacaoTEF, Int, NOT NULL
            If .NoTransacaoTEF <> 0 Then
                ' The TEF transaction number follows the same zero-to-NULL rule. It is the third
                ' filter that _consultar accepts.
                cmdIncluir.Parameters("@No_TransacaoTEF").Value = .NoTransacaoTEF
            Else
                cmdIncluir.Parameters("@No_TransacaoTEF").Value = DBNull.Value
            End If
            '@OPERATION_TransacaoRealizada, Varchar(2), NULL
            If .OPERATIONTransacaoRealizada IsNot Nothing Then
                ' The operation code is a 2-character varchar.
                cmdIncluir.Parameters("@OPERATION_TransacaoRealizada").Value = .OPERATIONTransacaoRealizada
            Else
                cmdIncluir.Parameters("@OPERATION_TransacaoRealizada").Value = DBNull.Value
            End If
            '@PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente, Varchar(50), NULL
            If .PNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente IsNot Nothing Then
                ' The pending-transaction fields (this one and the next three) describe a pending
                ' transaction and are all Nothing-tested varchars.
                cmdIncluir.Parameters("@PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente").Value = .PNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente
            Else
                cmdIncluir.Parameters("@PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente").Value = DBNull.Value
            End If
            '@PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente, Varchar(20), NULL
            If .PNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente IsNot Nothing Then
                cmdIncluir.Parameters("@PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente").Value = .PNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente
            Else
                cmdIncluir.Parameters("@PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente").Value = DBNull.Value
            End If
            '@PNDAUTLOCREF_ReferenciaParaOrganizacaoErro, Varchar(50), NULL
            If .PNDAUTLOCREFReferenciaParaOrganizacaoErro IsNot Nothing Then
                cmdIncluir.Parameters("@PNDAUTLOCREF_ReferenciaParaOrganizacaoErro").Value = .PNDAUTLOCREFReferenciaParaOrganizacaoErro
            Else
                cmdIncluir.Parameters("@PNDAUTLOCREF_ReferenciaParaOrganizacaoErro").Value = DBNull.Value
            End If
            '@PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente, Varchar(9), NULL
            If .PNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente IsNot Nothing Then
                cmdIncluir.Parameters("@PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente").Value = .PNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente
            Else
                cmdIncluir.Parameters("@PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente").Value = DBNull.Value
            End If
            '@PRODUCTNAME_NomeTipoProdutoUtilizado, Varchar(20), NULL
            If .PRODUCTNAMENomeTipoProdutoUtilizado IsNot Nothing Then
                ' The product name has a declared size of 20, the same as the acquirer name.
                cmdIncluir.Parameters("@PRODUCTNAME_NomeTipoProdutoUtilizado").Value = .PRODUCTNAMENomeTipoProdutoUtilizado
            Else
                cmdIncluir.Parameters("@PRODUCTNAME_NomeTipoProdutoUtilizado").Value = DBNull.Value
            End If
            '@RCPTCHOLDER_ComprovanteViaPortador, Varchar(3200), NULL
            If .RCPTCHOLDERComprovanteViaPortador IsNot Nothing Then
                ' Receipt texts are the largest fields, at 3200 characters each. The size set in
                ' the builder caps how much of each receipt is transmitted.
                cmdIncluir.Parameters("@RCPTCHOLDER_ComprovanteViaPortador").Value = .RCPTCHOLDERComprovanteViaPortador
            Else
                cmdIncluir.Parameters("@RCPTCHOLDER_ComprovanteViaPortador").Value = DBNull.Value
            End If
            '@RCPTCHSHORT_ComprovanteViaReduzida, Varchar(3200), NULL
            If .RCPTCHSHORTComprovanteViaReduzida IsNot Nothing Then
                cmdIncluir.Parameters("@RCPTCHSHORT_ComprovanteViaReduzida").Value = .RCPTCHSHORTComprovanteViaReduzida
            Else
                cmdIncluir.Parameters("@RCPTCHSHORT_ComprovanteViaReduzida").Value = DBNull.Value
            End If
            '@RCPTFULL_ComprovanteViaCompleta, Varchar(3200), NULL
            If .RCPTFULLComprovanteViaCompleta IsNot Nothing Then
                cmdIncluir.Parameters("@RCPTFULL_ComprovanteViaCompleta").Value = .RCPTFULLComprovanteViaCompleta
            Else
                cmdIncluir.Parameters("@RCPTFULL_ComprovanteViaCompleta").Value = DBNull.Value
            End If
            '@RCPTMERCH_ComprovanteViaEstabelecimento, Varchar(3200), NULL
            If .RCPTMERCHComprovanteViaEstabelecimento IsNot Nothing Then
                cmdIncluir.Parameters("@RCPTMERCH_ComprovanteViaEstabelecimento").Value = .RCPTMERCHComprovanteViaEstabelecimento
            Else
                cmdIncluir.Parameters("@RCPTMERCH_ComprovanteViaEstabelecimento").Value = DBNull.Value
            End If
            '@READJUSTEDAMNT_ValorTotalDaTransacaoReajustado, Varchar(12), NULL
            If .READJUSTEDAMNTValorTotalDaTransacaoReajustado IsNot Nothing Then
                ' The readjusted total is text, while the final total below is a BigInt. The two
                ' are stored in different forms.
                cmdIncluir.Parameters("@READJUSTEDAMNT_ValorTotalDaTransacaoReajustado").Value = .READJUSTEDAMNTValorTotalDaTransacaoReajustado
            Else
                cmdIncluir.Parameters("@READJUSTEDAMNT_ValorTotalDaTransacaoReajustado").Value = DBNull.Value
            End If
            '@REQNUM_IdentificadorExclusivoTransacao, Int, NOT NULL
            If Not IsDBNull(.REQNUMIdentificadorExclusivoTransacao) Then
                ' The request number is an Int under the IsDBNull rule, so a zero request number
                ' is stored as 0.
                cmdIncluir.Parameters("@REQNUM_IdentificadorExclusivoTransacao").Value = .REQNUMIdentificadorExclusivoTransacao
            Else
                cmdIncluir.Parameters("@REQNUM_IdentificadorExclusivoTransacao").Value = DBNull.Value
            End If
            '@RESULT_CasoSejaExecutadoFuncaoRetornada, Varchar(80), NULL
            If .RESULTCasoSejaExecutadoFuncaoRetornada IsNot Nothing Then
                ' The result text and the error message below each have a declared size of 80.
                cmdIncluir.Parameters("@RESULT_CasoSejaExecutadoFuncaoRetornada").Value = .RESULTCasoSejaExecutadoFuncaoRetornada
            Else
                cmdIncluir.Parameters("@RESULT_CasoSejaExecutadoFuncaoRetornada").Value = DBNull.Value
            End If
            '@RESULTMSG_CodigoDeErro, Varchar(80), NULL
            If .RESULTMSGCodigoDeErro IsNot Nothing Then
                cmdIncluir.Parameters("@RESULTMSG_CodigoDeErro").Value = .RESULTMSGCodigoDeErro
            Else
                cmdIncluir.Parameters("@RESULTMSG_CodigoDeErro").Value = DBNull.Value
            End If
            '@TIPAMOUNT_ValorDaTaxaDeServico, Varchar(12), NULL
            If .TIPAMOUNTValorDaTaxaDeServico IsNot Nothing Then
                cmdIncluir.Parameters("@TIPAMOUNT_ValorDaTaxaDeServico").Value = .TIPAMOUNTValorDaTaxaDeServico
            Else
                cmdIncluir.Parameters("@TIPAMOUNT_ValorDaTaxaDeServico").Value = DBNull.Value
            End If
            '@TOTAMNT_ValorFinalTransacao, BigInt, NOT NULL
            If Not IsDBNull(.TOTAMNTValorFinalTransacao) Then
                ' The final amount is a BigInt, so it holds values beyond the Integer range. As
                ' with the other IsDBNull fields, a zero is stored as 0.
                cmdIncluir.Parameters("@TOTAMNT_ValorFinalTransacao").Value = .TOTAMNTValorFinalTransacao
            Else
                cmdIncluir.Parameters("@TOTAMNT_ValorFinalTransacao").Value = DBNull.Value
            End If
            '@TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal, Varchar(6), NULL
            If .TRNORIGAUTHCodigoAutorizacaoTransacaoOriginal IsNot Nothing Then
                cmdIncluir.Parameters("@TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal").Value = .TRNORIGAUTHCodigoAutorizacaoTransacaoOriginal
            Else
                cmdIncluir.Parameters("@TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal").Value = DBNull.Value
            End If
            '@TRNORIGDATE_DataTransacaoOriginal, Int, NOT NULL
            If Not IsDBNull(.TRNORIGDATEDataTransacaoOriginal) Then
                ' The original transaction's date here, and its time a few lines below, are plain
                ' Int values, not date types.
                cmdIncluir.Parameters("@TRNORIGDATE_DataTransacaoOriginal").Value = .TRNORIGDATEDataTransacaoOriginal
            Else
                cmdIncluir.Parameters("@TRNORIGDATE_DataTransacaoOriginal").Value = DBNull.Value
            End If
            '@TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal, Varchar(50), NULL
            If .TRNORIGNSUNumeroReferenciaDaTransacaoOriginal IsNot Nothing Then
                ' The original transaction's reference is text with a declared size of 50.
                cmdIncluir.Parameters("@TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal").Value = .TRNORIGNSUNumeroReferenciaDaTransacaoOriginal
            Else
                cmdIncluir.Parameters("@TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal").Value = DBNull.Value
            End If
            '@TRNORIGTIME_HorarioTransacaoOriginal, Int, NOT NULL
            If Not IsDBNull(.TRNORIGTIMEHorarioTransacaoOriginal) Then
                cmdIncluir.Parameters("@TRNORIGTIME_HorarioTransacaoOriginal").Value = .TRNORIGTIMEHorarioTransacaoOriginal
            Else
                cmdIncluir.Parameters("@TRNORIGTIME_HorarioTransacaoOriginal").Value = DBNull.Value
            End If
            '@VIRTMERCH_IdentificadorComercianteSistema, Int, NOT NULL
            If Not IsDBNull(.VIRTMERCHIdentificadorComercianteSistema) Then
                ' This is the last field. A new column needs a line here, in _alterar, in both
                ' builders and in the SQL text from LogNtkPosWebDALSQL, or the parameter lookups
                ' and the SQL will disagree.
                cmdIncluir.Parameters("@VIRTMERCH_IdentificadorComercianteSistema").Value = .VIRTMERCHIdentificadorComercianteSistema
            Else
                cmdIncluir.Parameters("@VIRTMERCH_IdentificadorComercianteSistema").Value = DBNull.Value
            End If

        End With

        ' All parameters hold a value by now, either data or DBNull.
        Try
            ' The row count that ExecuteNonQuery returns is discarded. Success is signalled only
            ' by the absence of an exception.
            cmdIncluir.ExecuteNonQuery()

        Catch __SQLException As SqlClient.SqlException
            ' A duplicate key or a NOT NULL violation arrives here as SqlException. It is rethrown
            ' as ExecuteSqlException with a message built from the failing command.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdIncluir, __SQLException), __SQLException)
        Catch __Exception As Exception
            ' Any failure that is not a SqlException, such as a parameter name missing from the
            ' builder, is rethrown with its type unchanged.
            Throw __Exception
        End Try

    End Sub

    'Função abstrata que alterará o objeto na tabela do banco.
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef LogNtkPosWebBO As LogNtkPosWebBO) Implements ILogNtkPosWebDAL._alterar
        ' This follows the same pattern as _incluir, but the command comes from
        ' _consultarComandoAtualizar, which declares the same names. The update text decides which
        ' parameters supply new values and which ones locate the row.
        Dim cmdAlterar As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        ' Every property is copied on every call, so a property left at Nothing is sent as NULL.
        ' Nothing here skips unchanged fields, and the caller should pass an object that is
        ' complete, not one that holds only the edited values.
        With LogNtkPosWebBO
            '@AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente, Varchar(50), NULL
            If .AUTEXTREFIdentificadorTransacaoExclusivoAdquirente IsNot Nothing Then
                ' The null rules match _incluir field for field. Changing a rule in one method
                ' without the other would make inserts and updates store the same object
                ' differently.
                cmdAlterar.Parameters("@AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente").Value = .AUTEXTREFIdentificadorTransacaoExclusivoAdquirente
            Else
                cmdAlterar.Parameters("@AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente").Value = DBNull.Value
            End If
            '@AUTHCODE_CodigoDeAutorizacao, Varchar(6), NULL
            If .AUTHCODECodigoDeAutorizacao IsNot Nothing Then
                cmdAlterar.Parameters("@AUTHCODE_CodigoDeAutorizacao").Value = .AUTHCODECodigoDeAutorizacao
            Else
                cmdAlterar.Parameters("@AUTHCODE_CodigoDeAutorizacao").Value = DBNull.Value
            End If
            '@AUTHSYST_NomeAdquirente, Varchar(20), NULL
            If .AUTHSYSTNomeAdquirente IsNot Nothing Then
                cmdAlterar.Parameters("@AUTHSYST_NomeAdquirente").Value = .AUTHSYSTNomeAdquirente
            Else
                cmdAlterar.Parameters("@AUTHSYST_NomeAdquirente").Value = DBNull.Value
            End If
            '@AUTLOCREF_IdentificadorTransacaoExclusivoSistema, Varchar(50), NULL
            If .AUTLOCREFIdentificadorTransacaoExclusivoSistema IsNot Nothing Then
                cmdAlterar.Parameters("@AUTLOCREF_IdentificadorTransacaoExclusivoSistema").Value = .AUTLOCREFIdentificadorTransacaoExclusivoSistema
            Else
                cmdAlterar.Parameters("@AUTLOCREF_IdentificadorTransacaoExclusivoSistema").Value = DBNull.Value
            End If
            '@AUTMERCHID_IdentificadorComercianteAdquirente, Varchar(50), NULL
            If .AUTMERCHIDIdentificadorComercianteAdquirente IsNot Nothing Then
                cmdAlterar.Parameters("@AUTMERCHID_IdentificadorComercianteAdquirente").Value = .AUTMERCHIDIdentificadorComercianteAdquirente
            Else
                cmdAlterar.Parameters("@AUTMERCHID_IdentificadorComercianteAdquirente").Value = DBNull.Value
            End If
            '@AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador, Varchar(3), NULL
            If .AUTRESPCODECasoTransacaoChegueSistemaAutorizador IsNot Nothing Then
                cmdAlterar.Parameters("@AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador").Value = .AUTRESPCODECasoTransacaoChegueSistemaAutorizador
            Else
                cmdAlterar.Parameters("@AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador").Value = DBNull.Value
            End If
            '@BOARDINGTAX_ValorDaTaxaEmbarque, Varchar(12), NULL
            If .BOARDINGTAXValorDaTaxaEmbarque IsNot Nothing Then
                cmdAlterar.Parameters("@BOARDINGTAX_ValorDaTaxaEmbarque").Value = .BOARDINGTAXValorDaTaxaEmbarque
            Else
                cmdAlterar.Parameters("@BOARDINGTAX_ValorDaTaxaEmbarque").Value = DBNull.Value
            End If
            '@CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback, Varchar(4), NULL
            If .CARDENTMODEUmaTransacaoAtualRetornoDeUmFallback IsNot Nothing Then
                cmdAlterar.Parameters("@CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback").Value = .CARDENTMODEUmaTransacaoAtualRetornoDeUmFallback
            Else
                cmdAlterar.Parameters("@CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback").Value = DBNull.Value
            End If
            '@CARDNAME_NomeDoCartaoOuEmissor, Varchar(12), NULL
            If .CARDNAMENomeDoCartaoOuEmissor IsNot Nothing Then
                cmdAlterar.Parameters("@CARDNAME_NomeDoCartaoOuEmissor").Value = .CARDNAMENomeDoCartaoOuEmissor
            Else
                cmdAlterar.Parameters("@CARDNAME_NomeDoCartaoOuEmissor").Value = DBNull.Value
            End If
            '@CARDPARCPAN_NumeroCartaoMascarado, Varchar(19), NULL
            If .CARDPARCPANNumeroCartaoMascarado IsNot Nothing Then
                cmdAlterar.Parameters("@CARDPARCPAN_NumeroCartaoMascarado").Value = .CARDPARCPANNumeroCartaoMascarado
            Else
                cmdAlterar.Parameters("@CARDPARCPAN_NumeroCartaoMascarado").Value = DBNull.Value
            End If
            '@CARDTYPE_ModalidadeTransacaoCartao, Int, NOT NULL
            If Not IsDBNull(.CARDTYPEModalidadeTransacaoCartao) Then
                ' This uses the IsDBNull rule, the same as in the insert.
                cmdAlterar.Parameters("@CARDTYPE_ModalidadeTransacaoCartao").Value = .CARDTYPEModalidadeTransacaoCartao
            Else
                cmdAlterar.Parameters("@CARDTYPE_ModalidadeTransacaoCartao").Value = DBNull.Value
            End If
            '@CASHBACKAMT_ValorDoSaqueTroco, Varchar(12), NULL
            If .CASHBACKAMTValorDoSaqueTroco IsNot Nothing Then
                cmdAlterar.Parameters("@CASHBACKAMT_ValorDoSaqueTroco").Value = .CASHBACKAMTValorDoSaqueTroco
            Else
                cmdAlterar.Parameters("@CASHBACKAMT_ValorDoSaqueTroco").Value = DBNull.Value
            End If
            '@Cd_PessoaUsuaria, Int, NOT NULL
            If .CdPessoaUsuaria <> 0 Then
                ' The owner key is sent under the same underscored name as in the insert. A zero
                ' becomes NULL here as well, so both keys must be set before calling.
                cmdAlterar.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdAlterar.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            '@CHOLDVERIF_verificaçãoOfflineDaSenha, Varchar(1), NOT NULL
            If Not IsDBNull(.CHOLDVERIFverificaçãoOfflineDaSenha) Then
                cmdAlterar.Parameters("@CHOLDVERIF_verificaçãoOfflineDaSenha").Value = .CHOLDVERIFverificaçãoOfflineDaSenha
            Else
                cmdAlterar.Parameters("@CHOLDVERIF_verificaçãoOfflineDaSenha").Value = DBNull.Value
            End If
            '@CURRENCY_CodigoDeMoeda, Int, NOT NULL
            If Not IsDBNull(.CURRENCYCodigoDeMoeda) Then
                cmdAlterar.Parameters("@CURRENCY_CodigoDeMoeda").Value = .CURRENCYCodigoDeMoeda
            Else
                cmdAlterar.Parameters("@CURRENCY_CodigoDeMoeda").Value = DBNull.Value
            End If
            '@DATETIME_DataHoraTransacao, BigInt, NOT NULL
            If Not IsDBNull(.DATETIMEDataHoraTransacao) Then
                ' The BigInt date and time is rewritten with every update, like every other
                ' column.
                cmdAlterar.Parameters("@DATETIME_DataHoraTransacao").Value = .DATETIMEDataHoraTransacao
            Else
                cmdAlterar.Parameters("@DATETIME_DataHoraTransacao").Value = DBNull.Value
            End If
            '@DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor, Varchar(3), NULL
            If .DISCOUNTAMTValorDescontoConcedidoPeloProvedor IsNot Nothing Then
                cmdAlterar.Parameters("@DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor").Value = .DISCOUNTAMTValorDescontoConcedidoPeloProvedor
            Else
                cmdAlterar.Parameters("@DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor").Value = DBNull.Value
            End If
            '@DUEAMNT_ValorPeloUsuario, Varchar(12), NULL
            If .DUEAMNTValorPeloUsuario IsNot Nothing Then
                cmdAlterar.Parameters("@DUEAMNT_ValorPeloUsuario").Value = .DUEAMNTValorPeloUsuario
            Else
                cmdAlterar.Parameters("@DUEAMNT_ValorPeloUsuario").Value = DBNull.Value
            End If
            '@FINTYPE_ModalidadeFinanciamentoDaTransacao, Int, NOT NULL
            If Not IsDBNull(.FINTYPEModalidadeFinanciamentoDaTransacao) Then
                cmdAlterar.Parameters("@FINTYPE_ModalidadeFinanciamentoDaTransacao").Value = .FINTYPEModalidadeFinanciamentoDaTransacao
            Else
                cmdAlterar.Parameters("@FINTYPE_ModalidadeFinanciamentoDaTransacao").Value = DBNull.Value
            End If
            '@FISCALREF_NumeroDaFatura, Varchar(12), NULL
            If .FISCALREFNumeroDaFatura IsNot Nothing Then
                cmdAlterar.Parameters("@FISCALREF_NumeroDaFatura").Value = .FISCALREFNumeroDaFatura
            Else
                cmdAlterar.Parameters("@FISCALREF_NumeroDaFatura").Value = DBNull.Value
            End If
            '@Ic_Sincronizado, Bit, NULL
            If Not IsDBNull(.IcSincronizado) Then
                ' The Bit flag is sent from whatever the property holds, so an update can change
                ' the synchronization state even when the caller meant to edit other fields only.
                cmdAlterar.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdAlterar.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If
            '@INSTALLMDATE_DadosVencimentoPrimeiraParcela, Varchar(6), NULL
            If .INSTALLMDATEDadosVencimentoPrimeiraParcela IsNot Nothing Then
                cmdAlterar.Parameters("@INSTALLMDATE_DadosVencimentoPrimeiraParcela").Value = .INSTALLMDATEDadosVencimentoPrimeiraParcela
            Else
                cmdAlterar.Parameters("@INSTALLMDATE_DadosVencimentoPrimeiraParcela").Value = DBNull.Value
            End If
            '@INSTALLMENTS_QuantidadeDeParcelas, Int, NOT NULL
            If Not IsDBNull(.INSTALLMENTSQuantidadeDeParcelas) Then
                cmdAlterar.Parameters("@INSTALLMENTS_QuantidadeDeParcelas").Value = .INSTALLMENTSQuantidadeDeParcelas
            Else
                cmdAlterar.Parameters("@INSTALLMENTS_QuantidadeDeParcelas").Value = DBNull.Value
            End If
            '@LANGUAGE_IdiomaUsadoParaInterfaceComCliente, Varchar(1), NOT NULL
            If Not IsDBNull(.LANGUAGEIdiomaUsadoParaInterfaceComCliente) Then
                cmdAlterar.Parameters("@LANGUAGE_IdiomaUsadoParaInterfaceComCliente").Value = .LANGUAGEIdiomaUsadoParaInterfaceComCliente
            Else
                cmdAlterar.Parameters("@LANGUAGE_IdiomaUsadoParaInterfaceComCliente").Value = DBNull.Value
            End If
            '@MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial, Varchar(127), NULL
            If .MERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial IsNot Nothing Then
                cmdAlterar.Parameters("@MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial").Value = .MERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial
            Else
                cmdAlterar.Parameters("@MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial").Value = DBNull.Value
            End If
            '@MERCHADDDATA2_NiveisAdicionaisNegocio, Varchar(127), NULL
            If .MERCHADDDATA2NiveisAdicionaisNegocio IsNot Nothing Then
                cmdAlterar.Parameters("@MERCHADDDATA2_NiveisAdicionaisNegocio").Value = .MERCHADDDATA2NiveisAdicionaisNegocio
            Else
                cmdAlterar.Parameters("@MERCHADDDATA2_NiveisAdicionaisNegocio").Value = DBNull.Value
            End If
            '@MERCHADDDATA3_DadosAdicionaisNegocio, Varchar(127), NULL
            If .MERCHADDDATA3DadosAdicionaisNegocio IsNot Nothing Then
                cmdAlterar.Parameters("@MERCHADDDATA3_DadosAdicionaisNegocio").Value = .MERCHADDDATA3DadosAdicionaisNegocio
            Else
                cmdAlterar.Parameters("@MERCHADDDATA3_DadosAdicionaisNegocio").Value = DBNull.Value
            End If
            '@MERCHADDDATA4_DadosAdicionaisNegocio, Varchar(127), NULL
            If .MERCHADDDATA4DadosAdicionaisNegocio IsNot Nothing Then
                cmdAlterar.Parameters("@MERCHADDDATA4_DadosAdicionaisNegocio").Value = .MERCHADDDATA4DadosAdicionaisNegocio
            Else
                cmdAlterar.Parameters("@MERCHADDDATA4_DadosAdicionaisNegocio").Value = DBNull.Value
            End If
            '@MERCHANTCNPJCPF_CnpjOuCPF, Varchar(14), NULL
            If .MERCHANTCNPJCPFCnpjOuCPF IsNot Nothing Then
                cmdAlterar.Parameters("@MERCHANTCNPJCPF_CnpjOuCPF").Value = .MERCHANTCNPJCPFCnpjOuCPF
            Else
                cmdAlterar.Parameters("@MERCHANTCNPJCPF_CnpjOuCPF").Value = DBNull.Value
            End If
            '@No_BDFezAtualizacao, Int, NULL
            If Not IsDBNull(.NoBDFezAtualizacao) Then
                cmdAlterar.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                cmdAlterar.Parameters("@No_BDFezAtualizacao").Value = DBNull.Value
            End If
            '@No_LogNtkPosWeb, Int, NOT NULL
            If .NoLogNtkPosWeb <> 0 Then
                ' Whatever role the update text gives the two keys, they are sent with the same
                ' zero-to-NULL rule as every other key in this method. They should therefore hold
                ' the stored row's values.
                cmdAlterar.Parameters("@No_LogNtkPosWeb").Value = .NoLogNtkPosWeb
            Else
                cmdAlterar.Parameters("@No_LogNtkPosWeb").Value = DBNull.Value
            End If
            '@No_TransacaoTEF, Int, NOT NULL
            If .NoTransacaoTEF <> 0 Then
                ' The TEF transaction number is also rewritten on update, using the zero-to-NULL
                ' rule.
                cmdAlterar.Parameters("@No_TransacaoTEF").Value = .NoTransacaoTEF
            Else
                cmdAlterar.Parameters("@No_TransacaoTEF").Value = DBNull.Value
            End If
            '@OPERATION_TransacaoRealizada, Varchar(2), NULL
            If .OPERATIONTransacaoRealizada IsNot Nothing Then
                cmdAlterar.Parameters("@OPERATION_TransacaoRealizada").Value = .OPERATIONTransacaoRealizada
            Else
                cmdAlterar.Parameters("@OPERATION_TransacaoRealizada").Value = DBNull.Value
            End If
            '@PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente, Varchar(50), NULL
            If .PNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente IsNot Nothing Then
                cmdAlterar.Parameters("@PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente").Value = .PNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente
            Else
                cmdAlterar.Parameters("@PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente").Value = DBNull.Value
            End If
            '@PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente, Varchar(20), NULL
            If .PNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente IsNot Nothing Then
                cmdAlterar.Parameters("@PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente").Value = .PNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente
            Else
                cmdAlterar.Parameters("@PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente").Value = DBNull.Value
            End If
            '@PNDAUTLOCREF_ReferenciaParaOrganizacaoErro, Varchar(50), NULL
            If .PNDAUTLOCREFReferenciaParaOrganizacaoErro IsNot Nothing Then
                cmdAlterar.Parameters("@PNDAUTLOCREF_ReferenciaParaOrganizacaoErro").Value = .PNDAUTLOCREFReferenciaParaOrganizacaoErro
            Else
                cmdAlterar.Parameters("@PNDAUTLOCREF_ReferenciaParaOrganizacaoErro").Value = DBNull.Value
            End If
            '@PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente, Varchar(9), NULL
            If .PNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente IsNot Nothing Then
                cmdAlterar.Parameters("@PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente").Value = .PNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente
            Else
                cmdAlterar.Parameters("@PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente").Value = DBNull.Value
            End If
            '@PRODUCTNAME_NomeTipoProdutoUtilizado, Varchar(20), NULL
            If .PRODUCTNAMENomeTipoProdutoUtilizado IsNot Nothing Then
                cmdAlterar.Parameters("@PRODUCTNAME_NomeTipoProdutoUtilizado").Value = .PRODUCTNAMENomeTipoProdutoUtilizado
            Else
                cmdAlterar.Parameters("@PRODUCTNAME_NomeTipoProdutoUtilizado").Value = DBNull.Value
            End If
            '@RCPTCHOLDER_ComprovanteViaPortador, Varchar(3200), NULL
            If .RCPTCHOLDERComprovanteViaPortador IsNot Nothing Then
                ' Large receipt fields are sent again on every update even when they have not
                ' changed, because the whole object is copied.
                cmdAlterar.Parameters("@RCPTCHOLDER_ComprovanteViaPortador").Value = .RCPTCHOLDERComprovanteViaPortador
            Else
                cmdAlterar.Parameters("@RCPTCHOLDER_ComprovanteViaPortador").Value = DBNull.Value
            End If
            '@RCPTCHSHORT_ComprovanteViaReduzida, Varchar(3200), NULL
            If .RCPTCHSHORTComprovanteViaReduzida IsNot Nothing Then
                cmdAlterar.Parameters("@RCPTCHSHORT_ComprovanteViaReduzida").Value = .RCPTCHSHORTComprovanteViaReduzida
            Else
                cmdAlterar.Parameters("@RCPTCHSHORT_ComprovanteViaReduzida").Value = DBNull.Value
            End If
            '@RCPTFULL_ComprovanteViaCompleta, Varchar(3200), NULL
            If .RCPTFULLComprovanteViaCompleta IsNot Nothing Then
                cmdAlterar.Parameters("@RCPTFULL_ComprovanteViaCompleta").Value = .RCPTFULLComprovanteViaCompleta
            Else
                cmdAlterar.Parameters("@RCPTFULL_ComprovanteViaCompleta").Value = DBNull.Value
            End If
            '@RCPTMERCH_ComprovanteViaEstabelecimento, Varchar(3200), NULL
            If .RCPTMERCHComprovanteViaEstabelecimento IsNot Nothing Then
                cmdAlterar.Parameters("@RCPTMERCH_ComprovanteViaEstabelecimento").Value = .RCPTMERCHComprovanteViaEstabelecimento
            Else
                cmdAlterar.Parameters("@RCPTMERCH_ComprovanteViaEstabelecimento").Value = DBNull.Value
            End If
            '@READJUSTEDAMNT_ValorTotalDaTransacaoReajustado, Varchar(12), NULL
            If .READJUSTEDAMNTValorTotalDaTransacaoReajustado IsNot Nothing Then
                cmdAlterar.Parameters("@READJUSTEDAMNT_ValorTotalDaTransacaoReajustado").Value = .READJUSTEDAMNTValorTotalDaTransacaoReajustado
            Else
                cmdAlterar.Parameters("@READJUSTEDAMNT_ValorTotalDaTransacaoReajustado").Value = DBNull.Value
            End If
            '@REQNUM_IdentificadorExclusivoTransacao, Int, NOT NULL
            If Not IsDBNull(.REQNUMIdentificadorExclusivoTransacao) Then
                cmdAlterar.Parameters("@REQNUM_IdentificadorExclusivoTransacao").Value = .REQNUMIdentificadorExclusivoTransacao
            Else
                cmdAlterar.Parameters("@REQNUM_IdentificadorExclusivoTransacao").Value = DBNull.Value
            End If
            '@RESULT_CasoSejaExecutadoFuncaoRetornada, Varchar(80), NULL
            If .RESULTCasoSejaExecutadoFuncaoRetornada IsNot Nothing Then
                cmdAlterar.Parameters("@RESULT_CasoSejaExecutadoFuncaoRetornada").Value = .RESULTCasoSejaExecutadoFuncaoRetornada
            Else
                cmdAlterar.Parameters("@RESULT_CasoSejaExecutadoFuncaoRetornada").Value = DBNull.Value
            End If
            '@RESULTMSG_CodigoDeErro, Varchar(80), NULL
            If .RESULTMSGCodigoDeErro IsNot Nothing Then
                cmdAlterar.Parameters("@RESULTMSG_CodigoDeErro").Value = .RESULTMSGCodigoDeErro
            Else
                cmdAlterar.Parameters("@RESULTMSG_CodigoDeErro").Value = DBNull.Value
            End If
            '@TIPAMOUNT_ValorDaTaxaDeServico, Varchar(12), NULL
            If .TIPAMOUNTValorDaTaxaDeServico IsNot Nothing Then
                cmdAlterar.Parameters("@TIPAMOUNT_ValorDaTaxaDeServico").Value = .TIPAMOUNTValorDaTaxaDeServico
            Else
                cmdAlterar.Parameters("@TIPAMOUNT_ValorDaTaxaDeServico").Value = DBNull.Value
            End If
            '@TOTAMNT_ValorFinalTransacao, BigInt, NOT NULL
            If Not IsDBNull(.TOTAMNTValorFinalTransacao) Then
                ' The final amount's BigInt is rewritten with the object's current value.
                cmdAlterar.Parameters("@TOTAMNT_ValorFinalTransacao").Value = .TOTAMNTValorFinalTransacao
            Else
                cmdAlterar.Parameters("@TOTAMNT_ValorFinalTransacao").Value = DBNull.Value
            End If
            '@TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal, Varchar(6), NULL
            If .TRNORIGAUTHCodigoAutorizacaoTransacaoOriginal IsNot Nothing Then
                cmdAlterar.Parameters("@TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal").Value = .TRNORIGAUTHCodigoAutorizacaoTransacaoOriginal
            Else
                cmdAlterar.Parameters("@TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal").Value = DBNull.Value
            End If
            '@TRNORIGDATE_DataTransacaoOriginal, Int, NOT NULL
            If Not IsDBNull(.TRNORIGDATEDataTransacaoOriginal) Then
                cmdAlterar.Parameters("@TRNORIGDATE_DataTransacaoOriginal").Value = .TRNORIGDATEDataTransacaoOriginal
            Else
                cmdAlterar.Parameters("@TRNORIGDATE_DataTransacaoOriginal").Value = DBNull.Value
            End If
            '@TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal, Varchar(50), NULL
            If .TRNORIGNSUNumeroReferenciaDaTransacaoOriginal IsNot Nothing Then
                cmdAlterar.Parameters("@TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal").Value = .TRNORIGNSUNumeroReferenciaDaTransacaoOriginal
            Else
                cmdAlterar.Parameters("@TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal").Value = DBNull.Value
            End If
            '@TRNORIGTIME_HorarioTransacaoOriginal, Int, NOT NULL
            If Not IsDBNull(.TRNORIGTIMEHorarioTransacaoOriginal) Then
                cmdAlterar.Parameters("@TRNORIGTIME_HorarioTransacaoOriginal").Value = .TRNORIGTIMEHorarioTransacaoOriginal
            Else
                cmdAlterar.Parameters("@TRNORIGTIME_HorarioTransacaoOriginal").Value = DBNull.Value
            End If
            '@VIRTMERCH_IdentificadorComercianteSistema, Int, NOT NULL
            If Not IsDBNull(.VIRTMERCHIdentificadorComercianteSistema) Then
                cmdAlterar.Parameters("@VIRTMERCH_IdentificadorComercianteSistema").Value = .VIRTMERCHIdentificadorComercianteSistema
            Else
                ' This list and the one in _incluir must stay in step with
                ' _consultarComandoAtualizar.
                cmdAlterar.Parameters("@VIRTMERCH_IdentificadorComercianteSistema").Value = DBNull.Value
            End If

        End With

        ' All parameters are filled; only execution remains.
        Try
            ' As in _incluir, the affected-row count is dropped, so an update that matches no row
            ' returns normally without an error.
            cmdAlterar.ExecuteNonQuery()

        Catch __SQLException As SqlClient.SqlException
            ' A constraint or conversion error raised by the update reaches callers as
            ' ExecuteSqlException.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdAlterar, __SQLException), __SQLException)
        Catch __Exception As Exception
            ' Any failure that is not a SqlException is rethrown with its type unchanged.
            Throw __Exception
        End Try

    End Sub

    'Método que irá realizar a exclusão física do objeto no banco
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkPosWeb As Integer) Implements ILogNtkPosWebDAL._excluir

        ' The builder receives the keys but only declares the two parameters. Their values are set
        ' on the next lines.
        Dim __SqlCommand As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoLogNtkPosWeb)

        ' Unlike _incluir and _alterar, no zero check is made here, so a zero key is sent as 0
        ' rather than as NULL.
        __SqlCommand.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        ' The delete uses the underscored parameter names, like the insert and update commands,
        ' not the names the select methods use.
        __SqlCommand.Parameters("@No_LogNtkPosWeb").Value = NoLogNtkPosWeb
        ' Both values are assigned, so execution is the only step left.
        Try
            ' The row is removed outright. The affected-row count is not checked, so deleting a
            ' row that does not exist is silent.
            __SqlCommand.ExecuteNonQuery()
        Catch __SQLException As SqlClient.SqlException
            ' A delete refused by the server, for example because another table still references
            ' the row, surfaces as ExecuteSqlException.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(__SqlCommand, __SQLException), __SQLException)
        Catch __Exception As Exception
            ' Any failure that is not a SqlException passes through with its type unchanged.
            Throw __Exception
        End Try

    End Sub

    'Método que irá verificar se o objeto existe no banco
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkPosWeb As Integer) As Boolean Implements ILogNtkPosWebDAL._existe

        ' The SQL is built from the same two keys, so a zero key must be left out of the text just
        ' as it is left out of the parameters below.
        Dim __SQL As String = LogNtkPosWebDALSQL._existeSQLSelect(CdPessoaUsuaria, NoLogNtkPosWeb)
        ' Like the other read paths, this command runs on the caller's connection, which has to be
        ' open already.
        Dim __SqlCommand As New SqlClient.SqlCommand(__SQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        '@CdPessoaUsuaria.
        If CdPessoaUsuaria <> 0 Then
            ' A nonzero owner key is bound under the select-style name without an underscore.
            With __SqlCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        '@NoLogNtkPosWeb.
        If NoLogNtkPosWeb <> 0 Then
            ' A nonzero log number is bound in the same way. With both keys at zero, the command
            ' runs with no parameters at all.
            With __SqlCommand
                .Parameters.Add("@NoLogNtkPosWeb", SqlDbType.Int)
                .Parameters("@NoLogNtkPosWeb").Value = NoLogNtkPosWeb
            End With
        End If

        ' The scalar read and its conversion both sit inside the Try, so a conversion failure also
        ' goes to the generic Catch.
        Try
            ' A String is used so that any scalar type can be compared against an empty string.
            Dim Retorno As String
            ' ExecuteScalar returns the first column of the first row, or Nothing when no row
            ' comes back. Assigning it to a String converts whatever value it holds, so 1 becomes
            ' "1".
            Retorno = __SqlCommand.ExecuteScalar

            ' VB treats Nothing as equal to an empty string, so no row gives False. Any returned
            ' value, even 0 read as "0", gives True, so existence rests on a row being returned,
            ' not on what the row contains.
            If Retorno <> String.Empty Then
                ' At least one row matched the keys that were bound.
                Return True
            Else
                ' This is reached both when no row matched and when the first column held an empty
                ' string.
                Return False
            End If
        Catch __SQLException As SqlClient.SqlException
            ' An error in the existence query is wrapped the same way as every other server error
            ' in this class.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(__SqlCommand, __SQLException), __SQLException)
        Catch __Exception As Exception
            ' Any failure that is not a SqlException passes through with its type unchanged.
            Throw __Exception
        End Try

    End Function

    ''' <summary>
    ''' Runs the parameterless identifier query and returns its single value as an Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILogNtkPosWebDAL._consultarIdentificador
        ' The SQL comes from LogNtkPosWebDALSQL and takes no arguments, so no parameters are added
        ' to the command.
        Dim __SQL As String = LogNtkPosWebDALSQL._consultarSQLSelectIdentificador()
        ' This uses the caller's connection, like every other command here.
        Dim __SqlCommand As New SqlClient.SqlCommand(__SQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        ' The conversion below happens inside the Try, so a cast failure is handled by the generic
        ' Catch.
        Try
            ' CType turns Nothing, which is what an empty result gives, into 0, and a numeric
            ' result such as 42 is returned as 42. A DBNull result cannot be converted, raises
            ' InvalidCastException, and is rethrown by the generic Catch.
            Return CType(__SqlCommand.ExecuteScalar(), Integer)
        Catch __SQLException As SqlClient.SqlException
            ' A failure of the identifier query surfaces as ExecuteSqlException.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(__SqlCommand, __SQLException), __SQLException)
        Catch __Exception As Exception
            ' An InvalidCastException from the conversion above also leaves the method through
            ' this Catch.
            Throw __Exception
        End Try

    End Function

    ''' <summary>
    ''' Reads the value of the NoCheckSum query for the row picked by the two keys, and returns 0
    ''' when that value is DBNull.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkPosWeb As Integer) As Integer Implements ILogNtkPosWebDAL._obterNoCheckSum
        ' The text is built from the same keys, so a zero key drops out of both the SQL and the
        ' parameters.
        Dim __SQL As String = LogNtkPosWebDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoLogNtkPosWeb)
        ' This runs on the caller's connection, which has to be open already.
        Dim __SqlCommand As New SqlClient.SqlCommand(__SQL, CType(BDados.Conexao, SqlClient.SqlConnection))

        '@CdPessoaUsuaria.
        If CdPessoaUsuaria <> 0 Then
            ' A nonzero owner key is bound under the select-style name.
            With __SqlCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        '@NoLogNtkPosWeb.
        If NoLogNtkPosWeb <> 0 Then
            ' A nonzero log number is bound the same way.
            With __SqlCommand
                .Parameters.Add("@NoLogNtkPosWeb", SqlDbType.Int)
                .Parameters("@NoLogNtkPosWeb").Value = NoLogNtkPosWeb
            End With
        End If


        ' Both scalar calls below are inside this Try.
        Try
            ' The result is held as Object so that DBNull can be recognized before any conversion
            ' to Integer.
            Dim RetornoChecksum As Object
            ' This first execution is used only to test for DBNull.
            RetornoChecksum = __SqlCommand.ExecuteScalar

            ' When the query returns DBNull, the method returns 0 instead of failing on a
            ' conversion.
            If IsDBNull(RetornoChecksum) Then
                ' Callers therefore cannot tell a DBNull result apart from a real value of 0.
                Return 0
            Else
                ' The query runs a second time and that second result is returned, converted
                ' implicitly to Integer, so the first value is discarded. With no row at all, both
                ' calls give Nothing, IsDBNull(Nothing) is False, and the conversion of Nothing
                ' yields 0.
                Return __SqlCommand.ExecuteScalar
            End If
        Catch __SQLException As SqlClient.SqlException
            ' An error in either execution surfaces as ExecuteSqlException.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(__SqlCommand, __SQLException), __SQLException)
        Catch __Exception As Exception
            ' A failure to convert the second result to Integer is rethrown here with its own
            ' type.
            Throw __Exception
        End Try

    End Function

#End Region 'Fim Public Shared Functions


#Region "Funções de Manutenção"
    'Como não podemos ter assinaturas iguais, não será criado funções estáticas para criar a conexão com o banco.
    'A conexão será passada pela camada acima na assinatura das funções.

    'Função abstrata que irá retornar o Command necessário para realizar a inclusão dos valores na tabela.
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        ' The insert text comes from LogNtkPosWebDALSQL, and its placeholders must match the names
        ' declared below exactly, accents included.
        Dim __SQL As String = LogNtkPosWebDALSQL._consultarSQLInsert()
        ' The command is bound to the caller's connection. No values are set here; _incluir fills
        ' them all before execution.
        Dim __SqlCommand As New SqlClient.SqlCommand(__SQL, CType(conexao, SqlClient.SqlConnection))
        'Iremos passar como parametro um objeto da BO, um objeto DataRow OU simplesmente os campos necessários. A decisão foi primeiro 
        '@AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente, Varchar(50), NULL
        __SqlCommand.Parameters.Add("@AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente", SqlDbType.VarChar, 50, "AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente")
        '@AUTHCODE_CodigoDeAutorizacao, Varchar(6), NULL
        __SqlCommand.Parameters.Add("@AUTHCODE_CodigoDeAutorizacao", SqlDbType.VarChar, 6, "AUTHCODE_CodigoDeAutorizacao")
        '@AUTHSYST_NomeAdquirente, Varchar(20), NULL
        __SqlCommand.Parameters.Add("@AUTHSYST_NomeAdquirente", SqlDbType.VarChar, 20, "AUTHSYST_NomeAdquirente")
        '@AUTLOCREF_IdentificadorTransacaoExclusivoSistema, Varchar(50), NULL
        __SqlCommand.Parameters.Add("@AUTLOCREF_IdentificadorTransacaoExclusivoSistema", SqlDbType.VarChar, 50, "AUTLOCREF_IdentificadorTransacaoExclusivoSistema")
        '@AUTMERCHID_IdentificadorComercianteAdquirente, Varchar(50), NULL
        __SqlCommand.Parameters.Add("@AUTMERCHID_IdentificadorComercianteAdquirente", SqlDbType.VarChar, 50, "AUTMERCHID_IdentificadorComercianteAdquirente")
        '@AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador, Varchar(3), NULL
        __SqlCommand.Parameters.Add("@AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador", SqlDbType.VarChar, 3, "AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador")
        '@BOARDINGTAX_ValorDaTaxaEmbarque, Varchar(12), NULL
        __SqlCommand.Parameters.Add("@BOARDINGTAX_ValorDaTaxaEmbarque", SqlDbType.VarChar, 12, "BOARDINGTAX_ValorDaTaxaEmbarque")
        '@CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback, Varchar(4), NULL
        __SqlCommand.Parameters.Add("@CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback", SqlDbType.VarChar, 4, "CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback")
        '@CARDNAME_NomeDoCartaoOuEmissor, Varchar(12), NULL
        __SqlCommand.Parameters.Add("@CARDNAME_NomeDoCartaoOuEmissor", SqlDbType.VarChar, 12, "CARDNAME_NomeDoCartaoOuEmissor")
        '@CARDPARCPAN_NumeroCartaoMascarado, Varchar(19), NULL
        __SqlCommand.Parameters.Add("@CARDPARCPAN_NumeroCartaoMascarado", SqlDbType.VarChar, 19, "CARDPARCPAN_NumeroCartaoMascarado")
        '@CARDTYPE_ModalidadeTransacaoCartao, Int, NOT NULL
        __SqlCommand.Parameters.Add("@CARDTYPE_ModalidadeTransacaoCartao", SqlDbType.Int, 10, "CARDTYPE_ModalidadeTransacaoCartao")
        '@CASHBACKAMT_ValorDoSaqueTroco, Varchar(12), NULL
        __SqlCommand.Parameters.Add("@CASHBACKAMT_ValorDoSaqueTroco", SqlDbType.VarChar, 12, "CASHBACKAMT_ValorDoSaqueTroco")
        '@Cd_PessoaUsuaria, Int, NOT NULL
        __SqlCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        '@CHOLDVERIF_verificaçãoOfflineDaSenha, Varchar(1), NOT NULL
        __SqlCommand.Parameters.Add("@CHOLDVERIF_verificaçãoOfflineDaSenha", SqlDbType.VarChar, 1, "CHOLDVERIF_verificaçãoOfflineDaSenha")
        '@CURRENCY_CodigoDeMoeda, Int, NOT NULL
        __SqlCommand.Parameters.Add("@CURRENCY_CodigoDeMoeda", SqlDbType.Int, 10, "CURRENCY_CodigoDeMoeda")
        '@DATETIME_DataHoraTransacao, BigInt, NOT NULL
        __SqlCommand.Parameters.Add("@DATETIME_DataHoraTransacao", SqlDbType.BigInt, 15, "DATETIME_DataHoraTransacao")
        '@DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor, Varchar(3), NULL
        __SqlCommand.Parameters.Add("@DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor", SqlDbType.VarChar, 3, "DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor")
        '@DUEAMNT_ValorPeloUsuario, Varchar(12), NULL
        __SqlCommand.Parameters.Add("@DUEAMNT_ValorPeloUsuario", SqlDbType.VarChar, 12, "DUEAMNT_ValorPeloUsuario")
        '@FINTYPE_ModalidadeFinanciamentoDaTransacao, Int, NOT NULL
        __SqlCommand.Parameters.Add("@FINTYPE_ModalidadeFinanciamentoDaTransacao", SqlDbType.Int, 10, "FINTYPE_ModalidadeFinanciamentoDaTransacao")
        '@FISCALREF_NumeroDaFatura, Varchar(12), NULL
        __SqlCommand.Parameters.Add("@FISCALREF_NumeroDaFatura", SqlDbType.VarChar, 12, "FISCALREF_NumeroDaFatura")
        '@Ic_Sincronizado, Bit, NULL
        __SqlCommand.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        '@INSTALLMDATE_DadosVencimentoPrimeiraParcela, Varchar(6), NULL
        __SqlCommand.Parameters.Add("@INSTALLMDATE_DadosVencimentoPrimeiraParcela", SqlDbType.VarChar, 6, "INSTALLMDATE_DadosVencimentoPrimeiraParcela")
        '@INSTALLMENTS_QuantidadeDeParcelas, Int, NOT NULL
        __SqlCommand.Parameters.Add("@INSTALLMENTS_QuantidadeDeParcelas", SqlDbType.Int, 10, "INSTALLMENTS_QuantidadeDeParcelas")
        '@LANGUAGE_IdiomaUsadoParaInterfaceComCliente, Varchar(1), NOT NULL
        __SqlCommand.Parameters.Add("@LANGUAGE_IdiomaUsadoParaInterfaceComCliente", SqlDbType.VarChar, 1, "LANGUAGE_IdiomaUsadoParaInterfaceComCliente")
        '@MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial, Varchar(127), NULL
        __SqlCommand.Parameters.Add("@MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial", SqlDbType.VarChar, 127, "MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial")
        '@MERCHADDDATA2_NiveisAdicionaisNegocio, Varchar(127), NULL
        __SqlCommand.Parameters.Add("@MERCHADDDATA2_NiveisAdicionaisNegocio", SqlDbType.VarChar, 127, "MERCHADDDATA2_NiveisAdicionaisNegocio")
        '@MERCHADDDATA3_DadosAdicionaisNegocio, Varchar(127), NULL
        __SqlCommand.Parameters.Add("@MERCHADDDATA3_DadosAdicionaisNegocio", SqlDbType.VarChar, 127, "MERCHADDDATA3_DadosAdicionaisNegocio")
        '@MERCHADDDATA4_DadosAdicionaisNegocio, Varchar(127), NULL
        __SqlCommand.Parameters.Add("@MERCHADDDATA4_DadosAdicionaisNegocio", SqlDbType.VarChar, 127, "MERCHADDDATA4_DadosAdicionaisNegocio")
        '@MERCHANTCNPJCPF_CnpjOuCPF, Varchar(14), NULL
        __SqlCommand.Parameters.Add("@MERCHANTCNPJCPF_CnpjOuCPF", SqlDbType.VarChar, 14, "MERCHANTCNPJCPF_CnpjOuCPF")
        '@No_BDFezAtualizacao, Int, NULL
        __SqlCommand.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
        '@No_LogNtkPosWeb, Int, NOT NULL
        __SqlCommand.Parameters.Add("@No_LogNtkPosWeb", SqlDbType.Int, 10, "No_LogNtkPosWeb")
        '@No_TransacaoTEF, Int, NOT NULL
        __SqlCommand.Parameters.Add("@No_TransacaoTEF", SqlDbType.Int, 10, "No_TransacaoTEF")
        '@OPERATION_TransacaoRealizada, Varchar(2), NULL
        __SqlCommand.Parameters.Add("@OPERATION_TransacaoRealizada", SqlDbType.VarChar, 2, "OPERATION_TransacaoRealizada")
        '@PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente, Varchar(50), NULL
        __SqlCommand.Parameters.Add("@PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente", SqlDbType.VarChar, 50, "PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente")
        '@PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente, Varchar(20), NULL
        __SqlCommand.Parameters.Add("@PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente", SqlDbType.VarChar, 20, "PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente")
        '@PNDAUTLOCREF_ReferenciaParaOrganizacaoErro, Varchar(50), NULL
        __SqlCommand.Parameters.Add("@PNDAUTLOCREF_ReferenciaParaOrganizacaoErro", SqlDbType.VarChar, 50, "PNDAUTLOCREF_ReferenciaParaOrganizacaoErro")
        '@PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente, Varchar(9), NULL
        __SqlCommand.Parameters.Add("@PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente", SqlDbType.VarChar, 9, "PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente")
        '@PRODUCTNAME_NomeTipoProdutoUtilizado, Varchar(20), NULL
        __SqlCommand.Parameters.Add("@PRODUCTNAME_NomeTipoProdutoUtilizado", SqlDbType.VarChar, 20, "PRODUCTNAME_NomeTipoProdutoUtilizado")
        '@RCPTCHOLDER_ComprovanteViaPortador, Varchar(3200), NULL
        __SqlCommand.Parameters.Add("@RCPTCHOLDER_ComprovanteViaPortador", SqlDbType.VarChar, 3200, "RCPTCHOLDER_ComprovanteViaPortador")
        '@RCPTCHSHORT_ComprovanteViaReduzida, Varchar(3200), NULL
        __SqlCommand.Parameters.Add("@RCPTCHSHORT_ComprovanteViaReduzida", SqlDbType.VarChar, 3200, "RCPTCHSHORT_ComprovanteViaReduzida")
        '@RCPTFULL_ComprovanteViaCompleta, Varchar(3200), NULL
        __SqlCommand.Parameters.Add("@RCPTFULL_ComprovanteViaCompleta", SqlDbType.VarChar, 3200, "RCPTFULL_ComprovanteViaCompleta")
        '@RCPTMERCH_ComprovanteViaEstabelecimento, Varchar(3200), NULL
        __SqlCommand.Parameters.Add("@RCPTMERCH_ComprovanteViaEstabelecimento", SqlDbType.VarChar, 3200, "RCPTMERCH_ComprovanteViaEstabelecimento")
        '@READJUSTEDAMNT_ValorTotalDaTransacaoReajustado, Varchar(12), NULL
        __SqlCommand.Parameters.Add("@READJUSTEDAMNT_ValorTotalDaTransacaoReajustado", SqlDbType.VarChar, 12, "READJUSTEDAMNT_ValorTotalDaTransacaoReajustado")
        '@REQNUM_IdentificadorExclusivoTransacao, Int, NOT NULL
        __SqlCommand.Parameters.Add("@REQNUM_IdentificadorExclusivoTransacao", SqlDbType.Int, 10, "REQNUM_IdentificadorExclusivoTransacao")
        '@RESULT_CasoSejaExecutadoFuncaoRetornada, Varchar(80), NULL
        __SqlCommand.Parameters.Add("@RESULT_CasoSejaExecutadoFuncaoRetornada", SqlDbType.VarChar, 80, "RESULT_CasoSejaExecutadoFuncaoRetornada")
        '@RESULTMSG_CodigoDeErro, Varchar(80), NULL
        __SqlCommand.Parameters.Add("@RESULTMSG_CodigoDeErro", SqlDbType.VarChar, 80, "RESULTMSG_CodigoDeErro")
        '@TIPAMOUNT_ValorDaTaxaDeServico, Varchar(12), NULL
        __SqlCommand.Parameters.Add("@TIPAMOUNT_ValorDaTaxaDeServico", SqlDbType.VarChar, 12, "TIPAMOUNT_ValorDaTaxaDeServico")
        '@TOTAMNT_ValorFinalTransacao, BigInt, NOT NULL
        __SqlCommand.Parameters.Add("@TOTAMNT_ValorFinalTransacao", SqlDbType.BigInt, 15, "TOTAMNT_ValorFinalTransacao")
        '@TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal, Varchar(6), NULL
        __SqlCommand.Parameters.Add("@TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal", SqlDbType.VarChar, 6, "TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal")
        '@TRNORIGDATE_DataTransacaoOriginal, Int, NOT NULL
        __SqlCommand.Parameters.Add("@TRNORIGDATE_DataTransacaoOriginal", SqlDbType.Int, 10, "TRNORIGDATE_DataTransacaoOriginal")
        '@TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal, Varchar(50), NULL
        __SqlCommand.Parameters.Add("@TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal", SqlDbType.VarChar, 50, "TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal")
        '@TRNORIGTIME_HorarioTransacaoOriginal, Int, NOT NULL
        __SqlCommand.Parameters.Add("@TRNORIGTIME_HorarioTransacaoOriginal", SqlDbType.Int, 10, "TRNORIGTIME_HorarioTransacaoOriginal")
        '@VIRTMERCH_IdentificadorComercianteSistema, Int, NOT NULL
        __SqlCommand.Parameters.Add("@VIRTMERCH_IdentificadorComercianteSistema", SqlDbType.Int, 10, "VIRTMERCH_IdentificadorComercianteSistema")

        ' The command is returned with every parameter declared and empty. The sizes cap string
        ' lengths, for example 3200 for receipts. The size numbers given for Int, BigInt and Bit
        ' play no role in what the shown code sends. The source-column names would matter only if
        ' a DataAdapter used this command.
        Return __SqlCommand
    End Function

    'Função abstrata que irá retornar o Command necessário para realizar a alteração dos valores na tabela.
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        ' The update text comes from LogNtkPosWebDALSQL, and every name it references must be
        ' declared below.
        Dim __SQL As String = LogNtkPosWebDALSQL._consultarSQLUpdate()
        ' The parameters are declared as in the insert builder, and _alterar fills in their values
        ' afterwards.
        Dim __SqlCommand As New SqlClient.SqlCommand(__SQL, CType(conexao, SqlClient.SqlConnection))
        'Iremos passar como parametro um objeto da BO, um objeto DataRow OU simplesmente os campos necessários. A decisão foi primeiro 
        '@AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente, Varchar(50), NULL
        __SqlCommand.Parameters.Add("@AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente", SqlDbType.VarChar, 50, "AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente")
        '@AUTHCODE_CodigoDeAutorizacao, Varchar(6), NULL
        __SqlCommand.Parameters.Add("@AUTHCODE_CodigoDeAutorizacao", SqlDbType.VarChar, 6, "AUTHCODE_CodigoDeAutorizacao")
        '@AUTHSYST_NomeAdquirente, Varchar(20), NULL
        __SqlCommand.Parameters.Add("@AUTHSYST_NomeAdquirente", SqlDbType.VarChar, 20, "AUTHSYST_NomeAdquirente")
        '@AUTLOCREF_IdentificadorTransacaoExclusivoSistema, Varchar(50), NULL
        __SqlCommand.Parameters.Add("@AUTLOCREF_IdentificadorTransacaoExclusivoSistema", SqlDbType.VarChar, 50, "AUTLOCREF_IdentificadorTransacaoExclusivoSistema")
        '@AUTMERCHID_IdentificadorComercianteAdquirente, Varchar(50), NULL
        __SqlCommand.Parameters.Add("@AUTMERCHID_IdentificadorComercianteAdquirente", SqlDbType.VarChar, 50, "AUTMERCHID_IdentificadorComercianteAdquirente")
        '@AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador, Varchar(3), NULL
        __SqlCommand.Parameters.Add("@AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador", SqlDbType.VarChar, 3, "AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador")
        '@BOARDINGTAX_ValorDaTaxaEmbarque, Varchar(12), NULL
        __SqlCommand.Parameters.Add("@BOARDINGTAX_ValorDaTaxaEmbarque", SqlDbType.VarChar, 12, "BOARDINGTAX_ValorDaTaxaEmbarque")
        '@CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback, Varchar(4), NULL
        __SqlCommand.Parameters.Add("@CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback", SqlDbType.VarChar, 4, "CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback")
        '@CARDNAME_NomeDoCartaoOuEmissor, Varchar(12), NULL
        __SqlCommand.Parameters.Add("@CARDNAME_NomeDoCartaoOuEmissor", SqlDbType.VarChar, 12, "CARDNAME_NomeDoCartaoOuEmissor")
        '@CARDPARCPAN_NumeroCartaoMascarado, Varchar(19), NULL
        __SqlCommand.Parameters.Add("@CARDPARCPAN_NumeroCartaoMascarado", SqlDbType.VarChar, 19, "CARDPARCPAN_NumeroCartaoMascarado")
        '@CARDTYPE_ModalidadeTransacaoCartao, Int, NOT NULL
        __SqlCommand.Parameters.Add("@CARDTYPE_ModalidadeTransacaoCartao", SqlDbType.Int, 10, "CARDTYPE_ModalidadeTransacaoCartao")
        '@CASHBACKAMT_ValorDoSaqueTroco, Varchar(12), NULL
        __SqlCommand.Parameters.Add("@CASHBACKAMT_ValorDoSaqueTroco", SqlDbType.VarChar, 12, "CASHBACKAMT_ValorDoSaqueTroco")
        '@Cd_PessoaUsuaria, Int, NOT NULL
        __SqlCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        '@CHOLDVERIF_verificaçãoOfflineDaSenha, Varchar(1), NOT NULL
        __SqlCommand.Parameters.Add("@CHOLDVERIF_verificaçãoOfflineDaSenha", SqlDbType.VarChar, 1, "CHOLDVERIF_verificaçãoOfflineDaSenha")
        '@CURRENCY_CodigoDeMoeda, Int, NOT NULL
        __SqlCommand.Parameters.Add("@CURRENCY_CodigoDeMoeda", SqlDbType.Int, 10, "CURRENCY_CodigoDeMoeda")
        '@DATETIME_DataHoraTransacao, BigInt, NOT NULL
        __SqlCommand.Parameters.Add("@DATETIME_DataHoraTransacao", SqlDbType.BigInt, 15, "DATETIME_DataHoraTransacao")
        '@DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor, Varchar(3), NULL
        __SqlCommand.Parameters.Add("@DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor", SqlDbType.VarChar, 3, "DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor")
        '@DUEAMNT_ValorPeloUsuario, Varchar(12), NULL
        __SqlCommand.Parameters.Add("@DUEAMNT_ValorPeloUsuario", SqlDbType.VarChar, 12, "DUEAMNT_ValorPeloUsuario")
        '@FINTYPE_ModalidadeFinanciamentoDaTransacao, Int, NOT NULL
        __SqlCommand.Parameters.Add("@FINTYPE_ModalidadeFinanciamentoDaTransacao", SqlDbType.Int, 10, "FINTYPE_ModalidadeFinanciamentoDaTransacao")
        '@FISCALREF_NumeroDaFatura, Varchar(12), NULL
        __SqlCommand.Parameters.Add("@FISCALREF_NumeroDaFatura", SqlDbType.VarChar, 12, "FISCALREF_NumeroDaFatura")
        '@Ic_Sincronizado, Bit, NULL
        __SqlCommand.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        '@INSTALLMDATE_DadosVencimentoPrimeiraParcela, Varchar(6), NULL
        __SqlCommand.Parameters.Add("@INSTALLMDATE_DadosVencimentoPrimeiraParcela", SqlDbType.VarChar, 6, "INSTALLMDATE_DadosVencimentoPrimeiraParcela")
        '@INSTALLMENTS_QuantidadeDeParcelas, Int, NOT NULL
        __SqlCommand.Parameters.Add("@INSTALLMENTS_QuantidadeDeParcelas", SqlDbType.Int, 10, "INSTALLMENTS_QuantidadeDeParcelas")
        '@LANGUAGE_IdiomaUsadoParaInterfaceComCliente, Varchar(1), NOT NULL
        __SqlCommand.Parameters.Add("@LANGUAGE_IdiomaUsadoParaInterfaceComCliente", SqlDbType.VarChar, 1, "LANGUAGE_IdiomaUsadoParaInterfaceComCliente")
        '@MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial, Varchar(127), NULL
        __SqlCommand.Parameters.Add("@MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial", SqlDbType.VarChar, 127, "MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial")
        '@MERCHADDDATA2_NiveisAdicionaisNegocio, Varchar(127), NULL
        __SqlCommand.Parameters.Add("@MERCHADDDATA2_NiveisAdicionaisNegocio", SqlDbType.VarChar, 127, "MERCHADDDATA2_NiveisAdicionaisNegocio")
        '@MERCHADDDATA3_DadosAdicionaisNegocio, Varchar(127), NULL
        __SqlCommand.Parameters.Add("@MERCHADDDATA3_DadosAdicionaisNegocio", SqlDbType.VarChar, 127, "MERCHADDDATA3_DadosAdicionaisNegocio")
        '@MERCHADDDATA4_DadosAdicionaisNegocio, Varchar(127), NULL
        __SqlCommand.Parameters.Add("@MERCHADDDATA4_DadosAdicionaisNegocio", SqlDbType.VarChar, 127, "MERCHADDDATA4_DadosAdicionaisNegocio")
        '@MERCHANTCNPJCPF_CnpjOuCPF, Varchar(14), NULL
        __SqlCommand.Parameters.Add("@MERCHANTCNPJCPF_CnpjOuCPF", SqlDbType.VarChar, 14, "MERCHANTCNPJCPF_CnpjOuCPF")
        '@No_BDFezAtualizacao, Int, NULL
        __SqlCommand.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
        '@No_LogNtkPosWeb, Int, NOT NULL
        __SqlCommand.Parameters.Add("@No_LogNtkPosWeb", SqlDbType.Int, 10, "No_LogNtkPosWeb")
        '@No_TransacaoTEF, Int, NOT NULL
        __SqlCommand.Parameters.Add("@No_TransacaoTEF", SqlDbType.Int, 10, "No_TransacaoTEF")
        '@OPERATION_TransacaoRealizada, Varchar(2), NULL
        __SqlCommand.Parameters.Add("@OPERATION_TransacaoRealizada", SqlDbType.VarChar, 2, "OPERATION_TransacaoRealizada")
        '@PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente, Varchar(50), NULL
        __SqlCommand.Parameters.Add("@PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente", SqlDbType.VarChar, 50, "PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente")
        '@PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente, Varchar(20), NULL
        __SqlCommand.Parameters.Add("@PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente", SqlDbType.VarChar, 20, "PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente")
        '@PNDAUTLOCREF_ReferenciaParaOrganizacaoErro, Varchar(50), NULL
        __SqlCommand.Parameters.Add("@PNDAUTLOCREF_ReferenciaParaOrganizacaoErro", SqlDbType.VarChar, 50, "PNDAUTLOCREF_ReferenciaParaOrganizacaoErro")
        '@PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente, Varchar(9), NULL
        __SqlCommand.Parameters.Add("@PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente", SqlDbType.VarChar, 9, "PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente")
        '@PRODUCTNAME_NomeTipoProdutoUtilizado, Varchar(20), NULL
        __SqlCommand.Parameters.Add("@PRODUCTNAME_NomeTipoProdutoUtilizado", SqlDbType.VarChar, 20, "PRODUCTNAME_NomeTipoProdutoUtilizado")
        '@RCPTCHOLDER_ComprovanteViaPortador, Varchar(3200), NULL
        __SqlCommand.Parameters.Add("@RCPTCHOLDER_ComprovanteViaPortador", SqlDbType.VarChar, 3200, "RCPTCHOLDER_ComprovanteViaPortador")
        '@RCPTCHSHORT_ComprovanteViaReduzida, Varchar(3200), NULL
        __SqlCommand.Parameters.Add("@RCPTCHSHORT_ComprovanteViaReduzida", SqlDbType.VarChar, 3200, "RCPTCHSHORT_ComprovanteViaReduzida")
        '@RCPTFULL_ComprovanteViaCompleta, Varchar(3200), NULL
        __SqlCommand.Parameters.Add("@RCPTFULL_ComprovanteViaCompleta", SqlDbType.VarChar, 3200, "RCPTFULL_ComprovanteViaCompleta")
        '@RCPTMERCH_ComprovanteViaEstabelecimento, Varchar(3200), NULL
        __SqlCommand.Parameters.Add("@RCPTMERCH_ComprovanteViaEstabelecimento", SqlDbType.VarChar, 3200, "RCPTMERCH_ComprovanteViaEstabelecimento")
        '@READJUSTEDAMNT_ValorTotalDaTransacaoReajustado, Varchar(12), NULL
        __SqlCommand.Parameters.Add("@READJUSTEDAMNT_ValorTotalDaTransacaoReajustado", SqlDbType.VarChar, 12, "READJUSTEDAMNT_ValorTotalDaTransacaoReajustado")
        '@REQNUM_IdentificadorExclusivoTransacao, Int, NOT NULL
        __SqlCommand.Parameters.Add("@REQNUM_IdentificadorExclusivoTransacao", SqlDbType.Int, 10, "REQNUM_IdentificadorExclusivoTransacao")
        '@RESULT_CasoSejaExecutadoFuncaoRetornada, Varchar(80), NULL
        __SqlCommand.Parameters.Add("@RESULT_CasoSejaExecutadoFuncaoRetornada", SqlDbType.VarChar, 80, "RESULT_CasoSejaExecutadoFuncaoRetornada")
        '@RESULTMSG_CodigoDeErro, Varchar(80), NULL
        __SqlCommand.Parameters.Add("@RESULTMSG_CodigoDeErro", SqlDbType.VarChar, 80, "RESULTMSG_CodigoDeErro")
        '@TIPAMOUNT_ValorDaTaxaDeServico, Varchar(12), NULL
        __SqlCommand.Parameters.Add("@TIPAMOUNT_ValorDaTaxaDeServico", SqlDbType.VarChar, 12, "TIPAMOUNT_ValorDaTaxaDeServico")
        '@TOTAMNT_ValorFinalTransacao, BigInt, NOT NULL
        __SqlCommand.Parameters.Add("@TOTAMNT_ValorFinalTransacao", SqlDbType.BigInt, 15, "TOTAMNT_ValorFinalTransacao")
        '@TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal, Varchar(6), NULL
        __SqlCommand.Parameters.Add("@TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal", SqlDbType.VarChar, 6, "TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal")
        '@TRNORIGDATE_DataTransacaoOriginal, Int, NOT NULL
        __SqlCommand.Parameters.Add("@TRNORIGDATE_DataTransacaoOriginal", SqlDbType.Int, 10, "TRNORIGDATE_DataTransacaoOriginal")
        '@TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal, Varchar(50), NULL
        __SqlCommand.Parameters.Add("@TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal", SqlDbType.VarChar, 50, "TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal")
        '@TRNORIGTIME_HorarioTransacaoOriginal, Int, NOT NULL
        __SqlCommand.Parameters.Add("@TRNORIGTIME_HorarioTransacaoOriginal", SqlDbType.Int, 10, "TRNORIGTIME_HorarioTransacaoOriginal")
        '@VIRTMERCH_IdentificadorComercianteSistema, Int, NOT NULL
        __SqlCommand.Parameters.Add("@VIRTMERCH_IdentificadorComercianteSistema", SqlDbType.Int, 10, "VIRTMERCH_IdentificadorComercianteSistema")

        ' The declarations are identical to the insert builder, name for name and size for size. A
        ' change in one builder usually has to be repeated in the other.
        Return __SqlCommand
    End Function

    'Função que irá retornar o Command necessário para realizar a exclusão do objeto no banco.
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkPosWeb As Integer) As System.Data.Common.DbCommand
        ' The delete text comes from LogNtkPosWebDALSQL and takes no arguments. The keys passed to
        ' this method are not used to build it.
        Dim __SQL As String = LogNtkPosWebDALSQL._consultarSQLDelete()
        ' This is bound to the caller's connection, like the other builders.
        Dim __SqlCommand As New SqlClient.SqlCommand(__SQL, CType(conexao, SqlClient.SqlConnection))

        '@Cd_PessoaUsuaria, Int, NOT NULL
        __SqlCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        '@No_LogNtkPosWeb, Int, NOT NULL
        __SqlCommand.Parameters.Add("@No_LogNtkPosWeb", SqlDbType.Int, 10, "No_LogNtkPosWeb")

        ' The command is returned with only the two key parameters declared. _excluir assigns
        ' their values right after this call.
        Return __SqlCommand
    End Function
#End Region

End Class
