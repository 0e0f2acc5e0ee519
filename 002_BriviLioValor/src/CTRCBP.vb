' Reads and writes CTRC records through a BancoDeDados connection picked at construction. Most
' public methods open that connection, run _acessoPermitido, do their work and close the
' connection in Finally, while the Friend _consultar and _obter leave opening and closing to the
' caller. Reads ask an ICTRCDAL from FabricaDeDados for a DbDataReader and copy each row into a
' CTRCBO, turning DBNull into Nothing, String.Empty or 0. Writes pass the connection to each
' CTRCBO through DefinirBDados and call that object's own _salvar, _incluir, _alterar or _excluir,
' and Salvar and Excluir wrap this in a new TransactionScope. The ...ComDespesa methods also
' create, change or delete a linked DespesaBO and its item number 1 in the same scope, keeping
' CTRCBO.NoDespesa pointing at that expense.
Imports BriviLio.Valor.Comum
Imports System.Data.Common
Imports System.Transactions

Public Class CTRCBP

    Public Event AndamentoCTRC(ByVal DsAndamento As String)

    ''' <summary>
    ''' Every method reads, opens and closes this one connection, and every CTRCBO built or saved
    ''' here is given it, so they all share its state.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario in each permission check and to the DespesaBP that
    ''' _DespesaBP builds.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Throws every time, so an instance must name a system module or be given a BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CTRCBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module gets a BancoDeDados built for that same module with an empty second
    ''' argument; a module value not listed here leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")
            Case Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.GerenciadorBi
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.GerenciadorBi, "")
            Case Enumerador.ModuloSistema.GerenciadorOtica
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.GerenciadorOtica, "")
            Case Enumerador.ModuloSistema.Importador
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Importador, "")
            Case Enumerador.ModuloSistema.LoginUnificado
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.LoginUnificado, "")
            Case Enumerador.ModuloSistema.ProtheusContabil
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ProtheusContabil, "")
            Case Enumerador.ModuloSistema.SincronizadorGerenciador
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SincronizadorGerenciador, "")
            Case Enumerador.ModuloSistema.SincronizadorContador
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SincronizadorContador, "")
            Case Enumerador.ModuloSistema.Whatsapp
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Whatsapp, "")
            Case Enumerador.ModuloSistema.DFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.DFe, "")
        End Select

        ' Stored as given and used later only for permission lookups and for building DespesaBP.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Shares a BancoDeDados that someone else owns, which is what the Friend _consultar and _obter
    ''' expect, since they never open or close it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Function Consultar(Optional CdFornecedor As Integer = 0, Optional CdFornecedorNF As Integer = 0, Optional NmFornecedor As String = "", Optional NmFornecedorNF As String = "", Optional CdPessoaUsuaria As Integer = 0, Optional CdTipoCtrc As Integer = 0, Optional DsChaveCte As String = "", Optional DtEmissaoCtrcInicial As Date = Nothing, Optional DtEmissaoCtrcFinal As Date = Nothing, Optional DtEmissaoNFInicial As Date = Nothing, Optional DtEmissaoNFFinal As Date = Nothing, Optional NoCtrc As Integer = 0, Optional NoNf As Integer = 0, Optional NoDespesa As Integer = 0) As List(Of CTRCBO)
        Dim oDAL As ICTRCDAL = FabricaDeDados.FabricarCTRCDAL()
        Dim oDr As DbDataReader = Nothing
        Dim CTRCBOs As New List(Of CTRCBO)
        Try
            ' Opened before the permission check because _acessoPermitido reads the user through
            ' BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' A zero, empty string or Nothing argument is passed on unchanged; how each one
            ' narrows the search is left to the data layer.
            oDr = oDAL._consultar(BDados, CdFornecedor, CdFornecedorNF, NmFornecedor, NmFornecedorNF, CdPessoaUsuaria, CdTipoCtrc, DsChaveCte, DtEmissaoCtrcInicial, DtEmissaoCtrcFinal, DtEmissaoNFInicial, DtEmissaoNFFinal, NoCtrc, NoNf, NoDespesa)
            ' Each row read becomes one CTRCBO; when no row matches, the loop never runs and an
            ' empty list comes back, never Nothing.
            While oDr.Read()
                ' Each CTRCBO gets the same BancoDeDados, so its own save or delete calls later
                ' work on the same connection.
                Dim oCTRCBO As New CTRCBO(BDados)
                With oCTRCBO

                    ' Key and number columns fall back to Nothing when DBNull, which for an
                    ' Integer property means 0 and for a Date means Date.MinValue.
                    If Not oDr.Item("Cd_Cfop") Is DBNull.Value Then .CdCfop = oDr.Item("Cd_Cfop") Else .CdCfop = Nothing

                    If Not oDr.Item("Cd_Fornecedor") Is DBNull.Value Then .CdFornecedor = oDr.Item("Cd_Fornecedor") Else .CdFornecedor = Nothing

                    If Not oDr.Item("Cd_FornecedorNF") Is DBNull.Value Then .CdFornecedorNF = oDr.Item("Cd_FornecedorNF") Else .CdFornecedorNF = Nothing

                    If Not oDr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = oDr.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing

                    If Not oDr.Item("Cd_TipoCtrc") Is DBNull.Value Then .CdTipoCtrc = oDr.Item("Cd_TipoCtrc") Else .CdTipoCtrc = Nothing

                    If Not oDr.Item("Cd_TipoNF") Is DBNull.Value Then .CdTipoNF = oDr.Item("Cd_TipoNF") Else .CdTipoNF = Nothing

                    ' Text columns fall back to String.Empty, so callers can test a string without
                    ' checking for Nothing.
                    If Not oDr.Item("Ds_ChaveCte") Is DBNull.Value Then .DsChaveCte = oDr.Item("Ds_ChaveCte") Else .DsChaveCte = String.Empty

                    If Not oDr.Item("Dt_EmissaoCtrc") Is DBNull.Value Then .DtEmissaoCtrc = oDr.Item("Dt_EmissaoCtrc") Else .DtEmissaoCtrc = Nothing

                    If Not oDr.Item("Dt_EmissaoNF") Is DBNull.Value Then .DtEmissaoNF = oDr.Item("Dt_EmissaoNF") Else .DtEmissaoNF = Nothing

                    If Not oDr.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = oDr.Item("Ic_Sincronizado") Else .IcSincronizado = Nothing

                    If Not oDr.Item("No_Ctrc") Is DBNull.Value Then .NoCtrc = oDr.Item("No_Ctrc") Else .NoCtrc = Nothing

                    If Not oDr.Item("No_ModalidadeFrete") Is DBNull.Value Then .NoModalidadeFrete = oDr.Item("No_ModalidadeFrete") Else .NoModalidadeFrete = Nothing

                    If Not oDr.Item("No_Nf") Is DBNull.Value Then .NoNf = oDr.Item("No_Nf") Else .NoNf = Nothing

                    ' Money columns fall back to 0, so totals over the list can add every item
                    ' without a null check.
                    If Not oDr.Item("Vl_BaseCalculoIcms") Is DBNull.Value Then .VlBaseCalculoIcms = oDr.Item("Vl_BaseCalculoIcms") Else .VlBaseCalculoIcms = 0

                    If Not oDr.Item("Vl_Frete") Is DBNull.Value Then .VlFrete = oDr.Item("Vl_Frete") Else .VlFrete = 0

                    If Not oDr.Item("Vl_Icms") Is DBNull.Value Then .VlIcms = oDr.Item("Vl_Icms") Else .VlIcms = 0

                    If Not oDr.Item("Vl_Isenta") Is DBNull.Value Then .VlIsenta = oDr.Item("Vl_Isenta") Else .VlIsenta = 0

                    If Not oDr.Item("Vl_Nf") Is DBNull.Value Then .VlNf = oDr.Item("Vl_Nf") Else .VlNf = 0

                    If Not oDr.Item("Vl_Outras") Is DBNull.Value Then .VlOutras = oDr.Item("Vl_Outras") Else .VlOutras = 0

                    If Not oDr.Item("Ds_TipoNF") Is DBNull.Value Then .DsTipoNF = oDr.Item("Ds_TipoNF") Else .DsTipoNF = String.Empty

                    If Not oDr.Item("Nm_Fornecedor") Is DBNull.Value Then .NmFornecedor = oDr.Item("Nm_Fornecedor") Else .NmFornecedor = String.Empty

                    If Not oDr.Item("Nm_FornecedorNF") Is DBNull.Value Then .NmFornecedorNF = oDr.Item("Nm_FornecedorNF") Else .NmFornecedorNF = String.Empty

                    If Not oDr.Item("Ds_ChaveNfe") Is DBNull.Value Then .DsChaveNfe = oDr.Item("Ds_ChaveNfe") Else .DsChaveNfe = String.Empty

                    If Not oDr.Item("Ds_ChaveNfe") Is DBNull.Value Then .DsChaveNfe = oDr.Item("Ds_ChaveNfe") Else .DsChaveNfe = String.Empty

                    If Not oDr.Item("No_Despesa") Is DBNull.Value Then .NoDespesa = oDr.Item("No_Despesa") Else .NoDespesa = Nothing

                    ' A missing checksum is stored as 0.
                    If Not oDr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = oDr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                CTRCBOs.Add(oCTRCBO)
            End While

        Catch ex As Exception
            ' Any failure, the permission refusal included, goes to the caller after Finally has
            ' run.
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection never stays open after this call,
            ' and the reader is closed whenever it was created.
            BDados.FecharConexao()
            If Not oDr Is Nothing Then
                oDr.Close()
            End If
        End Try

        Return CTRCBOs
    End Function

    ''' <summary>
    ''' Loads at most one CTRCBO by the four keys; the arguments are ByRef but are only read here.
    ''' </summary>
    Public Function Obter(ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCtrc As Integer, ByRef NoCtrc As Integer) As CTRCBO
        ' All four keys must not be zero together: (0, 0, 0, 5) passes with only NoCtrc set, while
        ' (0, 0, 0, 0) throws before any connection is opened.
        If CdFornecedor = 0 And CdPessoaUsuaria = 0 And CdTipoCtrc = 0 And NoCtrc = 0 Then
            Throw New Exception("Erro na consulta da CTRC, não foi informado o código para pesquisa")
        End If

        Dim oDAL As ICTRCDAL = FabricaDeDados.FabricarCTRCDAL()
        Dim oCTRCBO As CTRCBO = Nothing
        Dim oDr As DbDataReader = Nothing
        Dim retorno As CTRCBO = Nothing
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            oDr = oDAL._obter(BDados, CdFornecedor, CdPessoaUsuaria, CdTipoCtrc, NoCtrc)
            ' Only the first row is read; if the reader has no rows, retorno stays Nothing and
            ' that is what comes back.
            If oDr.Read() Then
                oCTRCBO = New CTRCBO(BDados)
                With oCTRCBO
                    If Not oDr.Item("Cd_Cfop") Is DBNull.Value Then .CdCfop = oDr.Item("Cd_Cfop") Else .CdCfop = Nothing

                    If Not oDr.Item("Cd_Fornecedor") Is DBNull.Value Then .CdFornecedor = oDr.Item("Cd_Fornecedor") Else .CdFornecedor = Nothing

                    If Not oDr.Item("Cd_FornecedorNF") Is DBNull.Value Then .CdFornecedorNF = oDr.Item("Cd_FornecedorNF") Else .CdFornecedorNF = Nothing

                    If Not oDr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = oDr.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing

                    If Not oDr.Item("Cd_TipoCtrc") Is DBNull.Value Then .CdTipoCtrc = oDr.Item("Cd_TipoCtrc") Else .CdTipoCtrc = Nothing

                    If Not oDr.Item("Cd_TipoNF") Is DBNull.Value Then .CdTipoNF = oDr.Item("Cd_TipoNF") Else .CdTipoNF = Nothing

                    If Not oDr.Item("Ds_ChaveCte") Is DBNull.Value Then .DsChaveCte = oDr.Item("Ds_ChaveCte") Else .DsChaveCte = String.Empty

                    If Not oDr.Item("Dt_EmissaoCtrc") Is DBNull.Value Then .DtEmissaoCtrc = oDr.Item("Dt_EmissaoCtrc") Else .DtEmissaoCtrc = Nothing

                    If Not oDr.Item("Dt_EmissaoNF") Is DBNull.Value Then .DtEmissaoNF = oDr.Item("Dt_EmissaoNF") Else .DtEmissaoNF = Nothing

                    If Not oDr.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = oDr.Item("Ic_Sincronizado") Else .IcSincronizado = Nothing

                    If Not oDr.Item("No_Ctrc") Is DBNull.Value Then .NoCtrc = oDr.Item("No_Ctrc") Else .NoCtrc = Nothing

                    If Not oDr.Item("No_ModalidadeFrete") Is DBNull.Value Then .NoModalidadeFrete = oDr.Item("No_ModalidadeFrete") Else .NoModalidadeFrete = Nothing

                    If Not oDr.Item("No_Nf") Is DBNull.Value Then .NoNf = oDr.Item("No_Nf") Else .NoNf = Nothing

                    If Not oDr.Item("Vl_BaseCalculoIcms") Is DBNull.Value Then .VlBaseCalculoIcms = oDr.Item("Vl_BaseCalculoIcms") Else .VlBaseCalculoIcms = 0

                    If Not oDr.Item("Vl_Frete") Is DBNull.Value Then .VlFrete = oDr.Item("Vl_Frete") Else .VlFrete = 0

                    If Not oDr.Item("Vl_Icms") Is DBNull.Value Then .VlIcms = oDr.Item("Vl_Icms") Else .VlIcms = 0

                    If Not oDr.Item("Vl_Isenta") Is DBNull.Value Then .VlIsenta = oDr.Item("Vl_Isenta") Else .VlIsenta = 0

                    If Not oDr.Item("Vl_Nf") Is DBNull.Value Then .VlNf = oDr.Item("Vl_Nf") Else .VlNf = 0

                    If Not oDr.Item("Vl_Outras") Is DBNull.Value Then .VlOutras = oDr.Item("Vl_Outras") Else .VlOutras = 0

                    If Not oDr.Item("Ds_TipoNF") Is DBNull.Value Then .DsTipoNF = oDr.Item("Ds_TipoNF") Else .DsTipoNF = String.Empty

                    If Not oDr.Item("Nm_Fornecedor") Is DBNull.Value Then .NmFornecedor = oDr.Item("Nm_Fornecedor") Else .NmFornecedor = String.Empty

                    If Not oDr.Item("Nm_FornecedorNF") Is DBNull.Value Then .NmFornecedorNF = oDr.Item("Nm_FornecedorNF") Else .NmFornecedorNF = String.Empty

                    If Not oDr.Item("Ds_ChaveNfe") Is DBNull.Value Then .DsChaveNfe = oDr.Item("Ds_ChaveNfe") Else .DsChaveNfe = String.Empty

                    If Not oDr.Item("No_Despesa") Is DBNull.Value Then .NoDespesa = oDr.Item("No_Despesa") Else .NoDespesa = Nothing

                    If Not oDr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = oDr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                retorno = oCTRCBO
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not oDr Is Nothing Then
                oDr.Close()
            End If
        End Try

        ' Nothing here means no match, which is not an error.
        Return retorno
    End Function

    ''' <summary>
    ''' This version never opens or closes BDados, so the caller owns the connection. That lets it
    ''' run on a connection already enlisted in the caller's transaction. It passes NoDespesa on
    ''' to the data layer.
    ''' </summary>
    Friend Function _consultar(Optional CdFornecedor As Integer = 0, Optional CdFornecedorNF As Integer = 0, Optional NmFornecedor As String = "", Optional NmFornecedorNF As String = "", Optional CdPessoaUsuaria As Integer = 0, Optional CdTipoCtrc As Integer = 0, Optional DsChaveCte As String = "", Optional DtEmissaoCtrcInicial As Date = Nothing, Optional DtEmissaoCtrcFinal As Date = Nothing, Optional DtEmissaoNFInicial As Date = Nothing, Optional DtEmissaoNFFinal As Date = Nothing, Optional NoCtrc As Integer = 0, Optional NoNf As Integer = 0, Optional NoDespesa As Integer = 0) As List(Of CTRCBO)
        ' Works just like Consultar, minus the connection handling, so BDados must already be open
        ' when this is called.
        Dim oDAL As ICTRCDAL = FabricaDeDados.FabricarCTRCDAL()
        Dim oDr As DbDataReader = Nothing
        Dim CTRCBOs As New List(Of CTRCBO)
        Try

            ' The permission check also uses BDados, so it depends on the caller having opened the
            ' connection too.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            oDr = oDAL._consultar(BDados, CdFornecedor, CdFornecedorNF, NmFornecedor, NmFornecedorNF, CdPessoaUsuaria, CdTipoCtrc, DsChaveCte, DtEmissaoCtrcInicial, DtEmissaoCtrcFinal, DtEmissaoNFInicial, DtEmissaoNFFinal, NoCtrc, NoNf, NoDespesa)
            While oDr.Read()
                Dim oCTRCBO As New CTRCBO(BDados)
                With oCTRCBO

                    If Not oDr.Item("Cd_Cfop") Is DBNull.Value Then .CdCfop = oDr.Item("Cd_Cfop") Else .CdCfop = Nothing

                    If Not oDr.Item("Cd_Fornecedor") Is DBNull.Value Then .CdFornecedor = oDr.Item("Cd_Fornecedor") Else .CdFornecedor = Nothing

                    If Not oDr.Item("Cd_FornecedorNF") Is DBNull.Value Then .CdFornecedorNF = oDr.Item("Cd_FornecedorNF") Else .CdFornecedorNF = Nothing

                    If Not oDr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = oDr.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing

                    If Not oDr.Item("Cd_TipoCtrc") Is DBNull.Value Then .CdTipoCtrc = oDr.Item("Cd_TipoCtrc") Else .CdTipoCtrc = Nothing

                    If Not oDr.Item("Cd_TipoNF") Is DBNull.Value Then .CdTipoNF = oDr.Item("Cd_TipoNF") Else .CdTipoNF = Nothing

                    If Not oDr.Item("Ds_ChaveCte") Is DBNull.Value Then .DsChaveCte = oDr.Item("Ds_ChaveCte") Else .DsChaveCte = String.Empty

                    If Not oDr.Item("Dt_EmissaoCtrc") Is DBNull.Value Then .DtEmissaoCtrc = oDr.Item("Dt_EmissaoCtrc") Else .DtEmissaoCtrc = Nothing

                    If Not oDr.Item("Dt_EmissaoNF") Is DBNull.Value Then .DtEmissaoNF = oDr.Item("Dt_EmissaoNF") Else .DtEmissaoNF = Nothing

                    If Not oDr.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = oDr.Item("Ic_Sincronizado") Else .IcSincronizado = Nothing

                    If Not oDr.Item("No_Ctrc") Is DBNull.Value Then .NoCtrc = oDr.Item("No_Ctrc") Else .NoCtrc = Nothing

                    If Not oDr.Item("No_ModalidadeFrete") Is DBNull.Value Then .NoModalidadeFrete = oDr.Item("No_ModalidadeFrete") Else .NoModalidadeFrete = Nothing

                    If Not oDr.Item("No_Nf") Is DBNull.Value Then .NoNf = oDr.Item("No_Nf") Else .NoNf = Nothing

                    If Not oDr.Item("Vl_BaseCalculoIcms") Is DBNull.Value Then .VlBaseCalculoIcms = oDr.Item("Vl_BaseCalculoIcms") Else .VlBaseCalculoIcms = 0

                    If Not oDr.Item("Vl_Frete") Is DBNull.Value Then .VlFrete = oDr.Item("Vl_Frete") Else .VlFrete = 0

                    If Not oDr.Item("Vl_Icms") Is DBNull.Value Then .VlIcms = oDr.Item("Vl_Icms") Else .VlIcms = 0

                    If Not oDr.Item("Vl_Isenta") Is DBNull.Value Then .VlIsenta = oDr.Item("Vl_Isenta") Else .VlIsenta = 0

                    If Not oDr.Item("Vl_Nf") Is DBNull.Value Then .VlNf = oDr.Item("Vl_Nf") Else .VlNf = 0

                    If Not oDr.Item("Vl_Outras") Is DBNull.Value Then .VlOutras = oDr.Item("Vl_Outras") Else .VlOutras = 0

                    If Not oDr.Item("Ds_TipoNF") Is DBNull.Value Then .DsTipoNF = oDr.Item("Ds_TipoNF") Else .DsTipoNF = String.Empty

                    If Not oDr.Item("Nm_Fornecedor") Is DBNull.Value Then .NmFornecedor = oDr.Item("Nm_Fornecedor") Else .NmFornecedor = String.Empty

                    If Not oDr.Item("Nm_FornecedorNF") Is DBNull.Value Then .NmFornecedorNF = oDr.Item("Nm_FornecedorNF") Else .NmFornecedorNF = String.Empty

                    If Not oDr.Item("Ds_ChaveNfe") Is DBNull.Value Then .DsChaveNfe = oDr.Item("Ds_ChaveNfe") Else .DsChaveNfe = String.Empty

                    If Not oDr.Item("No_Despesa") Is DBNull.Value Then .NoDespesa = oDr.Item("No_Despesa") Else .NoDespesa = Nothing

                    If Not oDr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = oDr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                CTRCBOs.Add(oCTRCBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally

            ' Only the reader is closed here; the connection is left as the caller had it.
            If Not oDr Is Nothing Then
                oDr.Close()
            End If
        End Try

        Return CTRCBOs
    End Function

    ''' <summary>
    ''' Same single-row load as Obter, including the all-zero key guard, but on a connection the
    ''' caller keeps open.
    ''' </summary>
    Friend Function _obter(ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCtrc As Integer, ByRef NoCtrc As Integer) As CTRCBO
        If CdFornecedor = 0 And CdPessoaUsuaria = 0 And CdTipoCtrc = 0 And NoCtrc = 0 Then
            Throw New Exception("Erro na consulta da CTRC, não foi informado o código para pesquisa")
        End If

        Dim oDAL As ICTRCDAL = FabricaDeDados.FabricarCTRCDAL()
        Dim oCTRCBO As CTRCBO = Nothing
        Dim oDr As DbDataReader = Nothing
        Dim retorno As CTRCBO = Nothing
        Try

            ' Runs after the key guard, so an all-zero call throws without touching the
            ' connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            oDr = oDAL._obter(BDados, CdFornecedor, CdPessoaUsuaria, CdTipoCtrc, NoCtrc)
            If oDr.Read() Then
                oCTRCBO = New CTRCBO(BDados)
                With oCTRCBO
                    If Not oDr.Item("Cd_Cfop") Is DBNull.Value Then .CdCfop = oDr.Item("Cd_Cfop") Else .CdCfop = Nothing

                    If Not oDr.Item("Cd_Fornecedor") Is DBNull.Value Then .CdFornecedor = oDr.Item("Cd_Fornecedor") Else .CdFornecedor = Nothing

                    If Not oDr.Item("Cd_FornecedorNF") Is DBNull.Value Then .CdFornecedorNF = oDr.Item("Cd_FornecedorNF") Else .CdFornecedorNF = Nothing

                    If Not oDr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = oDr.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing

                    If Not oDr.Item("Cd_TipoCtrc") Is DBNull.Value Then .CdTipoCtrc = oDr.Item("Cd_TipoCtrc") Else .CdTipoCtrc = Nothing

                    If Not oDr.Item("Cd_TipoNF") Is DBNull.Value Then .CdTipoNF = oDr.Item("Cd_TipoNF") Else .CdTipoNF = Nothing

                    If Not oDr.Item("Ds_ChaveCte") Is DBNull.Value Then .DsChaveCte = oDr.Item("Ds_ChaveCte") Else .DsChaveCte = String.Empty

                    If Not oDr.Item("Dt_EmissaoCtrc") Is DBNull.Value Then .DtEmissaoCtrc = oDr.Item("Dt_EmissaoCtrc") Else .DtEmissaoCtrc = Nothing

                    If Not oDr.Item("Dt_EmissaoNF") Is DBNull.Value Then .DtEmissaoNF = oDr.Item("Dt_EmissaoNF") Else .DtEmissaoNF = Nothing

                    If Not oDr.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = oDr.Item("Ic_Sincronizado") Else .IcSincronizado = Nothing

                    If Not oDr.Item("No_Ctrc") Is DBNull.Value Then .NoCtrc = oDr.Item("No_Ctrc") Else .NoCtrc = Nothing

                    If Not oDr.Item("No_ModalidadeFrete") Is DBNull.Value Then .NoModalidadeFrete = oDr.Item("No_ModalidadeFrete") Else .NoModalidadeFrete = Nothing

                    If Not oDr.Item("No_Nf") Is DBNull.Value Then .NoNf = oDr.Item("No_Nf") Else .NoNf = Nothing

                    If Not oDr.Item("Vl_BaseCalculoIcms") Is DBNull.Value Then .VlBaseCalculoIcms = oDr.Item("Vl_BaseCalculoIcms") Else .VlBaseCalculoIcms = 0

                    If Not oDr.Item("Vl_Frete") Is DBNull.Value Then .VlFrete = oDr.Item("Vl_Frete") Else .VlFrete = 0

                    If Not oDr.Item("Vl_Icms") Is DBNull.Value Then .VlIcms = oDr.Item("Vl_Icms") Else .VlIcms = 0

                    If Not oDr.Item("Vl_Isenta") Is DBNull.Value Then .VlIsenta = oDr.Item("Vl_Isenta") Else .VlIsenta = 0

                    If Not oDr.Item("Vl_Nf") Is DBNull.Value Then .VlNf = oDr.Item("Vl_Nf") Else .VlNf = 0

                    If Not oDr.Item("Vl_Outras") Is DBNull.Value Then .VlOutras = oDr.Item("Vl_Outras") Else .VlOutras = 0

                    If Not oDr.Item("Ds_TipoNF") Is DBNull.Value Then .DsTipoNF = oDr.Item("Ds_TipoNF") Else .DsTipoNF = String.Empty

                    If Not oDr.Item("Nm_Fornecedor") Is DBNull.Value Then .NmFornecedor = oDr.Item("Nm_Fornecedor") Else .NmFornecedor = String.Empty

                    If Not oDr.Item("Nm_FornecedorNF") Is DBNull.Value Then .NmFornecedorNF = oDr.Item("Nm_FornecedorNF") Else .NmFornecedorNF = String.Empty

                    If Not oDr.Item("Ds_ChaveNfe") Is DBNull.Value Then .DsChaveNfe = oDr.Item("Ds_ChaveNfe") Else .DsChaveNfe = String.Empty

                    If Not oDr.Item("No_Despesa") Is DBNull.Value Then .NoDespesa = oDr.Item("No_Despesa") Else .NoDespesa = Nothing

                    If Not oDr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = oDr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                retorno = oCTRCBO
            End If

        Catch ex As Exception
            Throw ex
        Finally

            If Not oDr Is Nothing Then
                oDr.Close()
            End If
        End Try

        Return retorno
    End Function

    ''' <summary>
    ''' Saves every changed CTRCBO in the list as one unit: either all of them are written or, if
    ''' any throws, none are.
    ''' </summary>
    Public Sub Salvar(ByRef CTRCBO As List(Of CTRCBO))
        Try
            ' Opened only for the permission check, then closed again before the transaction
            ' starts.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closing first makes the reopen below happen inside the new scope, where a provider
            ' that enlists on open joins that transaction rather than running outside it.
            BDados.FecharConexao()
            ' RequiresNew starts a fresh transaction even if the caller already has one, so this
            ' save commits or rolls back on its own.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each oCTRC In CTRCBO
                    ' Objects with FoiAtualizado False are skipped and do not touch the database.
                    If oCTRC.FoiAtualizado Then
                        ' Each object is re-bound to this connection before saving, so its writes
                        ' go through the connection enlisted in the scope.
                        oCTRC.DefinirBDados(BDados)
                        oCTRC._salvar()
                    End If
                Next
                ' Reached only if every save succeeded; leaving the Using block without Complete
                ' rolls the whole batch back.
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of Salvar with the same open, check, close, reopen-in-scope order; unlike
    ''' the list form, it saves even when FoiAtualizado is False.
    ''' </summary>
    Public Sub Salvar(ByRef CTRCBO As CTRCBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                CTRCBO.DefinirBDados(BDados)
                CTRCBO._salvar()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks Incluir permission and returns an unsaved CTRCBO bound to BDados; the connection is
    ''' closed again by Finally before the caller gets the object.
    ''' </summary>
    Public Function Novo() As CTRCBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New CTRCBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one CTRCBO with no TransactionScope and returns whatever its _incluir returns.
    ''' </summary>
    Public Function Incluir(ByRef CTRC As CTRCBO) As Integer
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            CTRC.DefinirBDados(BDados)
            ' The return happens inside Try, so Finally still closes the connection after _incluir
            ' has finished.
            Return CTRC._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one CTRCBO on the shared connection with no TransactionScope, so it joins a
    ''' transaction only if the caller has one around this call.
    ''' </summary>
    Public Sub Alterar(ByRef CTRC As CTRCBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            CTRC.DefinirBDados(BDados)
            CTRC._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every CTRCBO in the list in one new transaction; IcSincronizando is not read here.
    ''' </summary>
    Public Sub Excluir(ByRef CTRCBO As List(Of CTRCBO), Optional IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            ' Same close-then-reopen-in-scope order as Salvar, so every delete is committed or
            ' rolled back together.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Unlike Salvar, every item is deleted regardless of FoiAtualizado.
                For Each oCTRCBO In CTRCBO
                    oCTRCBO.DefinirBDados(BDados)
                    oCTRCBO._excluir()
                Next
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object delete in its own new transaction; IcSincronizando is not read here either.
    ''' </summary>
    Public Sub Excluir(ByRef CTRCBO As CTRCBO, Optional IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                CTRCBO.DefinirBDados(BDados)
                CTRCBO._excluir()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a fresh DespesaBP on each call, always for the Fiscal module whatever module this
    ''' instance was built with, so its lookups run on a BancoDeDados of its own rather than on
    ''' BDados.
    ''' </summary>
    Public Function _DespesaBP() As DespesaBP
        Return New DespesaBP(Enumerador.ModuloSistema.Fiscal, usuarioVO)
    End Function

    ''' <summary>
    ''' Maps an operation name to a yes or no answer and throws for any name not in the list.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim retorno As Boolean = False
        ' Needs BDados usable at this point, which is why the public methods open the connection
        ' before calling here.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        ' The match is exact and case-sensitive: "Consultar", "Incluir", "Alterar", "Excluir" and
        ' "Impremir" give True.
        Select Case dsMetodo
            Case "Consultar"
                retorno = True
            Case "Incluir"
                retorno = True
            Case "Alterar"
                retorno = True
            Case "Excluir"
                retorno = True
            Case "Impremir"
                retorno = True
            ' Any other name, such as "consultar" in lower case, throws rather than returning
            ' False.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return retorno

    End Function

    ''' <summary>
    ''' Inserts the CTRC, a new expense for its freight and that expense's item 1, then links the
    ''' CTRC to the expense, all in one new transaction; returns the expense's _incluir result, or 0
    ''' on any failure.
    ''' </summary>
    Public Function IncluirCtrcComDespesa(ByRef CtrcBO As CTRCBO, ByRef cdCentroResultado As Integer, ByRef cdContaGerencial As Integer) As Integer
        Dim Retorno As Integer
        Try
            ' No _acessoPermitido check runs here; the connection is opened inside the scope so
            ' every insert below joins the transaction.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                With CtrcBO
                    ' The CtrcBO must already be bound to a connection, since DefinirBDados is not
                    ' called on it here.
                    ._incluir()
                End With
                Dim oDespesa As New DespesaBO(BDados)
                With oDespesa
                    .CdFornecedor = CtrcBO.CdFornecedor
                    .CdPessoaUsuaria = CtrcBO.CdPessoaUsuaria
                    ' With NoCtrc 123 and NmFornecedor "TRANSP X", the text becomes "PAGAMENTO
                    ' FRETE CTRC 123 - TRANSP X"; the same text goes into the item's history.
                    .DsDespesa = "PAGAMENTO FRETE CTRC " & CtrcBO.NoCtrc & " - " & CtrcBO.NmFornecedor
                    .DtInclusao = CtrcBO.DtEmissaoCtrc
                    .DtLancamento = Now.Date
                    .IcLancamentoFeitoPeloSistema = False
                    .IcSincronizado = False
                    .NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo
                    .NoNota = CtrcBO.NoNf
                    ' NoTipoDespesa is set to 100 here and in AlterarCtrcComDespesa, and VlTotal
                    ' copies the freight value VlFrete.
                    .NoTipoDespesa = 100
                    .VlTotal = CtrcBO.VlFrete
                    ' Retorno is what the method returns once the whole transaction completes.
                    Retorno = ._incluir()
                End With

                ' One item, numbered 1, carries the whole freight value and the centre and account
                ' passed in; AlterarCtrcComDespesa and ExcluirCtrcComDespesa look up exactly this
                ' item number.
                Dim oItemDespesa As New ItemDespesaBO(BDados)
                With oItemDespesa
                    .CdCentroDeResultado = cdCentroResultado
                    .CdContaGerencial = cdContaGerencial
                    .CdPessoaUsuaria = CtrcBO.CdPessoaUsuaria
                    ' Read after oDespesa._incluir(), so the item takes whatever value that insert
                    ' left in CdSeqDespesa.
                    .CdSeqDespesa = oDespesa.CdSeqDespesa
                    .NmHistoricoComplementar = "PAGAMENTO FRETE CTRC " & CtrcBO.NoCtrc & " - " & CtrcBO.NmFornecedor
                    .NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo
                    .NoItemDespesa = 1

                    .VlLancamento = CtrcBO.VlFrete
                    ._incluir()
                End With

                ' The CTRC is reloaded before NoDespesa is set and saved, so the update writes the
                ' reloaded values plus the new link.
                With CtrcBO
                    ._consultar()
                    .NoDespesa = oDespesa.NoDespesa
                    ._alterar()
                End With
                ' Only after all four writes succeed is the transaction committed.
                ts.Complete()
            End Using
        Catch ex As Exception
            ' Any exception makes the method return 0 with nothing committed, since the scope is
            ' disposed without Complete; the error itself does not reach the caller.
            Return 0
        Finally
            BDados.FecharConexao()
        End Try

        Return Retorno
    End Function

    ''' <summary>
    ''' Updates the CTRC's linked expense and its item 1, or creates both if there is no link yet,
    ''' in one new transaction; returns the expense's NoDespesa, or 0 on any failure.
    ''' </summary>
    Public Function AlterarCtrcComDespesa(ByRef CtrcBO As CTRCBO, ByRef cdCentroResultado As Integer, ByRef cdContaGerencial As Integer) As Integer
        Dim oDespesa As DespesaBO = Nothing
        Dim oItemDespesa As ItemDespesaBO = Nothing

        ' With NoDespesa 0 or less, no lookup is done and the create branch below is taken.
        If CtrcBO.NoDespesa > 0 Then
            ' These lookups run before the scope, through a separate DespesaBP, and use
            ' Contexto.CdPessoaUsuaria, not the CTRC's own CdPessoaUsuaria.
            oDespesa = DirectCast(_DespesaBP(), DespesaBP).Obter(Contexto.CdPessoaUsuaria, CtrcBO.NoDespesa)
            ' Item number 1 is fetched only when the expense was found.
            If Not oDespesa Is Nothing Then oItemDespesa = DirectCast(_DespesaBP(), DespesaBP).ObterItemDespesa(Contexto.CdPessoaUsuaria, oDespesa.CdSeqDespesa, 1)
        End If

        Try
            ' No permission check runs here; BDados is opened inside the scope so the writes below
            ' join the transaction.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Taken both when the CTRC has no NoDespesa and when the stored number points at
                ' no expense, so a dangling link gets a new expense.
                If oDespesa Is Nothing Then
                    oDespesa = New DespesaBO(BDados)
                    With oDespesa
                        .CdFornecedor = CtrcBO.CdFornecedor
                        .CdPessoaUsuaria = CtrcBO.CdPessoaUsuaria
                        .DsDespesa = "PAGAMENTO FRETE CTRC " & CtrcBO.NoCtrc & " - " & CtrcBO.NmFornecedor
                        .DtInclusao = CtrcBO.DtEmissaoCtrc
                        .DtLancamento = Now.Date
                        .IcLancamentoFeitoPeloSistema = False
                        .IcSincronizado = False
                        .NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo
                        .NoNota = CtrcBO.NoNf
                        .NoTipoDespesa = 100
                        .VlTotal = CtrcBO.VlFrete
                        ._incluir()
                    End With
                    oItemDespesa = New ItemDespesaBO(BDados)
                    With oItemDespesa
                        .CdCentroDeResultado = cdCentroResultado
                        .CdContaGerencial = cdContaGerencial
                        .CdPessoaUsuaria = CtrcBO.CdPessoaUsuaria
                        .CdSeqDespesa = oDespesa.CdSeqDespesa
                        .NmHistoricoComplementar = "PAGAMENTO FRETE CTRC " & CtrcBO.NoCtrc & " - " & CtrcBO.NmFornecedor
                        .NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo
                        .NoItemDespesa = 1

                        .VlLancamento = CtrcBO.VlFrete
                        ._incluir()
                    End With

                    ' The link is written only after the expense insert, so the value copied is
                    ' whatever oDespesa._incluir left in NoDespesa.
                    With CtrcBO
                        .NoDespesa = oDespesa.NoDespesa
                        ._alterar()
                    End With
                Else
                    ' The update keeps the expense's CdPessoaUsuaria and
                    ' IcLancamentoFeitoPeloSistema as loaded and rewrites the other fields from
                    ' the CTRC, with today as DtLancamento.
                    With oDespesa
                        .CdFornecedor = CtrcBO.CdFornecedor
                        .DsDespesa = "PAGAMENTO FRETE CTRC " & CtrcBO.NoCtrc & " - " & CtrcBO.NmFornecedor
                        .DtInclusao = CtrcBO.DtEmissaoCtrc
                        .DtLancamento = Now.Date
                        .IcSincronizado = False
                        .NoNota = CtrcBO.NoNf
                        .NoTipoDespesa = 100
                        .VlTotal = CtrcBO.VlFrete
                        .NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando
                        ._alterar()
                    End With

                    ' The item is rewritten with the new centre, account and freight value, and
                    ' IcSincronizado goes back to False.
                    With oItemDespesa
                        .CdCentroDeResultado = cdCentroResultado
                        .CdContaGerencial = cdContaGerencial
                        .CdPessoaUsuaria = CtrcBO.CdPessoaUsuaria
                        .CdSeqDespesa = oDespesa.CdSeqDespesa
                        .IcSincronizado = False
                        .NmHistoricoComplementar = "PAGAMENTO FRETE CTRC " & CtrcBO.NoCtrc & " - " & CtrcBO.NmFornecedor
                        .NoItemDespesa = 1

                        .VlLancamento = CtrcBO.VlFrete
                        .NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando
                        ._alterar()
                    End With
                    ' The CTRC is saved last in this branch; its NoDespesa stays as it was.
                    CtrcBO._alterar()
                End If

                ts.Complete()
            End Using
        Catch ex As Exception
            Return 0
        Finally
            BDados.FecharConexao()
        End Try
        ' On success this is the expense number of whichever branch ran.
        Return oDespesa.NoDespesa
    End Function

    ''' <summary>
    ''' Deletes the CTRC together with its linked expense and item 1 in one new transaction; returns
    ''' True on success and False on any failure, with nothing committed.
    ''' </summary>
    Public Function ExcluirCtrcComDespesa(ByRef CtrcBO As CTRCBO) As Boolean
        ' The lookup runs outside the scope and uses the CTRC's current NoDespesa even when that
        ' is 0; when it finds nothing, only the CTRC is removed.
        Dim oDespesa As DespesaBO = DirectCast(_DespesaBP(), DespesaBP).Obter(Contexto.CdPessoaUsuaria, CtrcBO.NoDespesa)
        Dim oItemDespesa As ItemDespesaBO = Nothing
        If Not oDespesa Is Nothing Then oItemDespesa = DirectCast(_DespesaBP(), DespesaBP).ObterItemDespesa(Contexto.CdPessoaUsuaria, oDespesa.CdSeqDespesa, 1)
        Try
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' The link is cleared and saved before the item and the expense are removed, and
                ' the item goes before its parent expense, so at each step references point only
                ' at rows still present.
                With CtrcBO
                    .NoDespesa = 0
                    ._alterar()
                End With
                If Not oDespesa Is Nothing Then
                    oItemDespesa._excluir()
                    oDespesa._excluir()
                End If
                ' The CTRC row goes last, after its link has been cleared.
                CtrcBO._excluir()
                ts.Complete()
            End Using
        Catch ex As Exception
            ' Any exception, including one from a missing item 1, yields False and the scope rolls
            ' back everything done above.
            Return False
        Finally
            BDados.FecharConexao()
        End Try
        Return True
    End Function

End Class
