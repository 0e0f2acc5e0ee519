' Business-process layer for card EDI electronic statement records: it reads rows through a
' data-access object from FabricaDeDados and maps each row into an ExtratoEletronicoCartaoEDIBO,
' and it saves, inserts, alters and deletes by giving each BO the shared BancoDeDados and calling
' the BO's own underscore methods. One BancoDeDados instance belongs to each object; public
' methods open it, run _acessoPermitido and close it in Finally, while the Friend underscore
' methods expect the caller to have opened it already. List saves and all deletes run inside a new
' TransactionScope, so one failing item undoes the others. Records can also be pulled from the
' Controlador.ArquivoEDIBP controller, which is built lazily with a system user.
Imports BriviLio.Valor.Controlador

Public Class ExtratoEletronicoCartaoEDIBP
    ''' <summary>
    ''' Connection wrapper shared by every method of this object and handed to each BO it creates or
    ''' saves, so BOs and this class work on the same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Caller's user, passed to Contexto._obterUsuario on every access check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    Public Event AndamentoExtratoEletronicoCartaoEDI(ByVal DsAndamento As String)
    ''' <summary>
    ''' Cached system user for the controller; built on first call to UsuarioControladorVO and
    ''' reused afterwards.
    ''' </summary>
    Private _usuarioControladorVO As Comum.UsuarioVO
    ''' <summary>
    ''' Cached controller; created on first call to ArquivoEDIBP and reused for the life of this
    ''' object.
    ''' </summary>
    Private _arquivoEDIBP As Controlador.ArquivoEDIBP

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module (and user) or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ExtratoEletronicoCartaoEDIBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a BancoDeDados for the given module; each listed module gets a new BancoDeDados with
    ''' that same module and an empty second argument. A module value not listed in the Select Case
    ''' leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.PULsar
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PULsar, "")
            Case Comum.Enumerador.ModuloSistema.EDI
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EDI, "")
            Case Comum.Enumerador.ModuloSistema.ServidorTEF
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ServidorTEF, "")
            Case Comum.Enumerador.ModuloSistema.PagFor
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PagFor, "")
            Case Comum.Enumerador.ModuloSistema.ControleFinanceiro
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleFinanceiro, "")
            Case Comum.Enumerador.ModuloSistema.Cobranca
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Cobranca, "")
            Case Comum.Enumerador.ModuloSistema.ControladorServico
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControladorServico, "")
            Case Comum.Enumerador.ModuloSistema.NServEletronica
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NServEletronica, "")
            Case Comum.Enumerador.ModuloSistema.CTe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend constructor that reuses a BancoDeDados supplied by the caller, letting this object
    ''' share the caller's connection and any transaction on it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Returns every record matching the filters, each as a BO bound to this object's BancoDeDados;
    ''' all three filters default to 0 and are passed unchanged to the DAL's _consultar. An empty
    ''' result gives an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal IdLancamentoEDI As Integer = 0, Optional ByVal IdResumoEletronicoCartaoEDI As Integer = 0) As List(Of ExtratoEletronicoCartaoEDIBO)
        Dim ExtratoEletronicoCartaoEDIDAL As IExtratoEletronicoCartaoEDIDAL = FabricaDeDados.FabricarExtratoEletronicoCartaoEDIDAL
        Dim drExtratoEletronicoCartaoEDI As Common.DbDataReader = Nothing

        Dim ExtratoEletronicoCartaoEDI As New List(Of ExtratoEletronicoCartaoEDIBO)

        Try
            ' The connection is opened before the access check because _acessoPermitido loads the
            ' user through Contexto with this BancoDeDados.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The DAL returns an open reader on this connection; the Finally block closes it
            ' whether mapping succeeds or throws.
            drExtratoEletronicoCartaoEDI = ExtratoEletronicoCartaoEDIDAL._consultar(Me.BDados, CdPessoaUsuaria, IdLancamentoEDI, IdResumoEletronicoCartaoEDI)
            While (drExtratoEletronicoCartaoEDI.Read())
                Dim ExtratoEDI As New ExtratoEletronicoCartaoEDIBO(Me.BDados)
                With ExtratoEDI
                    ' Each column is tested for DBNull before assignment: null text becomes
                    ' String.Empty, null dates become Nothing, null flags become False and null
                    ' numbers become 0; for example a row whose Vl_Desconto is NULL yields
                    ' VlDesconto = 0 rather than an exception.
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Cd_PessoaUsuaria")) Then .CdPessoaUsuaria = drExtratoEletronicoCartaoEDI.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_Autorizacao")) Then .DsAutorizacao = drExtratoEletronicoCartaoEDI.Item("Ds_Autorizacao") Else .DsAutorizacao = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("No_Transacao")) Then .NoTransacao = drExtratoEletronicoCartaoEDI.Item("No_Transacao") Else .NoTransacao = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_MotivoRejeicao")) Then .DsMotivoRejeicao = drExtratoEletronicoCartaoEDI.Item("Ds_MotivoRejeicao") Else .DsMotivoRejeicao = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_NumeroCartao")) Then .DsNumeroCartao = drExtratoEletronicoCartaoEDI.Item("Ds_NumeroCartao") Else .DsNumeroCartao = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_Terminal")) Then .DsTerminal = drExtratoEletronicoCartaoEDI.Item("Ds_Terminal") Else .DsTerminal = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_TipoCaptura")) Then .DsTipoCaptura = drExtratoEletronicoCartaoEDI.Item("Ds_TipoCaptura") Else .DsTipoCaptura = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Dt_CapturaTransacao")) Then .DtCapturaTransacao = drExtratoEletronicoCartaoEDI.Item("Dt_CapturaTransacao") Else .DtCapturaTransacao = Nothing
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Dt_ComprovanteVenda")) Then .DtComprovanteVenda = drExtratoEletronicoCartaoEDI.Item("Dt_ComprovanteVenda") Else .DtComprovanteVenda = Nothing
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Dt_EmissaoArquivo")) Then .DtEmissaoArquivo = drExtratoEletronicoCartaoEDI.Item("Dt_EmissaoArquivo") Else .DtEmissaoArquivo = Nothing
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Dt_ResumoVenda")) Then .DtResumoVenda = drExtratoEletronicoCartaoEDI.Item("Dt_ResumoVenda") Else .DtResumoVenda = Nothing
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ic_Sincronizado")) Then .IcSincronizado = drExtratoEletronicoCartaoEDI.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Id_LancamentoEDI")) Then .IdLancamentoEDI = drExtratoEletronicoCartaoEDI.Item("Id_LancamentoEDI") Else .IdLancamentoEDI = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Id_ResumoEletronicoCartaoEDI")) Then .IdResumoEletronicoCartaoEDI = drExtratoEletronicoCartaoEDI.Item("Id_ResumoEletronicoCartaoEDI") Else .IdResumoEletronicoCartaoEDI = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Vl_ComprovanteVenda")) Then .VlComprovanteVenda = drExtratoEletronicoCartaoEDI.Item("Vl_ComprovanteVenda") Else .VlComprovanteVenda = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Vl_Desconto")) Then .VlDesconto = drExtratoEletronicoCartaoEDI.Item("Vl_Desconto") Else .VlDesconto = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Vl_Liquido")) Then .VlLiquido = drExtratoEletronicoCartaoEDI.Item("Vl_Liquido") Else .VlLiquido = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ic_Duplicado")) Then .IcDuplicado = drExtratoEletronicoCartaoEDI.Item("Ic_Duplicado") Else .IcDuplicado = False
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("No_CheckSum")) Then .NoCheckSum = drExtratoEletronicoCartaoEDI.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
                ' One BO per reader row, in the order the DAL returns them.
                ExtratoEletronicoCartaoEDI.Add(ExtratoEDI)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not drExtratoEletronicoCartaoEDI Is Nothing Then
                drExtratoEletronicoCartaoEDI.Close()
            End If
        End Try

        Return ExtratoEletronicoCartaoEDI
    End Function

    ''' <summary>
    ''' Returns the first row the DAL's _obter yields for the three keys, or Nothing when no row is
    ''' found; extra rows beyond the first are not read.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef IdLancamentoEDI As Integer, ByRef IdResumoEletronicoCartaoEDI As Integer) As ExtratoEletronicoCartaoEDIBO
        ' For Integer parameters Nothing equals 0, so this throws only when all three keys are 0;
        ' for example (5, 0, 0) passes and (0, 0, 0) throws.
        If CdPessoaUsuaria = Nothing And IdLancamentoEDI = Nothing And IdResumoEletronicoCartaoEDI = Nothing Then Throw New Exception("Erro na consulta da ExtratoEletronicoCartaoEDI, não foi informado o código para pesquisa")

        Dim ExtratoEletronicoCartaoEDIDAL As IExtratoEletronicoCartaoEDIDAL = FabricaDeDados.FabricarExtratoEletronicoCartaoEDIDAL
        Dim drExtratoEletronicoCartaoEDI As Common.DbDataReader

        Dim ExtratoEletronicoCartaoEDI As ExtratoEletronicoCartaoEDIBO = Nothing

        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drExtratoEletronicoCartaoEDI = ExtratoEletronicoCartaoEDIDAL._obter(Me.BDados, CdPessoaUsuaria, IdLancamentoEDI, IdResumoEletronicoCartaoEDI)

            ' A single Read: the first row is mapped and the reader is closed in Finally, so no
            ' later rows are examined.
            If drExtratoEletronicoCartaoEDI.Read() Then
                Dim ExtratoEDI As New ExtratoEletronicoCartaoEDIBO(Me.BDados)
                With ExtratoEDI

                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Cd_PessoaUsuaria")) Then .CdPessoaUsuaria = drExtratoEletronicoCartaoEDI.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_Autorizacao")) Then .DsAutorizacao = drExtratoEletronicoCartaoEDI.Item("Ds_Autorizacao") Else .DsAutorizacao = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("No_Transacao")) Then .NoTransacao = drExtratoEletronicoCartaoEDI.Item("No_Transacao") Else .NoTransacao = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_MotivoRejeicao")) Then .DsMotivoRejeicao = drExtratoEletronicoCartaoEDI.Item("Ds_MotivoRejeicao") Else .DsMotivoRejeicao = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_NumeroCartao")) Then .DsNumeroCartao = drExtratoEletronicoCartaoEDI.Item("Ds_NumeroCartao") Else .DsNumeroCartao = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_Terminal")) Then .DsTerminal = drExtratoEletronicoCartaoEDI.Item("Ds_Terminal") Else .DsTerminal = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_TipoCaptura")) Then .DsTipoCaptura = drExtratoEletronicoCartaoEDI.Item("Ds_TipoCaptura") Else .DsTipoCaptura = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Dt_CapturaTransacao")) Then .DtCapturaTransacao = drExtratoEletronicoCartaoEDI.Item("Dt_CapturaTransacao") Else .DtCapturaTransacao = Nothing
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Dt_ComprovanteVenda")) Then .DtComprovanteVenda = drExtratoEletronicoCartaoEDI.Item("Dt_ComprovanteVenda") Else .DtComprovanteVenda = Nothing
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Dt_EmissaoArquivo")) Then .DtEmissaoArquivo = drExtratoEletronicoCartaoEDI.Item("Dt_EmissaoArquivo") Else .DtEmissaoArquivo = Nothing
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Dt_ResumoVenda")) Then .DtResumoVenda = drExtratoEletronicoCartaoEDI.Item("Dt_ResumoVenda") Else .DtResumoVenda = Nothing
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ic_Sincronizado")) Then .IcSincronizado = drExtratoEletronicoCartaoEDI.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Id_LancamentoEDI")) Then .IdLancamentoEDI = drExtratoEletronicoCartaoEDI.Item("Id_LancamentoEDI") Else .IdLancamentoEDI = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Id_ResumoEletronicoCartaoEDI")) Then .IdResumoEletronicoCartaoEDI = drExtratoEletronicoCartaoEDI.Item("Id_ResumoEletronicoCartaoEDI") Else .IdResumoEletronicoCartaoEDI = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Vl_ComprovanteVenda")) Then .VlComprovanteVenda = drExtratoEletronicoCartaoEDI.Item("Vl_ComprovanteVenda") Else .VlComprovanteVenda = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Vl_Desconto")) Then .VlDesconto = drExtratoEletronicoCartaoEDI.Item("Vl_Desconto") Else .VlDesconto = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Vl_Liquido")) Then .VlLiquido = drExtratoEletronicoCartaoEDI.Item("Vl_Liquido") Else .VlLiquido = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ic_Duplicado")) Then .IcDuplicado = drExtratoEletronicoCartaoEDI.Item("Ic_Duplicado") Else .IcDuplicado = False
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("No_CheckSum")) Then .NoCheckSum = drExtratoEletronicoCartaoEDI.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
                ExtratoEletronicoCartaoEDI = ExtratoEDI
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not drExtratoEletronicoCartaoEDI Is Nothing Then
                drExtratoEletronicoCartaoEDI.Close()
            End If
        End Try

        Return ExtratoEletronicoCartaoEDI
    End Function

    ''' <summary>
    ''' Friend variant of Consultar with the same mapping but no AbrirConexao or FecharConexao; the
    ''' caller must already have opened BDados and keeps it open afterwards, which lets it run
    ''' inside a caller's connection or transaction.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal IdLancamentoEDI As Integer = 0, Optional ByVal IdResumoEletronicoCartaoEDI As Integer = 0) As List(Of ExtratoEletronicoCartaoEDIBO)
        Dim ExtratoEletronicoCartaoEDIDAL As IExtratoEletronicoCartaoEDIDAL = FabricaDeDados.FabricarExtratoEletronicoCartaoEDIDAL
        Dim drExtratoEletronicoCartaoEDI As Common.DbDataReader = Nothing

        Dim ExtratoEletronicoCartaoEDI As New List(Of ExtratoEletronicoCartaoEDIBO)

        Try

            ' The access check still runs here, and it also uses BDados, which is why the
            ' connection must be open before this method is called.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drExtratoEletronicoCartaoEDI = ExtratoEletronicoCartaoEDIDAL._consultar(Me.BDados, CdPessoaUsuaria, IdLancamentoEDI, IdResumoEletronicoCartaoEDI)
            While (drExtratoEletronicoCartaoEDI.Read())
                Dim ExtratoEDI As New ExtratoEletronicoCartaoEDIBO(Me.BDados)
                With ExtratoEDI
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Cd_PessoaUsuaria")) Then .CdPessoaUsuaria = drExtratoEletronicoCartaoEDI.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_Autorizacao")) Then .DsAutorizacao = drExtratoEletronicoCartaoEDI.Item("Ds_Autorizacao") Else .DsAutorizacao = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("No_Transacao")) Then .NoTransacao = drExtratoEletronicoCartaoEDI.Item("No_Transacao") Else .NoTransacao = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_MotivoRejeicao")) Then .DsMotivoRejeicao = drExtratoEletronicoCartaoEDI.Item("Ds_MotivoRejeicao") Else .DsMotivoRejeicao = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_NumeroCartao")) Then .DsNumeroCartao = drExtratoEletronicoCartaoEDI.Item("Ds_NumeroCartao") Else .DsNumeroCartao = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_Terminal")) Then .DsTerminal = drExtratoEletronicoCartaoEDI.Item("Ds_Terminal") Else .DsTerminal = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_TipoCaptura")) Then .DsTipoCaptura = drExtratoEletronicoCartaoEDI.Item("Ds_TipoCaptura") Else .DsTipoCaptura = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Dt_CapturaTransacao")) Then .DtCapturaTransacao = drExtratoEletronicoCartaoEDI.Item("Dt_CapturaTransacao") Else .DtCapturaTransacao = Nothing
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Dt_ComprovanteVenda")) Then .DtComprovanteVenda = drExtratoEletronicoCartaoEDI.Item("Dt_ComprovanteVenda") Else .DtComprovanteVenda = Nothing
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Dt_EmissaoArquivo")) Then .DtEmissaoArquivo = drExtratoEletronicoCartaoEDI.Item("Dt_EmissaoArquivo") Else .DtEmissaoArquivo = Nothing
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Dt_ResumoVenda")) Then .DtResumoVenda = drExtratoEletronicoCartaoEDI.Item("Dt_ResumoVenda") Else .DtResumoVenda = Nothing
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ic_Sincronizado")) Then .IcSincronizado = drExtratoEletronicoCartaoEDI.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Id_LancamentoEDI")) Then .IdLancamentoEDI = drExtratoEletronicoCartaoEDI.Item("Id_LancamentoEDI") Else .IdLancamentoEDI = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Id_ResumoEletronicoCartaoEDI")) Then .IdResumoEletronicoCartaoEDI = drExtratoEletronicoCartaoEDI.Item("Id_ResumoEletronicoCartaoEDI") Else .IdResumoEletronicoCartaoEDI = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Vl_ComprovanteVenda")) Then .VlComprovanteVenda = drExtratoEletronicoCartaoEDI.Item("Vl_ComprovanteVenda") Else .VlComprovanteVenda = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Vl_Desconto")) Then .VlDesconto = drExtratoEletronicoCartaoEDI.Item("Vl_Desconto") Else .VlDesconto = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Vl_Liquido")) Then .VlLiquido = drExtratoEletronicoCartaoEDI.Item("Vl_Liquido") Else .VlLiquido = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ic_Duplicado")) Then .IcDuplicado = drExtratoEletronicoCartaoEDI.Item("Ic_Duplicado") Else .IcDuplicado = False
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("No_CheckSum")) Then .NoCheckSum = drExtratoEletronicoCartaoEDI.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
                ExtratoEletronicoCartaoEDI.Add(ExtratoEDI)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection is left to the caller that opened it.
            If Not drExtratoEletronicoCartaoEDI Is Nothing Then
                drExtratoEletronicoCartaoEDI.Close()
            End If
        End Try

        Return ExtratoEletronicoCartaoEDI
    End Function

    ''' <summary>
    ''' Friend variant of Obter that relies on an already opened BDados and leaves it open; it
    ''' returns Nothing when no row matches.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef IdLancamentoEDI As Integer, ByRef IdResumoEletronicoCartaoEDI As Integer) As ExtratoEletronicoCartaoEDIBO

        ' Same rule as Obter: all three keys equal to 0 makes it throw before any database work.
        If CdPessoaUsuaria = Nothing And IdLancamentoEDI = Nothing And IdResumoEletronicoCartaoEDI = Nothing Then Throw New Exception("Erro na consulta da ExtratoEletronicoCartaoEDI, não foi informado o código para pesquisa")

        Dim ExtratoEletronicoCartaoEDIDAL As IExtratoEletronicoCartaoEDIDAL = FabricaDeDados.FabricarExtratoEletronicoCartaoEDIDAL
        Dim drExtratoEletronicoCartaoEDI As Common.DbDataReader

        Dim ExtratoEletronicoCartaoEDI As ExtratoEletronicoCartaoEDIBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drExtratoEletronicoCartaoEDI = ExtratoEletronicoCartaoEDIDAL._obter(Me.BDados, CdPessoaUsuaria, IdLancamentoEDI, IdResumoEletronicoCartaoEDI)

            If drExtratoEletronicoCartaoEDI.Read() Then
                Dim ExtratoEDI As New ExtratoEletronicoCartaoEDIBO(Me.BDados)
                With ExtratoEDI

                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Cd_PessoaUsuaria")) Then .CdPessoaUsuaria = drExtratoEletronicoCartaoEDI.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_Autorizacao")) Then .DsAutorizacao = drExtratoEletronicoCartaoEDI.Item("Ds_Autorizacao") Else .DsAutorizacao = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("No_Transacao")) Then .NoTransacao = drExtratoEletronicoCartaoEDI.Item("No_Transacao") Else .NoTransacao = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_MotivoRejeicao")) Then .DsMotivoRejeicao = drExtratoEletronicoCartaoEDI.Item("Ds_MotivoRejeicao") Else .DsMotivoRejeicao = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_NumeroCartao")) Then .DsNumeroCartao = drExtratoEletronicoCartaoEDI.Item("Ds_NumeroCartao") Else .DsNumeroCartao = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_Terminal")) Then .DsTerminal = drExtratoEletronicoCartaoEDI.Item("Ds_Terminal") Else .DsTerminal = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_TipoCaptura")) Then .DsTipoCaptura = drExtratoEletronicoCartaoEDI.Item("Ds_TipoCaptura") Else .DsTipoCaptura = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Dt_CapturaTransacao")) Then .DtCapturaTransacao = drExtratoEletronicoCartaoEDI.Item("Dt_CapturaTransacao") Else .DtCapturaTransacao = Nothing
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Dt_ComprovanteVenda")) Then .DtComprovanteVenda = drExtratoEletronicoCartaoEDI.Item("Dt_ComprovanteVenda") Else .DtComprovanteVenda = Nothing
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Dt_EmissaoArquivo")) Then .DtEmissaoArquivo = drExtratoEletronicoCartaoEDI.Item("Dt_EmissaoArquivo") Else .DtEmissaoArquivo = Nothing
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Dt_ResumoVenda")) Then .DtResumoVenda = drExtratoEletronicoCartaoEDI.Item("Dt_ResumoVenda") Else .DtResumoVenda = Nothing
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ic_Sincronizado")) Then .IcSincronizado = drExtratoEletronicoCartaoEDI.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Id_LancamentoEDI")) Then .IdLancamentoEDI = drExtratoEletronicoCartaoEDI.Item("Id_LancamentoEDI") Else .IdLancamentoEDI = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Id_ResumoEletronicoCartaoEDI")) Then .IdResumoEletronicoCartaoEDI = drExtratoEletronicoCartaoEDI.Item("Id_ResumoEletronicoCartaoEDI") Else .IdResumoEletronicoCartaoEDI = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Vl_ComprovanteVenda")) Then .VlComprovanteVenda = drExtratoEletronicoCartaoEDI.Item("Vl_ComprovanteVenda") Else .VlComprovanteVenda = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Vl_Desconto")) Then .VlDesconto = drExtratoEletronicoCartaoEDI.Item("Vl_Desconto") Else .VlDesconto = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Vl_Liquido")) Then .VlLiquido = drExtratoEletronicoCartaoEDI.Item("Vl_Liquido") Else .VlLiquido = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ic_Duplicado")) Then .IcDuplicado = drExtratoEletronicoCartaoEDI.Item("Ic_Duplicado") Else .IcDuplicado = False
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("No_CheckSum")) Then .NoCheckSum = drExtratoEletronicoCartaoEDI.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
                ExtratoEletronicoCartaoEDI = ExtratoEDI
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not drExtratoEletronicoCartaoEDI Is Nothing Then
                drExtratoEletronicoCartaoEDI.Close()
            End If
        End Try

        Return ExtratoEletronicoCartaoEDI
    End Function

    ''' <summary>
    ''' Saves only the BOs that report FoiAtualizado, all within one new transaction; if any _salvar
    ''' throws, Complete is skipped and the whole batch is rolled back when the scope is disposed.
    ''' </summary>
    Public Sub Salvar(ByRef ExtratoEletronicoCartaoEDIBO As List(Of ExtratoEletronicoCartaoEDIBO))
        Try
            Me.BDados.AbrirConexao()
            ' Permission is checked under the connection opened just above, before any transaction
            ' exists.
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' The connection is closed and reopened inside the scope so that the one used for
            ' saving is opened under the new ambient transaction and can take part in it.
            Me.BDados.FecharConexao()
            ' RequiresNew starts a transaction of its own even when the caller already has one, so
            ' this batch commits or rolls back independently of the caller.
            Using scCreditoConta As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                For Each ExtratoEletronicoCartaoEDI As ExtratoEletronicoCartaoEDIBO In ExtratoEletronicoCartaoEDIBO
                    ' Unchanged items are skipped; for example a list of three BOs where only one
                    ' reports FoiAtualizado results in a single _salvar call.
                    If ExtratoEletronicoCartaoEDI.FoiAtualizado() Then
                        ' Each BO is bound to this object's BancoDeDados before saving, so all
                        ' saves use the connection opened inside the scope.
                        ExtratoEletronicoCartaoEDI.DefinirBDados(Me.BDados)
                        ExtratoEletronicoCartaoEDI._salvar()
                    End If
                Next

                ' Complete is reached only after every item saved without error; without it,
                ' disposing the scope rolls back every save in the loop.
                scCreditoConta.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Saves one BO in its own new transaction; unlike the list overload it does not check
    ''' FoiAtualizado, so _salvar always runs.
    ''' </summary>
    Public Sub Salvar(ByRef ExtratoEletronicoCartaoEDIBO As ExtratoEletronicoCartaoEDIBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            Me.BDados.FecharConexao()
            Using scCreditoConta As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ' Binding the BO to BDados makes _salvar use the connection opened inside the
                ' transaction scope.
                ExtratoEletronicoCartaoEDIBO.DefinirBDados(Me.BDados)
                ExtratoEletronicoCartaoEDIBO._salvar()

                scCreditoConta.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the "Alterar" permission and returns a new, empty BO bound to this object's
    ''' BancoDeDados; the connection is closed by Finally after the return value is built.
    ''' </summary>
    Public Function Novo() As ExtratoEletronicoCartaoEDIBO
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Return New ExtratoEletronicoCartaoEDIBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one BO without a transaction scope and returns the Integer produced by the BO's
    ''' _incluir.
    ''' </summary>
    Public Function Incluir(ByRef ExtratoEletronicoCartaoEDI As ExtratoEletronicoCartaoEDIBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            ExtratoEletronicoCartaoEDI.DefinirBDados(Me.BDados)
            ' The value of _incluir is returned from inside Try, and Finally still closes the
            ' connection before the caller receives it.
            Return ExtratoEletronicoCartaoEDI._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Alters one BO on this object's connection without a transaction scope; errors from _alterar
    ''' reach the caller after the connection is closed.
    ''' </summary>
    Public Sub Alterar(ByRef ExtratoEletronicoCartaoEDI As ExtratoEletronicoCartaoEDIBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            ExtratoEletronicoCartaoEDI.DefinirBDados(Me.BDados)
            ExtratoEletronicoCartaoEDI._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every BO in the list inside one new transaction, so either all deletions commit or
    ''' none do.
    ''' </summary>
    Public Sub Excluir(ByRef ExtratoEletronicoCartaoEDIBO As List(Of ExtratoEletronicoCartaoEDIBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            ' Closed and reopened inside the scope for the same reason as in Salvar: the
            ' connection that deletes must be opened under the new transaction.
            Me.BDados.FecharConexao()
            Using scCreditoConta As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ' Unlike the list Salvar, there is no FoiAtualizado check here; each item in the
                ' list is deleted.
                For Each ExtratoEletronicoCartaoEDI As ExtratoEletronicoCartaoEDIBO In ExtratoEletronicoCartaoEDIBO
                        ExtratoEletronicoCartaoEDI.DefinirBDados(Me.BDados)
                        ExtratoEletronicoCartaoEDI._excluir()
                Next

                ' Reached only if every _excluir succeeded; an exception skips it and the scope
                ' rolls back all deletions.
                scCreditoConta.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a single BO in its own new transaction, with the same permission check and reconnect
    ''' sequence as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef ExtratoEletronicoCartaoEDIBO As ExtratoEletronicoCartaoEDIBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            Me.BDados.FecharConexao()
            Using scCreditoConta As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ExtratoEletronicoCartaoEDIBO.DefinirBDados(Me.BDados)
                ExtratoEletronicoCartaoEDIBO._excluir()

                scCreditoConta.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Lazily builds the system user used for the controller, filling name and password from
    ''' Comum.Constante and a fixed controller name; later calls return the same cached instance.
    ''' </summary>
    Public Function UsuarioControladorVO() As Comum.UsuarioVO
        If Me._usuarioControladorVO Is Nothing Then
            Me._usuarioControladorVO = New Comum.UsuarioVO
            Me._usuarioControladorVO.NmUsuario = Comum.Constante.USUARIOSISTEMA
            Me._usuarioControladorVO.DsSenha = Comum.Constante.SENHAUSUARIOSISTEMA
            Me._usuarioControladorVO.NmControlador = "ServidorBriviLio38"
        End If

        Return Me._usuarioControladorVO
    End Function

    ''' <summary>
    ''' Creates the controller once, on first use, with the system user from UsuarioControladorVO
    ''' rather than the caller's user, then returns the cached one.
    ''' </summary>
    Public Function ArquivoEDIBP() As Controlador.ArquivoEDIBP
        If Me._arquivoEDIBP Is Nothing Then Me._arquivoEDIBP = New Controlador.ArquivoEDIBP(Me.UsuarioControladorVO)
        Return Me._arquivoEDIBP
    End Function


    ''' <summary>
    ''' Checks an operation name against a fixed list; each of "Consultar", "Incluir", "Alterar",
    ''' "Excluir" and "Imprimir" returns True, and any other name throws ErroGenericoException with
    ''' that name in the message.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim dsPermissao As Boolean = False
        ' The user is loaded through Contexto with this object's BancoDeDados, so every caller of
        ' this method must have opened the connection first.
        Dim Usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        ' Matching is on the exact string, so a differently cased or spelled name such as
        ' "consultar" falls to Case Else and throws.
        Select Case dsMetodo
            Case "Consultar"
                dsPermissao = True
            Case "Incluir"
                dsPermissao = True
            Case "Alterar"
                dsPermissao = True
            Case "Excluir"
                dsPermissao = True
            Case "Imprimir"
                dsPermissao = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return dsPermissao
    End Function


    ''' <summary>
    ''' Fetches card sale statement records from the controller for a CPF/CGC value and a launch id,
    ''' and turns each returned VO into a BO bound to this object's BancoDeDados; nothing is written
    ''' to the database here.
    ''' </summary>
    Public Function ObterExtratoEletronicoCartaoEDI(ByVal CdCgcCpf As String, ByVal IdLancamentoEDI As Integer) As List(Of ExtratoEletronicoCartaoEDIBO)

        Dim ListaExtratoEletronicoCartaoEDI As New List(Of Comum.ResumoEletronicoCartaoEDIVO)
        Dim ListaExtratoEletronicoCartaoEDIBO As New List(Of ExtratoEletronicoCartaoEDIBO)

        Dim ListaExtratoEletronicoCartaoEDIBOFiltrado As New List(Of ExtratoEletronicoCartaoEDIBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The controller comes from the ArquivoEDIBP function, which creates it on the first
            ' call with the system user.
            ListaExtratoEletronicoCartaoEDI = ArquivoEDIBP.ObterExtratoEletronicoVendaCartaoEDI(CdCgcCpf, IdLancamentoEDI)

            For Each ExtratoEletEDI As Comum.ResumoEletronicoCartaoEDIVO In ListaExtratoEletronicoCartaoEDI

                Dim ExtratoEDI As New ExtratoEletronicoCartaoEDIBO(Me.BDados)
                With ExtratoEDI


                    ' The person code comes from Contexto, not from the VO, so every BO in the
                    ' result carries the current context's code regardless of what the controller
                    ' returned.
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    ' Only the fields below are copied; IcSincronizado, IcDuplicado, NoCheckSum
                    ' and IdResumoEletronicoCartaoEDI are not assigned and keep whatever the BO
                    ' constructor sets.
                    .DsAutorizacao = ExtratoEletEDI.DsAutorizacao
                    .NoTransacao = ExtratoEletEDI.NoTransacao
                    .DsMotivoRejeicao = ExtratoEletEDI.DsMotivoRejeicao
                    .DsNumeroCartao = ExtratoEletEDI.DsNumeroCartao
                    .DsTerminal = ExtratoEletEDI.DsTerminal
                    .DsTipoCaptura = ExtratoEletEDI.DsTipoCaptura
                    .DtCapturaTransacao = ExtratoEletEDI.DtCapturaTransacao
                    .DtComprovanteVenda = ExtratoEletEDI.DtComprovanteVenda
                    .DtEmissaoArquivo = ExtratoEletEDI.DtEmissaoArquivo
                    .DtResumoVenda = ExtratoEletEDI.DtResumoVenda
                    .IdLancamentoEDI = ExtratoEletEDI.IdLancamentoEDI
                    .VlComprovanteVenda = ExtratoEletEDI.VlComprovanteVenda
                    .VlDesconto = ExtratoEletEDI.VlDesconto
                    .VlLiquido = ExtratoEletEDI.VlLiquido


                End With

                ' Every VO returned by the controller produces one BO, in the same order; none are
                ' dropped.
                ListaExtratoEletronicoCartaoEDIBOFiltrado.Add(ExtratoEDI)

            Next


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

        Return ListaExtratoEletronicoCartaoEDIBOFiltrado
    End Function


    ''' <summary>
    ''' Returns the DAL's last launch id for these statements; unlike the other reads, it runs no
    ''' access check, only opening and closing the connection around the DAL call.
    ''' </summary>
    Public Function ObterUltimoIdLancamentoEDINoExtratoEletronicoCartaoEDI() As Integer
        Dim ExtratoEletronicoCartaoEDIDAL As IExtratoEletronicoCartaoEDIDAL = FabricaDeDados.FabricarExtratoEletronicoCartaoEDIDAL
        Dim IdLancamentoEDI As Integer
        Try
            Me.BDados.AbrirConexao()
            IdLancamentoEDI = ExtratoEletronicoCartaoEDIDAL._obterUltimoIdLancamentoEDINoExtratoEletronicoCartaoEDI(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
        Return IdLancamentoEDI
    End Function


    'cria lista de extrato
    Public Function ConsultarExtratoEletronicoCartaoEDI(ByVal CdPessoalUsuaria As Integer, NoTipoResumoVenda As Integer, DtInicial As Date, DtFinal As Date, Optional IdBandeira As Integer = -1, Optional IdAdministradoraCartao As Integer = 0) As List(Of ExtratoEletronicoCartaoEDIBO)

        ' Reads statements for a person, summary type and date range; IdBandeira defaults to -1
        ' and IdAdministradoraCartao to 0, and both are passed to the DAL unchanged, so their
        ' meaning as filters is decided there.
        Dim ExtratoEletronicoCartaoEDIDAL As IExtratoEletronicoCartaoEDIDAL = FabricaDeDados.FabricarExtratoEletronicoCartaoEDIDAL
        Dim drExtratoEletronicoCartaoEDI As Common.DbDataReader = Nothing

        Dim ExtratoEletronicoCartaoEDI As New List(Of ExtratoEletronicoCartaoEDIBO)

        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The reader comes from the DAL's _consultarExtratoEletronicoCartaoEDI instead of
            ' _consultar, so its column set can differ from the other queries.
            drExtratoEletronicoCartaoEDI = ExtratoEletronicoCartaoEDIDAL._consultarExtratoEletronicoCartaoEDI(Me.BDados, CdPessoalUsuaria, NoTipoResumoVenda, DtInicial, DtFinal, IdBandeira, IdAdministradoraCartao)

            While (drExtratoEletronicoCartaoEDI.Read())
                Dim ExtratoEDI As New ExtratoEletronicoCartaoEDIBO(Me.BDados)

                With ExtratoEDI
                    ' Same DBNull-to-default mapping as Consultar, but Ic_Sincronizado,
                    ' Id_ResumoEletronicoCartaoEDI and Ic_Duplicado are not read, so those BO
                    ' properties are never set from this query.
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Cd_PessoaUsuaria")) Then .CdPessoaUsuaria = drExtratoEletronicoCartaoEDI.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_Autorizacao")) Then .DsAutorizacao = drExtratoEletronicoCartaoEDI.Item("Ds_Autorizacao") Else .DsAutorizacao = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("No_Transacao")) Then .NoTransacao = drExtratoEletronicoCartaoEDI.Item("No_Transacao") Else .NoTransacao = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_MotivoRejeicao")) Then .DsMotivoRejeicao = drExtratoEletronicoCartaoEDI.Item("Ds_MotivoRejeicao") Else .DsMotivoRejeicao = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_NumeroCartao")) Then .DsNumeroCartao = drExtratoEletronicoCartaoEDI.Item("Ds_NumeroCartao") Else .DsNumeroCartao = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_Terminal")) Then .DsTerminal = drExtratoEletronicoCartaoEDI.Item("Ds_Terminal") Else .DsTerminal = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Ds_TipoCaptura")) Then .DsTipoCaptura = drExtratoEletronicoCartaoEDI.Item("Ds_TipoCaptura") Else .DsTipoCaptura = String.Empty
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Dt_CapturaTransacao")) Then .DtCapturaTransacao = drExtratoEletronicoCartaoEDI.Item("Dt_CapturaTransacao") Else .DtCapturaTransacao = Nothing
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Dt_ComprovanteVenda")) Then .DtComprovanteVenda = drExtratoEletronicoCartaoEDI.Item("Dt_ComprovanteVenda") Else .DtComprovanteVenda = Nothing
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Dt_EmissaoArquivo")) Then .DtEmissaoArquivo = drExtratoEletronicoCartaoEDI.Item("Dt_EmissaoArquivo") Else .DtEmissaoArquivo = Nothing
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Dt_ResumoVenda")) Then .DtResumoVenda = drExtratoEletronicoCartaoEDI.Item("Dt_ResumoVenda") Else .DtResumoVenda = Nothing
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Id_LancamentoEDI")) Then .IdLancamentoEDI = drExtratoEletronicoCartaoEDI.Item("Id_LancamentoEDI") Else .IdLancamentoEDI = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Vl_ComprovanteVenda")) Then .VlComprovanteVenda = drExtratoEletronicoCartaoEDI.Item("Vl_ComprovanteVenda") Else .VlComprovanteVenda = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Vl_Desconto")) Then .VlDesconto = drExtratoEletronicoCartaoEDI.Item("Vl_Desconto") Else .VlDesconto = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("Vl_Liquido")) Then .VlLiquido = drExtratoEletronicoCartaoEDI.Item("Vl_Liquido") Else .VlLiquido = 0
                    If Not IsDBNull(drExtratoEletronicoCartaoEDI.Item("No_CheckSum")) Then .NoCheckSum = drExtratoEletronicoCartaoEDI.Item("No_CheckSum") Else .NoCheckSum = 0

                End With
                ' One BO per returned row; an empty result returns an empty list.
                ExtratoEletronicoCartaoEDI.Add(ExtratoEDI)
            End While


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not drExtratoEletronicoCartaoEDI Is Nothing Then
                drExtratoEletronicoCartaoEDI.Close()
            End If
        End Try

        Return ExtratoEletronicoCartaoEDI
    End Function

    ''' <summary>
    ''' Opens the connection and asks the DAL to update statements for one person code; no access
    ''' check runs and no transaction scope is used.
    ''' </summary>
    Public Sub AtualizaExtratoEletronicoCartaoEDI(ByVal CdPessoaUsuaria As Integer)
        Dim ExtratoEletronicoCartaoEDIDAL As IExtratoEletronicoCartaoEDIDAL = FabricaDeDados.FabricarExtratoEletronicoCartaoEDIDAL
        Try
            Me.BDados.AbrirConexao()

            ' What is updated is decided entirely by the DAL's _atualizaExtratoEletronicoCartaoEDI
            ' for this CdPessoaUsuaria.
            ExtratoEletronicoCartaoEDIDAL._atualizaExtratoEletronicoCartaoEDI(Me.BDados, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Same DAL update as AtualizaExtratoEletronicoCartaoEDI but without opening or closing the
    ''' connection, so BDados must already be open when it is called.
    ''' </summary>
    Private Sub _AtualizaExtratoEletronicoCartaoEDI(ByVal CdPessoaUsuaria As Integer)
        Dim ExtratoEletronicoCartaoEDIDAL As IExtratoEletronicoCartaoEDIDAL = FabricaDeDados.FabricarExtratoEletronicoCartaoEDIDAL
        Try

            ' Runs on whatever connection and transaction state BDados is in at the moment of the
            ' call.
            ExtratoEletronicoCartaoEDIDAL._atualizaExtratoEletronicoCartaoEDI(Me.BDados, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex

        End Try
    End Sub

End Class
