' Reads and writes card payment log records for point-of-sale terminals, turning rows from a
' factory-made DAL into LogNtkPosWebBO objects and passing BOs back to their own write methods.
' One BancoDeDados, built from the module or borrowed, is shared with every BO created here.
' Public reads open it, check permission through _acessoPermitido, map rows and close it;
' _consultar and _obter use a connection the caller opened. Salvar and Excluir check permission,
' close, then reopen inside a new TransactionScope so their writes commit or roll back together;
' Incluir and Alterar open no scope.
Imports System.Data.Common
Imports System.Transactions
#Region "LogNtkPosWebBP"
''' <summary>
''' Business object for the card payment log kept by point-of-sale terminals. Each public operation
''' opens the connection held in BDados, checks the user's permission for that operation, does its
''' work, and closes the connection in Finally. So no public method leaves the connection open when
''' it returns or throws.
''' </summary>
Public Class LogNtkPosWebBP

#Region "Atributos:"
    ''' <summary>
    ''' Connection wrapper shared by this class and by every LogNtkPosWebBO it builds or writes. The
    ''' BOs receive it through their constructor or through DefinirBDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User on whose behalf permissions are checked. It is passed to Contexto._obterUsuario on
    ''' every check.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
#End Region
#Region "Construtores:"
    ''' <summary>
    ''' Always throws, so an instance cannot be created without a module and a user.
    ''' </summary>
    Public Sub New()
        ' The exception is thrown before any field is assigned, so _BDados and _usuarioVO never
        ' get values on this path. Code that needs an instance must use the constructor that takes
        ' a module and a user, or, inside the assembly, the one that takes a BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LogNtkPosWebBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a new BancoDeDados for the given module. Only the ten modules listed below get one.
    ''' For any other value _BDados stays Nothing and the first call to AbrirConexao fails. Both
    ''' arguments are ByRef, but neither is reassigned here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Each case passes the same module value on, with an empty second argument. A module added
        ' later needs its own Case here.
        Select Case NoModuloSistema
            ' Example: ModuloSistema.Estoque matches its Case and produces New
            ' BancoDeDados(Estoque, ""), so the module the caller gave is the one handed on. Each
            ' Case differs only in the module it passes, so adding a module means adding one more
            ' Case with its own value.
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PCP
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.PCP, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Administrativo
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Administrativo, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFe, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CRM
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CRM, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CTe, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Producao
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Producao, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Estoque, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.DrogaSil
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.DrogaSil, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Proteshop
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Proteshop, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.FrenteDeCaixaServidor
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.FrenteDeCaixaServidor, "")
        End Select
        ' Assigned after the Select whatever module was given, so usuarioVO is set even when
        ' _BDados was left Nothing. No member of this class replaces it afterwards, since the
        ' usuarioVO property has no setter.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados that another business object already holds instead of creating a new
    ''' one. The Friend methods _consultar and _obter depend on this, because they expect the
    ''' caller's connection to be open already.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' No module Select runs on this path, so a BancoDeDados built for any module, including
        ' one the public constructor has no Case for, can be used here. A Nothing argument is
        ' stored as it is, without a check.
        _BDados = BDados
        ' Stored just as in the public constructor; the permission checks made by _consultar and
        ' _obter use this user together with the BancoDeDados above.
        _usuarioVO = UsuarioVO
    End Sub
#End Region
#Region "Propriedades:"
    ''' <summary>
    ''' Returns the same instance that every BO built or saved by this class receives. Opening or
    ''' closing it affects all of them.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            ' Every method in this class reaches the connection through this property, never
            ' through the field directly, so it returns Nothing whenever the public constructor
            ' was given a module with no Case.
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Read by _acessoPermitido on each check. The value is whatever a constructor stored, and
    ''' nothing else in this class writes _usuarioVO.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Handlers receive a progress description as text.
    ''' </summary>
    Public Delegate Sub AndamentoLogNtkPosWebEventHandler(ByVal DsAndamento As String)
    ''' <summary>
    ''' Subscribers attach a handler matching the delegate above, with AddHandler or through a
    ''' WithEvents field, and receive the progress text as DsAndamento.
    ''' </summary>
    Public Event AndamentoLogNtkPosWeb As AndamentoLogNtkPosWebEventHandler

#Region "Métodos:"
    ''' <summary>
    ''' Lists log records from the DAL, passing the user, log number and TEF transaction number; all
    ''' three default to 0. Returns an empty list, never Nothing, when no row comes back.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NoLogNtkPosWeb As Int32 = 0, Optional ByVal NoTransacaoTEF As Int32 = 0) As List(Of LogNtkPosWebBO)
        ' A new DAL is requested from the factory on each call and held only in this local, so no
        ' state from one query is kept for the next.
        Dim LogNtkPosWebDAL As ILogNtkPosWebDAL = FabricaDeDados.FabricarLogNtkPosWebDAL()
        Dim LogNtkPosWebDR As DbDataReader = Nothing
        ' Rows are appended in the order the reader returns them, so the list order is the DAL
        ' query's order; this method does no sorting of its own.
        Dim LogNtkPosWebBOList As New List(Of LogNtkPosWebBO)
        ' The Try begins before AbrirConexao, so a failure inside AbrirConexao itself still runs
        ' the Finally below and its FecharConexao call.
        Try
            ' Opened before the permission check, because _acessoPermitido loads the user through
            ' BDados.
            BDados.AbrirConexao()
            ' A denied check throws before the DAL is called, so the reader is still Nothing when
            ' Finally runs.
            If Me._acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' All three filters reach the DAL exactly as given, zeros included; unlike Obter, no
            ' combination is rejected here. Example: Consultar(NoTransacaoTEF:=42) sends 0, 0 and
            ' 42.
            LogNtkPosWebDR = LogNtkPosWebDAL._consultar(BDados, CdPessoaUsuaria, NoLogNtkPosWeb, NoTransacaoTEF)
            ' Each True from Read makes one BO, and the loop stops at the first False. Example: a
            ' reader with five rows gives a list of five BOs, and one with no rows gives an empty
            ' list.
            While LogNtkPosWebDR.Read
                ' Each BO gets the same BDados so it can later save or delete itself on this
                ' connection.
                Dim LogNtkPosWebBO As New LogNtkPosWebBO(BDados)
                ' Columns are looked up by name, so their order in the DAL's result does not
                ' matter. A name absent from the result throws at its first lookup, and that error
                ' leaves through the Catch after the Finally has run.
                With LogNtkPosWebBO
                    ' The same column-to-property mapping is repeated in Obter, _consultar and
                    ' _obter. A renamed, added or removed column must be changed in all four
                    ' places. Column names must match the DAL's result exactly, including accented
                    ' letters such as in CHOLDVERIF_verificaçãoOfflineDaSenha and
                    ' MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial. NULL text columns
                    ' become String.Empty, never Nothing.
                    If LogNtkPosWebDR("AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente") IsNot DBNull.Value Then
                        ' The reader yields an Object, and the assignment converts it at run time
                        ' where the property's type requires. A stored value that cannot be
                        ' converted to that type throws here, and the whole call ends with that
                        ' exception.
                        .AUTEXTREFIdentificadorTransacaoExclusivoAdquirente = LogNtkPosWebDR("AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente")
                    Else
                        .AUTEXTREFIdentificadorTransacaoExclusivoAdquirente = String.Empty
                    End If
                    ' Each column is read twice from the current row, once for the DBNull test and
                    ' once for the value. Both reads see the same row because Read is not called
                    ' between them.
                    If LogNtkPosWebDR("AUTHCODE_CodigoDeAutorizacao") IsNot DBNull.Value Then
                        .AUTHCODECodigoDeAutorizacao = LogNtkPosWebDR("AUTHCODE_CodigoDeAutorizacao")
                    Else
                        .AUTHCODECodigoDeAutorizacao = String.Empty
                    End If
                    If LogNtkPosWebDR("AUTHSYST_NomeAdquirente") IsNot DBNull.Value Then
                        .AUTHSYSTNomeAdquirente = LogNtkPosWebDR("AUTHSYST_NomeAdquirente")
                    Else
                        .AUTHSYSTNomeAdquirente = String.Empty
                    End If
                    ' AUTLOCREF and AUTEXTREF are separate columns with separate properties, and
                    ' each falls back to an empty string on its own, so a row can carry one
                    ' reference and not the other.
                    If LogNtkPosWebDR("AUTLOCREF_IdentificadorTransacaoExclusivoSistema") IsNot DBNull.Value Then
                        .AUTLOCREFIdentificadorTransacaoExclusivoSistema = LogNtkPosWebDR("AUTLOCREF_IdentificadorTransacaoExclusivoSistema")
                    Else
                        .AUTLOCREFIdentificadorTransacaoExclusivoSistema = String.Empty
                    End If
                    If LogNtkPosWebDR("AUTMERCHID_IdentificadorComercianteAdquirente") IsNot DBNull.Value Then
                        .AUTMERCHIDIdentificadorComercianteAdquirente = LogNtkPosWebDR("AUTMERCHID_IdentificadorComercianteAdquirente")
                    Else
                        .AUTMERCHIDIdentificadorComercianteAdquirente = String.Empty
                    End If
                    If LogNtkPosWebDR("AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador") IsNot DBNull.Value Then
                        .AUTRESPCODECasoTransacaoChegueSistemaAutorizador = LogNtkPosWebDR("AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador")
                    Else
                        .AUTRESPCODECasoTransacaoChegueSistemaAutorizador = String.Empty
                    End If
                    ' NULL amounts in this block become an empty string, not 0. This also holds
                    ' for CASHBACKAMT, DISCOUNTAMT, DUEAMNT, READJUSTEDAMNT and TIPAMOUNT. TOTAMNT
                    ' is the only amount whose NULL becomes 0.
                    If LogNtkPosWebDR("BOARDINGTAX_ValorDaTaxaEmbarque") IsNot DBNull.Value Then
                        ' A consumer that needs this amount as a number must first handle the
                        ' empty-string case, since a NULL column leaves no numeric value in the
                        ' property.
                        .BOARDINGTAXValorDaTaxaEmbarque = LogNtkPosWebDR("BOARDINGTAX_ValorDaTaxaEmbarque")
                    Else
                        .BOARDINGTAXValorDaTaxaEmbarque = String.Empty
                    End If
                    ' Text columns such as this one copy the stored value unchanged; nothing here
                    ' trims, pads or reformats it, so whatever the DAL returns is what the BO
                    ' holds.
                    If LogNtkPosWebDR("CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback") IsNot DBNull.Value Then
                        .CARDENTMODEUmaTransacaoAtualRetornoDeUmFallback = LogNtkPosWebDR("CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback")
                    Else
                        .CARDENTMODEUmaTransacaoAtualRetornoDeUmFallback = String.Empty
                    End If
                    If LogNtkPosWebDR("CARDNAME_NomeDoCartaoOuEmissor") IsNot DBNull.Value Then
                        .CARDNAMENomeDoCartaoOuEmissor = LogNtkPosWebDR("CARDNAME_NomeDoCartaoOuEmissor")
                    Else
                        .CARDNAMENomeDoCartaoOuEmissor = String.Empty
                    End If
                    If LogNtkPosWebDR("CARDPARCPAN_NumeroCartaoMascarado") IsNot DBNull.Value Then
                        ' The card number is copied as stored. This class neither masks nor
                        ' unmasks it, so its form depends on what was written to the column.
                        .CARDPARCPANNumeroCartaoMascarado = LogNtkPosWebDR("CARDPARCPAN_NumeroCartaoMascarado")
                    Else
                        .CARDPARCPANNumeroCartaoMascarado = String.Empty
                    End If
                    ' NULL becomes 0 here and in CURRENCY, FINTYPE and INSTALLMENTS, so a stored 0
                    ' cannot be told apart from a missing value.
                    If LogNtkPosWebDR("CARDTYPE_ModalidadeTransacaoCartao") IsNot DBNull.Value Then
                        .CARDTYPEModalidadeTransacaoCartao = LogNtkPosWebDR("CARDTYPE_ModalidadeTransacaoCartao")
                    Else
                        .CARDTYPEModalidadeTransacaoCartao = 0
                    End If
                    If LogNtkPosWebDR("CASHBACKAMT_ValorDoSaqueTroco") IsNot DBNull.Value Then
                        .CASHBACKAMTValorDoSaqueTroco = LogNtkPosWebDR("CASHBACKAMT_ValorDoSaqueTroco")
                    Else
                        .CASHBACKAMTValorDoSaqueTroco = String.Empty
                    End If
                    ' NULL user code reads as 0, the same value Obter rejects when the log number
                    ' is also 0.
                    If LogNtkPosWebDR("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = LogNtkPosWebDR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If LogNtkPosWebDR("CHOLDVERIF_verificaçãoOfflineDaSenha") IsNot DBNull.Value Then
                        .CHOLDVERIFverificaçãoOfflineDaSenha = LogNtkPosWebDR("CHOLDVERIF_verificaçãoOfflineDaSenha")
                    Else
                        .CHOLDVERIFverificaçãoOfflineDaSenha = String.Empty
                    End If
                    If LogNtkPosWebDR("CURRENCY_CodigoDeMoeda") IsNot DBNull.Value Then
                        .CURRENCYCodigoDeMoeda = LogNtkPosWebDR("CURRENCY_CodigoDeMoeda")
                    Else
                        .CURRENCYCodigoDeMoeda = 0
                    End If
                    ' NULL date-time becomes 0, not a date value. TRNORIGDATE and TRNORIGTIME
                    ' follow the same rule.
                    If LogNtkPosWebDR("DATETIME_DataHoraTransacao") IsNot DBNull.Value Then
                        .DATETIMEDataHoraTransacao = LogNtkPosWebDR("DATETIME_DataHoraTransacao")
                    Else
                        .DATETIMEDataHoraTransacao = 0
                    End If
                    If LogNtkPosWebDR("DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor") IsNot DBNull.Value Then
                        .DISCOUNTAMTValorDescontoConcedidoPeloProvedor = LogNtkPosWebDR("DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor")
                    Else
                        .DISCOUNTAMTValorDescontoConcedidoPeloProvedor = String.Empty
                    End If
                    If LogNtkPosWebDR("DUEAMNT_ValorPeloUsuario") IsNot DBNull.Value Then
                        .DUEAMNTValorPeloUsuario = LogNtkPosWebDR("DUEAMNT_ValorPeloUsuario")
                    Else
                        .DUEAMNTValorPeloUsuario = String.Empty
                    End If
                    If LogNtkPosWebDR("FINTYPE_ModalidadeFinanciamentoDaTransacao") IsNot DBNull.Value Then
                        .FINTYPEModalidadeFinanciamentoDaTransacao = LogNtkPosWebDR("FINTYPE_ModalidadeFinanciamentoDaTransacao")
                    Else
                        .FINTYPEModalidadeFinanciamentoDaTransacao = 0
                    End If
                    If LogNtkPosWebDR("FISCALREF_NumeroDaFatura") IsNot DBNull.Value Then
                        ' FISCALREF is mapped as text, so NULL gives an empty string here, while
                        ' CURRENCY and FINTYPE above it give 0.
                        .FISCALREFNumeroDaFatura = LogNtkPosWebDR("FISCALREF_NumeroDaFatura")
                    Else
                        .FISCALREFNumeroDaFatura = String.Empty
                    End If
                    ' NULL reads as False, the same as a stored False.
                    If LogNtkPosWebDR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = LogNtkPosWebDR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    ' The first-instalment due date is kept as text, and NULL becomes an empty
                    ' string.
                    If LogNtkPosWebDR("INSTALLMDATE_DadosVencimentoPrimeiraParcela") IsNot DBNull.Value Then
                        .INSTALLMDATEDadosVencimentoPrimeiraParcela = LogNtkPosWebDR("INSTALLMDATE_DadosVencimentoPrimeiraParcela")
                    Else
                        .INSTALLMDATEDadosVencimentoPrimeiraParcela = String.Empty
                    End If
                    If LogNtkPosWebDR("INSTALLMENTS_QuantidadeDeParcelas") IsNot DBNull.Value Then
                        .INSTALLMENTSQuantidadeDeParcelas = LogNtkPosWebDR("INSTALLMENTS_QuantidadeDeParcelas")
                    Else
                        .INSTALLMENTSQuantidadeDeParcelas = 0
                    End If
                    If LogNtkPosWebDR("LANGUAGE_IdiomaUsadoParaInterfaceComCliente") IsNot DBNull.Value Then
                        .LANGUAGEIdiomaUsadoParaInterfaceComCliente = LogNtkPosWebDR("LANGUAGE_IdiomaUsadoParaInterfaceComCliente")
                    Else
                        .LANGUAGEIdiomaUsadoParaInterfaceComCliente = String.Empty
                    End If
                    ' The four MERCHADDDATA columns each have their own property and the same
                    ' empty-string default; only the digit in the names tells them apart.
                    If LogNtkPosWebDR("MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial") IsNot DBNull.Value Then
                        .MERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial = LogNtkPosWebDR("MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial")
                    Else
                        .MERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial = String.Empty
                    End If
                    If LogNtkPosWebDR("MERCHADDDATA2_NiveisAdicionaisNegocio") IsNot DBNull.Value Then
                        .MERCHADDDATA2NiveisAdicionaisNegocio = LogNtkPosWebDR("MERCHADDDATA2_NiveisAdicionaisNegocio")
                    Else
                        .MERCHADDDATA2NiveisAdicionaisNegocio = String.Empty
                    End If
                    If LogNtkPosWebDR("MERCHADDDATA3_DadosAdicionaisNegocio") IsNot DBNull.Value Then
                        .MERCHADDDATA3DadosAdicionaisNegocio = LogNtkPosWebDR("MERCHADDDATA3_DadosAdicionaisNegocio")
                    Else
                        .MERCHADDDATA3DadosAdicionaisNegocio = String.Empty
                    End If
                    If LogNtkPosWebDR("MERCHADDDATA4_DadosAdicionaisNegocio") IsNot DBNull.Value Then
                        .MERCHADDDATA4DadosAdicionaisNegocio = LogNtkPosWebDR("MERCHADDDATA4_DadosAdicionaisNegocio")
                    Else
                        .MERCHADDDATA4DadosAdicionaisNegocio = String.Empty
                    End If
                    If LogNtkPosWebDR("MERCHANTCNPJCPF_CnpjOuCPF") IsNot DBNull.Value Then
                        ' Copied as text with no check of format or length, so a malformed value
                        ' stored in the column reaches the BO as it is.
                        .MERCHANTCNPJCPFCnpjOuCPF = LogNtkPosWebDR("MERCHANTCNPJCPF_CnpjOuCPF")
                    Else
                        .MERCHANTCNPJCPFCnpjOuCPF = String.Empty
                    End If
                    ' NULL maps to -1, not 0, so -1 is the only value that marks this field as
                    ' unset, and a stored 0 stays distinct from it.
                    If LogNtkPosWebDR("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = LogNtkPosWebDR("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    ' Key columns default to 0 on NULL.
                    If LogNtkPosWebDR("No_LogNtkPosWeb") IsNot DBNull.Value Then
                        ' A BO whose key came back NULL carries 0 here, the same number the
                        ' Consultar filters take by default when no value is passed.
                        .NoLogNtkPosWeb = LogNtkPosWebDR("No_LogNtkPosWeb")
                    Else
                        .NoLogNtkPosWeb = 0
                    End If
                    If LogNtkPosWebDR("No_TransacaoTEF") IsNot DBNull.Value Then
                        ' The TEF transaction number is the third Consultar filter; like the other
                        ' two key values it reads back as 0 on NULL.
                        .NoTransacaoTEF = LogNtkPosWebDR("No_TransacaoTEF")
                    Else
                        .NoTransacaoTEF = 0
                    End If
                    If LogNtkPosWebDR("OPERATION_TransacaoRealizada") IsNot DBNull.Value Then
                        .OPERATIONTransacaoRealizada = LogNtkPosWebDR("OPERATION_TransacaoRealizada")
                    Else
                        .OPERATIONTransacaoRealizada = String.Empty
                    End If
                    If LogNtkPosWebDR("PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente") IsNot DBNull.Value Then
                        .PNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente = LogNtkPosWebDR("PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente")
                    Else
                        .PNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente = String.Empty
                    End If
                    ' The four PND columns are all text with an empty-string default, so a row
                    ' with none of them set gives four empty strings on the BO.
                    If LogNtkPosWebDR("PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente") IsNot DBNull.Value Then
                        .PNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente = LogNtkPosWebDR("PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente")
                    Else
                        .PNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente = String.Empty
                    End If
                    If LogNtkPosWebDR("PNDAUTLOCREF_ReferenciaParaOrganizacaoErro") IsNot DBNull.Value Then
                        .PNDAUTLOCREFReferenciaParaOrganizacaoErro = LogNtkPosWebDR("PNDAUTLOCREF_ReferenciaParaOrganizacaoErro")
                    Else
                        .PNDAUTLOCREFReferenciaParaOrganizacaoErro = String.Empty
                    End If
                    If LogNtkPosWebDR("PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente") IsNot DBNull.Value Then
                        .PNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente = LogNtkPosWebDR("PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente")
                    Else
                        .PNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente = String.Empty
                    End If
                    If LogNtkPosWebDR("PRODUCTNAME_NomeTipoProdutoUtilizado") IsNot DBNull.Value Then
                        .PRODUCTNAMENomeTipoProdutoUtilizado = LogNtkPosWebDR("PRODUCTNAME_NomeTipoProdutoUtilizado")
                    Else
                        .PRODUCTNAMENomeTipoProdutoUtilizado = String.Empty
                    End If
                    ' The receipt copies are taken whole into each BO, so a large result keeps
                    ' every receipt text of every row in memory at once in the returned list.
                    If LogNtkPosWebDR("RCPTCHOLDER_ComprovanteViaPortador") IsNot DBNull.Value Then
                        .RCPTCHOLDERComprovanteViaPortador = LogNtkPosWebDR("RCPTCHOLDER_ComprovanteViaPortador")
                    Else
                        .RCPTCHOLDERComprovanteViaPortador = String.Empty
                    End If
                    If LogNtkPosWebDR("RCPTCHSHORT_ComprovanteViaReduzida") IsNot DBNull.Value Then
                        .RCPTCHSHORTComprovanteViaReduzida = LogNtkPosWebDR("RCPTCHSHORT_ComprovanteViaReduzida")
                    Else
                        .RCPTCHSHORTComprovanteViaReduzida = String.Empty
                    End If
                    If LogNtkPosWebDR("RCPTFULL_ComprovanteViaCompleta") IsNot DBNull.Value Then
                        .RCPTFULLComprovanteViaCompleta = LogNtkPosWebDR("RCPTFULL_ComprovanteViaCompleta")
                    Else
                        .RCPTFULLComprovanteViaCompleta = String.Empty
                    End If
                    If LogNtkPosWebDR("RCPTMERCH_ComprovanteViaEstabelecimento") IsNot DBNull.Value Then
                        .RCPTMERCHComprovanteViaEstabelecimento = LogNtkPosWebDR("RCPTMERCH_ComprovanteViaEstabelecimento")
                    Else
                        .RCPTMERCHComprovanteViaEstabelecimento = String.Empty
                    End If
                    If LogNtkPosWebDR("READJUSTEDAMNT_ValorTotalDaTransacaoReajustado") IsNot DBNull.Value Then
                        .READJUSTEDAMNTValorTotalDaTransacaoReajustado = LogNtkPosWebDR("READJUSTEDAMNT_ValorTotalDaTransacaoReajustado")
                    Else
                        .READJUSTEDAMNTValorTotalDaTransacaoReajustado = String.Empty
                    End If
                    ' NULL becomes 0 here, unlike the text references around it.
                    If LogNtkPosWebDR("REQNUM_IdentificadorExclusivoTransacao") IsNot DBNull.Value Then
                        .REQNUMIdentificadorExclusivoTransacao = LogNtkPosWebDR("REQNUM_IdentificadorExclusivoTransacao")
                    Else
                        .REQNUMIdentificadorExclusivoTransacao = 0
                    End If
                    ' RESULT and RESULTMSG default to empty strings, while REQNUM just above
                    ' defaults to 0, so the result fields and the request number treat NULL
                    ' differently.
                    If LogNtkPosWebDR("RESULT_CasoSejaExecutadoFuncaoRetornada") IsNot DBNull.Value Then
                        .RESULTCasoSejaExecutadoFuncaoRetornada = LogNtkPosWebDR("RESULT_CasoSejaExecutadoFuncaoRetornada")
                    Else
                        .RESULTCasoSejaExecutadoFuncaoRetornada = String.Empty
                    End If
                    If LogNtkPosWebDR("RESULTMSG_CodigoDeErro") IsNot DBNull.Value Then
                        .RESULTMSGCodigoDeErro = LogNtkPosWebDR("RESULTMSG_CodigoDeErro")
                    Else
                        .RESULTMSGCodigoDeErro = String.Empty
                    End If
                    If LogNtkPosWebDR("TIPAMOUNT_ValorDaTaxaDeServico") IsNot DBNull.Value Then
                        .TIPAMOUNTValorDaTaxaDeServico = LogNtkPosWebDR("TIPAMOUNT_ValorDaTaxaDeServico")
                    Else
                        .TIPAMOUNTValorDaTaxaDeServico = String.Empty
                    End If
                    ' The only amount column whose NULL becomes 0 instead of an empty string.
                    If LogNtkPosWebDR("TOTAMNT_ValorFinalTransacao") IsNot DBNull.Value Then
                        .TOTAMNTValorFinalTransacao = LogNtkPosWebDR("TOTAMNT_ValorFinalTransacao")
                    Else
                        .TOTAMNTValorFinalTransacao = 0
                    End If
                    If LogNtkPosWebDR("TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal") IsNot DBNull.Value Then
                        .TRNORIGAUTHCodigoAutorizacaoTransacaoOriginal = LogNtkPosWebDR("TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal")
                    Else
                        .TRNORIGAUTHCodigoAutorizacaoTransacaoOriginal = String.Empty
                    End If
                    If LogNtkPosWebDR("TRNORIGDATE_DataTransacaoOriginal") IsNot DBNull.Value Then
                        .TRNORIGDATEDataTransacaoOriginal = LogNtkPosWebDR("TRNORIGDATE_DataTransacaoOriginal")
                    Else
                        .TRNORIGDATEDataTransacaoOriginal = 0
                    End If
                    ' The original-transaction reference is text and defaults to an empty string,
                    ' while the original date and time on either side of it default to 0.
                    If LogNtkPosWebDR("TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal") IsNot DBNull.Value Then
                        .TRNORIGNSUNumeroReferenciaDaTransacaoOriginal = LogNtkPosWebDR("TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal")
                    Else
                        .TRNORIGNSUNumeroReferenciaDaTransacaoOriginal = String.Empty
                    End If
                    If LogNtkPosWebDR("TRNORIGTIME_HorarioTransacaoOriginal") IsNot DBNull.Value Then
                        .TRNORIGTIMEHorarioTransacaoOriginal = LogNtkPosWebDR("TRNORIGTIME_HorarioTransacaoOriginal")
                    Else
                        .TRNORIGTIMEHorarioTransacaoOriginal = 0
                    End If
                    ' NULL becomes 0 here, while PNDVIRTMERCH above becomes an empty string.
                    If LogNtkPosWebDR("VIRTMERCH_IdentificadorComercianteSistema") IsNot DBNull.Value Then
                        .VIRTMERCHIdentificadorComercianteSistema = LogNtkPosWebDR("VIRTMERCH_IdentificadorComercianteSistema")
                    Else
                        .VIRTMERCHIdentificadorComercianteSistema = 0
                    End If
                    ' NULL checksum reads as 0.
                    If LogNtkPosWebDR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = LogNtkPosWebDR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Appended only after every column of the row is mapped, so a conversion error on
                ' any column keeps that row and all later ones out. The exception then leaves the
                ' method and the partly filled list is not returned.
                LogNtkPosWebBOList.Add(LogNtkPosWebBO)
            End While
        Catch ex As Exception
            ' Rethrows the same exception object after the Finally below has run. With Throw ex,
            ' the stack trace the caller sees begins at this line rather than where the error
            ' first arose.
            Throw ex
        Finally
            ' Runs on success and on failure, including a denied permission.
            BDados.FecharConexao()
            ' The Nothing test covers any failure that happens before the DAL returns a reader.
            If Not LogNtkPosWebDR Is Nothing Then LogNtkPosWebDR.Close()
        End Try
        ' Reached only when nothing was thrown. With no matching rows the list is empty.
        Return LogNtkPosWebBOList
    End Function

    ''' <summary>
    ''' Fetches one record by user code and log number. At least one of the two must be non-zero, or
    ''' it throws before touching the database. Returns Nothing when the DAL yields no row. Both
    ''' arguments are ByRef but are not changed here.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Int32, ByRef NoLogNtkPosWeb As Int32) As LogNtkPosWebBO
        ' Rejects only the pair (0, 0). For example, (0, 15) and (7, 0) pass. And evaluates both
        ' sides, which is harmless with two integers.
        If CdPessoaUsuaria = 0 And NoLogNtkPosWeb = 0 Then Throw New Exception("Erro na consulta da LogNtkPosWeb, não foi informado o código para pesquisa")
        ' The DAL is created only after the argument check, so a (0, 0) call never creates one and
        ' never opens the connection.
        Dim LogNtkPosWebDAL As ILogNtkPosWebDAL = FabricaDeDados.FabricarLogNtkPosWebDAL()
        ' Starts as Nothing by language default, which the Finally below relies on when the DAL is
        ' never reached.
        Dim LogNtkPosWebDR As DbDataReader
        ' Callers must test the result for Nothing, because an absent record is not reported by an
        ' exception.
        Dim LogNtkPosWebBO As LogNtkPosWebBO = Nothing
        ' From here on every exit path, normal or not, passes through the Finally that closes the
        ' connection.
        Try
            ' Opened first because the permission check reads the user through BDados.
            BDados.AbrirConexao()
            ' Single-record reads use the same "Consultar" permission name as list reads, so one
            ' grant covers both.
            If Me._acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' Both key values are passed to the DAL as given; how it matches when one of them is 0
            ' is decided there. Example: Obter(7, 0) sends 7 and 0.
            LogNtkPosWebDR = LogNtkPosWebDAL._obter(BDados, CdPessoaUsuaria, NoLogNtkPosWeb)
            ' Only the first row is mapped; any further rows from the DAL are ignored.
            If LogNtkPosWebDR.Read Then
                ' The BO is created only after Read returns True, and that is what leaves the
                ' result Nothing for an empty reader.
                LogNtkPosWebBO = New LogNtkPosWebBO(BDados)
                With LogNtkPosWebBO
                    ' Same mapping as in Consultar; keep the four copies in step.
                    If LogNtkPosWebDR("AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente") IsNot DBNull.Value Then
                        ' These assignments fill one BO. If any of them throws, Obter throws, and
                        ' the partly filled BO, though already held in the local, is never
                        ' returned.
                        .AUTEXTREFIdentificadorTransacaoExclusivoAdquirente = LogNtkPosWebDR("AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente")
                    Else
                        .AUTEXTREFIdentificadorTransacaoExclusivoAdquirente = String.Empty
                    End If
                    If LogNtkPosWebDR("AUTHCODE_CodigoDeAutorizacao") IsNot DBNull.Value Then
                        .AUTHCODECodigoDeAutorizacao = LogNtkPosWebDR("AUTHCODE_CodigoDeAutorizacao")
                    Else
                        .AUTHCODECodigoDeAutorizacao = String.Empty
                    End If
                    If LogNtkPosWebDR("AUTHSYST_NomeAdquirente") IsNot DBNull.Value Then
                        .AUTHSYSTNomeAdquirente = LogNtkPosWebDR("AUTHSYST_NomeAdquirente")
                    Else
                        .AUTHSYSTNomeAdquirente = String.Empty
                    End If
                    If LogNtkPosWebDR("AUTLOCREF_IdentificadorTransacaoExclusivoSistema") IsNot DBNull.Value Then
                        .AUTLOCREFIdentificadorTransacaoExclusivoSistema = LogNtkPosWebDR("AUTLOCREF_IdentificadorTransacaoExclusivoSistema")
                    Else
                        .AUTLOCREFIdentificadorTransacaoExclusivoSistema = String.Empty
                    End If
                    If LogNtkPosWebDR("AUTMERCHID_IdentificadorComercianteAdquirente") IsNot DBNull.Value Then
                        .AUTMERCHIDIdentificadorComercianteAdquirente = LogNtkPosWebDR("AUTMERCHID_IdentificadorComercianteAdquirente")
                    Else
                        .AUTMERCHIDIdentificadorComercianteAdquirente = String.Empty
                    End If
                    If LogNtkPosWebDR("AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador") IsNot DBNull.Value Then
                        .AUTRESPCODECasoTransacaoChegueSistemaAutorizador = LogNtkPosWebDR("AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador")
                    Else
                        .AUTRESPCODECasoTransacaoChegueSistemaAutorizador = String.Empty
                    End If
                    If LogNtkPosWebDR("BOARDINGTAX_ValorDaTaxaEmbarque") IsNot DBNull.Value Then
                        .BOARDINGTAXValorDaTaxaEmbarque = LogNtkPosWebDR("BOARDINGTAX_ValorDaTaxaEmbarque")
                    Else
                        .BOARDINGTAXValorDaTaxaEmbarque = String.Empty
                    End If
                    If LogNtkPosWebDR("CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback") IsNot DBNull.Value Then
                        .CARDENTMODEUmaTransacaoAtualRetornoDeUmFallback = LogNtkPosWebDR("CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback")
                    Else
                        .CARDENTMODEUmaTransacaoAtualRetornoDeUmFallback = String.Empty
                    End If
                    If LogNtkPosWebDR("CARDNAME_NomeDoCartaoOuEmissor") IsNot DBNull.Value Then
                        .CARDNAMENomeDoCartaoOuEmissor = LogNtkPosWebDR("CARDNAME_NomeDoCartaoOuEmissor")
                    Else
                        .CARDNAMENomeDoCartaoOuEmissor = String.Empty
                    End If
                    If LogNtkPosWebDR("CARDPARCPAN_NumeroCartaoMascarado") IsNot DBNull.Value Then
                        .CARDPARCPANNumeroCartaoMascarado = LogNtkPosWebDR("CARDPARCPAN_NumeroCartaoMascarado")
                    Else
                        .CARDPARCPANNumeroCartaoMascarado = String.Empty
                    End If
                    If LogNtkPosWebDR("CARDTYPE_ModalidadeTransacaoCartao") IsNot DBNull.Value Then
                        ' CARDTYPE, CURRENCY, FINTYPE and INSTALLMENTS give 0 on NULL in this copy
                        ' as well. All four copies must agree, or the same row would read
                        ' differently through Obter and Consultar.
                        .CARDTYPEModalidadeTransacaoCartao = LogNtkPosWebDR("CARDTYPE_ModalidadeTransacaoCartao")
                    Else
                        .CARDTYPEModalidadeTransacaoCartao = 0
                    End If
                    ' NULL amount becomes an empty string, as in Consultar.
                    If LogNtkPosWebDR("CASHBACKAMT_ValorDoSaqueTroco") IsNot DBNull.Value Then
                        .CASHBACKAMTValorDoSaqueTroco = LogNtkPosWebDR("CASHBACKAMT_ValorDoSaqueTroco")
                    Else
                        .CASHBACKAMTValorDoSaqueTroco = String.Empty
                    End If
                    If LogNtkPosWebDR("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        ' The user code is taken from the row, not from the argument. The ByRef
                        ' arguments are never written back, so the caller's variables keep the
                        ' values they had.
                        .CdPessoaUsuaria = LogNtkPosWebDR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If LogNtkPosWebDR("CHOLDVERIF_verificaçãoOfflineDaSenha") IsNot DBNull.Value Then
                        .CHOLDVERIFverificaçãoOfflineDaSenha = LogNtkPosWebDR("CHOLDVERIF_verificaçãoOfflineDaSenha")
                    Else
                        .CHOLDVERIFverificaçãoOfflineDaSenha = String.Empty
                    End If
                    If LogNtkPosWebDR("CURRENCY_CodigoDeMoeda") IsNot DBNull.Value Then
                        .CURRENCYCodigoDeMoeda = LogNtkPosWebDR("CURRENCY_CodigoDeMoeda")
                    Else
                        .CURRENCYCodigoDeMoeda = 0
                    End If
                    If LogNtkPosWebDR("DATETIME_DataHoraTransacao") IsNot DBNull.Value Then
                        ' DATETIME gives 0 on NULL in this copy too. A change of that default
                        ' would have to be made in all four copies and must suit the property's
                        ' type.
                        .DATETIMEDataHoraTransacao = LogNtkPosWebDR("DATETIME_DataHoraTransacao")
                    Else
                        .DATETIMEDataHoraTransacao = 0
                    End If
                    If LogNtkPosWebDR("DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor") IsNot DBNull.Value Then
                        .DISCOUNTAMTValorDescontoConcedidoPeloProvedor = LogNtkPosWebDR("DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor")
                    Else
                        .DISCOUNTAMTValorDescontoConcedidoPeloProvedor = String.Empty
                    End If
                    If LogNtkPosWebDR("DUEAMNT_ValorPeloUsuario") IsNot DBNull.Value Then
                        .DUEAMNTValorPeloUsuario = LogNtkPosWebDR("DUEAMNT_ValorPeloUsuario")
                    Else
                        .DUEAMNTValorPeloUsuario = String.Empty
                    End If
                    If LogNtkPosWebDR("FINTYPE_ModalidadeFinanciamentoDaTransacao") IsNot DBNull.Value Then
                        .FINTYPEModalidadeFinanciamentoDaTransacao = LogNtkPosWebDR("FINTYPE_ModalidadeFinanciamentoDaTransacao")
                    Else
                        .FINTYPEModalidadeFinanciamentoDaTransacao = 0
                    End If
                    If LogNtkPosWebDR("FISCALREF_NumeroDaFatura") IsNot DBNull.Value Then
                        .FISCALREFNumeroDaFatura = LogNtkPosWebDR("FISCALREF_NumeroDaFatura")
                    Else
                        .FISCALREFNumeroDaFatura = String.Empty
                    End If
                    If LogNtkPosWebDR("Ic_Sincronizado") IsNot DBNull.Value Then
                        ' After a NULL flag the BO holds False, and nothing in the BO records that
                        ' the column was NULL.
                        .IcSincronizado = LogNtkPosWebDR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If LogNtkPosWebDR("INSTALLMDATE_DadosVencimentoPrimeiraParcela") IsNot DBNull.Value Then
                        .INSTALLMDATEDadosVencimentoPrimeiraParcela = LogNtkPosWebDR("INSTALLMDATE_DadosVencimentoPrimeiraParcela")
                    Else
                        .INSTALLMDATEDadosVencimentoPrimeiraParcela = String.Empty
                    End If
                    If LogNtkPosWebDR("INSTALLMENTS_QuantidadeDeParcelas") IsNot DBNull.Value Then
                        .INSTALLMENTSQuantidadeDeParcelas = LogNtkPosWebDR("INSTALLMENTS_QuantidadeDeParcelas")
                    Else
                        .INSTALLMENTSQuantidadeDeParcelas = 0
                    End If
                    If LogNtkPosWebDR("LANGUAGE_IdiomaUsadoParaInterfaceComCliente") IsNot DBNull.Value Then
                        .LANGUAGEIdiomaUsadoParaInterfaceComCliente = LogNtkPosWebDR("LANGUAGE_IdiomaUsadoParaInterfaceComCliente")
                    Else
                        .LANGUAGEIdiomaUsadoParaInterfaceComCliente = String.Empty
                    End If
                    If LogNtkPosWebDR("MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial") IsNot DBNull.Value Then
                        .MERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial = LogNtkPosWebDR("MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial")
                    Else
                        .MERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial = String.Empty
                    End If
                    If LogNtkPosWebDR("MERCHADDDATA2_NiveisAdicionaisNegocio") IsNot DBNull.Value Then
                        .MERCHADDDATA2NiveisAdicionaisNegocio = LogNtkPosWebDR("MERCHADDDATA2_NiveisAdicionaisNegocio")
                    Else
                        .MERCHADDDATA2NiveisAdicionaisNegocio = String.Empty
                    End If
                    If LogNtkPosWebDR("MERCHADDDATA3_DadosAdicionaisNegocio") IsNot DBNull.Value Then
                        .MERCHADDDATA3DadosAdicionaisNegocio = LogNtkPosWebDR("MERCHADDDATA3_DadosAdicionaisNegocio")
                    Else
                        .MERCHADDDATA3DadosAdicionaisNegocio = String.Empty
                    End If
                    If LogNtkPosWebDR("MERCHADDDATA4_DadosAdicionaisNegocio") IsNot DBNull.Value Then
                        .MERCHADDDATA4DadosAdicionaisNegocio = LogNtkPosWebDR("MERCHADDDATA4_DadosAdicionaisNegocio")
                    Else
                        .MERCHADDDATA4DadosAdicionaisNegocio = String.Empty
                    End If
                    If LogNtkPosWebDR("MERCHANTCNPJCPF_CnpjOuCPF") IsNot DBNull.Value Then
                        .MERCHANTCNPJCPFCnpjOuCPF = LogNtkPosWebDR("MERCHANTCNPJCPF_CnpjOuCPF")
                    Else
                        .MERCHANTCNPJCPFCnpjOuCPF = String.Empty
                    End If
                    ' -1 marks a NULL here, as in Consultar.
                    If LogNtkPosWebDR("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = LogNtkPosWebDR("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If LogNtkPosWebDR("No_LogNtkPosWeb") IsNot DBNull.Value Then
                        ' Taken from the row, with no comparison against the NoLogNtkPosWeb
                        ' argument, so the BO always reflects the row the DAL returned.
                        .NoLogNtkPosWeb = LogNtkPosWebDR("No_LogNtkPosWeb")
                    Else
                        .NoLogNtkPosWeb = 0
                    End If
                    If LogNtkPosWebDR("No_TransacaoTEF") IsNot DBNull.Value Then
                        .NoTransacaoTEF = LogNtkPosWebDR("No_TransacaoTEF")
                    Else
                        .NoTransacaoTEF = 0
                    End If
                    If LogNtkPosWebDR("OPERATION_TransacaoRealizada") IsNot DBNull.Value Then
                        .OPERATIONTransacaoRealizada = LogNtkPosWebDR("OPERATION_TransacaoRealizada")
                    Else
                        .OPERATIONTransacaoRealizada = String.Empty
                    End If
                    If LogNtkPosWebDR("PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente") IsNot DBNull.Value Then
                        .PNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente = LogNtkPosWebDR("PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente")
                    Else
                        .PNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente = String.Empty
                    End If
                    If LogNtkPosWebDR("PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente") IsNot DBNull.Value Then
                        .PNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente = LogNtkPosWebDR("PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente")
                    Else
                        .PNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente = String.Empty
                    End If
                    If LogNtkPosWebDR("PNDAUTLOCREF_ReferenciaParaOrganizacaoErro") IsNot DBNull.Value Then
                        .PNDAUTLOCREFReferenciaParaOrganizacaoErro = LogNtkPosWebDR("PNDAUTLOCREF_ReferenciaParaOrganizacaoErro")
                    Else
                        .PNDAUTLOCREFReferenciaParaOrganizacaoErro = String.Empty
                    End If
                    If LogNtkPosWebDR("PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente") IsNot DBNull.Value Then
                        .PNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente = LogNtkPosWebDR("PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente")
                    Else
                        .PNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente = String.Empty
                    End If
                    If LogNtkPosWebDR("PRODUCTNAME_NomeTipoProdutoUtilizado") IsNot DBNull.Value Then
                        .PRODUCTNAMENomeTipoProdutoUtilizado = LogNtkPosWebDR("PRODUCTNAME_NomeTipoProdutoUtilizado")
                    Else
                        .PRODUCTNAMENomeTipoProdutoUtilizado = String.Empty
                    End If
                    If LogNtkPosWebDR("RCPTCHOLDER_ComprovanteViaPortador") IsNot DBNull.Value Then
                        .RCPTCHOLDERComprovanteViaPortador = LogNtkPosWebDR("RCPTCHOLDER_ComprovanteViaPortador")
                    Else
                        .RCPTCHOLDERComprovanteViaPortador = String.Empty
                    End If
                    If LogNtkPosWebDR("RCPTCHSHORT_ComprovanteViaReduzida") IsNot DBNull.Value Then
                        .RCPTCHSHORTComprovanteViaReduzida = LogNtkPosWebDR("RCPTCHSHORT_ComprovanteViaReduzida")
                    Else
                        .RCPTCHSHORTComprovanteViaReduzida = String.Empty
                    End If
                    If LogNtkPosWebDR("RCPTFULL_ComprovanteViaCompleta") IsNot DBNull.Value Then
                        .RCPTFULLComprovanteViaCompleta = LogNtkPosWebDR("RCPTFULL_ComprovanteViaCompleta")
                    Else
                        .RCPTFULLComprovanteViaCompleta = String.Empty
                    End If
                    If LogNtkPosWebDR("RCPTMERCH_ComprovanteViaEstabelecimento") IsNot DBNull.Value Then
                        .RCPTMERCHComprovanteViaEstabelecimento = LogNtkPosWebDR("RCPTMERCH_ComprovanteViaEstabelecimento")
                    Else
                        .RCPTMERCHComprovanteViaEstabelecimento = String.Empty
                    End If
                    If LogNtkPosWebDR("READJUSTEDAMNT_ValorTotalDaTransacaoReajustado") IsNot DBNull.Value Then
                        .READJUSTEDAMNTValorTotalDaTransacaoReajustado = LogNtkPosWebDR("READJUSTEDAMNT_ValorTotalDaTransacaoReajustado")
                    Else
                        .READJUSTEDAMNTValorTotalDaTransacaoReajustado = String.Empty
                    End If
                    If LogNtkPosWebDR("REQNUM_IdentificadorExclusivoTransacao") IsNot DBNull.Value Then
                        .REQNUMIdentificadorExclusivoTransacao = LogNtkPosWebDR("REQNUM_IdentificadorExclusivoTransacao")
                    Else
                        .REQNUMIdentificadorExclusivoTransacao = 0
                    End If
                    If LogNtkPosWebDR("RESULT_CasoSejaExecutadoFuncaoRetornada") IsNot DBNull.Value Then
                        .RESULTCasoSejaExecutadoFuncaoRetornada = LogNtkPosWebDR("RESULT_CasoSejaExecutadoFuncaoRetornada")
                    Else
                        .RESULTCasoSejaExecutadoFuncaoRetornada = String.Empty
                    End If
                    If LogNtkPosWebDR("RESULTMSG_CodigoDeErro") IsNot DBNull.Value Then
                        .RESULTMSGCodigoDeErro = LogNtkPosWebDR("RESULTMSG_CodigoDeErro")
                    Else
                        .RESULTMSGCodigoDeErro = String.Empty
                    End If
                    If LogNtkPosWebDR("TIPAMOUNT_ValorDaTaxaDeServico") IsNot DBNull.Value Then
                        .TIPAMOUNTValorDaTaxaDeServico = LogNtkPosWebDR("TIPAMOUNT_ValorDaTaxaDeServico")
                    Else
                        .TIPAMOUNTValorDaTaxaDeServico = String.Empty
                    End If
                    ' NULL total becomes 0, unlike the other amounts.
                    If LogNtkPosWebDR("TOTAMNT_ValorFinalTransacao") IsNot DBNull.Value Then
                        .TOTAMNTValorFinalTransacao = LogNtkPosWebDR("TOTAMNT_ValorFinalTransacao")
                    Else
                        .TOTAMNTValorFinalTransacao = 0
                    End If
                    If LogNtkPosWebDR("TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal") IsNot DBNull.Value Then
                        .TRNORIGAUTHCodigoAutorizacaoTransacaoOriginal = LogNtkPosWebDR("TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal")
                    Else
                        .TRNORIGAUTHCodigoAutorizacaoTransacaoOriginal = String.Empty
                    End If
                    If LogNtkPosWebDR("TRNORIGDATE_DataTransacaoOriginal") IsNot DBNull.Value Then
                        .TRNORIGDATEDataTransacaoOriginal = LogNtkPosWebDR("TRNORIGDATE_DataTransacaoOriginal")
                    Else
                        .TRNORIGDATEDataTransacaoOriginal = 0
                    End If
                    If LogNtkPosWebDR("TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal") IsNot DBNull.Value Then
                        .TRNORIGNSUNumeroReferenciaDaTransacaoOriginal = LogNtkPosWebDR("TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal")
                    Else
                        .TRNORIGNSUNumeroReferenciaDaTransacaoOriginal = String.Empty
                    End If
                    If LogNtkPosWebDR("TRNORIGTIME_HorarioTransacaoOriginal") IsNot DBNull.Value Then
                        .TRNORIGTIMEHorarioTransacaoOriginal = LogNtkPosWebDR("TRNORIGTIME_HorarioTransacaoOriginal")
                    Else
                        .TRNORIGTIMEHorarioTransacaoOriginal = 0
                    End If
                    If LogNtkPosWebDR("VIRTMERCH_IdentificadorComercianteSistema") IsNot DBNull.Value Then
                        .VIRTMERCHIdentificadorComercianteSistema = LogNtkPosWebDR("VIRTMERCH_IdentificadorComercianteSistema")
                    Else
                        .VIRTMERCHIdentificadorComercianteSistema = 0
                    End If
                    If LogNtkPosWebDR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = LogNtkPosWebDR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            ' The argument check sits before the Try, so a (0, 0) exception never passes through
            ' this Catch and no Finally runs for it. Only errors raised after that point arrive
            ' here.
            Throw ex
        Finally
            ' Closes the connection whether or not a row was found.
            BDados.FecharConexao()
            ' When the permission check throws, the reader was never assigned, so this test skips
            ' Close and only the connection is closed.
            If Not LogNtkPosWebDR Is Nothing Then LogNtkPosWebDR.Close()
        End Try
        ' Nothing when no row was read.
        Return LogNtkPosWebBO
    End Function

    ''' <summary>
    ''' Same query and mapping as Consultar, but it neither opens nor closes BDados. The caller must
    ''' already have opened the connection, and it is still open afterwards. This lets the call
    ''' share the caller's connection and any transaction that connection is enlisted in.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NoLogNtkPosWeb As Int32 = 0, Optional ByVal NoTransacaoTEF As Int32 = 0) As List(Of LogNtkPosWebBO)
        ' The DAL comes from the factory as in Consultar; the two methods differ only in how the
        ' connection is handled.
        Dim LogNtkPosWebDAL As ILogNtkPosWebDAL = FabricaDeDados.FabricarLogNtkPosWebDAL()
        Dim LogNtkPosWebDR As DbDataReader = Nothing
        Dim LogNtkPosWebBOList As New List(Of LogNtkPosWebBO)
        ' Nothing before the permission check opens BDados, so from here to the end every step
        ' runs on the connection the caller opened.
        Try
            ' The permission check still runs here and needs the caller's connection to be open.
            If Me._acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' Runs on the caller's connection, so the rows come from within the caller's
            ' transaction if there is one.
            LogNtkPosWebDR = LogNtkPosWebDAL._consultar(BDados, CdPessoaUsuaria, NoLogNtkPosWeb, NoTransacaoTEF)
            ' Rows are read while the caller's connection is open. That connection has to stay
            ' open until this method returns, since an ADO.NET data reader needs its connection
            ' open to read rows.
            While LogNtkPosWebDR.Read
                ' Each BO is bound to the caller's BDados.
                Dim LogNtkPosWebBO As New LogNtkPosWebBO(BDados)
                With LogNtkPosWebBO
                    ' Mapping kept identical to Consultar.
                    If LogNtkPosWebDR("AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente") IsNot DBNull.Value Then
                        ' Each BO in the returned list holds the caller's BDados. The public write
                        ' methods rebind a BO with DefinirBDados before writing, so this binding
                        ' does not decide where a later public save or delete goes.
                        .AUTEXTREFIdentificadorTransacaoExclusivoAdquirente = LogNtkPosWebDR("AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente")
                    Else
                        .AUTEXTREFIdentificadorTransacaoExclusivoAdquirente = String.Empty
                    End If
                    If LogNtkPosWebDR("AUTHCODE_CodigoDeAutorizacao") IsNot DBNull.Value Then
                        .AUTHCODECodigoDeAutorizacao = LogNtkPosWebDR("AUTHCODE_CodigoDeAutorizacao")
                    Else
                        .AUTHCODECodigoDeAutorizacao = String.Empty
                    End If
                    If LogNtkPosWebDR("AUTHSYST_NomeAdquirente") IsNot DBNull.Value Then
                        .AUTHSYSTNomeAdquirente = LogNtkPosWebDR("AUTHSYST_NomeAdquirente")
                    Else
                        .AUTHSYSTNomeAdquirente = String.Empty
                    End If
                    If LogNtkPosWebDR("AUTLOCREF_IdentificadorTransacaoExclusivoSistema") IsNot DBNull.Value Then
                        .AUTLOCREFIdentificadorTransacaoExclusivoSistema = LogNtkPosWebDR("AUTLOCREF_IdentificadorTransacaoExclusivoSistema")
                    Else
                        .AUTLOCREFIdentificadorTransacaoExclusivoSistema = String.Empty
                    End If
                    If LogNtkPosWebDR("AUTMERCHID_IdentificadorComercianteAdquirente") IsNot DBNull.Value Then
                        .AUTMERCHIDIdentificadorComercianteAdquirente = LogNtkPosWebDR("AUTMERCHID_IdentificadorComercianteAdquirente")
                    Else
                        .AUTMERCHIDIdentificadorComercianteAdquirente = String.Empty
                    End If
                    If LogNtkPosWebDR("AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador") IsNot DBNull.Value Then
                        .AUTRESPCODECasoTransacaoChegueSistemaAutorizador = LogNtkPosWebDR("AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador")
                    Else
                        .AUTRESPCODECasoTransacaoChegueSistemaAutorizador = String.Empty
                    End If
                    If LogNtkPosWebDR("BOARDINGTAX_ValorDaTaxaEmbarque") IsNot DBNull.Value Then
                        .BOARDINGTAXValorDaTaxaEmbarque = LogNtkPosWebDR("BOARDINGTAX_ValorDaTaxaEmbarque")
                    Else
                        .BOARDINGTAXValorDaTaxaEmbarque = String.Empty
                    End If
                    If LogNtkPosWebDR("CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback") IsNot DBNull.Value Then
                        .CARDENTMODEUmaTransacaoAtualRetornoDeUmFallback = LogNtkPosWebDR("CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback")
                    Else
                        .CARDENTMODEUmaTransacaoAtualRetornoDeUmFallback = String.Empty
                    End If
                    If LogNtkPosWebDR("CARDNAME_NomeDoCartaoOuEmissor") IsNot DBNull.Value Then
                        .CARDNAMENomeDoCartaoOuEmissor = LogNtkPosWebDR("CARDNAME_NomeDoCartaoOuEmissor")
                    Else
                        .CARDNAMENomeDoCartaoOuEmissor = String.Empty
                    End If
                    If LogNtkPosWebDR("CARDPARCPAN_NumeroCartaoMascarado") IsNot DBNull.Value Then
                        .CARDPARCPANNumeroCartaoMascarado = LogNtkPosWebDR("CARDPARCPAN_NumeroCartaoMascarado")
                    Else
                        .CARDPARCPANNumeroCartaoMascarado = String.Empty
                    End If
                    If LogNtkPosWebDR("CARDTYPE_ModalidadeTransacaoCartao") IsNot DBNull.Value Then
                        .CARDTYPEModalidadeTransacaoCartao = LogNtkPosWebDR("CARDTYPE_ModalidadeTransacaoCartao")
                    Else
                        .CARDTYPEModalidadeTransacaoCartao = 0
                    End If
                    ' NULL amount becomes an empty string.
                    If LogNtkPosWebDR("CASHBACKAMT_ValorDoSaqueTroco") IsNot DBNull.Value Then
                        .CASHBACKAMTValorDoSaqueTroco = LogNtkPosWebDR("CASHBACKAMT_ValorDoSaqueTroco")
                    Else
                        .CASHBACKAMTValorDoSaqueTroco = String.Empty
                    End If
                    If LogNtkPosWebDR("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = LogNtkPosWebDR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If LogNtkPosWebDR("CHOLDVERIF_verificaçãoOfflineDaSenha") IsNot DBNull.Value Then
                        .CHOLDVERIFverificaçãoOfflineDaSenha = LogNtkPosWebDR("CHOLDVERIF_verificaçãoOfflineDaSenha")
                    Else
                        .CHOLDVERIFverificaçãoOfflineDaSenha = String.Empty
                    End If
                    If LogNtkPosWebDR("CURRENCY_CodigoDeMoeda") IsNot DBNull.Value Then
                        .CURRENCYCodigoDeMoeda = LogNtkPosWebDR("CURRENCY_CodigoDeMoeda")
                    Else
                        .CURRENCYCodigoDeMoeda = 0
                    End If
                    If LogNtkPosWebDR("DATETIME_DataHoraTransacao") IsNot DBNull.Value Then
                        ' DATETIME, TRNORIGDATE and TRNORIGTIME give 0 on NULL here, as in the
                        ' public read, so the same row reads the same through either method.
                        .DATETIMEDataHoraTransacao = LogNtkPosWebDR("DATETIME_DataHoraTransacao")
                    Else
                        .DATETIMEDataHoraTransacao = 0
                    End If
                    If LogNtkPosWebDR("DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor") IsNot DBNull.Value Then
                        .DISCOUNTAMTValorDescontoConcedidoPeloProvedor = LogNtkPosWebDR("DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor")
                    Else
                        .DISCOUNTAMTValorDescontoConcedidoPeloProvedor = String.Empty
                    End If
                    If LogNtkPosWebDR("DUEAMNT_ValorPeloUsuario") IsNot DBNull.Value Then
                        .DUEAMNTValorPeloUsuario = LogNtkPosWebDR("DUEAMNT_ValorPeloUsuario")
                    Else
                        .DUEAMNTValorPeloUsuario = String.Empty
                    End If
                    If LogNtkPosWebDR("FINTYPE_ModalidadeFinanciamentoDaTransacao") IsNot DBNull.Value Then
                        .FINTYPEModalidadeFinanciamentoDaTransacao = LogNtkPosWebDR("FINTYPE_ModalidadeFinanciamentoDaTransacao")
                    Else
                        .FINTYPEModalidadeFinanciamentoDaTransacao = 0
                    End If
                    If LogNtkPosWebDR("FISCALREF_NumeroDaFatura") IsNot DBNull.Value Then
                        .FISCALREFNumeroDaFatura = LogNtkPosWebDR("FISCALREF_NumeroDaFatura")
                    Else
                        .FISCALREFNumeroDaFatura = String.Empty
                    End If
                    If LogNtkPosWebDR("Ic_Sincronizado") IsNot DBNull.Value Then
                        ' Ic_Sincronizado is only read in this class; no method here sets it, so
                        ' the BO holds what the row held, or False for NULL.
                        .IcSincronizado = LogNtkPosWebDR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If LogNtkPosWebDR("INSTALLMDATE_DadosVencimentoPrimeiraParcela") IsNot DBNull.Value Then
                        .INSTALLMDATEDadosVencimentoPrimeiraParcela = LogNtkPosWebDR("INSTALLMDATE_DadosVencimentoPrimeiraParcela")
                    Else
                        .INSTALLMDATEDadosVencimentoPrimeiraParcela = String.Empty
                    End If
                    If LogNtkPosWebDR("INSTALLMENTS_QuantidadeDeParcelas") IsNot DBNull.Value Then
                        .INSTALLMENTSQuantidadeDeParcelas = LogNtkPosWebDR("INSTALLMENTS_QuantidadeDeParcelas")
                    Else
                        .INSTALLMENTSQuantidadeDeParcelas = 0
                    End If
                    If LogNtkPosWebDR("LANGUAGE_IdiomaUsadoParaInterfaceComCliente") IsNot DBNull.Value Then
                        .LANGUAGEIdiomaUsadoParaInterfaceComCliente = LogNtkPosWebDR("LANGUAGE_IdiomaUsadoParaInterfaceComCliente")
                    Else
                        .LANGUAGEIdiomaUsadoParaInterfaceComCliente = String.Empty
                    End If
                    If LogNtkPosWebDR("MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial") IsNot DBNull.Value Then
                        .MERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial = LogNtkPosWebDR("MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial")
                    Else
                        .MERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial = String.Empty
                    End If
                    If LogNtkPosWebDR("MERCHADDDATA2_NiveisAdicionaisNegocio") IsNot DBNull.Value Then
                        .MERCHADDDATA2NiveisAdicionaisNegocio = LogNtkPosWebDR("MERCHADDDATA2_NiveisAdicionaisNegocio")
                    Else
                        .MERCHADDDATA2NiveisAdicionaisNegocio = String.Empty
                    End If
                    If LogNtkPosWebDR("MERCHADDDATA3_DadosAdicionaisNegocio") IsNot DBNull.Value Then
                        .MERCHADDDATA3DadosAdicionaisNegocio = LogNtkPosWebDR("MERCHADDDATA3_DadosAdicionaisNegocio")
                    Else
                        .MERCHADDDATA3DadosAdicionaisNegocio = String.Empty
                    End If
                    If LogNtkPosWebDR("MERCHADDDATA4_DadosAdicionaisNegocio") IsNot DBNull.Value Then
                        .MERCHADDDATA4DadosAdicionaisNegocio = LogNtkPosWebDR("MERCHADDDATA4_DadosAdicionaisNegocio")
                    Else
                        .MERCHADDDATA4DadosAdicionaisNegocio = String.Empty
                    End If
                    If LogNtkPosWebDR("MERCHANTCNPJCPF_CnpjOuCPF") IsNot DBNull.Value Then
                        .MERCHANTCNPJCPFCnpjOuCPF = LogNtkPosWebDR("MERCHANTCNPJCPF_CnpjOuCPF")
                    Else
                        .MERCHANTCNPJCPFCnpjOuCPF = String.Empty
                    End If
                    ' -1 marks a NULL here, as in Consultar.
                    If LogNtkPosWebDR("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = LogNtkPosWebDR("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If LogNtkPosWebDR("No_LogNtkPosWeb") IsNot DBNull.Value Then
                        ' Key values read back as in Consultar, so callers working inside a larger
                        ' operation see the same values the public read would give them.
                        .NoLogNtkPosWeb = LogNtkPosWebDR("No_LogNtkPosWeb")
                    Else
                        .NoLogNtkPosWeb = 0
                    End If
                    If LogNtkPosWebDR("No_TransacaoTEF") IsNot DBNull.Value Then
                        .NoTransacaoTEF = LogNtkPosWebDR("No_TransacaoTEF")
                    Else
                        .NoTransacaoTEF = 0
                    End If
                    If LogNtkPosWebDR("OPERATION_TransacaoRealizada") IsNot DBNull.Value Then
                        .OPERATIONTransacaoRealizada = LogNtkPosWebDR("OPERATION_TransacaoRealizada")
                    Else
                        .OPERATIONTransacaoRealizada = String.Empty
                    End If
                    If LogNtkPosWebDR("PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente") IsNot DBNull.Value Then
                        .PNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente = LogNtkPosWebDR("PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente")
                    Else
                        .PNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente = String.Empty
                    End If
                    If LogNtkPosWebDR("PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente") IsNot DBNull.Value Then
                        .PNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente = LogNtkPosWebDR("PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente")
                    Else
                        .PNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente = String.Empty
                    End If
                    If LogNtkPosWebDR("PNDAUTLOCREF_ReferenciaParaOrganizacaoErro") IsNot DBNull.Value Then
                        .PNDAUTLOCREFReferenciaParaOrganizacaoErro = LogNtkPosWebDR("PNDAUTLOCREF_ReferenciaParaOrganizacaoErro")
                    Else
                        .PNDAUTLOCREFReferenciaParaOrganizacaoErro = String.Empty
                    End If
                    If LogNtkPosWebDR("PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente") IsNot DBNull.Value Then
                        .PNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente = LogNtkPosWebDR("PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente")
                    Else
                        .PNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente = String.Empty
                    End If
                    If LogNtkPosWebDR("PRODUCTNAME_NomeTipoProdutoUtilizado") IsNot DBNull.Value Then
                        .PRODUCTNAMENomeTipoProdutoUtilizado = LogNtkPosWebDR("PRODUCTNAME_NomeTipoProdutoUtilizado")
                    Else
                        .PRODUCTNAMENomeTipoProdutoUtilizado = String.Empty
                    End If
                    If LogNtkPosWebDR("RCPTCHOLDER_ComprovanteViaPortador") IsNot DBNull.Value Then
                        .RCPTCHOLDERComprovanteViaPortador = LogNtkPosWebDR("RCPTCHOLDER_ComprovanteViaPortador")
                    Else
                        .RCPTCHOLDERComprovanteViaPortador = String.Empty
                    End If
                    If LogNtkPosWebDR("RCPTCHSHORT_ComprovanteViaReduzida") IsNot DBNull.Value Then
                        .RCPTCHSHORTComprovanteViaReduzida = LogNtkPosWebDR("RCPTCHSHORT_ComprovanteViaReduzida")
                    Else
                        .RCPTCHSHORTComprovanteViaReduzida = String.Empty
                    End If
                    If LogNtkPosWebDR("RCPTFULL_ComprovanteViaCompleta") IsNot DBNull.Value Then
                        .RCPTFULLComprovanteViaCompleta = LogNtkPosWebDR("RCPTFULL_ComprovanteViaCompleta")
                    Else
                        .RCPTFULLComprovanteViaCompleta = String.Empty
                    End If
                    If LogNtkPosWebDR("RCPTMERCH_ComprovanteViaEstabelecimento") IsNot DBNull.Value Then
                        .RCPTMERCHComprovanteViaEstabelecimento = LogNtkPosWebDR("RCPTMERCH_ComprovanteViaEstabelecimento")
                    Else
                        .RCPTMERCHComprovanteViaEstabelecimento = String.Empty
                    End If
                    If LogNtkPosWebDR("READJUSTEDAMNT_ValorTotalDaTransacaoReajustado") IsNot DBNull.Value Then
                        .READJUSTEDAMNTValorTotalDaTransacaoReajustado = LogNtkPosWebDR("READJUSTEDAMNT_ValorTotalDaTransacaoReajustado")
                    Else
                        .READJUSTEDAMNTValorTotalDaTransacaoReajustado = String.Empty
                    End If
                    If LogNtkPosWebDR("REQNUM_IdentificadorExclusivoTransacao") IsNot DBNull.Value Then
                        ' REQNUM gives 0 on NULL in this copy, as elsewhere, while the text
                        ' columns around it give empty strings.
                        .REQNUMIdentificadorExclusivoTransacao = LogNtkPosWebDR("REQNUM_IdentificadorExclusivoTransacao")
                    Else
                        .REQNUMIdentificadorExclusivoTransacao = 0
                    End If
                    If LogNtkPosWebDR("RESULT_CasoSejaExecutadoFuncaoRetornada") IsNot DBNull.Value Then
                        .RESULTCasoSejaExecutadoFuncaoRetornada = LogNtkPosWebDR("RESULT_CasoSejaExecutadoFuncaoRetornada")
                    Else
                        .RESULTCasoSejaExecutadoFuncaoRetornada = String.Empty
                    End If
                    If LogNtkPosWebDR("RESULTMSG_CodigoDeErro") IsNot DBNull.Value Then
                        .RESULTMSGCodigoDeErro = LogNtkPosWebDR("RESULTMSG_CodigoDeErro")
                    Else
                        .RESULTMSGCodigoDeErro = String.Empty
                    End If
                    If LogNtkPosWebDR("TIPAMOUNT_ValorDaTaxaDeServico") IsNot DBNull.Value Then
                        .TIPAMOUNTValorDaTaxaDeServico = LogNtkPosWebDR("TIPAMOUNT_ValorDaTaxaDeServico")
                    Else
                        .TIPAMOUNTValorDaTaxaDeServico = String.Empty
                    End If
                    ' NULL total becomes 0.
                    If LogNtkPosWebDR("TOTAMNT_ValorFinalTransacao") IsNot DBNull.Value Then
                        .TOTAMNTValorFinalTransacao = LogNtkPosWebDR("TOTAMNT_ValorFinalTransacao")
                    Else
                        .TOTAMNTValorFinalTransacao = 0
                    End If
                    If LogNtkPosWebDR("TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal") IsNot DBNull.Value Then
                        .TRNORIGAUTHCodigoAutorizacaoTransacaoOriginal = LogNtkPosWebDR("TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal")
                    Else
                        .TRNORIGAUTHCodigoAutorizacaoTransacaoOriginal = String.Empty
                    End If
                    If LogNtkPosWebDR("TRNORIGDATE_DataTransacaoOriginal") IsNot DBNull.Value Then
                        .TRNORIGDATEDataTransacaoOriginal = LogNtkPosWebDR("TRNORIGDATE_DataTransacaoOriginal")
                    Else
                        .TRNORIGDATEDataTransacaoOriginal = 0
                    End If
                    If LogNtkPosWebDR("TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal") IsNot DBNull.Value Then
                        .TRNORIGNSUNumeroReferenciaDaTransacaoOriginal = LogNtkPosWebDR("TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal")
                    Else
                        .TRNORIGNSUNumeroReferenciaDaTransacaoOriginal = String.Empty
                    End If
                    If LogNtkPosWebDR("TRNORIGTIME_HorarioTransacaoOriginal") IsNot DBNull.Value Then
                        .TRNORIGTIMEHorarioTransacaoOriginal = LogNtkPosWebDR("TRNORIGTIME_HorarioTransacaoOriginal")
                    Else
                        .TRNORIGTIMEHorarioTransacaoOriginal = 0
                    End If
                    If LogNtkPosWebDR("VIRTMERCH_IdentificadorComercianteSistema") IsNot DBNull.Value Then
                        .VIRTMERCHIdentificadorComercianteSistema = LogNtkPosWebDR("VIRTMERCH_IdentificadorComercianteSistema")
                    Else
                        .VIRTMERCHIdentificadorComercianteSistema = 0
                    End If
                    If LogNtkPosWebDR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = LogNtkPosWebDR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' The list reaches the caller only if every row maps; an exception on any row
                ' discards it.
                LogNtkPosWebBOList.Add(LogNtkPosWebBO)
            End While
        Catch ex As Exception
            ' The exception reaches the caller with its connection still open. Closing it, and
            ' deciding the outcome of any transaction it is enlisted in, is left to the caller.
            Throw ex
        Finally
            ' Only the reader is closed; the connection belongs to the caller.
            If Not LogNtkPosWebDR Is Nothing Then LogNtkPosWebDR.Close()
        End Try
        ' Empty list when no row was read.
        Return LogNtkPosWebBOList
    End Function

    ''' <summary>
    ''' Same lookup and mapping as Obter, without opening or closing the connection; the caller must
    ''' have opened BDados already. The (0, 0) pair is still rejected before any database access,
    ''' and Nothing is returned when no row is read.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Int32, ByRef NoLogNtkPosWeb As Int32) As LogNtkPosWebBO
        ' Same rule as Obter: (0, 15) passes, (0, 0) throws.
        If CdPessoaUsuaria = 0 And NoLogNtkPosWeb = 0 Then Throw New Exception("Erro na consulta da LogNtkPosWeb, não foi informado o código para pesquisa")
        ' Fetched after the argument check, as in Obter, so a (0, 0) call touches neither the
        ' factory nor the connection.
        Dim LogNtkPosWebDAL As ILogNtkPosWebDAL = FabricaDeDados.FabricarLogNtkPosWebDAL()
        Dim LogNtkPosWebDR As DbDataReader
        Dim LogNtkPosWebBO As LogNtkPosWebBO = Nothing
        Try
            ' Needs the caller's connection to be open, because the user is loaded through it.
            If Me._acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' Runs on the caller's connection, so it reads the data as seen by any transaction
            ' that connection is enlisted in.
            LogNtkPosWebDR = LogNtkPosWebDAL._obter(BDados, CdPessoaUsuaria, NoLogNtkPosWeb)
            ' Only the first row is mapped.
            If LogNtkPosWebDR.Read Then
                ' Bound to the caller's BDados, like the BOs built by _consultar; the public write
                ' methods rebind it before writing.
                LogNtkPosWebBO = New LogNtkPosWebBO(BDados)
                With LogNtkPosWebBO
                    ' Mapping kept identical to Consultar.
                    If LogNtkPosWebDR("AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente") IsNot DBNull.Value Then
                        ' The per-column defaults here are the same as in the other three copies.
                        ' A change to any of them, such as -1 for No_BDFezAtualizacao or 0 for
                        ' TOTAMNT, has to be made in all four.
                        .AUTEXTREFIdentificadorTransacaoExclusivoAdquirente = LogNtkPosWebDR("AUTEXTREF_IdentificadorTransacaoExclusivoAdquirente")
                    Else
                        .AUTEXTREFIdentificadorTransacaoExclusivoAdquirente = String.Empty
                    End If
                    If LogNtkPosWebDR("AUTHCODE_CodigoDeAutorizacao") IsNot DBNull.Value Then
                        .AUTHCODECodigoDeAutorizacao = LogNtkPosWebDR("AUTHCODE_CodigoDeAutorizacao")
                    Else
                        .AUTHCODECodigoDeAutorizacao = String.Empty
                    End If
                    If LogNtkPosWebDR("AUTHSYST_NomeAdquirente") IsNot DBNull.Value Then
                        .AUTHSYSTNomeAdquirente = LogNtkPosWebDR("AUTHSYST_NomeAdquirente")
                    Else
                        .AUTHSYSTNomeAdquirente = String.Empty
                    End If
                    If LogNtkPosWebDR("AUTLOCREF_IdentificadorTransacaoExclusivoSistema") IsNot DBNull.Value Then
                        .AUTLOCREFIdentificadorTransacaoExclusivoSistema = LogNtkPosWebDR("AUTLOCREF_IdentificadorTransacaoExclusivoSistema")
                    Else
                        .AUTLOCREFIdentificadorTransacaoExclusivoSistema = String.Empty
                    End If
                    If LogNtkPosWebDR("AUTMERCHID_IdentificadorComercianteAdquirente") IsNot DBNull.Value Then
                        .AUTMERCHIDIdentificadorComercianteAdquirente = LogNtkPosWebDR("AUTMERCHID_IdentificadorComercianteAdquirente")
                    Else
                        .AUTMERCHIDIdentificadorComercianteAdquirente = String.Empty
                    End If
                    If LogNtkPosWebDR("AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador") IsNot DBNull.Value Then
                        .AUTRESPCODECasoTransacaoChegueSistemaAutorizador = LogNtkPosWebDR("AUTRESPCODE_CasoTransacaoChegueSistemaAutorizador")
                    Else
                        .AUTRESPCODECasoTransacaoChegueSistemaAutorizador = String.Empty
                    End If
                    If LogNtkPosWebDR("BOARDINGTAX_ValorDaTaxaEmbarque") IsNot DBNull.Value Then
                        .BOARDINGTAXValorDaTaxaEmbarque = LogNtkPosWebDR("BOARDINGTAX_ValorDaTaxaEmbarque")
                    Else
                        .BOARDINGTAXValorDaTaxaEmbarque = String.Empty
                    End If
                    If LogNtkPosWebDR("CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback") IsNot DBNull.Value Then
                        .CARDENTMODEUmaTransacaoAtualRetornoDeUmFallback = LogNtkPosWebDR("CARDENTMODE_UmaTransacaoAtualRetornoDeUmFallback")
                    Else
                        .CARDENTMODEUmaTransacaoAtualRetornoDeUmFallback = String.Empty
                    End If
                    If LogNtkPosWebDR("CARDNAME_NomeDoCartaoOuEmissor") IsNot DBNull.Value Then
                        .CARDNAMENomeDoCartaoOuEmissor = LogNtkPosWebDR("CARDNAME_NomeDoCartaoOuEmissor")
                    Else
                        .CARDNAMENomeDoCartaoOuEmissor = String.Empty
                    End If
                    If LogNtkPosWebDR("CARDPARCPAN_NumeroCartaoMascarado") IsNot DBNull.Value Then
                        .CARDPARCPANNumeroCartaoMascarado = LogNtkPosWebDR("CARDPARCPAN_NumeroCartaoMascarado")
                    Else
                        .CARDPARCPANNumeroCartaoMascarado = String.Empty
                    End If
                    If LogNtkPosWebDR("CARDTYPE_ModalidadeTransacaoCartao") IsNot DBNull.Value Then
                        .CARDTYPEModalidadeTransacaoCartao = LogNtkPosWebDR("CARDTYPE_ModalidadeTransacaoCartao")
                    Else
                        .CARDTYPEModalidadeTransacaoCartao = 0
                    End If
                    If LogNtkPosWebDR("CASHBACKAMT_ValorDoSaqueTroco") IsNot DBNull.Value Then
                        .CASHBACKAMTValorDoSaqueTroco = LogNtkPosWebDR("CASHBACKAMT_ValorDoSaqueTroco")
                    Else
                        .CASHBACKAMTValorDoSaqueTroco = String.Empty
                    End If
                    If LogNtkPosWebDR("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = LogNtkPosWebDR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If LogNtkPosWebDR("CHOLDVERIF_verificaçãoOfflineDaSenha") IsNot DBNull.Value Then
                        .CHOLDVERIFverificaçãoOfflineDaSenha = LogNtkPosWebDR("CHOLDVERIF_verificaçãoOfflineDaSenha")
                    Else
                        .CHOLDVERIFverificaçãoOfflineDaSenha = String.Empty
                    End If
                    If LogNtkPosWebDR("CURRENCY_CodigoDeMoeda") IsNot DBNull.Value Then
                        .CURRENCYCodigoDeMoeda = LogNtkPosWebDR("CURRENCY_CodigoDeMoeda")
                    Else
                        .CURRENCYCodigoDeMoeda = 0
                    End If
                    If LogNtkPosWebDR("DATETIME_DataHoraTransacao") IsNot DBNull.Value Then
                        .DATETIMEDataHoraTransacao = LogNtkPosWebDR("DATETIME_DataHoraTransacao")
                    Else
                        .DATETIMEDataHoraTransacao = 0
                    End If
                    If LogNtkPosWebDR("DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor") IsNot DBNull.Value Then
                        .DISCOUNTAMTValorDescontoConcedidoPeloProvedor = LogNtkPosWebDR("DISCOUNTAMT_ValorDescontoConcedidoPeloProvedor")
                    Else
                        .DISCOUNTAMTValorDescontoConcedidoPeloProvedor = String.Empty
                    End If
                    If LogNtkPosWebDR("DUEAMNT_ValorPeloUsuario") IsNot DBNull.Value Then
                        .DUEAMNTValorPeloUsuario = LogNtkPosWebDR("DUEAMNT_ValorPeloUsuario")
                    Else
                        .DUEAMNTValorPeloUsuario = String.Empty
                    End If
                    If LogNtkPosWebDR("FINTYPE_ModalidadeFinanciamentoDaTransacao") IsNot DBNull.Value Then
                        .FINTYPEModalidadeFinanciamentoDaTransacao = LogNtkPosWebDR("FINTYPE_ModalidadeFinanciamentoDaTransacao")
                    Else
                        .FINTYPEModalidadeFinanciamentoDaTransacao = 0
                    End If
                    If LogNtkPosWebDR("FISCALREF_NumeroDaFatura") IsNot DBNull.Value Then
                        .FISCALREFNumeroDaFatura = LogNtkPosWebDR("FISCALREF_NumeroDaFatura")
                    Else
                        .FISCALREFNumeroDaFatura = String.Empty
                    End If
                    If LogNtkPosWebDR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = LogNtkPosWebDR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If LogNtkPosWebDR("INSTALLMDATE_DadosVencimentoPrimeiraParcela") IsNot DBNull.Value Then
                        .INSTALLMDATEDadosVencimentoPrimeiraParcela = LogNtkPosWebDR("INSTALLMDATE_DadosVencimentoPrimeiraParcela")
                    Else
                        .INSTALLMDATEDadosVencimentoPrimeiraParcela = String.Empty
                    End If
                    If LogNtkPosWebDR("INSTALLMENTS_QuantidadeDeParcelas") IsNot DBNull.Value Then
                        .INSTALLMENTSQuantidadeDeParcelas = LogNtkPosWebDR("INSTALLMENTS_QuantidadeDeParcelas")
                    Else
                        .INSTALLMENTSQuantidadeDeParcelas = 0
                    End If
                    If LogNtkPosWebDR("LANGUAGE_IdiomaUsadoParaInterfaceComCliente") IsNot DBNull.Value Then
                        .LANGUAGEIdiomaUsadoParaInterfaceComCliente = LogNtkPosWebDR("LANGUAGE_IdiomaUsadoParaInterfaceComCliente")
                    Else
                        .LANGUAGEIdiomaUsadoParaInterfaceComCliente = String.Empty
                    End If
                    If LogNtkPosWebDR("MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial") IsNot DBNull.Value Then
                        .MERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial = LogNtkPosWebDR("MERCHADDDATA1_NumeroReferenciaTransacaoAutomaçãoComercial")
                    Else
                        .MERCHADDDATA1NumeroReferenciaTransacaoAutomaçãoComercial = String.Empty
                    End If
                    If LogNtkPosWebDR("MERCHADDDATA2_NiveisAdicionaisNegocio") IsNot DBNull.Value Then
                        .MERCHADDDATA2NiveisAdicionaisNegocio = LogNtkPosWebDR("MERCHADDDATA2_NiveisAdicionaisNegocio")
                    Else
                        .MERCHADDDATA2NiveisAdicionaisNegocio = String.Empty
                    End If
                    If LogNtkPosWebDR("MERCHADDDATA3_DadosAdicionaisNegocio") IsNot DBNull.Value Then
                        .MERCHADDDATA3DadosAdicionaisNegocio = LogNtkPosWebDR("MERCHADDDATA3_DadosAdicionaisNegocio")
                    Else
                        .MERCHADDDATA3DadosAdicionaisNegocio = String.Empty
                    End If
                    If LogNtkPosWebDR("MERCHADDDATA4_DadosAdicionaisNegocio") IsNot DBNull.Value Then
                        .MERCHADDDATA4DadosAdicionaisNegocio = LogNtkPosWebDR("MERCHADDDATA4_DadosAdicionaisNegocio")
                    Else
                        .MERCHADDDATA4DadosAdicionaisNegocio = String.Empty
                    End If
                    If LogNtkPosWebDR("MERCHANTCNPJCPF_CnpjOuCPF") IsNot DBNull.Value Then
                        .MERCHANTCNPJCPFCnpjOuCPF = LogNtkPosWebDR("MERCHANTCNPJCPF_CnpjOuCPF")
                    Else
                        .MERCHANTCNPJCPFCnpjOuCPF = String.Empty
                    End If
                    ' -1 marks a NULL here, as in Consultar.
                    If LogNtkPosWebDR("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = LogNtkPosWebDR("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If LogNtkPosWebDR("No_LogNtkPosWeb") IsNot DBNull.Value Then
                        .NoLogNtkPosWeb = LogNtkPosWebDR("No_LogNtkPosWeb")
                    Else
                        .NoLogNtkPosWeb = 0
                    End If
                    If LogNtkPosWebDR("No_TransacaoTEF") IsNot DBNull.Value Then
                        .NoTransacaoTEF = LogNtkPosWebDR("No_TransacaoTEF")
                    Else
                        .NoTransacaoTEF = 0
                    End If
                    If LogNtkPosWebDR("OPERATION_TransacaoRealizada") IsNot DBNull.Value Then
                        .OPERATIONTransacaoRealizada = LogNtkPosWebDR("OPERATION_TransacaoRealizada")
                    Else
                        .OPERATIONTransacaoRealizada = String.Empty
                    End If
                    If LogNtkPosWebDR("PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente") IsNot DBNull.Value Then
                        .PNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente = LogNtkPosWebDR("PNDAUTEXTREF_ReferenciaParaProvedorTransaçãoEstaPendente")
                    Else
                        .PNDAUTEXTREFReferenciaParaProvedorTransaçãoEstaPendente = String.Empty
                    End If
                    If LogNtkPosWebDR("PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente") IsNot DBNull.Value Then
                        .PNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente = LogNtkPosWebDR("PNDAUTHSYST_NomeProvedorParaQualExisteUmatransacaoPendente")
                    Else
                        .PNDAUTHSYSTNomeProvedorParaQualExisteUmatransacaoPendente = String.Empty
                    End If
                    If LogNtkPosWebDR("PNDAUTLOCREF_ReferenciaParaOrganizacaoErro") IsNot DBNull.Value Then
                        .PNDAUTLOCREFReferenciaParaOrganizacaoErro = LogNtkPosWebDR("PNDAUTLOCREF_ReferenciaParaOrganizacaoErro")
                    Else
                        .PNDAUTLOCREFReferenciaParaOrganizacaoErro = String.Empty
                    End If
                    If LogNtkPosWebDR("PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente") IsNot DBNull.Value Then
                        .PNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente = LogNtkPosWebDR("PNDVIRTMERCH_IdentificadorEstabelecimentoExisteCorrentePendente")
                    Else
                        .PNDVIRTMERCHIdentificadorEstabelecimentoExisteCorrentePendente = String.Empty
                    End If
                    If LogNtkPosWebDR("PRODUCTNAME_NomeTipoProdutoUtilizado") IsNot DBNull.Value Then
                        .PRODUCTNAMENomeTipoProdutoUtilizado = LogNtkPosWebDR("PRODUCTNAME_NomeTipoProdutoUtilizado")
                    Else
                        .PRODUCTNAMENomeTipoProdutoUtilizado = String.Empty
                    End If
                    If LogNtkPosWebDR("RCPTCHOLDER_ComprovanteViaPortador") IsNot DBNull.Value Then
                        .RCPTCHOLDERComprovanteViaPortador = LogNtkPosWebDR("RCPTCHOLDER_ComprovanteViaPortador")
                    Else
                        .RCPTCHOLDERComprovanteViaPortador = String.Empty
                    End If
                    If LogNtkPosWebDR("RCPTCHSHORT_ComprovanteViaReduzida") IsNot DBNull.Value Then
                        .RCPTCHSHORTComprovanteViaReduzida = LogNtkPosWebDR("RCPTCHSHORT_ComprovanteViaReduzida")
                    Else
                        .RCPTCHSHORTComprovanteViaReduzida = String.Empty
                    End If
                    If LogNtkPosWebDR("RCPTFULL_ComprovanteViaCompleta") IsNot DBNull.Value Then
                        .RCPTFULLComprovanteViaCompleta = LogNtkPosWebDR("RCPTFULL_ComprovanteViaCompleta")
                    Else
                        .RCPTFULLComprovanteViaCompleta = String.Empty
                    End If
                    If LogNtkPosWebDR("RCPTMERCH_ComprovanteViaEstabelecimento") IsNot DBNull.Value Then
                        .RCPTMERCHComprovanteViaEstabelecimento = LogNtkPosWebDR("RCPTMERCH_ComprovanteViaEstabelecimento")
                    Else
                        .RCPTMERCHComprovanteViaEstabelecimento = String.Empty
                    End If
                    If LogNtkPosWebDR("READJUSTEDAMNT_ValorTotalDaTransacaoReajustado") IsNot DBNull.Value Then
                        .READJUSTEDAMNTValorTotalDaTransacaoReajustado = LogNtkPosWebDR("READJUSTEDAMNT_ValorTotalDaTransacaoReajustado")
                    Else
                        .READJUSTEDAMNTValorTotalDaTransacaoReajustado = String.Empty
                    End If
                    If LogNtkPosWebDR("REQNUM_IdentificadorExclusivoTransacao") IsNot DBNull.Value Then
                        .REQNUMIdentificadorExclusivoTransacao = LogNtkPosWebDR("REQNUM_IdentificadorExclusivoTransacao")
                    Else
                        .REQNUMIdentificadorExclusivoTransacao = 0
                    End If
                    If LogNtkPosWebDR("RESULT_CasoSejaExecutadoFuncaoRetornada") IsNot DBNull.Value Then
                        .RESULTCasoSejaExecutadoFuncaoRetornada = LogNtkPosWebDR("RESULT_CasoSejaExecutadoFuncaoRetornada")
                    Else
                        .RESULTCasoSejaExecutadoFuncaoRetornada = String.Empty
                    End If
                    If LogNtkPosWebDR("RESULTMSG_CodigoDeErro") IsNot DBNull.Value Then
                        .RESULTMSGCodigoDeErro = LogNtkPosWebDR("RESULTMSG_CodigoDeErro")
                    Else
                        .RESULTMSGCodigoDeErro = String.Empty
                    End If
                    If LogNtkPosWebDR("TIPAMOUNT_ValorDaTaxaDeServico") IsNot DBNull.Value Then
                        .TIPAMOUNTValorDaTaxaDeServico = LogNtkPosWebDR("TIPAMOUNT_ValorDaTaxaDeServico")
                    Else
                        .TIPAMOUNTValorDaTaxaDeServico = String.Empty
                    End If
                    ' NULL total becomes 0.
                    If LogNtkPosWebDR("TOTAMNT_ValorFinalTransacao") IsNot DBNull.Value Then
                        .TOTAMNTValorFinalTransacao = LogNtkPosWebDR("TOTAMNT_ValorFinalTransacao")
                    Else
                        .TOTAMNTValorFinalTransacao = 0
                    End If
                    If LogNtkPosWebDR("TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal") IsNot DBNull.Value Then
                        .TRNORIGAUTHCodigoAutorizacaoTransacaoOriginal = LogNtkPosWebDR("TRNORIGAUTH_CodigoAutorizacaoTransacaoOriginal")
                    Else
                        .TRNORIGAUTHCodigoAutorizacaoTransacaoOriginal = String.Empty
                    End If
                    If LogNtkPosWebDR("TRNORIGDATE_DataTransacaoOriginal") IsNot DBNull.Value Then
                        .TRNORIGDATEDataTransacaoOriginal = LogNtkPosWebDR("TRNORIGDATE_DataTransacaoOriginal")
                    Else
                        .TRNORIGDATEDataTransacaoOriginal = 0
                    End If
                    If LogNtkPosWebDR("TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal") IsNot DBNull.Value Then
                        .TRNORIGNSUNumeroReferenciaDaTransacaoOriginal = LogNtkPosWebDR("TRNORIGNSU_NumeroReferenciaDaTransacaoOriginal")
                    Else
                        .TRNORIGNSUNumeroReferenciaDaTransacaoOriginal = String.Empty
                    End If
                    If LogNtkPosWebDR("TRNORIGTIME_HorarioTransacaoOriginal") IsNot DBNull.Value Then
                        .TRNORIGTIMEHorarioTransacaoOriginal = LogNtkPosWebDR("TRNORIGTIME_HorarioTransacaoOriginal")
                    Else
                        .TRNORIGTIMEHorarioTransacaoOriginal = 0
                    End If
                    If LogNtkPosWebDR("VIRTMERCH_IdentificadorComercianteSistema") IsNot DBNull.Value Then
                        .VIRTMERCHIdentificadorComercianteSistema = LogNtkPosWebDR("VIRTMERCH_IdentificadorComercianteSistema")
                    Else
                        .VIRTMERCHIdentificadorComercianteSistema = 0
                    End If
                    If LogNtkPosWebDR("No_CheckSum") IsNot DBNull.Value Then
                        ' The checksum is only read in this class, never computed or compared, so
                        ' No_CheckSum reaches the BO as stored, or as 0 when NULL.
                        .NoCheckSum = LogNtkPosWebDR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            ' Leaves with the caller's connection still open, as in _consultar.
            Throw ex
        Finally
            ' The connection is left open for the caller.
            If Not LogNtkPosWebDR Is Nothing Then LogNtkPosWebDR.Close()
        End Try
        ' The ByRef arguments come back unchanged, so this value is the only result.
        Return LogNtkPosWebBO
    End Function


    ''' <summary>
    ''' Saves every changed BO in the list in one new transaction. Either all writes are kept or, if
    ''' any _salvar throws, none are. Items whose FoiAtualizado is False are skipped. An empty list,
    ''' or one with no changed items, writes nothing.
    ''' </summary>
    Public Sub Salvar(ByRef LogNtkPosWebBO As List(Of LogNtkPosWebBO))
        ' One Try covers both the permission connection and the connection reopened inside the
        ' scope, so the single Finally closes whichever of them was opened last.
        Try
            ' Permission is checked on a short-lived connection of its own, outside the
            ' transaction.
            BDados.AbrirConexao()
            ' Saving uses the "Alterar" permission name, the same one Alterar and Novo check;
            ' there is no separate name for saving.
            If Me._acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' Closed before the scope starts so that the next AbrirConexao happens inside it.
            ' ADO.NET enlists a connection in the ambient transaction when it is opened inside a
            ' TransactionScope; a connection opened earlier would not join it.
            BDados.FecharConexao()
            ' RequiresNew starts a transaction separate from any the caller already has. A later
            ' rollback by the caller therefore does not undo these saves, and a failure here does
            ' not roll back the caller's work.
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope so every write below is part of it.
                BDados.AbrirConexao()
                ' Example: three BOs with FoiAtualizado True, False and True lead to two _salvar
                ' calls, for the first and third. If the third throws, Complete is skipped and the
                ' first write is rolled back as well.
                For Each LogNtkPosWeb As LogNtkPosWebBO In LogNtkPosWebBO
                    ' Records without pending changes are not written.
                    If LogNtkPosWeb.FoiAtualizado Then
                        ' Each BO is pointed at this enlisted connection before it writes; a BO
                        ' still holding another connection would write outside the transaction.
                        LogNtkPosWeb.DefinirBDados(BDados)
                        ' Whether _salvar inserts or updates is decided inside the BO. This loop
                        ' only chooses which BOs are called and on which connection.
                        LogNtkPosWeb._salvar()
                    End If
                Next
                ' Marks the transaction to commit when the scope is disposed. An exception in the
                ' loop skips this line, and disposing the scope then rolls back every write made
                ' so far.
                Scope.Complete()
            End Using
        Catch ex As Exception
            ' An exception thrown while the scope is disposed, such as a failed commit, also
            ' arrives here, after the Using block has ended.
            Throw ex
        Finally
            ' Runs after the scope is disposed. It also closes the permission-check connection
            ' when that check itself threw.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Saves one BO in its own new transaction, with the same permission step and connection order
    ''' as the list overload. Unlike the list version, it calls _salvar without looking at
    ''' FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef LogNtkPosWebBO As LogNtkPosWebBO)
        ' Same order as the list overload: check on a short connection, close it, reopen inside a
        ' RequiresNew scope, write, then complete.
        Try
            BDados.AbrirConexao()
            ' The "Alterar" name is checked here too, including for a BO that has never been
            ' saved.
            If Me._acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' Closed so the reopened connection below enlists in the new scope.
            BDados.FecharConexao()
            ' RequiresNew keeps this save apart from any transaction the caller holds. Incluir and
            ' Alterar, by contrast, open no scope and join the caller's ambient transaction.
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Binds the BO to the enlisted connection before it writes.
                LogNtkPosWebBO.DefinirBDados(BDados)
                LogNtkPosWebBO._salvar()
                ' Without this call, disposing the scope rolls the write back.
                Scope.Complete()
            End Using
        Catch ex As Exception
            ' By the time this runs, the Using block has disposed the scope, so the rollback is
            ' already done before the caller sees the error.
            Throw ex
        Finally
            ' Closes the connection reopened inside the scope after the scope is disposed, or the
            ' permission connection if the check threw before the scope started.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Creates an empty, unsaved BO bound to BDados; nothing is written. It requires the "Alterar"
    ''' permission, not "Incluir". The connection is closed before the caller receives the object.
    ''' Incluir, Alterar and Salvar all rebind the BO and reopen the connection before writing.
    ''' </summary>
    Public Function Novo() As LogNtkPosWebBO
        ' Unlike the write methods, no scope is opened and no DefinirBDados call is made; the new
        ' BO gets BDados only through its constructor.
        Try
            BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ' The Finally below still runs after this value is built, closing the connection.
            Return New LogNtkPosWebBO(BDados)
        Catch ex As Exception
            ' Any exception, the permission error included, reaches the caller after Finally has
            ' closed the connection, and no BO is returned.
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record without opening a TransactionScope of its own. If the caller has an
    ''' ambient transaction, the connection opened here enlists in it. Returns the Int32 from
    ''' _incluir unchanged.
    ''' </summary>
    Public Function Incluir(ByRef LogNtkPosWeb As LogNtkPosWebBO) As Int32
        ' Typical flow: Novo returns a BO with the connection closed, and the caller fills its
        ' properties. Incluir then reopens BDados, checks "Incluir", rebinds the BO, inserts and
        ' closes again.
        Try
            BDados.AbrirConexao()
            ' Checked on the same connection the insert then uses.
            If Me._acessoPermitido("Incluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            ' Rebinds the BO to this connection, since it may have come from Novo or from another
            ' instance with its own BancoDeDados.
            LogNtkPosWeb.DefinirBDados(BDados)
            ' The value from _incluir is returned inside the Try, and the Finally still closes the
            ' connection before the caller receives it. If _incluir throws, no value is returned.
            Return LogNtkPosWeb._incluir()
        Catch ex As Exception
            ' Rethrown after Finally closes the connection; any ambient transaction of the caller
            ' is left for the caller to complete or abandon.
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one record. Like Incluir, it opens no TransactionScope of its own, so it joins an
    ''' ambient transaction if the caller has one.
    ''' </summary>
    Public Sub Alterar(ByRef LogNtkPosWeb As LogNtkPosWebBO)
        ' Same shape as Incluir, but it checks the "Alterar" permission name and calls _alterar,
        ' which returns no value.
        Try
            BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ' Rebinds the BO to this connection before the update.
            LogNtkPosWeb.DefinirBDados(BDados)
            LogNtkPosWeb._alterar()
        Catch ex As Exception
            ' Rethrown once the connection is closed, as in Incluir.
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every BO in the list in one new transaction; if any _excluir throws, none of the
    ''' deletes are kept. Unlike Salvar, FoiAtualizado is not checked, so every item is deleted. An
    ''' empty list deletes nothing.
    ''' </summary>
    Public Sub Excluir(ByRef LogNtkPosWebBO As List(Of LogNtkPosWebBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Same connection order as Salvar: permission on a short connection, then a reopened,
        ' enlisted connection inside a new scope.
        Try
            BDados.AbrirConexao()
            ' Deletion has its own permission name, "Excluir", rather than the "Alterar" used for
            ' saving.
            If Me._acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            ' Closed so the reopened connection enlists in the scope below.
            BDados.FecharConexao()
            ' RequiresNew keeps these deletes independent of any transaction the caller has.
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Example: deleting A, B and C where B's _excluir throws leaves A's delete rolled
                ' back and never reaches C. With an empty list the loop body never runs, and
                ' Complete ends a scope that made no writes.
                For Each LogNtkPosWeb As LogNtkPosWebBO In LogNtkPosWebBO
                    ' Each BO writes through the enlisted connection.
                    LogNtkPosWeb.DefinirBDados(BDados)
                    ' Items are deleted in list order. The list itself is left as it was and still
                    ' holds every BO afterwards.
                    LogNtkPosWeb._excluir()
                Next
                ' Skipped when a delete throws, so disposing the scope rolls back every delete in
                ' the list.
                Scope.Complete()
            End Using
        Catch ex As Exception
            ' Reached after the scope has been disposed, so every delete made by this call is
            ' already rolled back.
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one record in its own new transaction, following the same order of steps as the list
    ''' overload.
    ''' </summary>
    Public Sub Excluir(ByRef LogNtkPosWebBO As LogNtkPosWebBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Same steps as the list overload, for one BO.
        Try
            BDados.AbrirConexao()
            If Me._acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            ' Closed so the reopened connection enlists in the new scope.
            BDados.FecharConexao()
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Rebound to the enlisted connection before the delete, as in the list loop.
                LogNtkPosWebBO.DefinirBDados(BDados)
                LogNtkPosWebBO._excluir()
                ' Without this call, disposing the scope rolls the delete back.
                Scope.Complete()
            End Using
        Catch ex As Exception
            ' Rethrown once the scope has rolled the delete back.
            Throw ex
        Finally
            ' Closes the enlisted connection after a delete, or the permission connection if the
            ' check threw.
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Métodos Privados:"
    ''' <summary>
    ''' Loads the current user through Contexto._obterUsuario, which uses BDados, so every caller
    ''' opens the connection first. The five names below return True. Any other name throws an
    ''' ErroGenericoException that includes the name instead of returning False, so a misspelled
    ''' name in a caller fails at run time.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim retorno As Boolean = False
        'Obtem o usuário da pessoa logada
        Dim usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        ' The comparison is on the exact text passed in. Example: "Excluir" returns True, while
        ' "Salvar" reaches Case Else and throws with "Salvar" in its message.
        Select Case dsMetodo
            ' Passed by Consultar, Obter, _consultar and _obter.
            Case "Consultar"
                retorno = True
            ' Passed only by Incluir.
            Case "Incluir"
                retorno = True
            ' Passed by both Salvar overloads, by Novo and by Alterar.
            Case "Alterar"
                retorno = True
            ' Passed by both Excluir overloads.
            Case "Excluir"
                retorno = True
            Case "Imprimir"
                retorno = True
            Case Else
                ' String.Format has one slot, {0}, and it receives the method name already joined
                ' to the support hint, so the message ends with the name followed by that hint.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return retorno
    End Function
#End Region

End Class
#End Region
