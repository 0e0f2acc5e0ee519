' Loads, saves, adds, changes and deletes entry notes (NotaEntradaBO), checks the user's
' permissions and sends notes to SEFAZ. The public operations share one pattern: open the shared
' BDados connection, ask _acessoPermitido whether the current user holds the matching flag, bind
' each NotaEntradaBO to BDados with DefinirBDados, then hand the work to the object's own _salvar,
' _incluir, _alterar or _excluir. The batch save and delete close the connection after the
' permission check and reopen it inside a new TransactionScope, so each batch commits or rolls
' back as one unit. _obter turns one reader row into a business object, and EnviarParaSefaz
' submits notes one at a time while raising a progress event.
Imports System.Collections.Generic
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports Newtonsoft.Json

Partial Public Class NotaEntradaBP


#Region "Métodos Protegidos"
    ''' <summary>
    ''' Looks up one entry note by its four key parts and returns a fully populated NotaEntradaBO,
    ''' or Nothing when the query yields no row. It opens no connection of its own, so it runs on
    ''' whatever state Me.BDados is in when called. The ByRef keys are only read here, never
    ''' reassigned.
    ''' </summary>
    Friend Function _obter(ByRef CdFornecedor As Int32, ByRef CdPessoaUsuaria As Int32, _
                           ByRef CdTipoNF As Byte, ByRef NoNota As Int32) As NotaEntradaBO
        ' The guard rejects the call only when all four keys are zero. If even one key is
        ' non-zero, for example CdFornecedor = 0 and NoNota = 123, the lookup proceeds. VB's And
        ' evaluates every comparison, which is harmless here because none has side effects.
        If CdFornecedor = 0 And CdPessoaUsuaria = 0 And CdTipoNF = 0 And _
            NoNota = 0 Then
            Throw New System.Exception("Erro na consulta da NotaEntrada, não foi informado o código para pesquisa")
        End If
        ' The data-access object comes from FabricaDeDados, so the concrete INotaEntradaDAL in use
        ' is decided there and not in this class.
        Dim NotaEntradaDAL As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
        ' DR is declared outside the Try so that the Finally block can still see it and close it
        ' when the query or the mapping throws.
        Dim DR As DbDataReader = Nothing
        Dim retorno As NotaEntradaBO = Nothing
        Try
            ' The permission check runs before any query, so a user without the "Consultar" flag
            ' never reaches the database read.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar nota de entrada")
            End If

            DR = NotaEntradaDAL._obter(Me.BDados, CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoNota)

            ' Only the first row is read. Any further rows for the same key are ignored, and when
            ' there is no row at all retorno stays Nothing.
            If DR.Read Then
                ' The new object is built with the same BDados, so any later calls made on it use
                ' this BP's connection.
                Dim NotaEntrada As New NotaEntradaBO(Me.BDados)
                With NotaEntrada
                    ' Every column follows the same rule: copy the value when it is not DBNull,
                    ' otherwise store a neutral default (String.Empty for text, 0 for codes,
                    ' numbers and flags). The copy relies on VB's implicit conversion from the
                    ' Object returned by DR.Item to each property's type, so a column whose type
                    ' cannot convert throws here.
                    If DR.Item("Cd_Cfop") IsNot DBNull.Value Then
                        .CdCfop = DR.Item("Cd_Cfop")
                    Else
                        .CdCfop = String.Empty
                    End If
                    If DR.Item("Cd_ForFrete") IsNot DBNull.Value Then
                        .CdForFrete = DR.Item("Cd_ForFrete")
                    Else
                        .CdForFrete = 0
                    End If
                    If DR.Item("Cd_Fornecedor") IsNot DBNull.Value Then
                        .CdFornecedor = DR.Item("Cd_Fornecedor")
                    Else
                        .CdFornecedor = 0
                    End If
                    If DR.Item("Cd_Operacao") IsNot DBNull.Value Then
                        .CdOperacao = DR.Item("Cd_Operacao")
                    Else
                        .CdOperacao = 0
                    End If
                    If DR.Item("Ds_Operacao") IsNot DBNull.Value Then
                        .DsOperacao = DR.Item("Ds_Operacao")
                    Else
                        .DsOperacao = String.Empty
                    End If
                    If DR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DR.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DR.Item("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = DR.Item("Cd_TipoNF")
                    Else
                        .CdTipoNF = 0
                    End If
                    If DR.Item("Cd_Veiculo1") IsNot DBNull.Value Then
                        .CdVeiculo1 = DR.Item("Cd_Veiculo1")
                    Else
                        .CdVeiculo1 = String.Empty
                    End If
                    If DR.Item("Cd_Veiculo2") IsNot DBNull.Value Then
                        .CdVeiculo2 = DR.Item("Cd_Veiculo2")
                    Else
                        .CdVeiculo2 = String.Empty
                    End If
                    If DR.Item("Ds_ChaveNfe") IsNot DBNull.Value Then
                        .DsChaveNfe = DR.Item("Ds_ChaveNfe")
                    Else
                        .DsChaveNfe = String.Empty
                    End If
                    If DR.Item("Ds_Serie") IsNot DBNull.Value Then
                        .DsSerie = DR.Item("Ds_Serie")
                    Else
                        .DsSerie = String.Empty
                    End If
                    ' For the three date columns a database null becomes Nothing, which means the
                    ' property type's default value rather than an empty string or zero.
                    If DR.Item("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = DR.Item("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If DR.Item("Dt_Entrega") IsNot DBNull.Value Then
                        .DtEntrega = DR.Item("Dt_Entrega")
                    Else
                        .DtEntrega = Nothing
                    End If
                    If DR.Item("Dt_Saida") IsNot DBNull.Value Then
                        .DtSaida = DR.Item("Dt_Saida")
                    Else
                        .DtSaida = Nothing
                    End If
                    ' Indicator columns such as Ic_Concluido, Ic_NotaAvulsa and Ic_Sincronizado
                    ' fall back to 0 when null, so callers cannot tell an explicit 0 from a
                    ' missing value.
                    If DR.Item("Ic_Concluido") IsNot DBNull.Value Then
                        .IcConcluido = DR.Item("Ic_Concluido")
                    Else
                        .IcConcluido = 0
                    End If
                    If DR.Item("Ic_NotaAvulsa") IsNot DBNull.Value Then
                        .IcNotaAvulsa = DR.Item("Ic_NotaAvulsa")
                    Else
                        .IcNotaAvulsa = 0
                    End If
                    If DR.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DR.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = 0
                    End If
                    If DR.Item("No_ConhFrete") IsNot DBNull.Value Then
                        .NoConhFrete = DR.Item("No_ConhFrete")
                    Else
                        .NoConhFrete = String.Empty
                    End If
                    If DR.Item("No_Despesa") IsNot DBNull.Value Then
                        .NoDespesa = DR.Item("No_Despesa")
                    Else
                        .NoDespesa = 0
                    End If
                    If DR.Item("No_Entrada") IsNot DBNull.Value Then
                        .NoEntrada = DR.Item("No_Entrada")
                    Else
                        .NoEntrada = 0
                    End If
                    If DR.Item("No_Nota") IsNot DBNull.Value Then
                        .NoNota = DR.Item("No_Nota")
                    Else
                        .NoNota = 0
                    End If
                    If DR.Item("No_TipoEntrada") IsNot DBNull.Value Then
                        .NoTipoEntrada = DR.Item("No_TipoEntrada")
                    Else
                        .NoTipoEntrada = 0
                    End If
                    If DR.Item("No_TipoFrete") IsNot DBNull.Value Then
                        .NoTipoFrete = DR.Item("No_TipoFrete")
                    Else
                        .NoTipoFrete = 0
                    End If
                    ' All monetary and tax-base columns from here on (freight, ICMS, PIS, COFINS,
                    ' IPI, FCP and others) default to 0 when null. Totals computed from these
                    ' properties therefore treat missing amounts as zero.
                    If DR.Item("Vl_AcrescimoGeral") IsNot DBNull.Value Then
                        .VlAcrescimoGeral = DR.Item("Vl_AcrescimoGeral")
                    Else
                        .VlAcrescimoGeral = 0
                    End If
                    If DR.Item("Vl_BasCalIcms") IsNot DBNull.Value Then
                        .VlBasCalIcms = DR.Item("Vl_BasCalIcms")
                    Else
                        .VlBasCalIcms = 0
                    End If
                    If DR.Item("Vl_BasCalIcmsST") IsNot DBNull.Value Then
                        .VlBasCalIcmsST = DR.Item("Vl_BasCalIcmsST")
                    Else
                        .VlBasCalIcmsST = 0
                    End If
                    If DR.Item("Vl_BCCofins") IsNot DBNull.Value Then
                        .VlBCCofins = DR.Item("Vl_BCCofins")
                    Else
                        .VlBCCofins = 0
                    End If
                    If DR.Item("Vl_BCPis") IsNot DBNull.Value Then
                        .VlBCPis = DR.Item("Vl_BCPis")
                    Else
                        .VlBCPis = 0
                    End If
                    If DR.Item("Vl_DescontoGeral") IsNot DBNull.Value Then
                        .VlDescontoGeral = DR.Item("Vl_DescontoGeral")
                    Else
                        .VlDescontoGeral = 0
                    End If
                    If DR.Item("Vl_Frete") IsNot DBNull.Value Then
                        .VlFrete = DR.Item("Vl_Frete")
                    Else
                        .VlFrete = 0
                    End If
                    If DR.Item("Vl_FreteCTRC") IsNot DBNull.Value Then
                        .VlFreteCTRC = DR.Item("Vl_FreteCTRC")
                    Else
                        .VlFreteCTRC = 0
                    End If
                    If DR.Item("Vl_Icms") IsNot DBNull.Value Then
                        .VlIcms = DR.Item("Vl_Icms")
                    Else
                        .VlIcms = 0
                    End If
                    If DR.Item("Vl_IcmsST") IsNot DBNull.Value Then
                        .VlIcmsST = DR.Item("Vl_IcmsST")
                    Else
                        .VlIcmsST = 0
                    End If
                    If DR.Item("Vl_IPI") IsNot DBNull.Value Then
                        .VlIPI = DR.Item("Vl_IPI")
                    Else
                        .VlIPI = 0
                    End If
                    If DR.Item("Vl_OutrasDespesas") IsNot DBNull.Value Then
                        .VlOutrasDespesas = DR.Item("Vl_OutrasDespesas")
                    Else
                        .VlOutrasDespesas = 0
                    End If
                    If DR.Item("Vl_Seguro") IsNot DBNull.Value Then
                        .VlSeguro = DR.Item("Vl_Seguro")
                    Else
                        .VlSeguro = 0
                    End If
                    If DR.Item("Vl_Total") IsNot DBNull.Value Then
                        .VlTotal = DR.Item("Vl_Total")
                    Else
                        .VlTotal = 0
                    End If
                    If DR.Item("Vl_TotProd") IsNot DBNull.Value Then
                        .VlTotProd = DR.Item("Vl_TotProd")
                    Else
                        .VlTotProd = 0
                    End If
                    If DR.Item("Nm_Fornecedor") IsNot DBNull.Value Then
                        .NmFornecedor = DR.Item("Nm_Fornecedor")
                    Else
                        .NmFornecedor = String.Empty
                    End If
                    If DR.Item("Ds_ChaveNfeOrigem") IsNot DBNull.Value Then
                        .DsChaveNfeOrigem = DR.Item("Ds_ChaveNfeOrigem")
                    Else
                        .DsChaveNfeOrigem = String.Empty
                    End If
                    If DR.Item("Ds_MotivoRejeicao") IsNot DBNull.Value Then
                        .DsMotivoRejeicao = DR.Item("Ds_MotivoRejeicao")
                    Else
                        .DsMotivoRejeicao = String.Empty
                    End If
                    If DR.Item("Ds_ProtocoloCancelamento") IsNot DBNull.Value Then
                        .DsProtocoloCancelamento = DR.Item("Ds_ProtocoloCancelamento")
                    Else
                        .DsProtocoloCancelamento = String.Empty
                    End If
                    If DR.Item("Ds_ProtocoloNfe") IsNot DBNull.Value Then
                        .DsProtocoloNfe = DR.Item("Ds_ProtocoloNfe")
                    Else
                        .DsProtocoloNfe = String.Empty
                    End If
                    ' Unlike the other indicators, Ic_Cancelada and No_StatusNFe fall back to
                    ' Nothing and not to 0, leaving the property's type default.
                    If DR.Item("Ic_Cancelada") IsNot DBNull.Value Then
                        .IcCancelada = DR.Item("Ic_Cancelada")
                    Else
                        .IcCancelada = Nothing
                    End If
                    If DR.Item("Nm_Observacao") IsNot DBNull.Value Then
                        .NmObservacao = DR.Item("Nm_Observacao")
                    Else
                        .NmObservacao = String.Empty
                    End If
                    If DR.Item("No_StatusNFe") IsNot DBNull.Value Then
                        .NoStatusNFe = DR.Item("No_StatusNFe")
                    Else
                        .NoStatusNFe = Nothing
                    End If
                    If DR.Item("Vl_FCP") IsNot DBNull.Value Then
                        .VlFCP = DR.Item("Vl_FCP")
                    Else
                        .VlFCP = 0
                    End If
                    If DR.Item("Vl_FCPST") IsNot DBNull.Value Then
                        .VlFCPST = DR.Item("Vl_FCPST")
                    Else
                        .VlFCPST = 0
                    End If
                    If DR.Item("Vl_FCPSTRet") IsNot DBNull.Value Then
                        .VlFCPSTRet = DR.Item("Vl_FCPSTRet")
                    Else
                        .VlFCPSTRet = 0
                    End If
                    If DR.Item("Nm_Transportador") IsNot DBNull.Value Then
                        .NmTransportador = DR.Item("Nm_Transportador")
                    Else
                        .NmTransportador = String.Empty
                    End If
                    If DR.Item("Ds_MesAnoReferencia") IsNot DBNull.Value Then
                        .DsMesAnoReferencia = DR.Item("Ds_MesAnoReferencia")
                    Else
                        .DsMesAnoReferencia = String.Empty
                    End If
                    ' No_CheckSum is the last column mapped. A column name the reader does not
                    ' return makes DR.Item throw, and that exception propagates to the caller.
                    If DR.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                retorno = NotaEntrada
            End If

        Catch ex As System.Exception
            Throw ex
        Finally
            ' The reader is closed whether mapping succeeded or threw. The null check covers
            ' failures that happen before DR is assigned, such as the key guard or the permission
            ' check.
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try
        Return retorno

    End Function


#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Saves a batch of notes in one new transaction, skipping any item whose FoiAtualizado is
    ''' false. If any _salvar throws, Complete is never reached and disposing the scope rolls back
    ''' every item already saved in this batch.
    ''' </summary>
    Public Sub Salvar(ByRef NotaEntradaBO As List(Of NotaEntradaBO))
        Try
            ' The connection is opened only so that _acessoPermitido can load the user, and it is
            ' closed again before the transaction begins.
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para alterar nota de entrada")
            End If
            Me.BDados.FecharConexao()

            ' RequiresNew starts an independent transaction even when the caller already has an
            ' ambient one, so this batch commits or rolls back on its own.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' The connection is reopened inside the scope so that, with a provider that
                ' enlists automatically, the writes run under the scope's transaction.
                Me.BDados.AbrirConexao()
                For Each itemO In NotaEntradaBO
                    If itemO.FoiAtualizado Then
                        ' Each item is pointed at this BP's BDados before saving, so every item in
                        ' the batch writes through the same connection and transaction.
                        itemO.DefinirBDados(Me.BDados)
                        itemO._salvar()
                    End If
                Next

                scope.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            ' The Finally block runs after the Using block has disposed the scope. It also closes
            ' the connection when the permission check fails before the explicit close above.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object version of the batch save: the same permission step and the same RequiresNew
    ''' transaction around one _salvar. The object is saved without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef NotaEntradaBO As NotaEntradaBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para alterar nota de entrada")
            End If
            Me.BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                With NotaEntradaBO
                    .DefinirBDados(Me.BDados)
                    ._salvar()
                End With

                scope.Complete()
            End Using

        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty NotaEntradaBO bound to BDados, but only to users with the "Alterar" flag.
    ''' The Finally block still runs after the Return, so the connection is already closed when the
    ''' caller gets the object.
    ''' </summary>
    Public Function Novo() As NotaEntradaBO
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar nota de entrada")
            End If
            Return New NotaEntradaBO(Me.BDados)
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Adds one note and returns whatever _incluir returns. No TransactionScope is opened here, so
    ''' the insert runs on the plain connection opened above, and the connection is closed again
    ''' after the value is returned.
    ''' </summary>
    Public Function Incluir(ByRef NotaEntrada As NotaEntradaBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir nota de entrada")
            End If

            With NotaEntrada
                .DefinirBDados(Me.BDados)
                Return ._incluir()
            End With

        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Changes one note through _alterar. It requires the "Alterar" flag and opens no
    ''' TransactionScope, unlike the Salvar overloads.
    ''' </summary>
    Public Sub Alterar(ByRef NotaEntrada As NotaEntradaBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar nota de entrada")
            End If

            With NotaEntrada
                .DefinirBDados(Me.BDados)
                ._alterar()
            End With

        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every note in the list inside one new transaction. There is no FoiAtualizado filter
    ''' here, so each item is passed to _excluir, and a failure on any item rolls back the deletions
    ''' made before it.
    ''' </summary>
    Public Sub Excluir(ByRef NotaEntradaBO As List(Of NotaEntradaBO), _
                       Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir nota de entrada")
            End If
            Me.BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each itemO In NotaEntradaBO
                    With itemO
                        .DefinirBDados(Me.BDados)
                        ._excluir()
                    End With
                Next

                scope.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object delete, using the same permission step and RequiresNew transaction as the
    ''' batch version.
    ''' </summary>
    Public Sub Excluir(ByRef NotaEntradaBO As NotaEntradaBO, _
                       Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir nota de entrada")
            End If
            Me.BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                With NotaEntradaBO
                    .DefinirBDados(Me.BDados)
                    ._excluir()
                End With

                scope.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "EventHandlers"

    ''' <summary>
    ''' Raised once per note by EnviarParaSefaz, after that note has been processed, so a listener
    ''' can track progress through the list.
    ''' </summary>
    Public Event ProcessandoNotaDeEntrada As ProcessandoNotaDeEntradaEventHandler

#End Region

#Region "Instancias BP"

    ''' <summary>
    ''' Each call creates a new KardexBP on the current BDados and user and overwrites _kardexBP.
    ''' Nothing is cached, so two calls return two different instances. The accessors below follow
    ''' the same rule.
    ''' </summary>
    Private Function KardexBP() As KardexBP
        Me._kardexBP = New KardexBP(Me.BDados, Me.usuarioVO)
        Return _kardexBP
    End Function

    Private Function LanContaGerencialBP() As LanContaGerencialBP
        Me._LanContaGerencialBP = New LanContaGerencialBP(Me.BDados, Me.usuarioVO)
        Return _LanContaGerencialBP
    End Function


    Private Function DescargaBP() As DescargaBP
        Me._DescargaBP = New DescargaBP(Me.BDados, Me.usuarioVO)
        Return _DescargaBP
    End Function

    Private Function ContasAPagarBP() As ContaAPagarBP
        Me._ContaAPagarBP = New ContaAPagarBP(Me.BDados, Me.usuarioVO)
        Return _ContaAPagarBP
    End Function

    Private Function ItemNotaEntradaBP() As ItemNotaEntradaBP
        Me._ItemNotaEntradaBP = New ItemNotaEntradaBP(Me.BDados, Me.usuarioVO)
        Return _ItemNotaEntradaBP
    End Function

    ''' <summary>
    ''' Unlike the other accessors, this one stores nothing in a field and simply returns a fresh
    ''' FechamentoDiarioBP.
    ''' </summary>
    Private Function _fechamentoDiarioBP() As FechamentoDiarioBP
        Return New FechamentoDiarioBP(Me.BDados, _
                                   Me.usuarioVO)
    End Function

#End Region

#Region "Acesso Permitido"

    ''' <summary>
    ''' Maps an operation name to one of the user's permission flags and grants access only when
    ''' that flag equals 1. For example, "Alterar" with FlMNotaEntradaA = 1 returns True, while a
    ''' value of 0 returns False and the caller then throws its own message.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False
        ' The user is fetched again on every check through Contexto._obterUsuario, using the
        ' current BDados, so this needs a usable connection at the moment it is called.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                acessoPermitido = (UsuarioBO.FlMNotaEntradaC = 1)
            Case "Incluir"
                acessoPermitido = (UsuarioBO.FlMNotaEntradaI = 1)
            Case "Alterar"
                acessoPermitido = (UsuarioBO.FlMNotaEntradaA = 1)
            Case "Excluir"
                acessoPermitido = (UsuarioBO.FlMNotaEntradaE = 1)
            ' "Impremir" is always allowed, whatever the user's flags, and must be spelled exactly
            ' like this by callers.
            Case "Impremir"
                acessoPermitido = True
            ' An unknown operation name does not return False. It throws, so a misspelled name
            ' shows up as an error rather than as a silent denial.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return (acessoPermitido)
    End Function

#End Region

#Region "SEFAZ"
    ''' <summary>
    ''' Submits each note in the list to SEFAZ and returns False if at least one submission returned
    ''' False, otherwise True. For example, results True, False, True give False. An empty list
    ''' gives True. The loop keeps going after a failed submission but stops at the first exception.
    ''' </summary>
    Public Function EnviarParaSefaz(ByVal NoNota As ArrayList) As Boolean
        ' A single NotaEntradaBO is reused for every note, which is why Limpar is called at the
        ' start of each pass so nothing carries over from the previous note.
        Dim NotaEntradaBO As New NotaEntradaBO(BDados)
        Dim Status As Boolean = True
        Dim StatusInterno As Boolean = True
        Try
            BDados.AbrirConexao()

            ' Each element is cast to NotaFiscalVO. An element of any other type throws
            ' InvalidCastException and ends the loop.
            For Each iten As Object In NoNota
                With NotaEntradaBO
                    .Limpar()
                    ' The lookup key for each note is the context's CdPessoaUsuaria plus the
                    ' element's CdTipoNF and NoNota. _consultar loads the note before
                    ' _enviarParaSefaz is called on it.
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .CdTipoNF = CType(iten, NotaFiscalVO).CdTipoNF
                    .NoNota = CType(iten, NotaFiscalVO).NoNota
                    ._consultar()
                    StatusInterno = ._enviarParaSefaz()
                    ' Status only ever moves from True to False, so a later successful note cannot
                    ' hide an earlier failure.
                    If Not StatusInterno Then Status = StatusInterno
                End With
                ' The one-second pause per note means a list of n notes takes at least n seconds.
                ' The progress event is raised after the pause.
                System.Threading.Thread.Sleep(1000)
                RaiseEvent ProcessandoNotaDeEntrada()
            Next

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return Status
    End Function
#End Region
End Class
