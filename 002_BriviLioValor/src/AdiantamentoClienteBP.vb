' Serves as the business layer for customer advances: it checks the operation name, opens and
' closes the shared BancoDeDados connection, and turns DAL readers into AdiantamentoClienteBO
' objects. Public methods open the connection themselves, while the Friend _consultar and _obter
' leave the connection and any transaction to the caller, so other business classes built with the
' Friend constructor can reuse one connection. Writes that touch several rows follow one order:
' check permission, close the connection, open a RequiresNew TransactionScope, reopen inside it,
' do the work, then Complete. IncluirAdiantamentoCliente and ExcluirAdiantamentoCliente create and
' remove the advance together with its two receipts and its haver in a single transaction.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common
Imports BriviLio.Valor.OFX
Imports System.Transactions
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Public Class AdiantamentoClienteBP

    ''' <summary>
    ''' Connection wrapper shared by every call on this instance; it is handed to each BO through
    ''' its constructor or DefinirBDados, so all work done in one method runs on the same
    ''' connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User context passed to Contexto._obterUsuario during the permission check and to the
    ''' TipoRecebimentoBP built by _tipoRecebimentoBP.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

#Region "Contrutores"

    ''' <summary>
    ''' Always throws, so the class can only be built with a system module and user, or through the
    ''' Friend constructor.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe AdiantamentoClienteBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the module given; a module value not listed in the Select leaves
    ''' _BDados unset, and every later method that touches BDados depends on it.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each case passes on the same enum value it matched, so the module chooses the
        ' BancoDeDados configuration and nothing else changes here.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.ValorDesktop
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorDesktop)
            Case Enumerador.ModuloSistema.ValorFox
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorFox)
            Case Enumerador.ModuloSistema.ValorLA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorLA)
            Case Enumerador.ModuloSistema.ValorWeb
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorWeb)
            Case Enumerador.ModuloSistema.BriviLioMedico
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BriviLioMedico)
            Case Enumerador.ModuloSistema.Mobile
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Mobile)
            Case Enumerador.ModuloSistema.ServicoNotificacao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ServicoNotificacao)
            Case Enumerador.ModuloSistema.IntegradorHttt
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.IntegradorHttt)
            Case Enumerador.ModuloSistema.ValorServer
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorServer)
            Case Enumerador.ModuloSistema.IntegradorPlanilha
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.IntegradorPlanilha)
        End Select

        ' Stored as given; it is read later for permission checks and for building other business
        ' objects.
        _usuarioVO = UsuarioVO
    End Sub

    'construtor interno para uso do BPInterno
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        ' Reuses a connection owned by another business object, so calls such as _consultar and
        ' _obter run inside that caller's open connection and transaction.
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Exposes the shared connection wrapper; the methods below use this property rather than the
    ''' field.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Read by _acessoPermitido and _tipoRecebimentoBP to pass the user on.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region "Eventos"

    Public Event AndamentoAdiantamentoCliente(ByVal DsAndamento As String)

#End Region

#Region "Métodos"

#Region "CRUD"

    ''' <summary>
    ''' Returns every row the DAL matches for the filters; unset optional arguments arrive as 0, an
    ''' empty string or DateTime.MinValue and go to the DAL unchanged, which decides how they
    ''' filter. An empty result gives an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdAdiantamentoCliente As Integer = Nothing, Optional ByVal CdCliente As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NmCliente As String = "", Optional ByVal DtInicial As DateTime = Nothing, Optional ByVal DtFinal As DateTime = Nothing) As List(Of AdiantamentoClienteBO)
        Dim FabricaAdiantamentoClienteDAL As IAdiantamentoClienteDAL
        ' The factory picks the DAL implementation; the BP itself holds no SQL.
        FabricaAdiantamentoClienteDAL = FabricaDeDados.FabricarAdiantamentoClienteDAL
        Dim drAdiantamentoCliente As DbDataReader = Nothing
        Dim oAdiantamentoCliente As AdiantamentoClienteBO
        Dim lista As New List(Of AdiantamentoClienteBO)
        Try
            'Abre a Conexão
            BDados.AbrirConexao()
            ' The connection is opened first because the permission check reads the user through
            ' BDados.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader stays bound to the connection opened above, so it must be fully read
            ' before the Finally block closes the connection.
            drAdiantamentoCliente = FabricaAdiantamentoClienteDAL._consultar(BDados, CdAdiantamentoCliente, CdCliente, CdPessoaUsuaria, NmCliente, DtInicial, DtFinal)

            ' One BO per row, each bound to this instance's BDados so that later saves on it use
            ' the same connection wrapper.
            While drAdiantamentoCliente.Read
                oAdiantamentoCliente = New AdiantamentoClienteBO(BDados)
                With oAdiantamentoCliente
                    If drAdiantamentoCliente("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(drAdiantamentoCliente("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = CInt(drAdiantamentoCliente("Cd_PessoaUsuaria"))
                    ' Each column follows the same rule: a DBNull value becomes 0, an empty
                    ' string, False or Nothing, so callers never see DBNull in the BO.
                    If drAdiantamentoCliente("Cd_AdiantamentoCliente") IsNot DBNull.Value Then .CdAdiantamentoCliente = CInt(drAdiantamentoCliente("Cd_AdiantamentoCliente")) Else .CdAdiantamentoCliente = 0
                    If drAdiantamentoCliente("Cd_AgenciaRec") IsNot DBNull.Value Then .CdAgencia = CInt(drAdiantamentoCliente("Cd_AgenciaRec")) Else .CdAgencia = 0
                    If drAdiantamentoCliente("Cd_BancoRec") IsNot DBNull.Value Then .CdBanco = CInt(drAdiantamentoCliente("Cd_BancoRec")) Else .CdBanco = 0
                    If drAdiantamentoCliente("Cd_Cliente") IsNot DBNull.Value Then .CdCliente = CInt(drAdiantamentoCliente("Cd_Cliente")) Else .CdCliente = 0
                    If drAdiantamentoCliente("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = CStr(drAdiantamentoCliente("Nm_Pessoa")) Else .NmPessoa = String.Empty
                    ' Cd_ContaRec must also pass IsNumeric before CInt; a value such as "AB12"
                    ' maps to 0 instead of raising a cast error.
                    If drAdiantamentoCliente("Cd_ContaRec") IsNot DBNull.Value AndAlso IsNumeric(drAdiantamentoCliente("Cd_ContaRec")) = True Then .CdConta = CInt(drAdiantamentoCliente("Cd_ContaRec")) Else .CdConta = 0
                    If drAdiantamentoCliente("Cd_Haver") IsNot DBNull.Value Then .CdHaver = CInt(drAdiantamentoCliente("Cd_Haver")) Else .CdHaver = 0
                    ' Nothing here gives the property DateTime's default value, which callers must
                    ' treat as "no date".
                    If drAdiantamentoCliente("Dt_AdiantamentoCliente") IsNot DBNull.Value Then .DtAdiantamentoCliente = CDate(drAdiantamentoCliente("Dt_AdiantamentoCliente")) Else .DtAdiantamentoCliente = Nothing
                    If drAdiantamentoCliente("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(drAdiantamentoCliente("Ic_Sincronizado")) Else .IcSincronizado = False
                    If drAdiantamentoCliente("No_DestinoRecurso") IsNot DBNull.Value Then .NoDestinoRecurso = CInt(drAdiantamentoCliente("No_DestinoRecurso")) Else .NoDestinoRecurso = 0
                    If drAdiantamentoCliente("No_LancamentoCaixaGeral") IsNot DBNull.Value Then .NoLancamentoCaixaGeral = CInt(drAdiantamentoCliente("No_LancamentoCaixaGeral")) Else .NoLancamentoCaixaGeral = 0
                    If drAdiantamentoCliente("No_LanCcBancaria") IsNot DBNull.Value Then .NoLanCcBancaria = CInt(drAdiantamentoCliente("No_LanCcBancaria")) Else .NoLanCcBancaria = 0
                    ' Amounts are read as Decimal so money values keep their exact cents.
                    If drAdiantamentoCliente("Vl_Adiantamento") IsNot DBNull.Value Then .VlAdiantamento = CDec(drAdiantamentoCliente("Vl_Adiantamento")) Else .VlAdiantamento = 0D
                    If drAdiantamentoCliente("Cd_Cmc7Rec") IsNot DBNull.Value Then .CdCmc7Rec = CStr(drAdiantamentoCliente("Cd_Cmc7Rec")) Else .CdCmc7Rec = String.Empty
                    If drAdiantamentoCliente("Ds_Haver") IsNot DBNull.Value Then .DsHaver = CStr(drAdiantamentoCliente("Ds_Haver")) Else .DsHaver = String.Empty
                    If drAdiantamentoCliente("No_Recebimento") IsNot DBNull.Value Then .NoRecebimento = CInt(drAdiantamentoCliente("No_Recebimento")) Else .NoRecebimento = 0
                    If drAdiantamentoCliente("Cd_TipoRecebimento") IsNot DBNull.Value Then .CdTipoRecebimento = CInt(drAdiantamentoCliente("Cd_TipoRecebimento")) Else .CdTipoRecebimento = 0
                    If drAdiantamentoCliente("Nm_IdDocumentoRec") IsNot DBNull.Value Then .NmIdDocumentoRec = CStr(drAdiantamentoCliente("Nm_IdDocumentoRec")) Else .NmIdDocumentoRec = String.Empty
                    ' Type codes are narrowed to Byte; a stored value above 255 would make CByte
                    ' throw and abort the whole query.
                    If drAdiantamentoCliente("Tp_Operacao") IsNot DBNull.Value Then .TpOperacao = CByte(drAdiantamentoCliente("Tp_Operacao")) Else .TpOperacao = 0
                    If drAdiantamentoCliente("Cd_Tipo0") IsNot DBNull.Value Then .CdTipoEmitente = CByte(drAdiantamentoCliente("Cd_Tipo0")) Else .CdTipoEmitente = 0
                    If drAdiantamentoCliente("Cd_Tipo1") IsNot DBNull.Value Then .CdTipoAvalista = CByte(drAdiantamentoCliente("Cd_Tipo1")) Else .CdTipoAvalista = 0
                    If drAdiantamentoCliente("Cd_CGCCpf0") IsNot DBNull.Value Then .CdCgcCpfEmitente = CStr(drAdiantamentoCliente("Cd_CGCCpf0")) Else .CdCgcCpfEmitente = String.Empty
                    If drAdiantamentoCliente("Cd_CGCCpf1") IsNot DBNull.Value Then .CdCgcCpfAvalista = CStr(drAdiantamentoCliente("Cd_CGCCpf1")) Else .CdCgcCpfAvalista = String.Empty
                    If drAdiantamentoCliente("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = CDate(drAdiantamentoCliente("Dt_Lancamento")) Else .DtLancamento = Nothing
                    If drAdiantamentoCliente("Cd_Caixa") IsNot DBNull.Value Then .CdCaixa = CInt(drAdiantamentoCliente("Cd_Caixa")) Else .CdCaixa = 0
                    If drAdiantamentoCliente("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(drAdiantamentoCliente("No_CheckSum")) Else .NoCheckSum = 0
                End With
                ' Rows are kept in reader order; no sorting happens here.
                lista.Add(oAdiantamentoCliente)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection opened at the start of the method
            ' is always released.
            BDados.FecharConexao()
            If drAdiantamentoCliente IsNot Nothing Then drAdiantamentoCliente.Close()
        End Try
        ' Reached only when no exception was thrown, so a partial list is never returned.
        Return lista
    End Function

    ''' <summary>
    ''' Looks up a single advance by its code and owner; the result is Nothing when the DAL returns
    ''' no row.
    ''' </summary>
    Public Function Obter(ByRef CdAdiantamentoCliente As Int32, ByRef CdPessoaUsuaria As Integer) As AdiantamentoClienteBO
        ' Rejects the call only when both keys are 0; for example (0, 5) or (7, 0) still reach the
        ' DAL.
        If CdAdiantamentoCliente = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da AdiantamentoCliente, não foi informado o código para pesquisa")
        End If
        Dim FabricaAdiantamentoClienteDAL As IAdiantamentoClienteDAL
        FabricaAdiantamentoClienteDAL = FabricaDeDados.FabricarAdiantamentoClienteDAL
        Dim drAdiantamentoCliente As DbDataReader = Nothing
        Dim oAdiantamentoCliente As AdiantamentoClienteBO = Nothing

        Try
            'Abre a Conexão
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Both keys are passed as given, and matching is up to the DAL.
            drAdiantamentoCliente = FabricaAdiantamentoClienteDAL._obter(BDados, CdAdiantamentoCliente, CdPessoaUsuaria)

            'Tem registro para ser consultado
            While drAdiantamentoCliente.Read
                ' Inside a While loop each row replaces the previous object, so if several rows
                ' come back the last one read is returned.
                oAdiantamentoCliente = New AdiantamentoClienteBO(BDados)
                With oAdiantamentoCliente
                    If drAdiantamentoCliente("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(drAdiantamentoCliente("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = CInt(drAdiantamentoCliente("Cd_PessoaUsuaria"))
                    If drAdiantamentoCliente("Cd_AdiantamentoCliente") IsNot DBNull.Value Then .CdAdiantamentoCliente = CInt(drAdiantamentoCliente("Cd_AdiantamentoCliente")) Else .CdAdiantamentoCliente = 0
                    If drAdiantamentoCliente("Cd_AgenciaRec") IsNot DBNull.Value Then .CdAgencia = CInt(drAdiantamentoCliente("Cd_AgenciaRec")) Else .CdAgencia = 0
                    If drAdiantamentoCliente("Cd_BancoRec") IsNot DBNull.Value Then .CdBanco = CInt(drAdiantamentoCliente("Cd_BancoRec")) Else .CdBanco = 0
                    If drAdiantamentoCliente("Cd_Cliente") IsNot DBNull.Value Then .CdCliente = CInt(drAdiantamentoCliente("Cd_Cliente")) Else .CdCliente = 0
                    If drAdiantamentoCliente("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = CStr(drAdiantamentoCliente("Nm_Pessoa")) Else .NmPessoa = String.Empty
                    If drAdiantamentoCliente("Cd_ContaRec") IsNot DBNull.Value AndAlso IsNumeric(drAdiantamentoCliente("Cd_ContaRec")) = True Then .CdConta = CInt(drAdiantamentoCliente("Cd_ContaRec")) Else .CdConta = 0
                    If drAdiantamentoCliente("Cd_Haver") IsNot DBNull.Value Then .CdHaver = CInt(drAdiantamentoCliente("Cd_Haver")) Else .CdHaver = 0
                    If drAdiantamentoCliente("Dt_AdiantamentoCliente") IsNot DBNull.Value Then .DtAdiantamentoCliente = CDate(drAdiantamentoCliente("Dt_AdiantamentoCliente")) Else .DtAdiantamentoCliente = Nothing
                    If drAdiantamentoCliente("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(drAdiantamentoCliente("Ic_Sincronizado")) Else .IcSincronizado = False
                    If drAdiantamentoCliente("No_DestinoRecurso") IsNot DBNull.Value Then .NoDestinoRecurso = CInt(drAdiantamentoCliente("No_DestinoRecurso")) Else .NoDestinoRecurso = 0
                    If drAdiantamentoCliente("No_LancamentoCaixaGeral") IsNot DBNull.Value Then .NoLancamentoCaixaGeral = CInt(drAdiantamentoCliente("No_LancamentoCaixaGeral")) Else .NoLancamentoCaixaGeral = 0
                    If drAdiantamentoCliente("No_LanCcBancaria") IsNot DBNull.Value Then .NoLanCcBancaria = CInt(drAdiantamentoCliente("No_LanCcBancaria")) Else .NoLanCcBancaria = 0
                    If drAdiantamentoCliente("Vl_Adiantamento") IsNot DBNull.Value Then .VlAdiantamento = CDec(drAdiantamentoCliente("Vl_Adiantamento")) Else .VlAdiantamento = 0D
                    If drAdiantamentoCliente("Cd_Cmc7Rec") IsNot DBNull.Value Then .CdCmc7Rec = CStr(drAdiantamentoCliente("Cd_Cmc7Rec")) Else .CdCmc7Rec = String.Empty
                    If drAdiantamentoCliente("Ds_Haver") IsNot DBNull.Value Then .DsHaver = CStr(drAdiantamentoCliente("Ds_Haver")) Else .DsHaver = String.Empty
                    If drAdiantamentoCliente("Cd_TipoRecebimento") IsNot DBNull.Value Then .CdTipoRecebimento = CInt(drAdiantamentoCliente("Cd_TipoRecebimento")) Else .CdTipoRecebimento = 0
                    If drAdiantamentoCliente("No_Recebimento") IsNot DBNull.Value Then .NoRecebimento = CInt(drAdiantamentoCliente("No_Recebimento")) Else .NoRecebimento = 0
                    If drAdiantamentoCliente("Nm_IdDocumentoRec") IsNot DBNull.Value Then .NmIdDocumentoRec = CStr(drAdiantamentoCliente("Nm_IdDocumentoRec")) Else .NmIdDocumentoRec = String.Empty
                    If drAdiantamentoCliente("Tp_Operacao") IsNot DBNull.Value Then .TpOperacao = CByte(drAdiantamentoCliente("Tp_Operacao")) Else .TpOperacao = 0
                    If drAdiantamentoCliente("Cd_Tipo0") IsNot DBNull.Value Then .CdTipoEmitente = CByte(drAdiantamentoCliente("Cd_Tipo0")) Else .CdTipoEmitente = 0
                    If drAdiantamentoCliente("Cd_Tipo1") IsNot DBNull.Value Then .CdTipoAvalista = CByte(drAdiantamentoCliente("Cd_Tipo1")) Else .CdTipoAvalista = 0
                    If drAdiantamentoCliente("Cd_CGCCpf0") IsNot DBNull.Value Then .CdCgcCpfEmitente = CStr(drAdiantamentoCliente("Cd_CGCCpf0")) Else .CdCgcCpfEmitente = String.Empty
                    If drAdiantamentoCliente("Cd_CGCCpf1") IsNot DBNull.Value Then .CdCgcCpfAvalista = CStr(drAdiantamentoCliente("Cd_CGCCpf1")) Else .CdCgcCpfAvalista = String.Empty
                    If drAdiantamentoCliente("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = CDate(drAdiantamentoCliente("Dt_Lancamento")) Else .DtLancamento = Nothing
                    If drAdiantamentoCliente("Cd_Caixa") IsNot DBNull.Value Then .CdCaixa = CInt(drAdiantamentoCliente("Cd_Caixa")) Else .CdCaixa = 0
                    If drAdiantamentoCliente("No_Recebimento") IsNot DBNull.Value Then .NoRecebimento = CInt(drAdiantamentoCliente("No_Recebimento")) Else .NoRecebimento = 0
                    If drAdiantamentoCliente("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(drAdiantamentoCliente("No_CheckSum")) Else .NoCheckSum = 0
                End With
            End While
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If drAdiantamentoCliente IsNot Nothing Then drAdiantamentoCliente.Close()
        End Try
        ' Nothing when the reader had no rows.
        Return oAdiantamentoCliente
    End Function

    ' adicionado para Integração BP com BP
    Friend Function _consultar(Optional ByVal CdAdiantamentoCliente As Integer = Nothing, Optional ByVal CdCliente As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NmCliente As String = "", Optional ByVal DtInicial As DateTime = Nothing, Optional ByVal DtFinal As DateTime = Nothing) As List(Of AdiantamentoClienteBO)
        ' Same mapping as Consultar, but it neither opens nor closes the connection; the caller
        ' must already have BDados open, usually inside its own TransactionScope.
        Dim FabricaAdiantamentoClienteDAL As IAdiantamentoClienteDAL
        FabricaAdiantamentoClienteDAL = FabricaDeDados.FabricarAdiantamentoClienteDAL
        Dim drAdiantamentoCliente As DbDataReader = Nothing
        Dim oAdiantamentoCliente As AdiantamentoClienteBO
        Dim lista As New List(Of AdiantamentoClienteBO)
        Try
            ' The permission check still runs, and it reads the user through the caller's open
            ' connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Uses the caller's connection, so the rows come from whatever transaction the caller
            ' holds.
            drAdiantamentoCliente = FabricaAdiantamentoClienteDAL._consultar(BDados, CdAdiantamentoCliente, CdCliente, CdPessoaUsuaria, NmCliente, DtInicial, DtFinal)

            While drAdiantamentoCliente.Read
                oAdiantamentoCliente = New AdiantamentoClienteBO(BDados)
                With oAdiantamentoCliente
                    If drAdiantamentoCliente("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(drAdiantamentoCliente("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = CInt(drAdiantamentoCliente("Cd_PessoaUsuaria"))
                    If drAdiantamentoCliente("Cd_AdiantamentoCliente") IsNot DBNull.Value Then .CdAdiantamentoCliente = CInt(drAdiantamentoCliente("Cd_AdiantamentoCliente")) Else .CdAdiantamentoCliente = 0
                    If drAdiantamentoCliente("Cd_AgenciaRec") IsNot DBNull.Value Then .CdAgencia = CInt(drAdiantamentoCliente("Cd_AgenciaRec")) Else .CdAgencia = 0
                    If drAdiantamentoCliente("Cd_BancoRec") IsNot DBNull.Value Then .CdBanco = CInt(drAdiantamentoCliente("Cd_BancoRec")) Else .CdBanco = 0
                    If drAdiantamentoCliente("Cd_Cliente") IsNot DBNull.Value Then .CdCliente = CInt(drAdiantamentoCliente("Cd_Cliente")) Else .CdCliente = 0
                    If drAdiantamentoCliente("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = CStr(drAdiantamentoCliente("Nm_Pessoa")) Else .NmPessoa = String.Empty
                    If drAdiantamentoCliente("Cd_ContaRec") IsNot DBNull.Value AndAlso IsNumeric(drAdiantamentoCliente("Cd_ContaRec")) = True Then .CdConta = CInt(drAdiantamentoCliente("Cd_ContaRec")) Else .CdConta = 0
                    If drAdiantamentoCliente("Cd_Haver") IsNot DBNull.Value Then .CdHaver = CInt(drAdiantamentoCliente("Cd_Haver")) Else .CdHaver = 0
                    If drAdiantamentoCliente("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(drAdiantamentoCliente("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If drAdiantamentoCliente("Dt_AdiantamentoCliente") IsNot DBNull.Value Then .DtAdiantamentoCliente = CDate(drAdiantamentoCliente("Dt_AdiantamentoCliente")) Else .DtAdiantamentoCliente = Nothing
                    If drAdiantamentoCliente("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(drAdiantamentoCliente("Ic_Sincronizado")) Else .IcSincronizado = False
                    If drAdiantamentoCliente("No_DestinoRecurso") IsNot DBNull.Value Then .NoDestinoRecurso = CInt(drAdiantamentoCliente("No_DestinoRecurso")) Else .NoDestinoRecurso = 0
                    If drAdiantamentoCliente("No_LancamentoCaixaGeral") IsNot DBNull.Value Then .NoLancamentoCaixaGeral = CInt(drAdiantamentoCliente("No_LancamentoCaixaGeral")) Else .NoLancamentoCaixaGeral = 0
                    If drAdiantamentoCliente("No_LanCcBancaria") IsNot DBNull.Value Then .NoLanCcBancaria = CInt(drAdiantamentoCliente("No_LanCcBancaria")) Else .NoLanCcBancaria = 0
                    If drAdiantamentoCliente("Vl_Adiantamento") IsNot DBNull.Value Then .VlAdiantamento = CDec(drAdiantamentoCliente("Vl_Adiantamento")) Else .VlAdiantamento = 0D
                    If drAdiantamentoCliente("Cd_Cmc7Rec") IsNot DBNull.Value Then .CdCmc7Rec = CStr(drAdiantamentoCliente("Cd_Cmc7Rec")) Else .CdCmc7Rec = String.Empty
                    If drAdiantamentoCliente("Ds_Haver") IsNot DBNull.Value Then .DsHaver = CStr(drAdiantamentoCliente("Ds_Haver")) Else .DsHaver = String.Empty
                    If drAdiantamentoCliente("Cd_TipoRecebimento") IsNot DBNull.Value Then .CdTipoRecebimento = CInt(drAdiantamentoCliente("Cd_TipoRecebimento")) Else .CdTipoRecebimento = 0
                    If drAdiantamentoCliente("No_Recebimento") IsNot DBNull.Value Then .NoRecebimento = CInt(drAdiantamentoCliente("No_Recebimento")) Else .NoRecebimento = 0
                    If drAdiantamentoCliente("Nm_IdDocumentoRec") IsNot DBNull.Value Then .NmIdDocumentoRec = CStr(drAdiantamentoCliente("Nm_IdDocumentoRec")) Else .NmIdDocumentoRec = String.Empty
                    If drAdiantamentoCliente("Tp_Operacao") IsNot DBNull.Value Then .TpOperacao = CByte(drAdiantamentoCliente("Tp_Operacao")) Else .TpOperacao = 0
                    If drAdiantamentoCliente("Cd_Tipo0") IsNot DBNull.Value Then .CdTipoEmitente = CByte(drAdiantamentoCliente("Cd_Tipo0")) Else .CdTipoEmitente = 0
                    If drAdiantamentoCliente("Cd_Tipo1") IsNot DBNull.Value Then .CdTipoAvalista = CByte(drAdiantamentoCliente("Cd_Tipo1")) Else .CdTipoAvalista = 0
                    If drAdiantamentoCliente("Cd_CGCCpf0") IsNot DBNull.Value Then .CdCgcCpfEmitente = CStr(drAdiantamentoCliente("Cd_CGCCpf0")) Else .CdCgcCpfEmitente = String.Empty
                    If drAdiantamentoCliente("Cd_CGCCpf1") IsNot DBNull.Value Then .CdCgcCpfAvalista = CStr(drAdiantamentoCliente("Cd_CGCCpf1")) Else .CdCgcCpfAvalista = String.Empty
                    If drAdiantamentoCliente("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = CDate(drAdiantamentoCliente("Dt_Lancamento")) Else .DtLancamento = Nothing
                    If drAdiantamentoCliente("Cd_Caixa") IsNot DBNull.Value Then .CdCaixa = CInt(drAdiantamentoCliente("Cd_Caixa")) Else .CdCaixa = 0
                    If drAdiantamentoCliente("No_Recebimento") IsNot DBNull.Value Then .NoRecebimento = CInt(drAdiantamentoCliente("No_Recebimento")) Else .NoRecebimento = 0
                    If drAdiantamentoCliente("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(drAdiantamentoCliente("No_CheckSum")) Else .NoCheckSum = 0
                End With
                lista.Add(oAdiantamentoCliente)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays open for the caller to keep using.
            If drAdiantamentoCliente IsNot Nothing Then drAdiantamentoCliente.Close()
        End Try
        Return lista
    End Function

    'adicionado Integração BP com BP
    Friend Function _obter(ByRef CdAdiantamentoCliente As Int32, ByRef CdPessoaUsuaria As Integer) As AdiantamentoClienteBO
        ' Same key rule as Obter: fails only when both codes are 0.
        If CdAdiantamentoCliente = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da AdiantamentoCliente, não foi informado o código para pesquisa")
        End If
        Dim FabricaAdiantamentoClienteDAL As IAdiantamentoClienteDAL
        FabricaAdiantamentoClienteDAL = FabricaDeDados.FabricarAdiantamentoClienteDAL
        Dim drAdiantamentoCliente As DbDataReader = Nothing
        Dim oAdiantamentoCliente As AdiantamentoClienteBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Runs on the caller's already open connection and enlists in its transaction, if any.
            drAdiantamentoCliente = FabricaAdiantamentoClienteDAL._obter(BDados, CdAdiantamentoCliente, CdPessoaUsuaria)

            'Tem registro para ser consultado
            If drAdiantamentoCliente.Read Then
                ' Unlike Obter, only the first row is read; any further rows are ignored.
                oAdiantamentoCliente = New AdiantamentoClienteBO(BDados)
                With oAdiantamentoCliente
                    If drAdiantamentoCliente("Cd_AdiantamentoCliente") IsNot DBNull.Value Then .CdAdiantamentoCliente = CInt(drAdiantamentoCliente("Cd_AdiantamentoCliente")) Else .CdAdiantamentoCliente = 0
                    If drAdiantamentoCliente("Cd_AgenciaRec") IsNot DBNull.Value Then .CdAgencia = CInt(drAdiantamentoCliente("Cd_AgenciaRec")) Else .CdAgencia = 0
                    If drAdiantamentoCliente("Cd_BancoRec") IsNot DBNull.Value Then .CdBanco = CInt(drAdiantamentoCliente("Cd_BancoRec")) Else .CdBanco = 0
                    If drAdiantamentoCliente("Cd_Cliente") IsNot DBNull.Value Then .CdCliente = CInt(drAdiantamentoCliente("Cd_Cliente")) Else .CdCliente = 0
                    If drAdiantamentoCliente("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = CStr(drAdiantamentoCliente("Nm_Pessoa")) Else .NmPessoa = String.Empty
                    If drAdiantamentoCliente("Cd_ContaRec") IsNot DBNull.Value AndAlso IsNumeric(drAdiantamentoCliente("Cd_ContaRec")) = True Then .CdConta = CInt(drAdiantamentoCliente("Cd_ContaRec")) Else .CdConta = 0
                    If drAdiantamentoCliente("Cd_Haver") IsNot DBNull.Value Then .CdHaver = CInt(drAdiantamentoCliente("Cd_Haver")) Else .CdHaver = 0
                    If drAdiantamentoCliente("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(drAdiantamentoCliente("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If drAdiantamentoCliente("Dt_AdiantamentoCliente") IsNot DBNull.Value Then .DtAdiantamentoCliente = CDate(drAdiantamentoCliente("Dt_AdiantamentoCliente")) Else .DtAdiantamentoCliente = Nothing
                    If drAdiantamentoCliente("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(drAdiantamentoCliente("Ic_Sincronizado")) Else .IcSincronizado = False
                    If drAdiantamentoCliente("No_DestinoRecurso") IsNot DBNull.Value Then .NoDestinoRecurso = CInt(drAdiantamentoCliente("No_DestinoRecurso")) Else .NoDestinoRecurso = 0
                    If drAdiantamentoCliente("No_LancamentoCaixaGeral") IsNot DBNull.Value Then .NoLancamentoCaixaGeral = CInt(drAdiantamentoCliente("No_LancamentoCaixaGeral")) Else .NoLancamentoCaixaGeral = 0
                    If drAdiantamentoCliente("No_LanCcBancaria") IsNot DBNull.Value Then .NoLanCcBancaria = CInt(drAdiantamentoCliente("No_LanCcBancaria")) Else .NoLanCcBancaria = 0
                    If drAdiantamentoCliente("Vl_Adiantamento") IsNot DBNull.Value Then .VlAdiantamento = CDec(drAdiantamentoCliente("Vl_Adiantamento")) Else .VlAdiantamento = 0D
                    If drAdiantamentoCliente("Cd_Cmc7Rec") IsNot DBNull.Value Then .CdCmc7Rec = CStr(drAdiantamentoCliente("Cd_Cmc7Rec")) Else .CdCmc7Rec = String.Empty
                    If drAdiantamentoCliente("Ds_Haver") IsNot DBNull.Value Then .DsHaver = CStr(drAdiantamentoCliente("Ds_Haver")) Else .DsHaver = String.Empty
                    If drAdiantamentoCliente("Cd_TipoRecebimento") IsNot DBNull.Value Then .CdTipoRecebimento = CInt(drAdiantamentoCliente("Cd_TipoRecebimento")) Else .CdTipoRecebimento = 0
                    If drAdiantamentoCliente("No_Recebimento") IsNot DBNull.Value Then .NoRecebimento = CInt(drAdiantamentoCliente("No_Recebimento")) Else .NoRecebimento = 0
                    If drAdiantamentoCliente("Nm_IdDocumentoRec") IsNot DBNull.Value Then .NmIdDocumentoRec = CStr(drAdiantamentoCliente("Nm_IdDocumentoRec")) Else .NmIdDocumentoRec = String.Empty
                    If drAdiantamentoCliente("Tp_Operacao") IsNot DBNull.Value Then .TpOperacao = CByte(drAdiantamentoCliente("Tp_Operacao")) Else .TpOperacao = 0
                    If drAdiantamentoCliente("Cd_Tipo0") IsNot DBNull.Value Then .CdTipoEmitente = CByte(drAdiantamentoCliente("Cd_Tipo0")) Else .CdTipoEmitente = 0
                    If drAdiantamentoCliente("Cd_Tipo1") IsNot DBNull.Value Then .CdTipoAvalista = CByte(drAdiantamentoCliente("Cd_Tipo1")) Else .CdTipoAvalista = 0
                    If drAdiantamentoCliente("Cd_CGCCpf0") IsNot DBNull.Value Then .CdCgcCpfEmitente = CStr(drAdiantamentoCliente("Cd_CGCCpf0")) Else .CdCgcCpfEmitente = String.Empty
                    If drAdiantamentoCliente("Cd_CGCCpf1") IsNot DBNull.Value Then .CdCgcCpfAvalista = CStr(drAdiantamentoCliente("Cd_CGCCpf1")) Else .CdCgcCpfAvalista = String.Empty
                    If drAdiantamentoCliente("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = CDate(drAdiantamentoCliente("Dt_Lancamento")) Else .DtLancamento = Nothing
                    If drAdiantamentoCliente("Cd_Caixa") IsNot DBNull.Value Then .CdCaixa = CInt(drAdiantamentoCliente("Cd_Caixa")) Else .CdCaixa = 0
                    If drAdiantamentoCliente("No_Recebimento") IsNot DBNull.Value Then .NoRecebimento = CInt(drAdiantamentoCliente("No_Recebimento")) Else .NoRecebimento = 0
                    If drAdiantamentoCliente("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(drAdiantamentoCliente("No_CheckSum")) Else .NoCheckSum = 0
                End With
                ' Returning from inside the Try still runs the Finally, so the reader is closed
                ' before the object reaches the caller.
                Return oAdiantamentoCliente
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If drAdiantamentoCliente IsNot Nothing Then drAdiantamentoCliente.Close()
        End Try
        ' Reached only when the reader had no row, and then returns Nothing.
        Return oAdiantamentoCliente
    End Function

    ''' <summary>
    ''' Saves every changed advance in the list in one transaction; if any _salvar throws, the scope
    ''' is disposed without Complete and all of them roll back.
    ''' </summary>
    Public Sub Salvar(ByRef AdiantamentoClienteBO As List(Of AdiantamentoClienteBO))
        Try
            ' Opened only for the permission check, which needs the user read through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closing here keeps the permission-check connection out of the transaction; reopening
            ' inside the scope enlists the new connection in it.
            BDados.FecharConexao() 'para nao ficar dentro da transaction
            ' RequiresNew starts a separate transaction even when the caller already has an
            ' ambient one, so this save commits or rolls back on its own.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each oAdiantamentoCliente As AdiantamentoClienteBO In AdiantamentoClienteBO
                    ' Items whose FoiAtualizado is False are skipped, so an unchanged list does no
                    ' writes but still commits an empty transaction.
                    If oAdiantamentoCliente.FoiAtualizado Then

                        ' Rebinds the item to this BP's connection, because it may have been
                        ' loaded by another BP instance.
                        oAdiantamentoCliente.DefinirBDados(BDados)
                        oAdiantamentoCliente._salvar()

                    End If

                Next
                ' Without Complete, disposing the scope rolls back every save made in the loop.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Also runs after the scope is disposed, so the connection opened inside it is
            ' released.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item version of the list Salvar, with the same permission check and the same
    ''' close-then-reopen order around the TransactionScope, but no FoiAtualizado check: the item is
    ''' always saved.
    ''' </summary>
    Public Sub Salvar(ByRef AdiantamentoClienteBO As AdiantamentoClienteBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao() 'para nao ficar dentro da transaction
            ' A separate transaction for this one save, so an exception in _salvar rolls it back.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                AdiantamentoClienteBO.DefinirBDados(BDados)
                AdiantamentoClienteBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Checks the insert permission and hands back an empty BO bound to BDados; nothing is written.
    ''' </summary>
    Public Function Novo() As AdiantamentoClienteBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The Finally still closes the connection after this Return, so the caller receives a
            ' BO whose connection is closed until another BP method opens it.
            Return New AdiantamentoClienteBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one advance on the plain connection, with no TransactionScope of its own, so it
    ''' joins an ambient transaction if the caller has one.
    ''' </summary>
    Public Function Incluir(ByRef AdiantamentoCliente As AdiantamentoClienteBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Binds the BO to this BP's connection before inserting, so the insert uses the
            ' connection opened above.
            AdiantamentoCliente.DefinirBDados(BDados)
            ' Returns whatever the BO's _incluir returns; that value is not inspected here.
            Return AdiantamentoCliente._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one advance with no transaction of its own, the same way Incluir inserts.
    ''' </summary>
    Public Sub Alterar(ByRef AdiantamentoCliente As AdiantamentoClienteBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            AdiantamentoCliente.DefinirBDados(BDados)
            AdiantamentoCliente._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every advance in the list in one new transaction; if one _excluir fails, none of the
    ''' deletions is kept. IcSincronizando is accepted but not read here.
    ''' </summary>
    Public Sub Excluir(ByRef AdiantamentoClienteBO As List(Of AdiantamentoClienteBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Same close-then-reopen order as Salvar, so the deletions run on a connection
            ' enlisted in the new scope.
            BDados.FecharConexao() 'para nao ficar dentro da transaction
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Every item is deleted, with no change flag checked.
                For Each oAdiantamentoCliente As AdiantamentoClienteBO In AdiantamentoClienteBO
                    oAdiantamentoCliente.DefinirBDados(BDados)
                    oAdiantamentoCliente._excluir()
                Next
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item deletion with the same transaction handling as the list version.
    ''' </summary>
    Public Sub Excluir(ByRef AdiantamentoClienteBO As AdiantamentoClienteBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao() 'para nao ficar dentro da transaction
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                AdiantamentoClienteBO.DefinirBDados(BDados)
                AdiantamentoClienteBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Always builds the receipt-type BP for the ValorDesktop module, whatever module this instance
    ''' was created with, passing the current user along.
    ''' </summary>
    Public Function _tipoRecebimentoBP() As TipoRecebimentoBP
        Return New TipoRecebimentoBP(ModuloSistema.ValorDesktop, usuarioVO)
    End Function

#Region "MetodosAuxiliares"
    ''' <summary>
    ''' Returns True for "Consultar", "Incluir", "Alterar", "Excluir" and "Imprimir", and throws
    ''' ErroGenericoException for any other name, so a misspelled operation name fails with a
    ''' permission-style message.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        'valida se o usuário tem acesso ao método a ser executado
        Dim icRetorno As Boolean = False
        ' The user is loaded through BDados, so the connection must already be open; this is why
        ' every public method opens it before the check.
        Dim oUsuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        ' The result depends only on the operation name; the loaded user does not change it.
        Select Case dsMetodo
            Case "Consultar"
                icRetorno = True
            Case "Incluir"
                icRetorno = True
            Case "Alterar"
                icRetorno = True
            Case "Excluir"
                icRetorno = True
            Case "Imprimir"
                icRetorno = True
            Case Else
                ' The message names the operation that was asked for, which helps trace an unknown
                ' name passed by a caller.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        ' Only the five listed names reach this line, each with True.
        Return icRetorno
    End Function

#End Region


    ''' <summary>
    ''' Records a customer advance as four linked rows in one transaction: the incoming receipt, a
    ''' matching negative "haver emitted" receipt, the haver credit itself, and the advance row
    ''' pointing at the haver and the first receipt. Returns the new haver code, so the caller can
    ''' refer to the credit.
    ''' </summary>
    Public Function IncluirAdiantamentoCliente(AdiantamentoClienteBO As AdiantamentoClienteBO) As Integer
        Dim CdHaver As Integer
        Try
            ' Checked under "Alterar", not "Incluir"; both currently pass.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed before the scope so the permission read is not part of the transaction that
            ' follows.
            BDados.FecharConexao() 'para nao ficar dentro da transaction
            ' If any of the four inserts throws, the scope ends without Complete and none of the
            ' rows is kept.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' First receipt: the money actually received, using the advance's payment type and
                ' its cheque or bank details.
                Dim oRecebimento As New RecebimentoBO(BDados)
                Dim NoRecebimento As Integer

                'Definir as propriedades usadas para incluir o Recebimento
                With oRecebimento
                    ' VlRecebimento is assigned twice from the same value; the second assignment
                    ' below leaves it unchanged.
                    .VlRecebimento = AdiantamentoClienteBO.VlAdiantamento
                    .CdPessoaUsuaria = AdiantamentoClienteBO.CdPessoaUsuaria
                    .NoRecebimento = 0
                    ' Both receipts created here use the same TpDocDebito value.
                    .TpDocDebito = 10
                    .CdTipoRecebimento = AdiantamentoClienteBO.CdTipoRecebimento
                    .CdCmc7Rec = AdiantamentoClienteBO.CdCmc7Rec
                    .CdBancoRec = AdiantamentoClienteBO.CdBanco
                    .CdAgenciaRec = AdiantamentoClienteBO.CdAgencia
                    ' The receipt stores the account as text, so an account code of 0 becomes "0".
                    .CdContaRec = CStr(AdiantamentoClienteBO.CdConta)
                    .NmIdDocumentoRec = AdiantamentoClienteBO.NmIdDocumentoRec
                    .TpOperacao = AdiantamentoClienteBO.TpOperacao
                    .CdTipo0 = AdiantamentoClienteBO.CdTipoEmitente
                    .CdTipo1 = AdiantamentoClienteBO.CdTipoAvalista
                    .CdCgcCpf0 = AdiantamentoClienteBO.CdCgcCpfEmitente
                    .CdCgcCpf1 = AdiantamentoClienteBO.CdCgcCpfAvalista
                    ' The receipt date is the advance date, while the posting date below is today.
                    .DtRecebimento = AdiantamentoClienteBO.DtAdiantamentoCliente
                    .VlRecebimento = AdiantamentoClienteBO.VlAdiantamento
                    .VlAmortizacao = AdiantamentoClienteBO.VlAdiantamento
                    ' Formatting today's date to a string and parsing it back with the same
                    ' culture yields today at midnight.
                    .DtLancamento = Date.Parse(CStr(Now.Date))
                    .CdCaixa = AdiantamentoClienteBO.CdCaixa
                    .DsAutorizacao = AdiantamentoClienteBO.NmIdDocumentoRec
                    .IcSuprimento = False
                    .IcAjusteTipoRecebimento = False
                    .IcDepositado = False
                    .IcSincronizado = False
                    .IcTransacaoTEF = False


                    ' Keeps the new receipt number so the advance row can point to it at the end.
                    NoRecebimento = ._incluir()
                End With

                'Primeiro paliativo
                Dim oTipoRecebimentoBP As TipoRecebimentoBP
                Dim lista As List(Of TipoRecebimentoBO)
                oTipoRecebimentoBP = _tipoRecebimentoBP()
                ' Fetches receipt types whose description matches the LIKE pattern, for the owner
                ' in Contexto rather than the advance's own owner.
                lista = oTipoRecebimentoBP._consultar(Contexto.CdPessoaUsuaria, , , , , , "%HAVER EM%")

                ' Picks the first matching type flagged IcEHaverEmitido; if none is flagged,
                ' FirstOrDefault gives 0 and the second receipt is written with type 0.
                Dim cdTipoRecebimenoDinheiro As Byte = (From tipo As TipoRecebimentoBO In lista
                                                        Where tipo.IcEHaverEmitido
                                                        Select tipo.CdTipoRecebimento).FirstOrDefault


                Dim NoRecebimentoEmitido As Integer
                ' Second receipt: it offsets the first with the same amount negated, so for an
                ' advance of 150.00 the two receipts post +150.00 and -150.00.
                Dim oRecebimentoDinheiro As New RecebimentoBO(BDados)

                'Definir as propriedades usadas para incluir o Recebimento
                With oRecebimentoDinheiro
                    ' This receipt and the haver belong to Contexto.CdPessoaUsuaria, while the
                    ' first receipt uses the advance's CdPessoaUsuaria.
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .NoRecebimento = 0
                    .TpDocDebito = 10
                    .CdTipoRecebimento = cdTipoRecebimenoDinheiro
                    .NmIdDocumentoRec = AdiantamentoClienteBO.NmIdDocumentoRec
                    .DtRecebimento = Date.Parse(CStr(Now.Date))
                    ' Both the value and the amortization are negated, so the two receipts cancel
                    ' out in each column.
                    .VlRecebimento = AdiantamentoClienteBO.VlAdiantamento * (-1)
                    .VlAmortizacao = AdiantamentoClienteBO.VlAdiantamento * (-1)
                    .DtLancamento = Date.Parse(CStr(Now.Date))
                    .CdCaixa = AdiantamentoClienteBO.CdCaixa
                    .IcSuprimento = False
                    .IcAjusteTipoRecebimento = False
                    .IcDepositado = False
                    .IcSincronizado = False
                    .IcTransacaoTEF = False


                    NoRecebimentoEmitido = ._incluir()

                End With

                ' The haver is the customer credit left by the advance; its value is positive and
                ' equals the advance.
                Dim oHaver As New HaverBO(BDados)

                'Definir as propriedades usadas para incluir o Haver
                With oHaver
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .CdHaver = 0
                    ' Dated with the advance date, like the first receipt.
                    .DtHaver = AdiantamentoClienteBO.DtAdiantamentoCliente
                    .VlHaver = AdiantamentoClienteBO.VlAdiantamento
                    ' The description carries the customer code, for example "ADIANTAMENTO CLIENTE
                    ' 42" for customer 42.
                    .DsHaver = "ADIANTAMENTO CLIENTE " & CStr(AdiantamentoClienteBO.CdCliente)
                    ' Links the haver to the negative receipt; ExcluirAdiantamentoCliente follows
                    ' this link to delete that receipt.
                    .NoRecebimentoEmitido = NoRecebimentoEmitido
                    .IcHaverLiquidado = False
                    .IcSincronizado = False

                    ' The haver code is needed for both the advance row and the return value.
                    CdHaver = ._incluir()

                End With

                ' The advance row is written last, once both codes it refers to exist.
                With AdiantamentoClienteBO
                    ' Bank, agency and account are cleared on the advance because they were
                    ' already recorded on the first receipt; assigning Nothing sets each property
                    ' to its type's default.
                    .CdBanco = Nothing
                    .CdAgencia = Nothing
                    .CdConta = Nothing
                    .CdHaver = CdHaver
                    ' Links the advance to the incoming receipt, which ExcluirAdiantamentoCliente
                    ' later deletes through this number.
                    .NoRecebimento = NoRecebimento
                    ' The advance is inserted through its BO, which was built elsewhere; it shares
                    ' this connection only if it was bound to BDados before the call, as no
                    ' DefinirBDados is made here.
                    ._incluir()
                End With
                ' Commits the two receipts, the haver and the advance together.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        ' Returned after the connection is closed; it is the code given to the haver inside the
        ' transaction.
        Return CdHaver
    End Function
    ''' <summary>
    ''' Removes an advance and the rows IncluirAdiantamentoCliente created with it, in one
    ''' transaction, and refuses when the haver already has a receipt against it. The advance passed
    ''' in must carry its CdHaver.
    ''' </summary>
    Public Function ExcluirAdiantamentoCliente(AdiantamentoClienteBO As AdiantamentoClienteBO) As Integer

        Dim oHaver As HaverBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao() 'para nao ficar dentro da transaction
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' The haver is found through the advance's CdHaver and Contexto's owner, matching
                ' how IncluirAdiantamentoCliente created it.
                oHaver = New HaverBO(BDados)

                'Definir as propriedades usadas para consultar e excluir os Hav a liquidar
                With oHaver
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .CdHaver = AdiantamentoClienteBO.CdHaver
                    ' NoRecebimentoRecebido and NoRecebimentoEmitido are read from the haver after
                    ' this call, both for the check below and for deleting the emitted receipt.
                    ._consultar()
                    ' A positive NoRecebimentoRecebido means the credit was already used; throwing
                    ' here, before any delete, leaves the scope incomplete so nothing changes.
                    If .NoRecebimentoRecebido > 0 Then Throw New Exception("Não é permitido excluir o adiantamento quando o mesmo já foi recebido")

                End With

                'Excluir o AdiantamentoCliente

                With AdiantamentoClienteBO
                    ' Reloads the advance first, so NoRecebimento used below comes from the stored
                    ' row rather than from the caller's copy.
                    ._consultar()
                    ' Deletes the advance row first, then its haver and both receipts.
                    ._excluir()
                End With

                Dim oRecebimento As RecebimentoBO

                'Excluir o Haver

                With oHaver
                    ' Deletes the haver loaded above; its fields stay readable afterwards and are
                    ' used for the last delete.
                    ._excluir()
                End With

                ' Deletes the incoming receipt whose number the advance stored.
                oRecebimento = New RecebimentoBO(BDados)
                With oRecebimento
                    .CdPessoaUsuaria = AdiantamentoClienteBO.CdPessoaUsuaria
                    ' Taken from the advance after the reload, so it is the receipt linked when
                    ' the advance was created.
                    .NoRecebimento = AdiantamentoClienteBO.NoRecebimento
                    ._consultar()
                    ._excluir()

                End With

                ' Deletes the negative receipt that offset the incoming one.
                oRecebimento = New RecebimentoBO(BDados)
                With oRecebimento
                    .CdPessoaUsuaria = oHaver.CdPessoaUsuaria
                    ' Found through the haver's NoRecebimentoEmitido link, under the haver's own
                    ' owner.
                    .NoRecebimento = oHaver.NoRecebimentoEmitido
                    ._consultar()
                    ._excluir()

                End With
                ' Reached only after all four deletions succeed; an error before this leaves every
                ' row in place.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Releases the connection opened inside the scope, whether or not the deletion
            ' committed.
            BDados.FecharConexao()
        End Try
    End Function
#End Region


End Class
