' Loads, saves, creates, updates and deletes receipt records held as RecebimentoFiscalBO objects,
' using one shared BancoDeDados and the calling user. The read methods get a data reader from the
' DAL that FabricaDeDados builds and copy each column into a new RecebimentoFiscalBO, putting a
' fixed default in place of each database null. The write methods pass BDados to the business
' object and call that object's own _salvar, _incluir, _alterar or _excluir. Salvar and Excluir do
' this inside a new TransactionScope. Each public method opens and closes the connection itself.
' The Friend methods _consultar and _obter expect the caller to manage the connection. Every
' method runs _acessoPermitido after the connection is open, because that check loads the user
' through BDados.
Option Strict On
Imports System.Transactions
Imports BriviLio.Valor.Comum

''' <summary>
''' Holds no record state of its own. Every method works only through the shared connection object
''' and the user given at construction.
''' </summary>
Public Class RecebimentoFiscalBP

    ''' <summary>
    ''' Assigned once in a constructor and then handed to every RecebimentoFiscalBO this class
    ''' creates or saves. All those objects therefore share this connection object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario on every permission check, together with BDados.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    Public Event AndamentoRecebimentoFiscal(ByVal DsAndamento As String)

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module and user, or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RecebimentoFiscalBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module gets a BancoDeDados built for that same module. The ByRef arguments are
    ''' only read and are never reassigned here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")
            Case Enumerador.ModuloSistema.Empresarial
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Empresarial, "")
            Case Enumerador.ModuloSistema.Banco
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Banco, "")
            Case Enumerador.ModuloSistema.Administrativo
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Administrativo, "")
            Case Enumerador.ModuloSistema.BoletoBancario
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BoletoBancario, "")
            Case Enumerador.ModuloSistema.SincronizadorValor
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SincronizadorValor, "")
            Case Enumerador.ModuloSistema.Tempo
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Tempo, "")
            Case Enumerador.ModuloSistema.OFX
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.OFX, "")
            Case Enumerador.ModuloSistema.Contabilidade
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Contabilidade, "")
            Case Enumerador.ModuloSistema.WebService
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.WebService, "")
        End Select

        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados that the caller already holds, instead of creating a new one. Code in
    ''' the same assembly can then combine this class with the Friend methods _consultar and _obter
    ''' on one connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As  UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Returns the same instance stored in _BDados, not a copy. The methods below use this
    ''' property, so they all act on the connection chosen at construction.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            BDados = _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            usuarioVO = _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Passes both arguments unchanged to the DAL's _consultar and turns every returned row into
    ''' one RecebimentoFiscalBO. When the reader has no rows, the result is an empty list, not
    ''' Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,Optional ByVal NoRecebimentoFiscal As Integer = 0) As List(Of RecebimentoFiscalBO)
       Dim RecebimentoFiscalDAL As IRecebimentoFiscalDAL = FabricaDeDados.FabricarRecebimentoFiscalDAL()
       Dim dr As Common.DbDataReader = Nothing
       Dim LRecebimentoFiscalBO As New List(Of RecebimentoFiscalBO)

       Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()

            ' _acessoPermitido returns True for "Consultar", so this branch only matters if that
            ' check changes. An unknown name would throw inside the check instead.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader must stay open while the loop runs. It is closed only in the Finally
            ' block below.
            dr = RecebimentoFiscalDAL._consultar(BDados, CdPessoaUsuaria,NoRecebimentoFiscal)
            While dr.Read()
                ' Each object receives BDados at creation, so a later save or delete on it can use
                ' the same connection object.
                Dim RecebimentoFiscal As New RecebimentoFiscalBO(BDados)
                With RecebimentoFiscal

                    ' Every column follows one null rule: integers become 0, text becomes
                    ' String.Empty, dates become Nothing, the flag becomes False and decimals
                    ' become 0D. For example, a row with a null Cd_AgenciaRec and a Cd_BancoRec of
                    ' 341 gives CdAgenciaRec = 0 and CdBancoRec = 341.
                    If IsDBNull(dr("Cd_AgenciaRec")) = False Then
                        .CdAgenciaRec = CInt(dr("Cd_AgenciaRec"))
                    Else
                        .CdAgenciaRec = 0
                    End If

                    If IsDBNull(dr("Cd_BancoRec")) = False Then
                        .CdBancoRec = CInt(dr("Cd_BancoRec"))
                    Else
                        .CdBancoRec = 0
                    End If

                    If IsDBNull(dr("Cd_CgcCpf0")) = False Then
                        .CdCgcCpf0 = CStr(dr("Cd_CgcCpf0"))
                    Else
                        .CdCgcCpf0 = String.Empty
                    End If

                    If IsDBNull(dr("Cd_CgcCpf1")) = False Then
                        .CdCgcCpf1 = CStr(dr("Cd_CgcCpf1"))
                    Else
                        .CdCgcCpf1 = String.Empty
                    End If

                    If IsDBNull(dr("Cd_Cmc7Rec")) = False Then
                        .CdCmc7Rec = CStr(dr("Cd_Cmc7Rec"))
                    Else
                        .CdCmc7Rec = String.Empty
                    End If

                    If IsDBNull(dr("Cd_ContaRec")) = False Then
                        .CdContaRec = CStr(dr("Cd_ContaRec"))
                    Else
                        .CdContaRec = String.Empty
                    End If

                    If IsDBNull(dr("Cd_PessoaUsuaria")) = False Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    ' CByte raises an OverflowException for a stored value outside 0 to 255. That
                    ' exception leaves the loop, and the Finally block still closes the connection
                    ' and the reader.
                    If IsDBNull(dr("Cd_Tipo0")) = False Then
                        .CdTipo0 = CByte(dr("Cd_Tipo0"))
                    Else
                        .CdTipo0 = 0
                    End If

                    If IsDBNull(dr("Cd_Tipo1")) = False Then
                        .CdTipo1 = CByte(dr("Cd_Tipo1"))
                    Else
                        .CdTipo1 = 0
                    End If

                    If IsDBNull(dr("Cd_TipoRecebimento")) = False Then
                        .CdTipoRecebimento = CByte(dr("Cd_TipoRecebimento"))
                    Else
                        .CdTipoRecebimento = 0
                    End If

                    If IsDBNull(dr("Dt_Lancamento")) = False Then
                        .DtLancamento = CDate(dr("Dt_Lancamento"))
                    Else
                        ' Assigning Nothing to a Date gives Date.MinValue, so callers test for a
                        ' missing date by comparing with that value, not with Nothing.
                        .DtLancamento = Nothing
                    End If

                    If IsDBNull(dr("Dt_Recebimento")) = False Then
                        .DtRecebimento = CDate(dr("Dt_Recebimento"))
                    Else
                        .DtRecebimento = Nothing
                    End If

                    If IsDBNull(dr("Ic_Sincronizado")) = False Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If IsDBNull(dr("Nm_IdDocumentoRec")) = False Then
                        .NmIdDocumentoRec = CStr(dr("Nm_IdDocumentoRec"))
                    Else
                        .NmIdDocumentoRec = String.Empty
                    End If

                    If IsDBNull(dr("No_Atualizacao")) = False Then
                        .NoAtualizacao = CInt(dr("No_Atualizacao"))
                    Else
                        .NoAtualizacao = 0
                    End If
                    ' This is the only integer column that defaults to -1 instead of 0. A null
                    ' here can therefore be told apart from a stored value of 0.
                    If IsDBNull(dr("No_BDFezAtualizacao")) = False Then
                      .NoBDFezAtualizacao = CInt(dr("No_BDFezAtualizacao"))
                    Else
                        .NoBDFezAtualizacao = -1
                    End If

                    If IsDBNull(dr("No_RecebimentoFiscal")) = False Then
                        .NoRecebimentoFiscal = CInt(dr("No_RecebimentoFiscal"))
                    Else
                        .NoRecebimentoFiscal = 0
                    End If

                    If IsDBNull(dr("Tp_Operacao")) = False Then
                        .TpOperacao = CByte(dr("Tp_Operacao"))
                    Else
                        .TpOperacao = 0
                    End If

                    If IsDBNull(dr("Tx_MoraRec")) = False Then
                        .TxMoraRec = CDec(dr("Tx_MoraRec"))
                    Else
                        .TxMoraRec = 0D
                    End If

                    If IsDBNull(dr("Vl_Amortizacao")) = False Then
                        .VlAmortizacao = CDec(dr("Vl_Amortizacao"))
                    Else
                        .VlAmortizacao = 0D
                    End If

                    If IsDBNull(dr("Vl_JurosRec")) = False Then
                        .VlJurosRec = CDec(dr("Vl_JurosRec"))
                    Else
                        .VlJurosRec = 0D
                    End If

                    If IsDBNull(dr("Vl_Recebimento")) = False Then
                        .VlRecebimento = CDec(dr("Vl_Recebimento"))
                    Else
                        .VlRecebimento = 0D
                    End If

                    ' The checksum is copied as stored. Nothing in this class computes or checks
                    ' it.
                    If IsDBNull(dr("No_CheckSum")) = False Then
                       .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                       .NoCheckSum = 0
                    End If


                End With
                LRecebimentoFiscalBO.Add(RecebimentoFiscal)
            End While
        Catch amsex As Exception
            Throw amsex
        Finally
            ' Runs on both success and failure. The connection is closed first and the reader
            ' second.
            BDados.FecharConexao()
            ' dr is still Nothing if the method fails before the DAL returns, for example when the
            ' permission check throws. That is why it is tested before being closed.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
        ' The list is returned after the connection is closed. Each object holds only copied
        ' values plus its reference to BDados.
        Return LRecebimentoFiscalBO
    End Function

    ''' <summary>
    ''' At least one key must be non-zero. For example, (0, 15) goes through to the DAL, but (0, 0)
    ''' throws System.Exception before any connection is opened. Because the validation comes before
    ''' the Try block, the Finally block does not run in that case.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer,ByRef NoRecebimentoFiscal As Integer) As RecebimentoFiscalBO

        If ((CdPessoaUsuaria = 0) And (NoRecebimentoFiscal = 0)) Then
            Throw New System.Exception("Erro na consulta da RecebimentoFiscal, não foi informado o código para pesquisa")
        End If
        Dim RecebimentoFiscalDAL As IRecebimentoFiscalDAL = FabricaDeDados.FabricarRecebimentoFiscalDAL()
        Dim dr As Common.DbDataReader
        Dim RecebimentoFiscal As RecebimentoFiscalBO = Nothing
        Try
            ' Opened before the permission check for the same reason as in Consultar: the user
            ' lookup needs BDados.
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Both keys are passed to the DAL unchanged. The ByRef parameters are not reassigned
            ' anywhere in this method.
            dr = RecebimentoFiscalDAL._obter(BDados, CdPessoaUsuaria,NoRecebimentoFiscal)
            ' Only the first row is read. If the reader has no rows, the method returns Nothing
            ' rather than an empty object, so callers must test for Nothing.
            If dr.Read() Then
                RecebimentoFiscal = New RecebimentoFiscalBO(BDados)
                With RecebimentoFiscal
                    ' Uses the same column-to-property mapping and null defaults as Consultar. A
                    ' change to either method must be mirrored in _consultar and _obter as well.
                    If IsDBNull(dr("Cd_AgenciaRec")) = False Then
                        .CdAgenciaRec = CInt(dr("Cd_AgenciaRec"))
                    Else
                        .CdAgenciaRec = 0
                    End If
                    If IsDBNull(dr("Cd_BancoRec")) = False Then
                        .CdBancoRec = CInt(dr("Cd_BancoRec"))
                    Else
                        .CdBancoRec = 0
                    End If
                    If IsDBNull(dr("Cd_CgcCpf0")) = False Then
                        .CdCgcCpf0 =  CStr(dr("Cd_CgcCpf0"))
                    Else
                        .CdCgcCpf0 =  String.Empty
                    End If
                    If IsDBNull(dr("Cd_CgcCpf1")) = False Then
                        .CdCgcCpf1 =  CStr(dr("Cd_CgcCpf1"))
                    Else
                        .CdCgcCpf1 =  String.Empty
                    End If
                    If IsDBNull(dr("Cd_Cmc7Rec")) = False Then
                        .CdCmc7Rec = CStr(dr("Cd_Cmc7Rec"))
                    Else
                        .CdCmc7Rec = String.Empty
                    End If
                    If IsDBNull(dr("Cd_ContaRec")) = False Then
                        .CdContaRec =  CStr(dr("Cd_ContaRec"))
                    Else
                        .CdContaRec =  String.Empty
                    End If
                    If IsDBNull(dr("Cd_PessoaUsuaria")) = False Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If IsDBNull(dr("Cd_Tipo0")) = False Then
                       .CdTipo0 = CByte(dr("Cd_Tipo0"))
                    Else
                       .CdTipo0 = 0
                    End If
                    If IsDBNull(dr("Cd_Tipo1")) = False Then
                        .CdTipo1 = CByte(dr("Cd_Tipo1"))
                    Else
                        .CdTipo1 = 0
                    End If
                    If IsDBNull(dr("Cd_TipoRecebimento")) = False Then
                        .CdTipoRecebimento = CByte(dr("Cd_TipoRecebimento"))
                    Else
                        .CdTipoRecebimento = 0
                    End If
                    If IsDBNull(dr("Dt_Lancamento")) = False Then
                        .DtLancamento =  CDate(dr("Dt_Lancamento"))
                    Else
                        .DtLancamento = Nothing
                    End If
                    If IsDBNull(dr("Dt_Recebimento")) = False Then
                        .DtRecebimento = CDate(dr("Dt_Recebimento"))
                    Else
                        .DtRecebimento = Nothing
                    End If
                    If IsDBNull(dr("Ic_Sincronizado")) = False Then
                        .IcSincronizado =  CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If IsDBNull(dr("Nm_IdDocumentoRec")) = False Then
                        .NmIdDocumentoRec = CStr(dr("Nm_IdDocumentoRec"))
                    Else
                        .NmIdDocumentoRec = String.Empty
                    End If
                    If IsDBNull(dr("No_Atualizacao")) = False Then
                        .NoAtualizacao = CInt(dr("No_Atualizacao"))
                    Else
                        .NoAtualizacao = 0
                    End If
                    ' Defaults to -1 on null, as in the other readers, while the other integers
                    ' default to 0.
                    If IsDBNull(dr("No_BDFezAtualizacao")) = False Then
                        .NoBDFezAtualizacao = CInt(dr("No_BDFezAtualizacao"))
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If IsDBNull(dr("No_RecebimentoFiscal")) = False Then
                        .NoRecebimentoFiscal = CInt(dr("No_RecebimentoFiscal"))
                    Else
                        .NoRecebimentoFiscal = 0
                    End If
                    If IsDBNull(dr("Tp_Operacao")) = False Then
                        .TpOperacao = CByte(dr("Tp_Operacao"))
                    Else
                        .TpOperacao = 0
                    End If
                    If IsDBNull(dr("Tx_MoraRec")) = False Then
                        .TxMoraRec = CDec(dr("Tx_MoraRec"))
                    Else
                        .TxMoraRec = 0D
                    End If
                    If IsDBNull(dr("Vl_Amortizacao")) = False Then
                        .VlAmortizacao = CDec(dr("Vl_Amortizacao"))
                    Else
                        .VlAmortizacao = 0D
                    End If
                    If IsDBNull(dr("Vl_JurosRec")) = False Then
                        .VlJurosRec = CDec(dr("Vl_JurosRec"))
                    Else
                        .VlJurosRec = 0D
                    End If
                    If IsDBNull(dr("Vl_Recebimento")) = False Then
                        .VlRecebimento = CDec(dr("Vl_Recebimento"))
                    Else
                        .VlRecebimento = 0D
                    End If

                    If IsDBNull(dr("No_CheckSum")) = False Then
                       .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                       .NoCheckSum = 0
                    End If

                End With
            End If
        Catch amsex As Exception
            Throw amsex
        Finally
            ' The connection and reader are closed whether or not a row was found.
            BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
        ' Returns Nothing when there is no matching row or no row was read.
        Return RecebimentoFiscal
    End Function

    ''' <summary>
    ''' Returns the same list as Consultar but never opens or closes the connection. BDados must
    ''' already be open when this is called, for instance by code that built this class with the
    ''' Friend constructor.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,Optional ByVal NoRecebimentoFiscal As Integer = 0) As List(Of RecebimentoFiscalBO)
        Dim RecebimentoFiscalDAL As IRecebimentoFiscalDAL = FabricaDeDados.FabricarRecebimentoFiscalDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim LRecebimentoFiscalBO As New List(Of RecebimentoFiscalBO)

        Try
            ' The permission check still goes through Contexto with BDados, so it also depends on
            ' the connection the caller opened.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

         ' The DAL receives the same filter arguments that Consultar would pass.
         dr = RecebimentoFiscalDAL._consultar(BDados, CdPessoaUsuaria,NoRecebimentoFiscal)
         While dr.Read()
            Dim RecebimentoFiscal As New RecebimentoFiscalBO(BDados)
            With RecebimentoFiscal

                ' The null defaults match Consultar field for field, including -1 for
                ' No_BDFezAtualizacao.
                If IsDBNull(dr("Cd_AgenciaRec")) = False Then
                    .CdAgenciaRec = CInt(dr("Cd_AgenciaRec"))
                Else
                    .CdAgenciaRec = 0
                End If

                If IsDBNull(dr("Cd_BancoRec")) = False Then
                    .CdBancoRec = CInt(dr("Cd_BancoRec"))
                Else
                    .CdBancoRec = 0
                End If

                If IsDBNull(dr("Cd_CgcCpf0")) = False Then
                    .CdCgcCpf0 = CStr(dr("Cd_CgcCpf0"))
                Else
                    .CdCgcCpf0 = String.Empty
                End If

                If IsDBNull(dr("Cd_CgcCpf1")) = False Then
                    .CdCgcCpf1 = CStr(dr("Cd_CgcCpf1"))
                Else
                    .CdCgcCpf1 = String.Empty
                End If

                If IsDBNull(dr("Cd_Cmc7Rec")) = False Then
                    .CdCmc7Rec = CStr(dr("Cd_Cmc7Rec"))
                Else
                    .CdCmc7Rec = String.Empty
                End If

                If IsDBNull(dr("Cd_ContaRec")) = False Then
                    .CdContaRec = CStr(dr("Cd_ContaRec"))
                Else
                    .CdContaRec = String.Empty
                End If

                If IsDBNull(dr("Cd_PessoaUsuaria")) = False Then
                    .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                Else
                    .CdPessoaUsuaria = 0
                End If

                If IsDBNull(dr("Cd_Tipo0")) = False Then
                    .CdTipo0 = CByte(dr("Cd_Tipo0"))
                Else
                    .CdTipo0 = 0
                End If

                If IsDBNull(dr("Cd_Tipo1")) = False Then
                    .CdTipo1 = CByte(dr("Cd_Tipo1"))
                Else
                    .CdTipo1 = 0
                End If

                If IsDBNull(dr("Cd_TipoRecebimento")) = False Then
                    .CdTipoRecebimento = CByte(dr("Cd_TipoRecebimento"))
                Else
                    .CdTipoRecebimento = 0
                End If

                If IsDBNull(dr("Dt_Lancamento")) = False Then
                    .DtLancamento = CDate(dr("Dt_Lancamento"))
                Else
                    .DtLancamento = Nothing
                End If

                If IsDBNull(dr("Dt_Recebimento")) = False Then
                    .DtRecebimento = CDate(dr("Dt_Recebimento"))
                Else
                    .DtRecebimento = Nothing
                End If

                If IsDBNull(dr("Ic_Sincronizado")) = False Then
                    .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                Else
                    .IcSincronizado = False
                End If

                If IsDBNull(dr("Nm_IdDocumentoRec")) = False Then
                    .NmIdDocumentoRec = CStr(dr("Nm_IdDocumentoRec"))
                Else
                    .NmIdDocumentoRec = String.Empty
                End If

                If IsDBNull(dr("No_Atualizacao")) = False Then
                    .NoAtualizacao = CInt(dr("No_Atualizacao"))
                Else
                    .NoAtualizacao = 0
                End If
                If IsDBNull(dr("No_BDFezAtualizacao")) = False Then
                  .NoBDFezAtualizacao = CInt(dr("No_BDFezAtualizacao"))
                Else
                    .NoBDFezAtualizacao = -1
                End If

                If IsDBNull(dr("No_RecebimentoFiscal")) = False Then
                    .NoRecebimentoFiscal = CInt(dr("No_RecebimentoFiscal"))
                Else
                    .NoRecebimentoFiscal = 0
                End If

                If IsDBNull(dr("Tp_Operacao")) = False Then
                    .TpOperacao = CByte(dr("Tp_Operacao"))
                Else
                    .TpOperacao = 0
                End If

                If IsDBNull(dr("Tx_MoraRec")) = False Then
                    .TxMoraRec = CDec(dr("Tx_MoraRec"))
                Else
                    .TxMoraRec = 0D
                End If

                If IsDBNull(dr("Vl_Amortizacao")) = False Then
                    .VlAmortizacao = CDec(dr("Vl_Amortizacao"))
                Else
                    .VlAmortizacao = 0D
                End If

                If IsDBNull(dr("Vl_JurosRec")) = False Then
                    .VlJurosRec = CDec(dr("Vl_JurosRec"))
                Else
                    .VlJurosRec = 0D
                End If

                If IsDBNull(dr("Vl_Recebimento")) = False Then
                    .VlRecebimento = CDec(dr("Vl_Recebimento"))
                Else
                    .VlRecebimento = 0D
                End If

                If IsDBNull(dr("No_CheckSum")) = False Then
                   .NoCheckSum = CInt(dr("No_CheckSum"))
                Else
                   .NoCheckSum = 0
                End If


            End With
            LRecebimentoFiscalBO.Add(RecebimentoFiscal)
         End While
      Catch amsex As Exception
         Throw amsex
      Finally
         ' Only the reader is closed here. The connection stays in whatever state the caller left
         ' it, so the caller can keep using it after this returns.
         If dr IsNot Nothing Then
            dr.Close()
         End If
      End Try
      Return LRecebimentoFiscalBO
    End Function

    ''' <summary>
    ''' Works like Obter with the same rule that both keys cannot be zero, but leaves the connection
    ''' to the caller. Only the reader is closed in the Finally block.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer,ByRef NoRecebimentoFiscal As Integer) As RecebimentoFiscalBO
       If ((CdPessoaUsuaria = 0) And (NoRecebimentoFiscal = 0)) Then
          Throw New System.Exception("Erro na consulta da RecebimentoFiscal, não foi informado o código para pesquisa")
       End If
       Dim RecebimentoFiscalDAL As IRecebimentoFiscalDAL = FabricaDeDados.FabricarRecebimentoFiscalDAL()
       Dim dr As Common.DbDataReader
       Dim RecebimentoFiscal As RecebimentoFiscalBO = Nothing
       Try

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' BDados must already be open at this point. Nothing in this method opens it.
            dr = RecebimentoFiscalDAL._obter(BDados,CdPessoaUsuaria,NoRecebimentoFiscal)
            ' Only the first row is mapped. An empty result returns Nothing.
            If dr.Read() Then
                RecebimentoFiscal = New RecebimentoFiscalBO(BDados)
                With RecebimentoFiscal
                    If IsDBNull(dr("Cd_AgenciaRec")) = False Then
                        .CdAgenciaRec = CInt(dr("Cd_AgenciaRec"))
                    Else
                        .CdAgenciaRec = 0
                    End If
                    If IsDBNull(dr("Cd_BancoRec")) = False Then
                        .CdBancoRec = CInt(dr("Cd_BancoRec"))
                    Else
                        .CdBancoRec = 0
                    End If
                    If IsDBNull(dr("Cd_CgcCpf0")) = False Then
                       .CdCgcCpf0 = CStr(dr("Cd_CgcCpf0"))
                    Else
                        .CdCgcCpf0 = String.Empty
                    End If
                    If IsDBNull(dr("Cd_CgcCpf1")) = False Then
                       .CdCgcCpf1 = CStr(dr("Cd_CgcCpf1"))
                    Else
                        .CdCgcCpf1 = String.Empty
                    End If
                    If IsDBNull(dr("Cd_Cmc7Rec")) = False Then
                        .CdCmc7Rec = CStr(dr("Cd_Cmc7Rec"))
                    Else
                        .CdCmc7Rec = String.Empty
                    End If
                    If IsDBNull(dr("Cd_ContaRec")) = False Then
                        .CdContaRec = CStr(dr("Cd_ContaRec"))
                    Else
                        .CdContaRec = String.Empty
                    End If
                    If IsDBNull(dr("Cd_PessoaUsuaria")) = False Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If IsDBNull(dr("Cd_Tipo0")) = False Then
                       .CdTipo0 = CByte(dr("Cd_Tipo0"))
                    Else
                       .CdTipo0 = 0
                    End If
                    If IsDBNull(dr("Cd_Tipo1")) = False Then
                        .CdTipo1 = CByte(dr("Cd_Tipo1"))
                    Else
                        .CdTipo1 = 0
                    End If
                    If IsDBNull(dr("Cd_TipoRecebimento")) = False Then
                        .CdTipoRecebimento = CByte(dr("Cd_TipoRecebimento"))
                    Else
                        .CdTipoRecebimento = 0
                    End If
                    If IsDBNull(dr("Dt_Lancamento")) = False Then
                        .DtLancamento = CDate(dr("Dt_Lancamento"))
                    Else
                        .DtLancamento = Nothing
                    End If
                    If IsDBNull(dr("Dt_Recebimento")) = False Then
                        .DtRecebimento = CDate(dr("Dt_Recebimento"))
                    Else
                        .DtRecebimento = Nothing
                    End If
                    If IsDBNull(dr("Ic_Sincronizado")) = False Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If IsDBNull(dr("Nm_IdDocumentoRec")) = False Then
                        .NmIdDocumentoRec = CStr(dr("Nm_IdDocumentoRec"))
                    Else
                        .NmIdDocumentoRec = String.Empty
                    End If
                    If IsDBNull(dr("No_Atualizacao")) = False Then
                        .NoAtualizacao = CInt(dr("No_Atualizacao"))
                    Else
                        .NoAtualizacao = 0
                    End If
                    If IsDBNull(dr("No_BDFezAtualizacao")) = False Then
                        .NoBDFezAtualizacao = CInt(dr("No_BDFezAtualizacao"))
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If IsDBNull(dr("No_RecebimentoFiscal")) = False Then
                        .NoRecebimentoFiscal = CInt(dr("No_RecebimentoFiscal"))
                    Else
                        .NoRecebimentoFiscal = 0
                    End If
                    If IsDBNull(dr("Tp_Operacao")) = False Then
                        .TpOperacao = CByte(dr("Tp_Operacao"))
                    Else
                        .TpOperacao = 0
                    End If
                    If IsDBNull(dr("Tx_MoraRec")) = False Then
                        .TxMoraRec = CDec(dr("Tx_MoraRec"))
                    Else
                        .TxMoraRec = 0D
                    End If
                    If IsDBNull(dr("Vl_Amortizacao")) = False Then
                        .VlAmortizacao = CDec(dr("Vl_Amortizacao"))
                    Else
                        .VlAmortizacao = 0D
                    End If
                    If IsDBNull(dr("Vl_JurosRec")) = False Then
                        .VlJurosRec = CDec(dr("Vl_JurosRec"))
                    Else
                        .VlJurosRec = 0D
                    End If
                    If IsDBNull(dr("Vl_Recebimento")) = False Then
                        .VlRecebimento = CDec(dr("Vl_Recebimento"))
                    Else
                        .VlRecebimento = 0D
                    End If

                    If IsDBNull(dr("No_CheckSum")) = False Then
                       .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                       .NoCheckSum = 0
                    End If

                End With
            End If
        Catch amsex As Exception
            Throw amsex
        Finally
            ' The connection is not closed here, unlike in Obter.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
        Return RecebimentoFiscal
    End Function

    ''' <summary>
    ''' Checks permission on a short-lived connection and closes it. Then a new TransactionScope is
    ''' created and the connection is reopened inside it, so the saves happen while that ambient
    ''' transaction exists.
    ''' </summary>
    Public Sub Salvar(ByRef RecebimentoFiscalBO As List(Of RecebimentoFiscalBO))
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any ambient one the caller has. A
            ' commit or rollback here does not join the caller's outcome.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Only objects whose FoiAtualizado is True are saved. For example, in a list of
                ' three objects with only the second marked, _salvar is called once. An empty list
                ' completes the scope without any writes.
                For Each _RecebimentoFiscal As RecebimentoFiscalBO In RecebimentoFiscalBO
                    If _RecebimentoFiscal.FoiAtualizado = True Then
                        ' Each object is given the connection opened inside the scope before its
                        ' own _salvar runs.
                        _RecebimentoFiscal.DefinirBDados(BDados)
                        _RecebimentoFiscal._salvar()
                    End If
                Next _RecebimentoFiscal
                ' Complete is reached only if every _salvar returned. If one throws, Complete is
                ' skipped and disposing the scope discards the writes made earlier in the loop.
                scope.Complete()
            End Using
        Catch vex As Exception
            Throw vex
        Finally
            ' Runs after the scope has been disposed and closes the connection that was reopened
            ' inside it.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one does not test FoiAtualizado. The object is always passed
    ''' to _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef RecebimentoFiscalBO As RecebimentoFiscalBO)

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            ' Same close-then-reopen order as the list overload, so the single save runs inside
            ' its own RequiresNew transaction.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                RecebimentoFiscalBO.DefinirBDados(BDados)
                RecebimentoFiscalBO._salvar()
                scope.Complete()
            End Using
        Catch vex As Exception
            Throw vex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Requires the "Alterar" permission. It returns a new, empty RecebimentoFiscalBO bound to
    ''' BDados, with no database read.
    ''' </summary>
    Public Function Novo() As RecebimentoFiscalBO
      Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The Finally block closes the connection after this return value is built. The
            ' returned object keeps the BDados reference, but the connection is closed by the time
            ' the caller gets it.
            Return (New RecebimentoFiscalBO(BDados))
        Catch saex As Exception
            Throw saex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' The insert runs on the plain connection without a TransactionScope. The function returns
    ''' whatever the object's _incluir returns, through assignment to the function name.
    ''' </summary>
    Public Function Incluir(ByRef RecebimentoFiscal As RecebimentoFiscalBO) As Integer
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' The object must be bound to this class's BDados before _incluir, because the
            ' connection opened above belongs to that instance.
            RecebimentoFiscal.DefinirBDados(BDados)
            Incluir = RecebimentoFiscal._incluir()
        Catch saex As Exception
            Throw saex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Like Incluir, this works without a TransactionScope. Any transaction around the update is up
    ''' to the caller or to _alterar.
    ''' </summary>
    Public Sub Alterar(ByRef RecebimentoFiscal As RecebimentoFiscalBO)
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            RecebimentoFiscal.DefinirBDados(BDados)
            RecebimentoFiscal._alterar()
        Catch saex As Exception
            Throw saex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

   ''' <summary>
   ''' Deletes every object in the list, with no check of FoiAtualizado, inside one RequiresNew
   ''' transaction. If any _excluir throws, Complete is skipped and all deletes in the list are
   ''' discarded together.
   ''' </summary>
   Public Sub Excluir(ByRef RecebimentoFiscalBO As List(Of RecebimentoFiscalBO), Optional ByVal IcSincronizando As Boolean = False)

      Try
            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            ' The permission connection is closed just before this, so the connection used for
            ' deleting is opened only inside the scope.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each RecebimentoFiscal As RecebimentoFiscalBO In RecebimentoFiscalBO
                    RecebimentoFiscal.DefinirBDados(BDados)
                    RecebimentoFiscal._excluir()
                Next RecebimentoFiscal
                scope.Complete()
            End Using
      Catch saex As Exception
        Throw saex
      Finally
            BDados.FecharConexao()
      End Try

   End Sub

   ''' <summary>
   ''' Single-object form of the list delete. It uses the same permission check, scope and
   ''' connection order, with exactly one _excluir call.
   ''' </summary>
   Public Sub Excluir(ByRef RecebimentoFiscalBO As RecebimentoFiscalBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                RecebimentoFiscalBO.DefinirBDados(BDados)
                RecebimentoFiscalBO._excluir()
                ' Complete runs only when _excluir returned normally. Otherwise disposing the
                ' scope discards the delete.
                scope.Complete()
            End Using
      Catch saex As Exception
        Throw saex
      Finally
            BDados.FecharConexao()
      End Try

   End Sub

   ''' <summary>
   ''' Returns True for each of the five names listed and throws ErroGenericoException for any other
   ''' name, so it never returns False. The user lookup below runs first and uses BDados, which is
   ''' why every caller opens the connection before calling this.
   ''' </summary>
   Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Permitido As Boolean = False
        ' This lookup runs before the name is examined, so it happens even for a name that ends up
        ' throwing.
        Dim Usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO,BDados)

        ' The name match is exact and case-sensitive under the default Option Compare Binary.
        ' "consultar" in lower case would fall to Case Else.
        Select Case dsMetodo
            Case "Consultar"
                Permitido = True
            Case "Incluir"
                Permitido = True
            Case "Alterar"
                Permitido = True
            Case "Excluir"
                Permitido = True
            Case "Imprimir"
                Permitido = True
            Case Else
                ' The message joins the name with the support text. For example, "Exportar" throws
                ' with a message ending in "Exportar procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return Permitido
    End Function

End Class
