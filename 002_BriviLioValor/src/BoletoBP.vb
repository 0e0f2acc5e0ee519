' Coordinates reading, saving, generating, printing and settling bank payment slips (BoletoBO)
' over one shared BancoDeDados connection. Most public methods open that connection and call
' _acessoPermitido. They then either map IBoletoDAL reader rows into BoletoBO objects, or hand
' BoletoBO objects the connection through DefinirBDados and call the object's own _salvar,
' _incluir, _alterar or _excluir; the connection is closed in Finally. The Friend constructor and
' the Friend _consultar and _obter let other components run the same logic on a connection they
' already hold, because those two methods neither open nor close it. Multi-row writes and the
' settlement in BaixarContaAReceberIncluirRecebimento run inside a TransactionScope with
' RequiresNew and commit only when every step finishes. Gerar funnels each batch through one
' lazily created BoletoBO whose ProcessandoBoleto events this class re-raises.
Imports System.Drawing.Printing
Imports System.Transactions
Imports PdfiumViewer
''' <summary>
''' One instance holds one connection and one user for its whole life; every BoletoBO it creates or
''' receives is bound to that same connection, so they all read and write through it.
''' </summary>
Public Class BoletoBP
    ''' <summary>
    ''' Set only by a constructor. It is passed to every BoletoBO built here (through New
    ''' BoletoBO(BDados()) or DefinirBDados) and to Contexto._obterUsuario, so all work done through
    ''' this instance shares the same connection and whatever transaction is ambient when it is
    ''' opened.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
    Private _arquivo As String = String.Empty

    ''' <summary>
    ''' Always throws, so an instance can exist only through a constructor that supplies a module or
    ''' an existing BancoDeDados; _BDados is therefore expected to be set before any other member
    ''' runs.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe BoletoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets its own BancoDeDados built with the same module and an empty second
    ''' argument. A module value not listed in the Select leaves _BDados as Nothing, and the first
    ''' BDados.AbrirConexao call in any method then fails with a NullReferenceException. The ByRef
    ''' parameters are only read, so the caller's variables are left unchanged.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.Corporativo
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Corporativo, "")
            Case Comum.Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal, "")
            Case Comum.Enumerador.ModuloSistema.PontoVenda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PontoVenda, "")
            Case Comum.Enumerador.ModuloSistema.ControleEstoque
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleEstoque, "")
            Case Comum.Enumerador.ModuloSistema.Comercial
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Comercial, "")
            Case Comum.Enumerador.ModuloSistema.Vendas
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Vendas, "")
            Case Comum.Enumerador.ModuloSistema.Nfe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Nfe, "")
            Case Comum.Enumerador.ModuloSistema.Cte
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Cte, "")
            Case Comum.Enumerador.ModuloSistema.ControleCobranca
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleCobranca, "")
            Case Comum.Enumerador.ModuloSistema.CONTAS
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CONTAS, "")
        End Select
        ' Kept for _acessoPermitido, which passes it with the connection to Contexto._obterUsuario
        ' on every permission check.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a connection owned by the caller instead of creating one. This pairs with the Friend
    ''' _consultar and _obter, which expect that connection to be open already and leave it open, so
    ''' a caller can keep several components inside its own connection and transaction.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Callers elsewhere in this class write BDados() with empty parentheses; VB treats that as the
    ''' same property read, so every BoletoBO receives this exact instance.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#Region "Eventos"
    Public Event AndamentoBoleto(DsAndamento As String)
#End Region

#Region "Metodos de Consulta"
    ''' <summary>
    ''' Filters are forwarded to the DAL unchanged: 0 for the codes, -1 for IcAceite, NoSituacao and
    ''' NoAndamentoBoleto, empty strings, and #12:00:00 AM# for the dates, which is Date.MinValue
    ''' (midnight on 1 January of year 1). How each default is treated is decided by br._consultar.
    ''' The result is an empty list, never Nothing, when no row matches.
    ''' </summary>
    Public Function Consultar(
                             Optional ByVal CdAgencia As Integer = 0,
                             Optional ByVal CdBanco As Integer = 0,
                             Optional ByVal CdConta As Integer = 0,
                             Optional ByVal CdContaAReceber As Integer = 0,
                             Optional ByVal CdPessoaUsuaria As Integer = 0,
                             Optional ByVal IcAceite As Integer = -1,
                             Optional ByVal NmCarteiraBoleto As String = "",
                             Optional ByVal DsDocumento As String = "",
                             Optional ByVal DsNossoNumero As String = "",
                             Optional ByVal DtGeracaoBoletoInicial As Date = #12:00:00 AM#,
                             Optional ByVal DtGeracaoBoletoFinal As Date = #12:00:00 AM#,
                             Optional ByVal DtGeracaoRemessaInicial As Date = #12:00:00 AM#,
                             Optional ByVal DtGeracaoRemessaFinal As Date = #12:00:00 AM#,
                             Optional ByVal CdCarteiraBoleto As Integer = 0,
                             Optional ByVal NoSituacao As Integer = -1,
                             Optional ByVal NoAndamentoBoleto As Integer = -1,
                             Optional ByVal NmPessoa As String = ""
                             ) As List(Of BoletoBO)
        ' The factory chooses the IBoletoDAL implementation; this class only depends on the reader
        ' it returns and on the column names read below.
        Dim br As IBoletoDAL = FabricaDeDados.FabricarBoletoDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim table As New List(Of BoletoBO)
        Dim Obj As BoletoBO = Nothing
        Try
            ' Opened before the permission check because _acessoPermitido loads the user through
            ' Contexto._obterUsuario on this same connection.
            BDados.AbrirConexao()

            If (_acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Parameters are passed in the DAL's positional order; adding or reordering a filter
            ' means changing this call, the Friend _consultar call and the public and Friend
            ' signatures together.
            dr = br._consultar(
                              BDados,
                              CdAgencia,
                              CdBanco,
                              CdConta,
                              CdContaAReceber,
                              CdPessoaUsuaria,
                              IcAceite,
                              NmCarteiraBoleto,
                              DsDocumento,
                              DsNossoNumero,
                              DtGeracaoBoletoInicial,
                              DtGeracaoBoletoFinal,
                              DtGeracaoRemessaInicial,
                              DtGeracaoRemessaFinal,
                              CdCarteiraBoleto,
                              NoSituacao,
                              NoAndamentoBoleto,
                              NmPessoa
                              )
            ' Each row becomes a new BoletoBO bound to this instance's connection, so the objects
            ' returned can later be saved through Salvar or Excluir without rebinding.
            Do While (dr.Read)
                Obj = New BoletoBO(BDados())

                With Obj
                    ' Every column follows the same rule: a DBNull becomes 0 for codes and
                    ' numbers, String.Empty for text, False for flags, and Nothing for dates
                    ' (which for Date is Date.MinValue, the same value as the date filter
                    ' defaults). No column ever leaves a property unassigned.
                    If (Not dr("Cd_Agencia") Is System.DBNull.Value) Then
                        .CdAgencia = CType(dr("Cd_Agencia"), Integer)
                    Else
                        .CdAgencia = 0
                    End If
                    If (Not dr("Cd_Banco") Is System.DBNull.Value) Then
                        .CdBanco = CType(dr("Cd_Banco"), Integer)
                    Else
                        .CdBanco = 0
                    End If
                    If (Not dr("Cd_CarteiraBoleto") Is System.DBNull.Value) Then
                        .CdCarteiraBoleto = CType(dr("Cd_CarteiraBoleto"), Integer)
                    Else
                        .CdCarteiraBoleto = 0
                    End If
                    If (Not dr("Cd_Conta") Is System.DBNull.Value) Then
                        .CdConta = CType(dr("Cd_Conta"), Integer)
                    Else
                        .CdConta = 0
                    End If
                    If (Not dr("Cd_ContaAReceber") Is System.DBNull.Value) Then
                        .CdContaAReceber = CType(dr("Cd_ContaAReceber"), Integer)
                    Else
                        .CdContaAReceber = 0
                    End If
                    If (Not dr("Cd_PessoaUsuaria") Is System.DBNull.Value) Then
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If (Not dr("Ds_Documento") Is System.DBNull.Value) Then
                        .DsDocumento = CType(dr("Ds_Documento"), String)
                    Else
                        .DsDocumento = String.Empty
                    End If
                    If (Not dr("Ds_NossoNumero") Is System.DBNull.Value) Then
                        .DsNossoNumero = CType(dr("Ds_NossoNumero"), String)
                    Else
                        .DsNossoNumero = String.Empty
                    End If
                    If (Not dr("Dt_GeracaoBoleto") Is System.DBNull.Value) Then
                        .DtGeracaoBoleto = CType(dr("Dt_GeracaoBoleto"), Date)
                    Else
                        .DtGeracaoBoleto = Nothing
                    End If
                    If (Not dr("Dt_GeracaoRemessa") Is System.DBNull.Value) Then
                        .DtGeracaoRemessa = CType(dr("Dt_GeracaoRemessa"), Date)
                    Else
                        .DtGeracaoRemessa = Nothing
                    End If
                    If (Not dr("Dt_Vencimento") Is System.DBNull.Value) Then
                        .DtVencimento = CType(dr("Dt_Vencimento"), Date)
                    Else
                        .DtVencimento = Nothing
                    End If
                    If (Not dr("Ic_Aceite") Is System.DBNull.Value) Then
                        ' The filter parameter IcAceite is an Integer, while the column is read
                        ' here as Boolean through CType, so a non-zero stored value becomes True.
                        .IcAceite = CType(dr("Ic_Aceite"), Boolean)
                    Else
                        .IcAceite = False
                    End If
                    If (Not dr("Ic_Sincronizado") Is System.DBNull.Value) Then
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If (Not dr("No_Situacao") Is System.DBNull.Value) Then
                        .NoSituacao = CType(dr("No_Situacao"), Integer)
                    Else
                        .NoSituacao = 0
                    End If
                    If (Not dr("No_AndamentoBoleto") Is System.DBNull.Value) Then
                        .NoAndamentoBoleto = CType(dr("No_AndamentoBoleto"), Integer)
                    Else
                        .NoAndamentoBoleto = 0
                    End If
                    If (Not dr("Vl_MoraDia") Is System.DBNull.Value) Then
                        .VlMoraDia = CType(dr("Vl_MoraDia"), Decimal)
                    Else
                        .VlMoraDia = 0.00
                    End If
                    If (Not dr("Vl_Multa") Is System.DBNull.Value) Then
                        .VlMulta = CType(dr("Vl_Multa"), Decimal)
                    Else
                        .VlMulta = 0.00
                    End If
                    If (Not dr("Nm_Pessoa") Is System.DBNull.Value) Then
                        .NmPessoa = CType(dr("Nm_Pessoa"), String)
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If (Not dr("Cd_CgcCpf") Is System.DBNull.Value) Then
                        .CdCgcCpf = CType(dr("Cd_CgcCpf"), String)
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If (Not dr("Cd_IEstRg") Is System.DBNull.Value) Then
                        .CdIEstRg = CType(dr("Cd_IEstRg"), String)
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If (Not dr("Ds_Situacao") Is System.DBNull.Value) Then
                        .DsSituacao = CType(dr("Ds_Situacao"), String)
                    Else
                        .DsSituacao = String.Empty
                    End If
                    If (Not dr("Ds_AndamentoBoleto") Is System.DBNull.Value) Then
                        .DsAndamentoBoleto = CType(dr("Ds_AndamentoBoleto"), String)
                    Else
                        .DsAndamentoBoleto = String.Empty
                    End If
                    If (Not dr("Vl_Debito") Is System.DBNull.Value) Then
                        ' Vl_Debito is converted through String, while Vl_MoraDia and Vl_Multa are
                        ' converted to Decimal; VlDebito therefore receives the textual form of
                        ' the column value.
                        .VlDebito = CType(dr("Vl_Debito"), String)
                    Else
                        .VlDebito = String.Empty
                    End If
                    If (Not dr("Nm_CarteiraBoleto") Is System.DBNull.Value) Then
                        .NmCarteiraBoleto = CType(dr("Nm_CarteiraBoleto"), String)
                    Else
                        .NmCarteiraBoleto = String.Empty
                    End If
                    If (Not dr("Ds_NumeroConvenio") Is System.DBNull.Value) Then
                        .DsNumeroConvenio = CType(dr("Ds_NumeroConvenio"), String)
                    Else
                        .DsNumeroConvenio = String.Empty
                    End If
                    If (Not dr("Ds_PrimeiraInstrucaoBoleto") Is System.DBNull.Value) Then
                        .DsPrimeiraInstrucaoBoleto = CType(dr("Ds_PrimeiraInstrucaoBoleto"), String)
                    Else
                        .DsPrimeiraInstrucaoBoleto = String.Empty
                    End If
                    If (Not dr("Ds_SegundaInstrucaoBoleto") Is System.DBNull.Value) Then
                        .DsSegundaInstrucaoBoleto = CType(dr("Ds_SegundaInstrucaoBoleto"), String)
                    Else
                        .DsSegundaInstrucaoBoleto = String.Empty
                    End If
                    If (Not dr("Ds_LocalPagamento") Is System.DBNull.Value) Then
                        .DsLocalPagamento = CType(dr("Ds_LocalPagamento"), String)
                    Else
                        .DsLocalPagamento = String.Empty
                    End If
                    If (Not dr("Ic_GerarMensagemVariavelRemessa") Is System.DBNull.Value) Then
                        .IcGerarMensagemVariavelRemessa = CType(dr("Ic_GerarMensagemVariavelRemessa"), Boolean)
                    Else
                        .IcGerarMensagemVariavelRemessa = False
                    End If
                    If (Not dr("Tx_DeJurosAposVencimento") Is System.DBNull.Value) Then
                        .TxDeJurosAposVencimento = CType(dr("Tx_DeJurosAposVencimento"), Decimal)
                    Else
                        .TxDeJurosAposVencimento = 0.00
                    End If
                    If (Not dr("Tx_DeMultaAposVencimento") Is System.DBNull.Value) Then
                        .TxDeMultaAposVencimento = CType(dr("Tx_DeMultaAposVencimento"), Decimal)
                    Else
                        .TxDeMultaAposVencimento = 0.00
                    End If
                    ' The Dv_Agencia and Dv_Conta columns feed properties named NoDigitoAgencia
                    ' and NoDigitoConta, so a search for the column name will not find the
                    ' property name.
                    If (Not dr("Dv_Agencia") Is System.DBNull.Value) Then
                        .NoDigitoAgencia = CType(dr("Dv_Agencia"), Integer)
                    Else
                        .NoDigitoAgencia = 0
                    End If
                    If (Not dr("Dv_Conta") Is System.DBNull.Value) Then
                        .NoDigitoConta = CType(dr("Dv_Conta"), Integer)
                    Else
                        .NoDigitoConta = 0
                    End If
                    If (Not dr("No_CheckSum") Is System.DBNull.Value) Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ' Rows are added in the order the reader returns them; no sorting or
                ' de-duplication is done here.
                table.Add(Obj)
            Loop
        Catch ex As Exception
            ' Any failure, including the permission exception, propagates to the caller after the
            ' Finally block has run.
            Throw (ex)
        Finally
            ' Runs on success and failure alike. The reader is closed only when the DAL call got
            ' far enough to return one; a failure during AbrirConexao or the permission check
            ' leaves dr as Nothing.
            BDados.FecharConexao()
            If (Not dr Is Nothing) Then
                dr.Close()
            End If
        End Try
        ' Empty when the query matched nothing.
        Return table
    End Function

    ''' <summary>
    ''' Looks up one slip by receivable and tenant codes. The guard uses the non-short-circuit And
    ''' but only rejects the case where both are 0: (0, 5) and (7, 0) pass on to the DAL, while (0,
    ''' 0) throws a plain Exception before any connection is opened. The ByRef parameters are only
    ''' read.
    ''' </summary>
    Public Function Obter(ByRef CdContaAReceber As Integer, ByRef CdPessoaUsuaria As Integer) As BoletoBO

        If ((CdContaAReceber = 0) And (CdPessoaUsuaria = 0)) Then
            Throw New Exception("Erro na consulta da Boleto, não foi informado o código para pesquisa")
        End If

        Dim br As IBoletoDAL = FabricaDeDados.FabricarBoletoDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim Obj As BoletoBO = Nothing

        Try
            BDados.AbrirConexao()

            If (_acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = br._obter(BDados, CdContaAReceber, CdPessoaUsuaria)
            ' Only the first row is read; any further rows the DAL returns are ignored.
            If (dr.Read) Then
                Obj = New BoletoBO(BDados())
                With Obj
                    ' Same column-to-property mapping as in Consultar. The four copies in this
                    ' class are independent, so a column added to one of them must be added to the
                    ' other three by hand.
                    If (Not dr("Cd_Agencia") Is System.DBNull.Value) Then
                        .CdAgencia = CType(dr("Cd_Agencia"), Integer)
                    Else
                        .CdAgencia = 0
                    End If
                    If (Not dr("Cd_Banco") Is System.DBNull.Value) Then
                        .CdBanco = CType(dr("Cd_Banco"), Integer)
                    Else
                        .CdBanco = 0
                    End If
                    If (Not dr("Cd_CarteiraBoleto") Is System.DBNull.Value) Then
                        .CdCarteiraBoleto = CType(dr("Cd_CarteiraBoleto"), Integer)
                    Else
                        .CdCarteiraBoleto = 0
                    End If
                    If (Not dr("Cd_Conta") Is System.DBNull.Value) Then
                        .CdConta = CType(dr("Cd_Conta"), Integer)
                    Else
                        .CdConta = 0
                    End If
                    If (Not dr("Cd_ContaAReceber") Is System.DBNull.Value) Then
                        .CdContaAReceber = CType(dr("Cd_ContaAReceber"), Integer)
                    Else
                        .CdContaAReceber = 0
                    End If
                    If (Not dr("Cd_PessoaUsuaria") Is System.DBNull.Value) Then
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If (Not dr("Ds_Documento") Is System.DBNull.Value) Then
                        .DsDocumento = CType(dr("Ds_Documento"), String)
                    Else
                        .DsDocumento = String.Empty
                    End If
                    If (Not dr("Ds_NossoNumero") Is System.DBNull.Value) Then
                        .DsNossoNumero = CType(dr("Ds_NossoNumero"), String)
                    Else
                        .DsNossoNumero = String.Empty
                    End If
                    If (Not dr("Dt_GeracaoBoleto") Is System.DBNull.Value) Then
                        .DtGeracaoBoleto = CType(dr("Dt_GeracaoBoleto"), Date)
                    Else
                        .DtGeracaoBoleto = Nothing
                    End If
                    If (Not dr("Dt_GeracaoRemessa") Is System.DBNull.Value) Then
                        .DtGeracaoRemessa = CType(dr("Dt_GeracaoRemessa"), Date)
                    Else
                        .DtGeracaoRemessa = Nothing
                    End If
                    If (Not dr("Dt_Vencimento") Is System.DBNull.Value) Then
                        .DtVencimento = CType(dr("Dt_Vencimento"), Date)
                    Else
                        .DtVencimento = Nothing
                    End If
                    If (Not dr("Ic_Aceite") Is System.DBNull.Value) Then
                        .IcAceite = CType(dr("Ic_Aceite"), Boolean)
                    Else
                        .IcAceite = False
                    End If
                    If (Not dr("Ic_Sincronizado") Is System.DBNull.Value) Then
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If (Not dr("No_Situacao") Is System.DBNull.Value) Then
                        .NoSituacao = CType(dr("No_Situacao"), Integer)
                    Else
                        .NoSituacao = 0
                    End If
                    If (Not dr("No_AndamentoBoleto") Is System.DBNull.Value) Then
                        .NoAndamentoBoleto = CType(dr("No_AndamentoBoleto"), Integer)
                    Else
                        .NoAndamentoBoleto = 0
                    End If
                    If (Not dr("Vl_MoraDia") Is System.DBNull.Value) Then
                        .VlMoraDia = CType(dr("Vl_MoraDia"), Decimal)
                    Else
                        .VlMoraDia = 0.00
                    End If
                    If (Not dr("Vl_Multa") Is System.DBNull.Value) Then
                        .VlMulta = CType(dr("Vl_Multa"), Decimal)
                    Else
                        .VlMulta = 0.00
                    End If
                    If (Not dr("Nm_Pessoa") Is System.DBNull.Value) Then
                        .NmPessoa = CType(dr("Nm_Pessoa"), String)
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If (Not dr("Cd_CgcCpf") Is System.DBNull.Value) Then
                        .CdCgcCpf = CType(dr("Cd_CgcCpf"), String)
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If (Not dr("Cd_IEstRg") Is System.DBNull.Value) Then
                        .CdIEstRg = CType(dr("Cd_IEstRg"), String)
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If (Not dr("Ds_Situacao") Is System.DBNull.Value) Then
                        .DsSituacao = CType(dr("Ds_Situacao"), String)
                    Else
                        .DsSituacao = String.Empty
                    End If
                    If (Not dr("Ds_AndamentoBoleto") Is System.DBNull.Value) Then
                        .DsAndamentoBoleto = CType(dr("Ds_AndamentoBoleto"), String)
                    Else
                        .DsAndamentoBoleto = String.Empty
                    End If
                    If (Not dr("Vl_Debito") Is System.DBNull.Value) Then
                        .VlDebito = CType(dr("Vl_Debito"), String)
                    Else
                        .VlDebito = String.Empty
                    End If
                    If (Not dr("Nm_CarteiraBoleto") Is System.DBNull.Value) Then
                        .NmCarteiraBoleto = CType(dr("Nm_CarteiraBoleto"), String)
                    Else
                        .NmCarteiraBoleto = String.Empty
                    End If
                    If (Not dr("Ds_NumeroConvenio") Is System.DBNull.Value) Then
                        .DsNumeroConvenio = CType(dr("Ds_NumeroConvenio"), String)
                    Else
                        .DsNumeroConvenio = String.Empty
                    End If
                    If (Not dr("Ds_PrimeiraInstrucaoBoleto") Is System.DBNull.Value) Then
                        .DsPrimeiraInstrucaoBoleto = CType(dr("Ds_PrimeiraInstrucaoBoleto"), String)
                    Else
                        .DsPrimeiraInstrucaoBoleto = String.Empty
                    End If
                    If (Not dr("Ds_SegundaInstrucaoBoleto") Is System.DBNull.Value) Then
                        .DsSegundaInstrucaoBoleto = CType(dr("Ds_SegundaInstrucaoBoleto"), String)
                    Else
                        .DsSegundaInstrucaoBoleto = String.Empty
                    End If
                    If (Not dr("Ds_LocalPagamento") Is System.DBNull.Value) Then
                        .DsLocalPagamento = CType(dr("Ds_LocalPagamento"), String)
                    Else
                        .DsLocalPagamento = String.Empty
                    End If
                    If (Not dr("Ic_GerarMensagemVariavelRemessa") Is System.DBNull.Value) Then
                        .IcGerarMensagemVariavelRemessa = CType(dr("Ic_GerarMensagemVariavelRemessa"), Boolean)
                    Else
                        .IcGerarMensagemVariavelRemessa = False
                    End If
                    If (Not dr("Tx_DeJurosAposVencimento") Is System.DBNull.Value) Then
                        .TxDeJurosAposVencimento = CType(dr("Tx_DeJurosAposVencimento"), Decimal)
                    Else
                        .TxDeJurosAposVencimento = 0.00
                    End If
                    If (Not dr("Tx_DeMultaAposVencimento") Is System.DBNull.Value) Then
                        .TxDeMultaAposVencimento = CType(dr("Tx_DeMultaAposVencimento"), Decimal)
                    Else
                        .TxDeMultaAposVencimento = 0.00
                    End If
                    If (Not dr("Dv_Agencia") Is System.DBNull.Value) Then
                        .NoDigitoAgencia = CType(dr("Dv_Agencia"), Integer)
                    Else
                        .NoDigitoAgencia = 0
                    End If
                    If (Not dr("Dv_Conta") Is System.DBNull.Value) Then
                        .NoDigitoConta = CType(dr("Dv_Conta"), Integer)
                    Else
                        .NoDigitoConta = 0
                    End If
                    If (Not dr("No_CheckSum") Is System.DBNull.Value) Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw (ex)
        Finally
            BDados.FecharConexao()
            If (Not dr Is Nothing) Then
                dr.Close()
            End If
        End Try
        ' Nothing when the reader had no row, so callers must test for Nothing before using the
        ' result.
        Return Obj
    End Function

    ''' <summary>
    ''' Same query and mapping as the public Consultar, but for callers that already opened BDados
    ''' (for example through the Friend constructor). It neither opens nor closes the connection,
    ''' though it still runs the permission check, which itself needs that connection open.
    ''' </summary>
    Friend Function _consultar(
                         Optional ByVal CdAgencia As Integer = 0,
                         Optional ByVal CdBanco As Integer = 0,
                         Optional ByVal CdConta As Integer = 0,
                         Optional ByVal CdContaAReceber As Integer = 0,
                         Optional ByVal CdPessoaUsuaria As Integer = 0,
                         Optional ByVal IcAceite As Integer = -1,
                         Optional ByVal NmCarteiraBoleto As String = "",
                         Optional ByVal DsDocumento As String = "",
                         Optional ByVal DsNossoNumero As String = "",
                         Optional ByVal DtGeracaoBoletoInicial As Date = #12:00:00 AM#,
                         Optional ByVal DtGeracaoBoletoFinal As Date = #12:00:00 AM#,
                         Optional ByVal DtGeracaoRemessaInicial As Date = #12:00:00 AM#,
                         Optional ByVal DtGeracaoRemessaFinal As Date = #12:00:00 AM#,
                         Optional ByVal CdCarteiraBoleto As Integer = 0,
                         Optional ByVal NoSituacao As Integer = -1,
                         Optional ByVal NoAndamentoBoleto As Integer = -1,
                         Optional ByVal NmPessoa As String = ""
                         ) As List(Of BoletoBO)
        Dim br As IBoletoDAL = FabricaDeDados.FabricarBoletoDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim table As New List(Of BoletoBO)
        Dim Obj As BoletoBO = Nothing
        Try
            If (_acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Uses whatever state the caller left BDados in, including any transaction the caller
            ' started, so reads here can see that caller's uncommitted writes.
            dr = br._consultar(
                              BDados,
                              CdAgencia,
                              CdBanco,
                              CdConta,
                              CdContaAReceber,
                              CdPessoaUsuaria,
                              IcAceite,
                              NmCarteiraBoleto,
                              DsDocumento,
                              DsNossoNumero,
                              DtGeracaoBoletoInicial,
                              DtGeracaoBoletoFinal,
                              DtGeracaoRemessaInicial,
                              DtGeracaoRemessaFinal,
                              CdCarteiraBoleto,
                              NoSituacao,
                              NoAndamentoBoleto,
                              NmPessoa
                              )
            Do While (dr.Read)
                Obj = New BoletoBO(BDados())

                With Obj
                    If (Not dr("Cd_Agencia") Is System.DBNull.Value) Then
                        .CdAgencia = CType(dr("Cd_Agencia"), Integer)
                    Else
                        ' NULL columns fall back to the same defaults as in Consultar, so a slip
                        ' read here compares equal, field by field, to one read by the public
                        ' method.
                        .CdAgencia = 0
                    End If
                    If (Not dr("Cd_Banco") Is System.DBNull.Value) Then
                        .CdBanco = CType(dr("Cd_Banco"), Integer)
                    Else
                        .CdBanco = 0
                    End If
                    If (Not dr("Cd_CarteiraBoleto") Is System.DBNull.Value) Then
                        .CdCarteiraBoleto = CType(dr("Cd_CarteiraBoleto"), Integer)
                    Else
                        .CdCarteiraBoleto = 0
                    End If
                    If (Not dr("Cd_Conta") Is System.DBNull.Value) Then
                        .CdConta = CType(dr("Cd_Conta"), Integer)
                    Else
                        .CdConta = 0
                    End If
                    If (Not dr("Cd_ContaAReceber") Is System.DBNull.Value) Then
                        .CdContaAReceber = CType(dr("Cd_ContaAReceber"), Integer)
                    Else
                        .CdContaAReceber = 0
                    End If
                    If (Not dr("Cd_PessoaUsuaria") Is System.DBNull.Value) Then
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If (Not dr("Ds_Documento") Is System.DBNull.Value) Then
                        .DsDocumento = CType(dr("Ds_Documento"), String)
                    Else
                        .DsDocumento = String.Empty
                    End If
                    If (Not dr("Ds_NossoNumero") Is System.DBNull.Value) Then
                        .DsNossoNumero = CType(dr("Ds_NossoNumero"), String)
                    Else
                        .DsNossoNumero = String.Empty
                    End If
                    If (Not dr("Dt_GeracaoBoleto") Is System.DBNull.Value) Then
                        .DtGeracaoBoleto = CType(dr("Dt_GeracaoBoleto"), Date)
                    Else
                        .DtGeracaoBoleto = Nothing
                    End If
                    If (Not dr("Dt_GeracaoRemessa") Is System.DBNull.Value) Then
                        .DtGeracaoRemessa = CType(dr("Dt_GeracaoRemessa"), Date)
                    Else
                        .DtGeracaoRemessa = Nothing
                    End If
                    If (Not dr("Dt_Vencimento") Is System.DBNull.Value) Then
                        .DtVencimento = CType(dr("Dt_Vencimento"), Date)
                    Else
                        .DtVencimento = Nothing
                    End If
                    If (Not dr("Ic_Aceite") Is System.DBNull.Value) Then
                        .IcAceite = CType(dr("Ic_Aceite"), Boolean)
                    Else
                        .IcAceite = False
                    End If
                    If (Not dr("Ic_Sincronizado") Is System.DBNull.Value) Then
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If (Not dr("No_Situacao") Is System.DBNull.Value) Then
                        .NoSituacao = CType(dr("No_Situacao"), Integer)
                    Else
                        .NoSituacao = 0
                    End If
                    If (Not dr("No_AndamentoBoleto") Is System.DBNull.Value) Then
                        .NoAndamentoBoleto = CType(dr("No_AndamentoBoleto"), Integer)
                    Else
                        .NoAndamentoBoleto = 0
                    End If
                    If (Not dr("Vl_MoraDia") Is System.DBNull.Value) Then
                        .VlMoraDia = CType(dr("Vl_MoraDia"), Decimal)
                    Else
                        .VlMoraDia = 0.00
                    End If
                    If (Not dr("Vl_Multa") Is System.DBNull.Value) Then
                        .VlMulta = CType(dr("Vl_Multa"), Decimal)
                    Else
                        .VlMulta = 0.00
                    End If
                    If (Not dr("Nm_Pessoa") Is System.DBNull.Value) Then
                        .NmPessoa = CType(dr("Nm_Pessoa"), String)
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If (Not dr("Cd_CgcCpf") Is System.DBNull.Value) Then
                        .CdCgcCpf = CType(dr("Cd_CgcCpf"), String)
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If (Not dr("Cd_IEstRg") Is System.DBNull.Value) Then
                        .CdIEstRg = CType(dr("Cd_IEstRg"), String)
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If (Not dr("Ds_Situacao") Is System.DBNull.Value) Then
                        .DsSituacao = CType(dr("Ds_Situacao"), String)
                    Else
                        .DsSituacao = String.Empty
                    End If
                    If (Not dr("Ds_AndamentoBoleto") Is System.DBNull.Value) Then
                        .DsAndamentoBoleto = CType(dr("Ds_AndamentoBoleto"), String)
                    Else
                        .DsAndamentoBoleto = String.Empty
                    End If
                    If (Not dr("Vl_Debito") Is System.DBNull.Value) Then
                        .VlDebito = CType(dr("Vl_Debito"), String)
                    Else
                        .VlDebito = String.Empty
                    End If
                    If (Not dr("Nm_CarteiraBoleto") Is System.DBNull.Value) Then
                        .NmCarteiraBoleto = CType(dr("Nm_CarteiraBoleto"), String)
                    Else
                        .NmCarteiraBoleto = String.Empty
                    End If
                    If (Not dr("Ds_NumeroConvenio") Is System.DBNull.Value) Then
                        .DsNumeroConvenio = CType(dr("Ds_NumeroConvenio"), String)
                    Else
                        .DsNumeroConvenio = String.Empty
                    End If
                    If (Not dr("Ds_PrimeiraInstrucaoBoleto") Is System.DBNull.Value) Then
                        .DsPrimeiraInstrucaoBoleto = CType(dr("Ds_PrimeiraInstrucaoBoleto"), String)
                    Else
                        .DsPrimeiraInstrucaoBoleto = String.Empty
                    End If
                    If (Not dr("Ds_SegundaInstrucaoBoleto") Is System.DBNull.Value) Then
                        .DsSegundaInstrucaoBoleto = CType(dr("Ds_SegundaInstrucaoBoleto"), String)
                    Else
                        .DsSegundaInstrucaoBoleto = String.Empty
                    End If
                    If (Not dr("Ds_LocalPagamento") Is System.DBNull.Value) Then
                        .DsLocalPagamento = CType(dr("Ds_LocalPagamento"), String)
                    Else
                        .DsLocalPagamento = String.Empty
                    End If
                    If (Not dr("Ic_GerarMensagemVariavelRemessa") Is System.DBNull.Value) Then
                        .IcGerarMensagemVariavelRemessa = CType(dr("Ic_GerarMensagemVariavelRemessa"), Boolean)
                    Else
                        .IcGerarMensagemVariavelRemessa = False
                    End If
                    If (Not dr("Tx_DeJurosAposVencimento") Is System.DBNull.Value) Then
                        .TxDeJurosAposVencimento = CType(dr("Tx_DeJurosAposVencimento"), Decimal)
                    Else
                        .TxDeJurosAposVencimento = 0.00
                    End If
                    If (Not dr("Tx_DeMultaAposVencimento") Is System.DBNull.Value) Then
                        .TxDeMultaAposVencimento = CType(dr("Tx_DeMultaAposVencimento"), Decimal)
                    Else
                        .TxDeMultaAposVencimento = 0.00
                    End If
                    If (Not dr("Dv_Agencia") Is System.DBNull.Value) Then
                        .NoDigitoAgencia = CType(dr("Dv_Agencia"), Integer)
                    Else
                        .NoDigitoAgencia = 0
                    End If
                    If (Not dr("Dv_Conta") Is System.DBNull.Value) Then
                        .NoDigitoConta = CType(dr("Dv_Conta"), Integer)
                    Else
                        .NoDigitoConta = 0
                    End If
                    If (Not dr("No_CheckSum") Is System.DBNull.Value) Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                table.Add(Obj)
            Loop
        Catch ex As Exception
            Throw (ex)
        Finally
            ' Only the reader is closed; the connection is deliberately left open for the caller
            ' that owns it.
            If (Not dr Is Nothing) Then
                dr.Close()
            End If
        End Try
        Return table
    End Function

    ''' <summary>
    ''' Friend counterpart of Obter: the same (0, 0) guard and first-row-only read, with no open or
    ''' close of the connection, so the caller must have BDados open beforehand.
    ''' </summary>
    Friend Function _obter(ByRef CdContaAReceber As Integer, ByRef CdPessoaUsuaria As Integer) As BoletoBO

        If ((CdContaAReceber = 0) And (CdPessoaUsuaria = 0)) Then
            Throw New Exception("Erro na consulta da Boleto, não foi informado o código para pesquisa")
        End If

        Dim br As IBoletoDAL = FabricaDeDados.FabricarBoletoDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim Obj As BoletoBO = Nothing

        Try
            If (_acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' If the DAL returns no row, the method falls through and returns Nothing, exactly
            ' like Obter.
            dr = br._obter(BDados, CdContaAReceber, CdPessoaUsuaria)
            If (dr.Read) Then
                Obj = New BoletoBO(BDados())
                With Obj
                    ' The mapping repeats the public Obter column for column; any drift between
                    ' the copies changes what internal callers see compared to public callers.
                    If (Not dr("Cd_Agencia") Is System.DBNull.Value) Then
                        .CdAgencia = CType(dr("Cd_Agencia"), Integer)
                    Else
                        .CdAgencia = 0
                    End If
                    If (Not dr("Cd_Banco") Is System.DBNull.Value) Then
                        .CdBanco = CType(dr("Cd_Banco"), Integer)
                    Else
                        .CdBanco = 0
                    End If
                    If (Not dr("Cd_CarteiraBoleto") Is System.DBNull.Value) Then
                        .CdCarteiraBoleto = CType(dr("Cd_CarteiraBoleto"), Integer)
                    Else
                        .CdCarteiraBoleto = 0
                    End If
                    If (Not dr("Cd_Conta") Is System.DBNull.Value) Then
                        .CdConta = CType(dr("Cd_Conta"), Integer)
                    Else
                        .CdConta = 0
                    End If
                    If (Not dr("Cd_ContaAReceber") Is System.DBNull.Value) Then
                        .CdContaAReceber = CType(dr("Cd_ContaAReceber"), Integer)
                    Else
                        .CdContaAReceber = 0
                    End If
                    If (Not dr("Cd_PessoaUsuaria") Is System.DBNull.Value) Then
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If (Not dr("Ds_Documento") Is System.DBNull.Value) Then
                        .DsDocumento = CType(dr("Ds_Documento"), String)
                    Else
                        .DsDocumento = String.Empty
                    End If
                    If (Not dr("Ds_NossoNumero") Is System.DBNull.Value) Then
                        .DsNossoNumero = CType(dr("Ds_NossoNumero"), String)
                    Else
                        .DsNossoNumero = String.Empty
                    End If
                    If (Not dr("Dt_GeracaoBoleto") Is System.DBNull.Value) Then
                        .DtGeracaoBoleto = CType(dr("Dt_GeracaoBoleto"), Date)
                    Else
                        .DtGeracaoBoleto = Nothing
                    End If
                    If (Not dr("Dt_GeracaoRemessa") Is System.DBNull.Value) Then
                        .DtGeracaoRemessa = CType(dr("Dt_GeracaoRemessa"), Date)
                    Else
                        .DtGeracaoRemessa = Nothing
                    End If
                    If (Not dr("Dt_Vencimento") Is System.DBNull.Value) Then
                        .DtVencimento = CType(dr("Dt_Vencimento"), Date)
                    Else
                        .DtVencimento = Nothing
                    End If
                    If (Not dr("Ic_Aceite") Is System.DBNull.Value) Then
                        .IcAceite = CType(dr("Ic_Aceite"), Boolean)
                    Else
                        .IcAceite = False
                    End If
                    If (Not dr("Ic_Sincronizado") Is System.DBNull.Value) Then
                        .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If (Not dr("No_Situacao") Is System.DBNull.Value) Then
                        .NoSituacao = CType(dr("No_Situacao"), Integer)
                    Else
                        .NoSituacao = 0
                    End If
                    If (Not dr("No_AndamentoBoleto") Is System.DBNull.Value) Then
                        .NoAndamentoBoleto = CType(dr("No_AndamentoBoleto"), Integer)
                    Else
                        .NoAndamentoBoleto = 0
                    End If
                    If (Not dr("Vl_MoraDia") Is System.DBNull.Value) Then
                        .VlMoraDia = CType(dr("Vl_MoraDia"), Decimal)
                    Else
                        .VlMoraDia = 0.00
                    End If
                    If (Not dr("Vl_Multa") Is System.DBNull.Value) Then
                        .VlMulta = CType(dr("Vl_Multa"), Decimal)
                    Else
                        .VlMulta = 0.00
                    End If
                    If (Not dr("Nm_Pessoa") Is System.DBNull.Value) Then
                        .NmPessoa = CType(dr("Nm_Pessoa"), String)
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If (Not dr("Cd_CgcCpf") Is System.DBNull.Value) Then
                        .CdCgcCpf = CType(dr("Cd_CgcCpf"), String)
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If (Not dr("Cd_IEstRg") Is System.DBNull.Value) Then
                        .CdIEstRg = CType(dr("Cd_IEstRg"), String)
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If (Not dr("Ds_Situacao") Is System.DBNull.Value) Then
                        .DsSituacao = CType(dr("Ds_Situacao"), String)
                    Else
                        .DsSituacao = String.Empty
                    End If
                    If (Not dr("Ds_AndamentoBoleto") Is System.DBNull.Value) Then
                        .DsAndamentoBoleto = CType(dr("Ds_AndamentoBoleto"), String)
                    Else
                        .DsAndamentoBoleto = String.Empty
                    End If
                    If (Not dr("Vl_Debito") Is System.DBNull.Value) Then
                        .VlDebito = CType(dr("Vl_Debito"), String)
                    Else
                        .VlDebito = String.Empty
                    End If
                    If (Not dr("Nm_CarteiraBoleto") Is System.DBNull.Value) Then
                        .NmCarteiraBoleto = CType(dr("Nm_CarteiraBoleto"), String)
                    Else
                        .NmCarteiraBoleto = String.Empty
                    End If
                    If (Not dr("Ds_NumeroConvenio") Is System.DBNull.Value) Then
                        .DsNumeroConvenio = CType(dr("Ds_NumeroConvenio"), String)
                    Else
                        .DsNumeroConvenio = String.Empty
                    End If
                    If (Not dr("Ds_PrimeiraInstrucaoBoleto") Is System.DBNull.Value) Then
                        .DsPrimeiraInstrucaoBoleto = CType(dr("Ds_PrimeiraInstrucaoBoleto"), String)
                    Else
                        .DsPrimeiraInstrucaoBoleto = String.Empty
                    End If
                    If (Not dr("Ds_SegundaInstrucaoBoleto") Is System.DBNull.Value) Then
                        .DsSegundaInstrucaoBoleto = CType(dr("Ds_SegundaInstrucaoBoleto"), String)
                    Else
                        .DsSegundaInstrucaoBoleto = String.Empty
                    End If
                    If (Not dr("Ds_LocalPagamento") Is System.DBNull.Value) Then
                        .DsLocalPagamento = CType(dr("Ds_LocalPagamento"), String)
                    Else
                        .DsLocalPagamento = String.Empty
                    End If
                    If (Not dr("Ic_GerarMensagemVariavelRemessa") Is System.DBNull.Value) Then
                        .IcGerarMensagemVariavelRemessa = CType(dr("Ic_GerarMensagemVariavelRemessa"), Boolean)
                    Else
                        .IcGerarMensagemVariavelRemessa = False
                    End If
                    If (Not dr("Tx_DeJurosAposVencimento") Is System.DBNull.Value) Then
                        .TxDeJurosAposVencimento = CType(dr("Tx_DeJurosAposVencimento"), Decimal)
                    Else
                        .TxDeJurosAposVencimento = 0.00
                    End If
                    If (Not dr("Tx_DeMultaAposVencimento") Is System.DBNull.Value) Then
                        .TxDeMultaAposVencimento = CType(dr("Tx_DeMultaAposVencimento"), Decimal)
                    Else
                        .TxDeMultaAposVencimento = 0.00
                    End If
                    If (Not dr("Dv_Agencia") Is System.DBNull.Value) Then
                        .NoDigitoAgencia = CType(dr("Dv_Agencia"), Integer)
                    Else
                        .NoDigitoAgencia = 0
                    End If
                    If (Not dr("Dv_Conta") Is System.DBNull.Value) Then
                        .NoDigitoConta = CType(dr("Dv_Conta"), Integer)
                    Else
                        .NoDigitoConta = 0
                    End If
                    If (Not dr("No_CheckSum") Is System.DBNull.Value) Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw (ex)
        Finally
            ' Closes only the reader, so the caller's connection, and any transaction it belongs
            ' to, stays usable afterwards.
            If (Not dr Is Nothing) Then
                dr.Close()
            End If
        End Try
        Return Obj
    End Function

#End Region

#Region "Metodos de Persistencia"

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True; unchanged items are skipped without
    ''' touching the database. The permission check runs on a plain connection, which is then closed
    ''' and reopened inside the new scope. Every changed item is saved inside one transaction, so an
    ''' exception from any _salvar leaves Complete uncalled and none of the list's writes commit.
    ''' </summary>
    Public Sub Salvar(ByRef BoletoBO As List(Of BoletoBO))
        Try
            BDados.AbrirConexao()
            'Obtem a permissao para salvar
            If (_acessoPermitido("Alterar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            'Este Codigo foi criado para corrigir um erro de problema devido
            'com NEXT+3 e Trasactions no .Net
            BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any transaction the caller already
            ' has, so these writes commit or roll back on their own, whatever the caller's
            ' transaction does.
            Using transacao As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopened after the scope exists, so the connection is opened while the new
                ' transaction is ambient.
                BDados.AbrirConexao()
                For Each Lista In BoletoBO
                    If (Lista.FoiAtualizado) Then
                        ' Rebinding each item to this instance's connection makes _salvar run on
                        ' the connection opened inside the scope, even when the item was created
                        ' by another BoletoBP.
                        Lista.DefinirBDados(BDados())
                        Lista._salvar()
                    End If
                Next
                ' Reached only after every changed item saved; leaving the Using block without
                ' this call disposes the scope uncommitted.
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection whether the scope completed or not; on failure the rollback
            ' happens when the Using block disposes the scope, before this runs.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form: unlike the list overload it saves without looking at FoiAtualizado, so
    ''' the object is written even if nothing changed.
    ''' </summary>
    Public Sub Salvar(ByRef BoletoBO As BoletoBO)
        Try
            BDados.AbrirConexao()
            'Obtem a permissao para salvar
            If (_acessoPermitido("Alterar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            'Este Codigo foi criado para corrigir um erro de problema devido
            'com NEXT+3 e Trasactions no .Net
            BDados.FecharConexao()
            Using transacao As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' The passed object is rebound to this instance's connection before saving,
                ' replacing any connection it held before.
                BoletoBO.DefinirBDados(BDados())
                BoletoBO._salvar()
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Returns an unsaved BoletoBO bound to this instance's connection. The connection is closed
    ''' again in Finally before the caller gets the object, so later calls on it depend on someone
    ''' reopening BDados.
    ''' </summary>
    Public Function Novo() As BoletoBO
        Try
            BDados.AbrirConexao()

            If (_acessoPermitido("Alterar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The Return inside Try still runs the Finally block, so the connection is closed
            ' after the object is built.
            Return New BoletoBO(BDados())
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Unlike Salvar and Excluir, the scope is created first and both the connection open and the
    ''' permission check happen inside it; a denied permission therefore exits the scope without
    ''' Complete, with nothing written.
    ''' </summary>
    Public Function Incluir(ByRef Boleto As BoletoBO) As Integer
        Try
            Using Transacao As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                If (_acessoPermitido("Incluir") = False) Then
                    Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
                End If
                ' Binds the object to the connection opened inside the scope so _incluir joins
                ' this transaction.
                Boleto.DefinirBDados(BDados())
                Boleto._incluir()
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' No TransactionScope here: _alterar runs directly on the connection, so any partial work it
    ''' does is not rolled back by this method if it fails.
    ''' </summary>
    Public Sub Alterar(ByRef Boleto As BoletoBO)
        Try
            BDados.AbrirConexao()

            If (_acessoPermitido("Alterar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Boleto.DefinirBDados(BDados())
            Boleto._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Every item in the list is deleted, with no FoiAtualizado filter, all inside one RequiresNew
    ''' transaction. One failing _excluir leaves Complete uncalled, so no deletion from the list
    ''' commits.
    ''' </summary>
    Public Sub Excluir(ByRef BoletoBO As List(Of BoletoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            'Obtem a permissao para excluir
            If (_acessoPermitido("Excluir") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            'Este Codigo foi criado para corrigir um erro de problema devido
            'com NEXT+3 e Trasactions no .Net
            BDados.FecharConexao()
            Using transacao As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Each item is rebound to the connection opened inside the scope before deleting,
                ' so all deletions share one transaction.
                For Each Lista In BoletoBO
                    Lista.DefinirBDados(BDados())
                    Lista._excluir()
                Next
                ' Only reached when every item was deleted without an exception.
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of the list overload above, following the same sequence: permission
    ''' check, close, new scope, reopen, rebind, delete, complete.
    ''' </summary>
    Public Sub Excluir(ByRef BoletoBO As BoletoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            'Obtem a permissao para excluir
            If (_acessoPermitido("Excluir") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            'Este Codigo foi criado para corrigir um erro de problema devido
            'com NEXT+3 e Trasactions no .Net
            BDados.FecharConexao()
            Using transacao As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Rebinding here means the object's earlier connection, if any, is not used for
                ' the delete.
                BoletoBO.DefinirBDados(BDados())
                BoletoBO._excluir()

                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Lets a caller of Gerar follow progress without holding the internal BoletoBO: each
    ''' ProcessandoBoleto raised by that object is raised again here with the same text.
    ''' </summary>
    Public Event ProcessandoBoleto(ByVal DsAndamento As String)
    ''' <summary>
    ''' Wired through the WithEvents field below, so it receives events from whatever instance is
    ''' currently stored in _boletoBO.
    ''' </summary>
    Public Function EventoBoletoBO(ByVal DsAndamento As String) Handles _boletoBO.ProcessandoBoleto
        RaiseEvent ProcessandoBoleto(DsAndamento)
    End Function

    ''' <summary>
    ''' Holds the single BoletoBO used by Gerar. Nothing in the class resets it, so every Gerar call
    ''' on the same BoletoBP instance reuses the same object.
    ''' </summary>
    Private WithEvents _boletoBO As BoletoBO
    ''' <summary>
    ''' This function shares its name with the BoletoBO type. Inside this class, BoletoBO() with no
    ''' arguments calls the function, while New BoletoBO(...) still builds the type; a local
    ''' variable or parameter named BoletoBO, as in Salvar and
    ''' BaixarContaAReceberIncluirRecebimento, hides the function within its method.
    ''' </summary>
    Private Function BoletoBO() As BoletoBO
        ' Created on first use and bound to this instance's connection; assigning the WithEvents
        ' field also hooks EventoBoletoBO to its ProcessandoBoleto event.
        If (_boletoBO Is Nothing) Then
            _boletoBO = New BoletoBO(BDados())

        End If
        Return _boletoBO
    End Function

    ''' <summary>
    ''' Generates one batch of slips (as Consultar returns them, of one bank) through the one
    ''' BoletoBO that keeps the batch: each slip is handed to it with the batch's size and the
    ''' slip's own document, place of payment, message flag and agreement, so the last one writes
    ''' the remittance file to ArquivoStream and the PDF of every slip.
    ''' </summary>
    Public Function Gerar(ByVal ListBoletoBO As List(Of BoletoBO), ByVal ArquivoStream As IO.Stream) As Boolean
        ' The connection stays open for the whole batch and is closed in Finally, whether the loop
        ' ends, a slip fails or an exception is thrown.
        Try
            BDados.AbrirConexao()

            If (_acessoPermitido("Imprimir") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Imprimir")
            End If

            ' Slips are processed in list order. An empty list runs no iteration and returns True.
            For Each Boleto As BoletoBO In ListBoletoBO
                ' Each iteration calls BoletoBO() and gets the same cached object, so these four
                ' properties are overwritten for every slip just before _gerar uses them.
                With BoletoBO()
                    .DsDocumento = Boleto.DsDocumento
                    .DsLocalPagamento = Boleto.DsLocalPagamento
                    .IcGerarMensagemVariavelRemessa = Boleto.IcGerarMensagemVariavelRemessa
                    .DsNumeroConvenio = Boleto.DsNumeroConvenio
                    ' The first slip whose generation returns False stops the loop: the method
                    ' returns False and the remaining slips are not processed. The list's Count is
                    ' passed unchanged on every call.
                    If Not ._gerar(Boleto, ArquivoStream, ListBoletoBO.Count) Then Return False
                End With
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        ' Reached only when every slip generated successfully.
        Return True
    End Function

#Region " Metodos de Controle de Acesso da Classe"

    ''' <summary>
    ''' The result depends only on dsMetodo: the five names used by this class ("Consultar",
    ''' "Incluir", "Alterar", "Excluir", "Imprimir") give True. Any other name throws
    ''' ErroGenericoException rather than returning False, so a new caller name must be added to the
    ''' Select. The user is loaded first through Contexto._obterUsuario with BDados, which is why
    ''' every caller opens the connection before calling this.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim result As Boolean = False
        ' Runs before the Select, so the user lookup happens even when dsMetodo is an unknown name
        ' that will throw.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                result = True
            Case "Incluir"
                result = True
            Case "Alterar"
                result = True
            Case "Excluir"
                result = True
            Case "Imprimir"
                result = True
            Case Else
                ' The message concatenates dsMetodo with a support hint, for example "Gerar" gives
                ' a message ending in "Gerar procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return result

    End Function

#End Region

    ''' <summary>
    ''' Prints a PDF file through PdfiumViewer. It does not touch BDados or check permission. Any
    ''' exception, such as a missing file, an unknown printer, or copies above 32767 (where CShort
    ''' overflows), is swallowed, and the method returns False instead of throwing.
    ''' </summary>
    Public Function PrintPDF(printer As String, paperName As String, filename As String, copies As Integer) As Boolean
        Dim printerSettings As PrinterSettings
        Dim pageSettings As PageSettings

        Try
            ' Define printer settings
            printerSettings = New PrinterSettings With {.PrinterName = printer, .Copies = CShort(copies)}
            ' Margins are zero on all four sides, so the PDF pages are printed without added blank
            ' borders.
            pageSettings = New PageSettings(printerSettings) With {.Margins = New Margins(0, 0, 0, 0)}

            ' Select printer paper
            For Each pkS As PaperSize In printerSettings.PaperSizes
                ' Matches by substring and case-sensitively, taking the first paper size in the
                ' printer's list that contains the text. If none contains it, the page keeps the
                ' printer's default paper size.
                If pkS.PaperName.Contains(paperName) Then
                    pageSettings.PaperSize = pkS
                    Exit For
                End If
            Next

            ' Load PDF report
            Using pdfReport As PdfDocument = PdfDocument.Load(filename)
                ' The print document is built from the loaded PDF, and the chosen printer and page
                ' settings are then assigned onto it before printing.
                Using printDoc As PrintDocument = pdfReport.CreatePrintDocument()
                    printDoc.PrinterSettings = printerSettings
                    printDoc.DefaultPageSettings = pageSettings
                    printDoc.PrintController = New StandardPrintController ' Not show progress dialog

                    ' StandardPrintController prints without the progress dialog, and the call
                    ' returns once the document has been sent to the printer.
                    printDoc.Print()
                End Using
            End Using

            Return True
        Catch
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Settles a receivable from a paid slip in one RequiresNew transaction. In order it marks the
    ''' slip, creates a bank entry when the receivable has none, recalculates the receivable's
    ''' balance and status, validates the amounts, and inserts or updates the receipt. It returns
    ''' validation messages; an empty list means the transaction committed. Each early Return leaves
    ''' the scope without Complete, so writes already made inside it, such as the slip update, are
    ''' rolled back.
    ''' </summary>
    Public Function BaixarContaAReceberIncluirRecebimento(ByVal CdPessoaUsuaria As Integer, ByVal CdContaAReceber As Integer, ByVal CdAgencia As Integer, ByVal CdConta As String, ByVal VlTitulo As Decimal, ByVal VlPago As Decimal, ByVal VlTarifaCobrada As Decimal, ByVal VlJuros As Decimal, ByVal VlMulta As Decimal, ByVal VlDesconto As Decimal, ByVal CdCaixa As Integer) As List(Of Comum.ValidadorVO)
        Dim ListaValidador As New List(Of Comum.ValidadorVO)
        Dim ObjValidador As Comum.ValidadorVO
        Try
            ' RequiresNew keeps this settlement independent of any transaction the caller has
            ' open.
            Using tx As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)

                'COMEÇO BAIXAR O TITULO BOLETO
                BDados.AbrirConexao()
                Dim CdBanco As Integer
                ' This local variable hides the BoletoBO() function, so it is a fresh object
                ' rather than the cached _boletoBO used by Gerar.
                Dim BoletoBO As New BoletoBO(BDados())
                With BoletoBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdContaAReceber = CdContaAReceber
                    ' The instance method loads the slip for the two codes set just above;
                    ' not-found is detected below by CdBanco still being 0.
                    ._consultar()

                    ' BoletoBO was just created with New, so in practice the CdBanco = 0 test
                    ' decides this branch; returning here exits before any write.
                    If ((BoletoBO Is Nothing OrElse .CdBanco = 0)) Then
                        ObjValidador = New Comum.ValidadorVO
                        ObjValidador.IcExisteMensagem = True
                        ObjValidador.DsMensagem = "Não foi possivel encontrar boleto com o código : " & CdContaAReceber.ToString & " do Boleto"
                        ListaValidador.Add(ObjValidador)
                        Return ListaValidador
                    End If
                    ' The bank code is saved before the update so the receipt created later can
                    ' record it as CdBancoRec.
                    CdBanco = .CdBanco
                    ' The slip's andamento is set to 4 and written immediately, inside the
                    ' transaction, before the receivable is even read.
                    .NoAndamentoBoleto = 4
                    ._alterar()

                End With
                'FIM BAIXAR O TITULO BOLETO

                'COMEÇO VERIFICO O TITULO A RECEBER
                Dim ContaAReceberBO As New ContaAReceberBO(BDados())
                With ContaAReceberBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdContaAReceber = CdContaAReceber
                    ' Loads the receivable using the same tenant and receivable codes as the slip.
                    ._consultar()
                End With

                ' Only when the receivable has no bank entry yet; running the settlement again for
                ' the same receivable reuses the existing entry instead of creating a second one.
                If (ContaAReceberBO.NoLanCcBancaria = 0) Then
                    'INICIO GERANDO NOVA CONTA BANCARIA
                    Dim LanCcBancariaBO As New LanCcBancariaBO(BDados())
                    With LanCcBancariaBO
                        ' The bank entry copies the slip's tenant, bank, agency and account, and
                        ' uses the slip's generation date as the expected date and the receivable
                        ' code as IdLancamento.
                        .CdPessoaUsuaria = BoletoBO.CdPessoaUsuaria
                        .CdBanco = BoletoBO.CdBanco
                        .CdAgencia = BoletoBO.CdAgencia
                        .CdConta = BoletoBO.CdConta
                        .CdTipoLanCCBancaria = 99
                        .IcConciliado = False
                        .DtLanPrevisto = BoletoBO.DtGeracaoBoleto
                        ' The entry amount is the slip's face value VlTitulo, not the amount
                        ' actually paid.
                        .VlLancamento = VlTitulo
                        .IdLancamento = BoletoBO.CdContaAReceber
                        .DsHistorico = "RECEBIMENTO CONTA:" & ContaAReceberBO.CdContaAReceber
                        .DsHistorico = .DsHistorico & "-" & Trim(ContaAReceberBO.NmPessoa)
                        ' Keeps at most the first 200 characters. For example, receivable 123 with
                        ' the name "  LOJA  " gives "RECEBIMENTO CONTA:123-LOJA", which is well
                        ' under the limit and stays unchanged.
                        .DsHistorico = Mid(.DsHistorico, 1, 200)
                        .IcLancamentoFeitoPeloSistema = True
                        ' _incluir returns the new entry's number, which is stored on the
                        ' receivable so it is carried into the receivable's _alterar below.
                        ContaAReceberBO.NoLanCcBancaria = ._incluir()
                    End With
                End If
                'FIM GERANDO NOVA CONTA BANCARIA

                ' COMEÇO BAIXANDO O TITULO A RECEBER 
                With ContaAReceberBO
                    ' This check comes after the bank entry may already have been inserted;
                    ' returning here leaves the scope without Complete, so that insert and the
                    ' slip update are rolled back together.
                    If ((ContaAReceberBO Is Nothing) OrElse (.CdCarCob = 0)) Then
                        ObjValidador = New Comum.ValidadorVO
                        ObjValidador.IcExisteMensagem = True
                        ObjValidador.DsMensagem = "Não foi encontrado Conta a Receber com o código : " & CdContaAReceber.ToString & " do Boleto"
                        ListaValidador.Add(ObjValidador)
                        Return ListaValidador
                    End If

                    ' Payments are what was paid plus the bank fee minus interest and fine,
                    ' rounded to 3 decimals, and replace the previous VlPagamentos value. For
                    ' example, paid 105, fee 2, interest 4, fine 3 gives 107 - 7 = 100.
                    .VlPagamentos = Math.Round((VlPago + VlTarifaCobrada) - (VlJuros + VlMulta), 3)
                    ' With a debit of 100 and payments of 100 the balance is 0, which is
                    ' Liquidado. With a debit of 150 the balance is 50, lower than the debit,
                    ' which is PagoParcialmente. A balance equal to or above the debit (payments
                    ' of 0 or less) leaves the receivable Pendente.
                    .VlSaldo = Math.Round(.VlDebito - .VlPagamentos, 3)
                    If .VlSaldo <= 0 Then
                        .NoSituacaoPagamento = Comum.Enumerador.SituacaoPagamento.Liquidado
                    ElseIf .VlSaldo < .VlDebito Then
                        .NoSituacaoPagamento = Comum.Enumerador.SituacaoPagamento.PagoParcialmente
                    Else
                        .NoSituacaoPagamento = Comum.Enumerador.SituacaoPagamento.Pendente
                    End If
                    .DsObservacao = "BAIXA AUTOMATICA DO ARQUIVO DE RETORNO DO BOLETO"
                    ._alterar()

                End With
                'FIM BAIXANDO O TITULO A RECEBER   

                'COMEÇO BAIXANDO RECEBIMENTO
                ListaValidador = ValidarRecebimentoBoleto(CdContaAReceber, VlTitulo, VlPago, VlTarifaCobrada, ContaAReceberBO.VlDebito, VlJuros, VlMulta)
                If (ListaValidador.Count = 0) Then
                    Dim RecebimentoBO As New RecebimentoBO(BDados())
                    With RecebimentoBO
                        .CdPessoaUsuaria = ContaAReceberBO.CdPessoaUsuaria
                        ' Returns the number of an existing receipt for this receivable, or 0 if
                        ' none exists; this decides between inserting a new receipt and updating
                        ' the one found, so running the method again does not create a second
                        ' receipt.
                        .NoRecebimento = ._obterRecebimentoPeloContaAReceber(CdPessoaUsuaria, CdContaAReceber)
                        If (.NoRecebimento = 0) Then
                            ' ValidarRecebimentoBoleto has already returned an error when this
                            ' parameter is missing or 0, so this branch only runs with a
                            ' configured type.
                            .CdTipoRecebimento = Contexto.ParametroBoletoBO.CdTipoRecebimentoBaixaBoleto
                            .CdCaixa = CdCaixa
                            .CdContaAReceber = CdContaAReceber
                            .CdBancoRec = CdBanco
                            .CdAgenciaRec = CdAgencia
                            .CdContaRec = CdConta
                            .TpDocDebito = Comum.Enumerador.TipoDocumentoDebito.RecebimentoDeConta
                            .CdFuncionario = Contexto.CdFuncionario
                            ' Both dates are today with the time part removed by .Date.
                            .DtRecebimento = Date.Now.Date
                            .DtLancamento = Date.Now.Date
                            .DtLancamento = Date.Now.Date
                            .QtParcelas = 1
                            ' Interest and fine are recorded together as VlJurosRec, and the
                            ' amortization repeats the VlPagamentos formula; with the numbers
                            ' above, VlJurosRec is 7, VlRecebimento 105 and VlAmortizacao 100.
                            .VlJurosRec = Math.Round(VlJuros + VlMulta, 3)
                            .VlTarifa = Math.Round(VlTarifaCobrada, 3)
                            .VlRecebimento = Math.Round(VlPago, 3)
                            .VlAmortizacao = Math.Round((VlPago + VlTarifaCobrada) - (VlJuros + VlMulta), 3)
                            ._incluir()
                        Else
                            ' The existing receipt is reloaded first, so only the four amounts set
                            ' below change, and its type, cashier and dates are kept.
                            ._consultar()
                            .VlJurosRec = Math.Round(VlJuros + VlMulta, 3)
                            .VlTarifa = Math.Round(VlTarifaCobrada, 3)
                            .VlRecebimento = Math.Round(VlPago, 3)
                            .VlAmortizacao = Math.Round((VlPago + VlTarifaCobrada) - (VlJuros + VlMulta), 3)
                            ._alterar()
                        End If
                    End With
                Else
                    Return ListaValidador
                End If
                ' Reached only when validation produced no messages and every write succeeded;
                ' this is the single point where the settlement commits.
                tx.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        ' On success this is the empty list returned by the validation.
        Return ListaValidador
    End Function

    ''' <summary>
    ''' Sets the slip's andamento from a return-file occurrence code: 9 gives 2, and any other code
    ''' gives 3. It runs without a permission check and without a TransactionScope, directly on this
    ''' instance's connection.
    ''' </summary>
    Public Sub AtualizaAndamentoBoleto(ByVal CdPessoaUsuaria As Integer, ByVal CdContaAReceber As Integer, ByVal CdOcorrencia As Integer)
        Try
            BDados.AbrirConexao()

            Dim BoletoBO As New BoletoBO(BDados())
            With BoletoBO
                .CdPessoaUsuaria = CdPessoaUsuaria
                .CdContaAReceber = CdContaAReceber
                ' Loads the slip by tenant and receivable codes before changing it; a slip that
                ' does not exist is not detected here.
                ._consultar()
                If CdOcorrencia = 9 Then
                    .NoAndamentoBoleto = 2
                Else
                    .NoAndamentoBoleto = 3

                End If
                ._alterar()
            End With
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    'Valida se o valor do recebimento por boleto é menor ou maior que a soma dos outros 
    Private Function ValidarRecebimentoBoleto(ByVal CdContaAReceber As Integer, ByVal VlTitulo As Decimal, ByVal VlPago As Decimal, ByVal VlTarifaCobrada As Decimal, ByVal VlDebito As Decimal, ByVal VlJuros As Decimal, ByVal VlMulta As Decimal) As List(Of Comum.ValidadorVO)
        Dim ListaValidador As New List(Of Comum.ValidadorVO)
        Dim ObjValidador As Comum.ValidadorVO

        ' The receipt type comes from Contexto.ParametroBoletoBO; without it
        ' BaixarContaAReceberIncluirRecebimento would have no CdTipoRecebimento for a new receipt,
        ' so its absence is reported as a message.
        If (Contexto.ParametroBoletoBO Is Nothing OrElse (Contexto.ParametroBoletoBO.CdTipoRecebimentoBaixaBoleto = 0)) Then
            ObjValidador = New Comum.ValidadorVO
            ObjValidador.IcExisteMensagem = True
            ObjValidador.DsMensagem = "Não foi configurado o tipo recebimento na tabela Parametro Boleto"
            ListaValidador.Add(ObjValidador)
        End If

        ' Both sides are rounded to 3 decimals before comparing, so differences beyond the third
        ' decimal do not trigger the message.
        If Math.Round((VlTitulo - VlTarifaCobrada) + (VlJuros + VlMulta), 3) <> Math.Round(VlPago, 3) Then
            ObjValidador = New Comum.ValidadorVO
            ObjValidador.IcExisteMensagem = True
            ObjValidador.DsMensagem = "O pagamento do boleto : " & CdContaAReceber.ToString & " não pode ser diferente do valor do mesmo"
            ListaValidador.Add(ObjValidador)
        End If

        If Math.Round(((VlDebito + VlJuros) + VlMulta) - VlPago, 3) < 0 Then
            ObjValidador = New Comum.ValidadorVO
            ObjValidador.IcExisteMensagem = True
            ObjValidador.DsMensagem = "O pagamento do boleto : " & CdContaAReceber.ToString & " não pode ser maior que o valor do mesmo"
            ListaValidador.Add(ObjValidador)
        End If

        ' An empty list means all checks passed; the caller treats Count = 0 as the signal to
        ' record the receipt.
        Return ListaValidador
    End Function
End Class
