''' <summary>
''' Serves emitted CTRC records to callers. Each public method opens the BancoDeDados connection,
''' checks the operation name through _acessoPermitido, does its work and closes the connection in
''' Finally. Reads go through the ICTRCEmitidoDAL built by FabricaDeDados, and each reader row is
''' copied into a CTRCEmitidoBO. Writes are handed to the BO itself: the BP binds its BancoDeDados
''' with DefinirBDados and then calls _salvar, _incluir, _alterar or _excluir, and Salvar and
''' Excluir run that work inside a new TransactionScope. The Friend constructor and the Friend
''' _consultar and _obter let other business code reuse a connection that is already open, because
''' those two methods never open or close it.
''' </summary>
Public Class CTRCEmitidoBP

    ''' <summary>
    ''' Connection wrapper used by every call on this instance and handed to each CTRCEmitidoBO it
    ''' creates or saves. Only the constructors set it, and it is exposed read-only through BDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    Public Event AndamentoCTRCEmitido(ByVal DsAndamento As String)

    ''' <summary>
    ''' Throws on every call, so an instance can only be built with a module and a user through one
    ''' of the other two constructors.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CTRCEmitidoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a new BancoDeDados for the given module, passing an empty string as the second
    ''' argument. Each listed module is forwarded as itself. An enum value that is not listed leaves
    ''' _BDados as Nothing, and the first AbrirConexao in any public method then fails with a
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.acesso
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.acesso, "")
            Case Comum.Enumerador.ModuloSistema.comissao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.comissao, "")
            Case Comum.Enumerador.ModuloSistema.eds
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.eds, "")
            Case Comum.Enumerador.ModuloSistema.boleto
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.boleto, "")
            Case Comum.Enumerador.ModuloSistema.frota
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.frota, "")
            Case Comum.Enumerador.ModuloSistema.mdfe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.mdfe, "")
            Case Comum.Enumerador.ModuloSistema.nfe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.nfe, "")
            Case Comum.Enumerador.ModuloSistema.ofx
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ofx, "")
            Case Comum.Enumerador.ModuloSistema.recebedor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.recebedor, "")
            Case Comum.Enumerador.ModuloSistema.cte
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.cte, "")
            Case Comum.Enumerador.ModuloSistema.mve
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.mve, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados that the caller already holds, so this BP shares the caller's
    ''' connection and any transaction that connection is enlisted in. It pairs with _consultar and
    ''' _obter, which leave the connection state alone.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Reads every row the DAL returns into a new CTRCEmitidoBO and closes the connection and
    ''' reader afterwards. The three parameters default to 0 and are forwarded unchanged, so the DAL
    ''' decides what a 0 filter means. An empty result returns an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdPessoaUsuaria As Integer = 0, Optional CdTipoCtrc As Integer = 0, Optional NoCTRCEmitido As Integer = 0) As List(Of CTRCEmitidoBO)

        Dim ICTRCEmitidoDAL As ICTRCEmitidoDAL = FabricaDeDados.FabricarCTRCEmitidoDAL
        Dim Dr As Common.DbDataReader = Nothing
        Dim listaCTRCEmitidoBO As New List(Of CTRCEmitidoBO)
        Dim CTRCEmitidoBO As CTRCEmitidoBO
        Try
            ' The connection is opened before the permission check because _acessoPermitido passes
            ' BDados to the user lookup.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Only the first three filters come from the caller. The remaining two numeric filters
            ' and four date filters are fixed at 0 and Date.MinValue for every call.
            Dr = ICTRCEmitidoDAL._consultar(BDados, CdPessoaUsuaria, CdTipoCtrc, NoCTRCEmitido, 0, 0, Date.MinValue, Date.MinValue, Date.MinValue, Date.MinValue)
            While Dr.Read
                ' Each BO is bound to this BP's BancoDeDados, so it can later save or delete
                ' itself through the same wrapper.
                CTRCEmitidoBO = New CTRCEmitidoBO(BDados)
                With CTRCEmitidoBO 
                    ' A column is copied only when it is not DBNull. A null column sets the
                    ' property to Nothing, which VB turns into that property type's default value
                    ' (for example 0 for a number). Ds_ChaveCte is the exception and becomes
                    ' String.Empty. The names must match the columns the DAL query selects, or
                    ' indexing the reader throws.
                    If Dr("Cd_Cfop") IsNot DBNull.Value Then .CdCfop = Dr("Cd_Cfop") Else .CdCfop = Nothing
                    If Dr("Cd_Cliente") IsNot DBNull.Value Then .CdCliente = Dr("Cd_Cliente") Else .CdCliente = Nothing
                    If Dr("Cd_ClienteNF") IsNot DBNull.Value Then .CdClienteNF = Dr("Cd_ClienteNF") Else .CdClienteNF = Nothing
                    If Dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = Dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If Dr("Cd_TipoCtrc") IsNot DBNull.Value Then .CdTipoCtrc = Dr("Cd_TipoCtrc") Else .CdTipoCtrc = Nothing
                    If Dr("Cd_TipoNF") IsNot DBNull.Value Then .CdTipoNF = Dr("Cd_TipoNF") Else .CdTipoNF = Nothing
                    If Dr("Ds_ChaveCte") IsNot DBNull.Value Then .DsChaveCte = Dr("Ds_ChaveCte") Else .DsChaveCte = String.Empty
                    If Dr("Dt_EmissaoCTRCEmitido") IsNot DBNull.Value Then .DtEmissaoCTRCEmitido = Dr("Dt_EmissaoCTRCEmitido") Else .DtEmissaoCTRCEmitido = Nothing
                    If Dr("Dt_EmissaoNF") IsNot DBNull.Value Then .DtEmissaoNF = Dr("Dt_EmissaoNF") Else .DtEmissaoNF = Nothing
                    If Dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = Dr("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Dr("No_CTRCEmitido") IsNot DBNull.Value Then .NoCTRCEmitido = Dr("No_CTRCEmitido") Else .NoCTRCEmitido = Nothing
                    If Dr("No_ModalidadeFrete") IsNot DBNull.Value Then .NoModalidadeFrete = Dr("No_ModalidadeFrete") Else .NoModalidadeFrete = Nothing
                    If Dr("No_Nf") IsNot DBNull.Value Then .NoNf = Dr("No_Nf") Else .NoNf = Nothing
                    If Dr("Vl_BaseCalculoIcms") IsNot DBNull.Value Then .VlBaseCalculoIcms = Dr("Vl_BaseCalculoIcms") Else .VlBaseCalculoIcms = Nothing
                    If Dr("Vl_Frete") IsNot DBNull.Value Then .VlFrete = Dr("Vl_Frete") Else .VlFrete = Nothing
                    If Dr("Vl_Icms") IsNot DBNull.Value Then .VlIcms = Dr("Vl_Icms") Else .VlIcms = Nothing
                    If Dr("Vl_Isenta") IsNot DBNull.Value Then .VlIsenta = Dr("Vl_Isenta") Else .VlIsenta = Nothing
                    If Dr("Vl_Nf") IsNot DBNull.Value Then .VlNf = Dr("Vl_Nf") Else .VlNf = Nothing
                    If Dr("Vl_Outras") IsNot DBNull.Value Then .VlOutras = Dr("Vl_Outras") Else .VlOutras = Nothing
                    If Dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = Dr("No_CheckSum") Else .NoCheckSum = Nothing
                End With
                listaCTRCEmitidoBO.Add(CTRCEmitidoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is closed even when the permission
            ' check throws. Dr is still Nothing if the failure came before the DAL call, which is
            ' why it is tested before Close.
            BDados.FecharConexao()
            If Dr IsNot Nothing Then
                Dr.Close()
            End If
        End Try
        Return listaCTRCEmitidoBO
    End Function

    ''' <summary>
    ''' Returns the row that matches the three keys, or Nothing when the DAL returns no row. Only
    ''' the first row is read, even if more come back.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCtrc As Integer, ByRef NoCTRCEmitido As Integer) As CTRCEmitidoBO

        ' Comparing an Integer with Nothing compares it with 0. The call is therefore rejected
        ' only when all three keys are 0: (0, 0, 0) throws, while (0, 5, 0) goes on with only the
        ' CTRC type set. This check runs before any connection is opened.
        If CdPessoaUsuaria = Nothing And CdTipoCtrc = Nothing And NoCTRCEmitido = Nothing Then
            Throw New Exception("Erro na consulta da CTRCEmitido, não foi informado o código para pesquisa")
        End If
        Dim ICTRCEmitidoDAL As ICTRCEmitidoDAL = FabricaDeDados.FabricarCTRCEmitidoDAL
        Dim Dr As Common.DbDataReader
        Dim CTRCEmitidoBO As CTRCEmitidoBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Dr = ICTRCEmitidoDAL._obter(BDados, CdPessoaUsuaria, CdTipoCtrc, NoCTRCEmitido)
            ' A missing row leaves CTRCEmitidoBO as Nothing, and that is what the caller receives.
            If Dr.Read Then
                CTRCEmitidoBO = New CTRCEmitidoBO(BDados)
                With CTRCEmitidoBO
                    If Dr("Cd_Cfop") IsNot DBNull.Value Then .CdCfop = Dr("Cd_Cfop") Else .CdCfop = Nothing
                    If Dr("Cd_Cliente") IsNot DBNull.Value Then .CdCliente = Dr("Cd_Cliente") Else .CdCliente = Nothing
                    If Dr("Cd_ClienteNF") IsNot DBNull.Value Then .CdClienteNF = Dr("Cd_ClienteNF") Else .CdClienteNF = Nothing
                    If Dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = Dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If Dr("Cd_TipoCtrc") IsNot DBNull.Value Then .CdTipoCtrc = Dr("Cd_TipoCtrc") Else .CdTipoCtrc = Nothing
                    If Dr("Cd_TipoNF") IsNot DBNull.Value Then .CdTipoNF = Dr("Cd_TipoNF") Else .CdTipoNF = Nothing
                    If Dr("Ds_ChaveCte") IsNot DBNull.Value Then .DsChaveCte = Dr("Ds_ChaveCte") Else .DsChaveCte = String.Empty
                    If Dr("Dt_EmissaoCTRCEmitido") IsNot DBNull.Value Then .DtEmissaoCTRCEmitido = Dr("Dt_EmissaoCTRCEmitido") Else .DtEmissaoCTRCEmitido = Nothing
                    If Dr("Dt_EmissaoNF") IsNot DBNull.Value Then .DtEmissaoNF = Dr("Dt_EmissaoNF") Else .DtEmissaoNF = Nothing
                    If Dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = Dr("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Dr("No_CTRCEmitido") IsNot DBNull.Value Then .NoCTRCEmitido = Dr("No_CTRCEmitido") Else .NoCTRCEmitido = Nothing
                    If Dr("No_ModalidadeFrete") IsNot DBNull.Value Then .NoModalidadeFrete = Dr("No_ModalidadeFrete") Else .NoModalidadeFrete = Nothing
                    If Dr("No_Nf") IsNot DBNull.Value Then .NoNf = Dr("No_Nf") Else .NoNf = Nothing
                    If Dr("Vl_BaseCalculoIcms") IsNot DBNull.Value Then .VlBaseCalculoIcms = Dr("Vl_BaseCalculoIcms") Else .VlBaseCalculoIcms = Nothing
                    If Dr("Vl_Frete") IsNot DBNull.Value Then .VlFrete = Dr("Vl_Frete") Else .VlFrete = Nothing
                    If Dr("Vl_Icms") IsNot DBNull.Value Then .VlIcms = Dr("Vl_Icms") Else .VlIcms = Nothing
                    If Dr("Vl_Isenta") IsNot DBNull.Value Then .VlIsenta = Dr("Vl_Isenta") Else .VlIsenta = Nothing
                    If Dr("Vl_Nf") IsNot DBNull.Value Then .VlNf = Dr("Vl_Nf") Else .VlNf = Nothing
                    If Dr("Vl_Outras") IsNot DBNull.Value Then .VlOutras = Dr("Vl_Outras") Else .VlOutras = Nothing
                    If Dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = Dr("No_CheckSum") Else .NoCheckSum = Nothing
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Dr IsNot Nothing Then
                Dr.Close()
            End If
        End Try
        Return CTRCEmitidoBO
    End Function

    '''''''''método interno para a regra de negócio

    Friend Function _consultar(Optional CdPessoaUsuaria As Integer = 0, Optional CdTipoCtrc As Integer = 0, Optional NoCTRCEmitido As Integer = 0) As List(Of CTRCEmitidoBO)

        ' Uses the same mapping as Consultar but never opens or closes the connection. The caller
        ' must already have opened BDados, usually after building this BP with the Friend
        ' constructor, and the caller keeps ownership of it. This lets the read run on the
        ' caller's connection and inside any transaction that connection is enlisted in.
        Dim ICTRCEmitidoDAL As ICTRCEmitidoDAL = FabricaDeDados.FabricarCTRCEmitidoDAL
        Dim Dr As Common.DbDataReader = Nothing
        Dim listaCTRCEmitidoBO As New List(Of CTRCEmitidoBO)
        Dim CTRCEmitidoBO As CTRCEmitidoBO
        Try
            ' The permission check still performs its user lookup, and it runs on the caller's
            ' already open connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Dr = ICTRCEmitidoDAL._consultar(BDados, CdPessoaUsuaria, CdTipoCtrc, NoCTRCEmitido, 0, 0, Date.MinValue, Date.MinValue, Date.MinValue, Date.MinValue)
            While Dr.Read
                CTRCEmitidoBO = New CTRCEmitidoBO(BDados)
                With CTRCEmitidoBO
                    If Dr("Cd_Cfop") IsNot DBNull.Value Then .CdCfop = Dr("Cd_Cfop") Else .CdCfop = Nothing
                    If Dr("Cd_Cliente") IsNot DBNull.Value Then .CdCliente = Dr("Cd_Cliente") Else .CdCliente = Nothing
                    If Dr("Cd_ClienteNF") IsNot DBNull.Value Then .CdClienteNF = Dr("Cd_ClienteNF") Else .CdClienteNF = Nothing
                    If Dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = Dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If Dr("Cd_TipoCtrc") IsNot DBNull.Value Then .CdTipoCtrc = Dr("Cd_TipoCtrc") Else .CdTipoCtrc = Nothing
                    If Dr("Cd_TipoNF") IsNot DBNull.Value Then .CdTipoNF = Dr("Cd_TipoNF") Else .CdTipoNF = Nothing
                    If Dr("Ds_ChaveCte") IsNot DBNull.Value Then .DsChaveCte = Dr("Ds_ChaveCte") Else .DsChaveCte = String.Empty
                    If Dr("Dt_EmissaoCTRCEmitido") IsNot DBNull.Value Then .DtEmissaoCTRCEmitido = Dr("Dt_EmissaoCTRCEmitido") Else .DtEmissaoCTRCEmitido = Nothing
                    If Dr("Dt_EmissaoNF") IsNot DBNull.Value Then .DtEmissaoNF = Dr("Dt_EmissaoNF") Else .DtEmissaoNF = Nothing
                    If Dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = Dr("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Dr("No_CTRCEmitido") IsNot DBNull.Value Then .NoCTRCEmitido = Dr("No_CTRCEmitido") Else .NoCTRCEmitido = Nothing
                    If Dr("No_ModalidadeFrete") IsNot DBNull.Value Then .NoModalidadeFrete = Dr("No_ModalidadeFrete") Else .NoModalidadeFrete = Nothing
                    If Dr("No_Nf") IsNot DBNull.Value Then .NoNf = Dr("No_Nf") Else .NoNf = Nothing
                    If Dr("Vl_BaseCalculoIcms") IsNot DBNull.Value Then .VlBaseCalculoIcms = Dr("Vl_BaseCalculoIcms") Else .VlBaseCalculoIcms = Nothing
                    If Dr("Vl_Frete") IsNot DBNull.Value Then .VlFrete = Dr("Vl_Frete") Else .VlFrete = Nothing
                    If Dr("Vl_Icms") IsNot DBNull.Value Then .VlIcms = Dr("Vl_Icms") Else .VlIcms = Nothing
                    If Dr("Vl_Isenta") IsNot DBNull.Value Then .VlIsenta = Dr("Vl_Isenta") Else .VlIsenta = Nothing
                    If Dr("Vl_Nf") IsNot DBNull.Value Then .VlNf = Dr("Vl_Nf") Else .VlNf = Nothing
                    If Dr("Vl_Outras") IsNot DBNull.Value Then .VlOutras = Dr("Vl_Outras") Else .VlOutras = Nothing
                    If Dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = Dr("No_CheckSum") Else .NoCheckSum = Nothing
                End With
                listaCTRCEmitidoBO.Add(CTRCEmitidoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is released here. The connection stays open for the caller's
            ' remaining work.
            If Dr IsNot Nothing Then
                Dr.Close()
            End If
        End Try
        Return listaCTRCEmitidoBO
    End Function

    ''' <summary>
    ''' Internal counterpart of Obter, with the same all-zero guard and the same single-row mapping.
    ''' The connection is neither opened nor closed here, so BDados must already be open when this
    ''' is called.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCtrc As Integer, ByRef NoCTRCEmitido As Integer) As CTRCEmitidoBO

        If CdPessoaUsuaria = nothing and CdTipoCtrc = nothing and NoCTRCEmitido = nothing then
            Throw new Exception("Erro na consulta da CTRCEmitido, não foi informado o código para pesquisa")
        End If
        Dim ICTRCEmitidoDAL As ICTRCEmitidoDAL = FabricaDeDados.FabricarCTRCEmitidoDAL
        Dim Dr As Common.DbDataReader
        Dim CTRCEmitidoBO As CTRCEmitidoBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Dr = ICTRCEmitidoDAL._obter(BDados, CdPessoaUsuaria, CdTipoCtrc, NoCTRCEmitido)
            If Dr.Read Then
                CTRCEmitidoBO = New CTRCEmitidoBO(BDados)
                With CTRCEmitidoBO
                    If Dr("Cd_Cfop") IsNot DBNull.Value Then .CdCfop = Dr("Cd_Cfop") Else .CdCfop = Nothing
                    If Dr("Cd_Cliente") IsNot DBNull.Value Then .CdCliente = Dr("Cd_Cliente") Else .CdCliente = Nothing
                    If Dr("Cd_ClienteNF") IsNot DBNull.Value Then .CdClienteNF = Dr("Cd_ClienteNF") Else .CdClienteNF = Nothing
                    If Dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = Dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If Dr("Cd_TipoCtrc") IsNot DBNull.Value Then .CdTipoCtrc = Dr("Cd_TipoCtrc") Else .CdTipoCtrc = Nothing
                    If Dr("Cd_TipoNF") IsNot DBNull.Value Then .CdTipoNF = Dr("Cd_TipoNF") Else .CdTipoNF = Nothing
                    If Dr("Ds_ChaveCte") IsNot DBNull.Value Then .DsChaveCte = Dr("Ds_ChaveCte") Else .DsChaveCte = String.Empty
                    If Dr("Dt_EmissaoCTRCEmitido") IsNot DBNull.Value Then .DtEmissaoCTRCEmitido = Dr("Dt_EmissaoCTRCEmitido") Else .DtEmissaoCTRCEmitido = Nothing
                    If Dr("Dt_EmissaoNF") IsNot DBNull.Value Then .DtEmissaoNF = Dr("Dt_EmissaoNF") Else .DtEmissaoNF = Nothing
                    If Dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = Dr("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Dr("No_CTRCEmitido") IsNot DBNull.Value Then .NoCTRCEmitido = Dr("No_CTRCEmitido") Else .NoCTRCEmitido = Nothing
                    If Dr("No_ModalidadeFrete") IsNot DBNull.Value Then .NoModalidadeFrete = Dr("No_ModalidadeFrete") Else .NoModalidadeFrete = Nothing
                    If Dr("No_Nf") IsNot DBNull.Value Then .NoNf = Dr("No_Nf") Else .NoNf = Nothing
                    If Dr("Vl_BaseCalculoIcms") IsNot DBNull.Value Then .VlBaseCalculoIcms = Dr("Vl_BaseCalculoIcms") Else .VlBaseCalculoIcms = Nothing
                    If Dr("Vl_Frete") IsNot DBNull.Value Then .VlFrete = Dr("Vl_Frete") Else .VlFrete = Nothing
                    If Dr("Vl_Icms") IsNot DBNull.Value Then .VlIcms = Dr("Vl_Icms") Else .VlIcms = Nothing
                    If Dr("Vl_Isenta") IsNot DBNull.Value Then .VlIsenta = Dr("Vl_Isenta") Else .VlIsenta = Nothing
                    If Dr("Vl_Nf") IsNot DBNull.Value Then .VlNf = Dr("Vl_Nf") Else .VlNf = Nothing
                    If Dr("Vl_Outras") IsNot DBNull.Value Then .VlOutras = Dr("Vl_Outras") Else .VlOutras = Nothing
                    If Dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = Dr("No_CheckSum") Else .NoCheckSum = Nothing
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Dr IsNot Nothing Then
                Dr.Close()
            End If
        End Try
        Return CTRCEmitidoBO
    End Function

''''''''' fim dos método internos

    Public Sub Salvar(ByRef CTRCEmitidoBO As List(Of CTRCEmitidoBO))

        ' Saves only the items whose FoiAtualizado is True, all in one new transaction; unchanged
        ' items are skipped. An empty list, or a list with no changed items, commits nothing. If
        ' any _salvar throws, scope.Complete is never reached, and disposing the scope rolls back
        ' the items already saved in the batch.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection is closed after the permission check and reopened inside the scope. A
            ' connection opened within a TransactionScope enlists in that transaction, while one
            ' left open from before the scope would not.
            BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even when the caller already has an
            ' ambient one. This batch therefore commits or rolls back on its own.
            Using scope = New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each CTRCEmitido As CTRCEmitidoBO In CTRCEmitidoBO
                    If CTRCEmitido.FoiAtualizado Then
                        ' Each item is rebound to this BP's connection, because it may have been
                        ' loaded or created with a different BancoDeDados.
                        CTRCEmitido.DefinirBDados(BDados)
                        CTRCEmitido._salvar()
                    End If
                Next
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the scope has been disposed, whether the transaction
            ' committed or rolled back.
            BDados.FecharConexao()
        End Try
    End Sub

    Public Sub Salvar(ByRef CTRCEmitidoBO As CTRCEmitidoBO)

        ' Single-item form of the batch Salvar. It uses the same close-then-reopen order, so
        ' _salvar runs inside a new transaction. The object is saved whether or not FoiAtualizado
        ' is set.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using scope = New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                CTRCEmitidoBO.DefinirBDados(BDados)
                CTRCEmitidoBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty CTRCEmitidoBO bound to BDados after checking the Incluir permission.
    ''' Finally closes the connection before the object reaches the caller, so the BO holds a closed
    ''' wrapper until Incluir rebinds it with DefinirBDados.
    ''' </summary>
    Public Function Novo() As CTRCEmitidoBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New CTRCEmitidoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Checks the Incluir permission, binds the BO to this connection and returns the integer that
    ''' _incluir produces. No TransactionScope is created here, so the insert runs directly on the
    ''' connection opened at the top of the method.
    ''' </summary>
    Public Function Incluir(ByRef CTRCEmitido As CTRCEmitidoBO) As Integer

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            CTRCEmitido.DefinirBDados(BDados)
            Return CTRCEmitido._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs _alterar on this BP's open connection after checking the Alterar permission, with no
    ''' TransactionScope of its own. Unlike Salvar, it does not look at FoiAtualizado.
    ''' </summary>
    Public Sub Alterar(ByRef CTRCEmitido As CTRCEmitidoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            CTRCEmitido.DefinirBDados(BDados)
            CTRCEmitido._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list in one new transaction, with no FoiAtualizado filter. A
    ''' failure on any item rolls back the deletions already made, and an empty list commits
    ''' nothing.
    ''' </summary>
    Public Sub Excluir(ByRef CTRCEmitidoBO As List(Of CTRCEmitidoBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Uses the same close-then-reopen order as Salvar, so the connection reopened inside
            ' the scope enlists in the new transaction.
            BDados.FecharConexao()
            Using scope = New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each CTRCEmitido As CTRCEmitidoBO In CTRCEmitidoBO
                    CTRCEmitido.DefinirBDados(BDados)
                    CTRCEmitido._excluir()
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
    ''' Deletes a single item in its own new transaction, using the same permission check, close and
    ''' reopen order as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef CTRCEmitidoBO As CTRCEmitidoBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope = New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                CTRCEmitidoBO.DefinirBDados(BDados)
                CTRCEmitidoBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Maps an operation name to a permission flag. Each of Consultar, Incluir, Alterar, Excluir
    ''' and Imprimir returns True, and any other name throws ErroGenericoException with that name in
    ''' the message. Callers pass these as string literals, and Select Case compares them as
    ''' written, so spelling and case must match exactly.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim IcAcessoPermitido As Boolean = False

        ' Looks up the user through Contexto using this BP's BancoDeDados. The public callers open
        ' the connection before this runs, and the internal callers expect it to be open already.
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                IcAcessoPermitido = True
            Case "Incluir"
                IcAcessoPermitido = True
            Case "Alterar"
                IcAcessoPermitido = True
            Case "Excluir"
                IcAcessoPermitido = True
            Case "Imprimir"
                IcAcessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return IcAcessoPermitido
    End Function

End Class
