' Reads, saves, includes and deletes SangriaBO records and runs the suprimento and
' value-adjustment flows, all over the one BancoDeDados chosen when the object is built. Public
' methods open that connection, run _acessoPermitido, then call a DAL made by FabricaDeDados or
' the business object's own _incluir, _alterar or _excluir, and close the connection in Finally.
' The Friend methods whose names start with an underscore do the same work but leave opening and
' closing to the caller. Writes that touch several records run inside a RequiresNew
' TransactionScope whose Complete is the last step, so an exception at any point leaves the scope
' uncompleted. Reader rows are copied field by field, with DBNull turned into 0, False, Nothing,
' String.Empty or, for No_BDFezAtualizacao, -1.
Imports System.Data.Common
Imports System.Transactions

Public Class SangriaBP
    ''' <summary>
    ''' Every method uses this one instance and hands it to each business object and helper BP it
    ''' creates, so they all work on the connection this class opens and closes.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario in _acessoPermitido and to each helper BP built by the
    ''' factory functions below, so those helpers act for the same user.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so a usable instance can only come from the module constructor or the Friend
    ''' constructor that takes a BancoDeDados.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe SangriaBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a new BancoDeDados for the chosen module: each listed case passes that same module
    ''' value on. A module value not listed leaves _BDados as Nothing. ByRef is used on both
    ''' parameters, but neither is assigned here, so the caller's variables are left unchanged.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema,
                       ByRef UsuarioVO As Comum.UsuarioVO)
        MyBase.New()
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Ponto
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Ponto, "")
            Case Comum.Enumerador.ModuloSistema.Caixa
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Caixa, "")
            Case Comum.Enumerador.ModuloSistema.Banco
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Banco, "")
            Case Comum.Enumerador.ModuloSistema.Venda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Venda, "")
            Case Comum.Enumerador.ModuloSistema.Gerencial
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Gerencial, "")
            Case Comum.Enumerador.ModuloSistema.Projeto
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Projeto, "")
            Case Comum.Enumerador.ModuloSistema.TecnicoPDV
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.TecnicoPDV, "")
            Case Comum.Enumerador.ModuloSistema.Checkout
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Checkout, "")
            Case Comum.Enumerador.ModuloSistema.Operador
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Operador, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Lets another component share an existing BancoDeDados and user instead of building a new
    ''' one, in the same way this class hands its own BDados and usuarioVO to TipoRecebimentoBP,
    ''' CaixaBP and the other helpers below.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados,
                  ByRef UsuarioVO As Comum.UsuarioVO)
        MyBase.New()
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' The methods below reach the connection through this property rather than the field. It
    ''' returns the instance set by a constructor, so it is Nothing when the module constructor got
    ''' an unlisted module.
    ''' </summary>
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

    Public Event AndamentoSangria(ByVal DsAndamento As String)

    ''' <summary>
    ''' Opens the connection, checks the "Consultar" permission and returns one SangriaBO per row
    ''' from the DAL query. The zero and Nothing defaults are passed unchanged to dao._consultar,
    ''' which decides how each one narrows the query. Each returned object is bound to this BDados,
    ''' so it can later save itself on the same database.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCaixa As Integer = 0,
                      Optional ByVal CdPessoaUsuaria As Integer = 0,
                      Optional ByVal CdSangria As Integer = 0,
                      Optional CdTipoRecebimento As Byte = 0,
                      Optional CdTipoSangria As Integer = 0,
                      Optional ByVal DtEmissaoInicial As Date = Nothing,
                      Optional ByVal DtEmissaoFinal As Date = Nothing,
                      Optional ByVal NoAcertoAbastecimento As Integer = 0,
                      Optional ByVal NoColetaDeSangria As Integer = 0,
                      Optional ByVal NoCoo As Integer = 0,
                      Optional ByVal NoIdentificacao As Integer = 0,
                      Optional ByVal NoImpressora As Byte = 0,
                      Optional ByVal NoLancamentoCaixaGeral As Integer = 0) As List(Of SangriaBO)
        '----------------------------------------------------------------------------

        Dim dao As ISangriaDAL = FabricaDeDados.FabricarSangriaDAL
        ' Starting as Nothing lets the Finally block tell whether a reader was ever obtained, for
        ' example when the permission check throws before the DAL is called.
        Dim rsConsultar As DbDataReader = Nothing
        Dim listSangriaBO As New List(Of SangriaBO)
        '----------------------------------------------------------------------------
        Try
            ' Opened before the permission check because _acessoPermitido loads the user through
            ' Contexto using BDados.
            BDados.AbrirConexao()

            'Checa se usuário pode consultar
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            rsConsultar = dao._consultar(BDados, CdCaixa, CdPessoaUsuaria, CdSangria, CdTipoRecebimento, CdTipoSangria, DtEmissaoInicial, DtEmissaoFinal, NoAcertoAbastecimento, NoColetaDeSangria, NoCoo, NoIdentificacao, NoImpressora, NoLancamentoCaixaGeral)
            While rsConsultar.Read
                ' A new object for each row, so the list never holds the same instance twice;
                ' every field below is set explicitly, with no reliance on the object's defaults.
                Dim SangriaBO As New SangriaBO(BDados)
                With SangriaBO
                    ' Each column is checked against DBNull.Value before it is assigned, because
                    ' DBNull cannot be converted to the numeric, date, boolean and string
                    ' properties. A null Cd_Caixa, for example, becomes 0.
                    If Not rsConsultar.Item("Cd_Caixa") Is DBNull.Value Then
                        .CdCaixa = rsConsultar.Item("Cd_Caixa")
                    Else
                        .CdCaixa = 0
                    End If
                    If Not rsConsultar.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = rsConsultar.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not rsConsultar.Item("Cd_Sangria") Is DBNull.Value Then
                        .CdSangria = rsConsultar.Item("Cd_Sangria")
                    Else
                        .CdSangria = 0
                    End If
                    If Not rsConsultar.Item("Cd_TipoRecebimento") Is DBNull.Value Then
                        .CdTipoRecebimento = rsConsultar.Item("Cd_TipoRecebimento")
                    Else
                        .CdTipoRecebimento = 0
                    End If
                    If Not rsConsultar.Item("Cd_TipoSangria") Is DBNull.Value Then
                        .CdTipoSangria = rsConsultar.Item("Cd_TipoSangria")
                    Else
                        .CdTipoSangria = 0
                    End If
                    If Not rsConsultar.Item("Dt_Emissao") Is DBNull.Value Then
                        .DtEmissao = rsConsultar.Item("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If Not rsConsultar.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = rsConsultar.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not rsConsultar.Item("No_AcertoAbastecimento") Is DBNull.Value Then
                        .NoAcertoAbastecimento = rsConsultar.Item("No_AcertoAbastecimento")
                    Else
                        .NoAcertoAbastecimento = 0
                    End If
                    If Not rsConsultar.Item("No_Atualizacao") Is DBNull.Value Then
                        .NoAtualizacao = rsConsultar.Item("No_Atualizacao")
                    Else
                        .NoAtualizacao = 0
                    End If
                    If Not rsConsultar.Item("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = rsConsultar.Item("No_BDFezAtualizacao")
                    Else
                        ' Unlike the other numeric columns, a null No_BDFezAtualizacao becomes -1
                        ' rather than 0, so 0 read from the database stays distinct from a missing
                        ' value.
                        .NoBDFezAtualizacao = -1
                    End If
                    If Not rsConsultar.Item("No_ColetaDeSangria") Is DBNull.Value Then
                        .NoColetaDeSangria = rsConsultar.Item("No_ColetaDeSangria")
                    Else
                        .NoColetaDeSangria = 0
                    End If
                    If Not rsConsultar.Item("No_Coo") Is DBNull.Value Then
                        .NoCoo = rsConsultar.Item("No_Coo")
                    Else
                        .NoCoo = 0
                    End If
                    If Not rsConsultar.Item("No_Identificacao") Is DBNull.Value Then
                        .NoIdentificacao = rsConsultar.Item("No_Identificacao")
                    Else
                        .NoIdentificacao = 0
                    End If
                    If Not rsConsultar.Item("No_Impressora") Is DBNull.Value Then
                        .NoImpressora = rsConsultar.Item("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If
                    If Not rsConsultar.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                        .NoLancamentoCaixaGeral = rsConsultar.Item("No_LancamentoCaixaGeral")
                    Else
                        .NoLancamentoCaixaGeral = 0
                    End If
                    If Not rsConsultar.Item("Vl_ConferenciaDeSangria") Is DBNull.Value Then
                        .VlConferenciaDeSangria = rsConsultar.Item("Vl_ConferenciaDeSangria")
                    Else
                        .VlConferenciaDeSangria = 0
                    End If
                    If Not rsConsultar.Item("Vl_Sangria") Is DBNull.Value Then
                        .VlSangria = rsConsultar.Item("Vl_Sangria")
                    Else
                        .VlSangria = 0
                    End If
                    If Not rsConsultar.Item("Nm_TipoRecebimento") Is DBNull.Value Then
                        .NmTipoRecebimento = rsConsultar.Item("Nm_TipoRecebimento")
                    Else
                        .NmTipoRecebimento = String.Empty
                    End If
                    If Not rsConsultar.Item("Ds_Abertura") Is DBNull.Value Then
                        .DsAbertura = rsConsultar.Item("Ds_Abertura")
                    Else
                        .DsAbertura = String.Empty
                    End If
                    If Not rsConsultar.Item("No_Sequencial") Is DBNull.Value Then
                        .NoSequencial = rsConsultar.Item("No_Sequencial")
                    Else
                        ' No_Sequencial falls back to String.Empty, which shows that NoSequencial
                        ' holds text even though its name matches the numeric No_ columns.
                        .NoSequencial = String.Empty
                    End If
                    If Not rsConsultar.Item("Cd_CaixaOrigem") Is DBNull.Value Then
                        .CdCaixaOrigem = rsConsultar.Item("Cd_CaixaOrigem")
                    Else
                        .CdCaixaOrigem = 0
                    End If
                    If Not rsConsultar.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = rsConsultar.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                listSangriaBO.Add(SangriaBO)
            End While
        Catch ob As Exception
            Throw ob
        Finally
            ' Runs on success, on a permission failure and on a DAL or conversion error alike, so
            ' the connection and any reader are always released before the method returns or
            ' rethrows.
            BDados.FecharConexao()
            If Not rsConsultar Is Nothing Then
                rsConsultar.Close()
            End If
        End Try
        ' When the query returns no rows, this is an empty list, not Nothing.
        Return listSangriaBO
        '----------------------------------------------------------------------------
    End Function

    ''' <summary>
    ''' Returns the record for one user and sangria key, or Nothing when the DAL returns no row.
    ''' Only the first row is read, so extra matching rows are ignored.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdSangria As Integer) As SangriaBO
        '----------------------------------------------------------------------------
        If CdPessoaUsuaria = 0 And CdSangria = 0 Then
            Throw New Exception("Erro na consulta da Sangria, não foi informado o código para pesquisa")
        End If
        '----------------------------------------------------------------------------
        Dim dao As ISangriaDAL = FabricaDeDados.FabricarSangriaDAL
        Dim rsConsultar As DbDataReader
        Dim SangriaBO As SangriaBO = Nothing
        '----------------------------------------------------------------------------
        Try
            BDados.AbrirConexao()

            'Checa se usuário pode consultar
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            rsConsultar = dao._obter(BDados, CdPessoaUsuaria, CdSangria)
            ' A single Read, not a loop: a found row fills a new SangriaBO; otherwise SangriaBO
            ' keeps its initial Nothing.
            If rsConsultar.Read Then
                SangriaBO = New SangriaBO(BDados)
                With SangriaBO
                    If Not rsConsultar.Item("Cd_Caixa") Is DBNull.Value Then
                        .CdCaixa = rsConsultar.Item("Cd_Caixa")
                    Else
                        .CdCaixa = 0
                    End If
                    If Not rsConsultar.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = rsConsultar.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not rsConsultar.Item("Cd_Sangria") Is DBNull.Value Then
                        .CdSangria = rsConsultar.Item("Cd_Sangria")
                    Else
                        .CdSangria = 0
                    End If
                    If Not rsConsultar.Item("Cd_TipoRecebimento") Is DBNull.Value Then
                        .CdTipoRecebimento = rsConsultar.Item("Cd_TipoRecebimento")
                    Else
                        .CdTipoRecebimento = 0
                    End If
                    If Not rsConsultar.Item("Cd_TipoSangria") Is DBNull.Value Then
                        .CdTipoSangria = rsConsultar.Item("Cd_TipoSangria")
                    Else
                        .CdTipoSangria = 0
                    End If
                    If Not rsConsultar.Item("Dt_Emissao") Is DBNull.Value Then
                        .DtEmissao = rsConsultar.Item("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If Not rsConsultar.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = rsConsultar.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not rsConsultar.Item("No_AcertoAbastecimento") Is DBNull.Value Then
                        .NoAcertoAbastecimento = rsConsultar.Item("No_AcertoAbastecimento")
                    Else
                        .NoAcertoAbastecimento = 0
                    End If
                    If Not rsConsultar.Item("No_Atualizacao") Is DBNull.Value Then
                        .NoAtualizacao = rsConsultar.Item("No_Atualizacao")
                    Else
                        .NoAtualizacao = 0
                    End If
                    If Not rsConsultar.Item("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = rsConsultar.Item("No_BDFezAtualizacao")
                    Else
                        ' Same -1 default for a null No_BDFezAtualizacao as in Consultar.
                        .NoBDFezAtualizacao = -1
                    End If
                    If Not rsConsultar.Item("No_ColetaDeSangria") Is DBNull.Value Then
                        .NoColetaDeSangria = rsConsultar.Item("No_ColetaDeSangria")
                    Else
                        .NoColetaDeSangria = 0
                    End If
                    If Not rsConsultar.Item("No_Coo") Is DBNull.Value Then
                        .NoCoo = rsConsultar.Item("No_Coo")
                    Else
                        .NoCoo = 0
                    End If
                    If Not rsConsultar.Item("No_Identificacao") Is DBNull.Value Then
                        .NoIdentificacao = rsConsultar.Item("No_Identificacao")
                    Else
                        .NoIdentificacao = 0
                    End If
                    If Not rsConsultar.Item("No_Impressora") Is DBNull.Value Then
                        .NoImpressora = rsConsultar.Item("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If
                    If Not rsConsultar.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                        .NoLancamentoCaixaGeral = rsConsultar.Item("No_LancamentoCaixaGeral")
                    Else
                        .NoLancamentoCaixaGeral = 0
                    End If
                    If Not rsConsultar.Item("Vl_ConferenciaDeSangria") Is DBNull.Value Then
                        .VlConferenciaDeSangria = rsConsultar.Item("Vl_ConferenciaDeSangria")
                    Else
                        .VlConferenciaDeSangria = 0
                    End If
                    If Not rsConsultar.Item("Vl_Sangria") Is DBNull.Value Then
                        .VlSangria = rsConsultar.Item("Vl_Sangria")
                    Else
                        .VlSangria = 0
                    End If
                    If Not rsConsultar.Item("Nm_TipoRecebimento") Is DBNull.Value Then
                        .NmTipoRecebimento = rsConsultar.Item("Nm_TipoRecebimento")
                    Else
                        .NmTipoRecebimento = String.Empty
                    End If
                    If Not rsConsultar.Item("Ds_Abertura") Is DBNull.Value Then
                        .DsAbertura = rsConsultar.Item("Ds_Abertura")
                    Else
                        .DsAbertura = String.Empty
                    End If
                    If Not rsConsultar.Item("No_Sequencial") Is DBNull.Value Then
                        .NoSequencial = rsConsultar.Item("No_Sequencial")
                    Else
                        .NoSequencial = String.Empty
                    End If
                    If Not rsConsultar.Item("Cd_CaixaOrigem") Is DBNull.Value Then
                        .CdCaixaOrigem = rsConsultar.Item("Cd_CaixaOrigem")
                    Else
                        .CdCaixaOrigem = 0
                    End If

                    If Not rsConsultar.Item("Cd_CaixaOrigem") Is DBNull.Value Then
                        .CdCaixaOrigem = rsConsultar.Item("Cd_CaixaOrigem")
                    Else
                        .CdCaixaOrigem = 0
                    End If
                    If Not rsConsultar.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = rsConsultar.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ob As Exception
            Throw ob
        Finally
            BDados.FecharConexao()
            If Not rsConsultar Is Nothing Then
                rsConsultar.Close()
            End If
        End Try
        ' Callers must test for Nothing before using the result.
        Return SangriaBO
        '----------------------------------------------------------------------------
    End Function

    ''' <summary>
    ''' Same query and row mapping as Consultar, but it never opens or closes BDados, so the caller
    ''' must already hold an open connection. It still calls _acessoPermitido, which also uses that
    ''' connection.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCaixa As Integer = 0,
                        Optional ByVal CdPessoaUsuaria As Integer = 0,
                        Optional ByVal CdSangria As Integer = 0,
                        Optional CdTipoRecebimento As Byte = 0,
                        Optional CdTipoSangria As Integer = 0,
                        Optional ByVal DtEmissaoInicial As Date = Nothing,
                        Optional ByVal DtEmissaoFinal As Date = Nothing,
                        Optional ByVal NoAcertoAbastecimento As Integer = 0,
                        Optional ByVal NoColetaDeSangria As Integer = 0,
                        Optional ByVal NoCoo As Integer = 0,
                        Optional ByVal NoIdentificacao As Integer = 0,
                        Optional ByVal NoImpressora As Byte = 0,
                        Optional ByVal NoLancamentoCaixaGeral As Integer = 0) As List(Of SangriaBO)
        '----------------------------------------------------------------------------

        Dim dao As ISangriaDAL = FabricaDeDados.FabricarSangriaDAL
        Dim rsConsultar As DbDataReader = Nothing
        Dim listSangriaBO As New List(Of SangriaBO)
        '----------------------------------------------------------------------------
        Try
            'Checa se usuário pode consultar
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' Filters are forwarded unchanged, exactly as in the public Consultar.
            rsConsultar = dao._consultar(BDados, CdCaixa, CdPessoaUsuaria, CdSangria, CdTipoRecebimento, CdTipoSangria, DtEmissaoInicial, DtEmissaoFinal, NoAcertoAbastecimento, NoColetaDeSangria, NoCoo, NoIdentificacao, NoImpressora, NoLancamentoCaixaGeral)
            While rsConsultar.Read
                Dim SangriaBO As New SangriaBO(BDados)
                With SangriaBO
                    If Not rsConsultar.Item("Cd_Caixa") Is DBNull.Value Then
                        .CdCaixa = rsConsultar.Item("Cd_Caixa")
                    Else
                        .CdCaixa = 0
                    End If
                    If Not rsConsultar.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = rsConsultar.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not rsConsultar.Item("Cd_Sangria") Is DBNull.Value Then
                        .CdSangria = rsConsultar.Item("Cd_Sangria")
                    Else
                        .CdSangria = 0
                    End If
                    If Not rsConsultar.Item("Cd_TipoRecebimento") Is DBNull.Value Then
                        .CdTipoRecebimento = rsConsultar.Item("Cd_TipoRecebimento")
                    Else
                        .CdTipoRecebimento = 0
                    End If
                    If Not rsConsultar.Item("Cd_TipoSangria") Is DBNull.Value Then
                        .CdTipoSangria = rsConsultar.Item("Cd_TipoSangria")
                    Else
                        .CdTipoSangria = 0
                    End If
                    If Not rsConsultar.Item("Dt_Emissao") Is DBNull.Value Then
                        .DtEmissao = rsConsultar.Item("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If Not rsConsultar.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = rsConsultar.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not rsConsultar.Item("No_AcertoAbastecimento") Is DBNull.Value Then
                        .NoAcertoAbastecimento = rsConsultar.Item("No_AcertoAbastecimento")
                    Else
                        .NoAcertoAbastecimento = 0
                    End If
                    If Not rsConsultar.Item("No_Atualizacao") Is DBNull.Value Then
                        .NoAtualizacao = rsConsultar.Item("No_Atualizacao")
                    Else
                        .NoAtualizacao = 0
                    End If
                    If Not rsConsultar.Item("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = rsConsultar.Item("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If Not rsConsultar.Item("No_ColetaDeSangria") Is DBNull.Value Then
                        .NoColetaDeSangria = rsConsultar.Item("No_ColetaDeSangria")
                    Else
                        .NoColetaDeSangria = 0
                    End If
                    If Not rsConsultar.Item("No_Coo") Is DBNull.Value Then
                        .NoCoo = rsConsultar.Item("No_Coo")
                    Else
                        .NoCoo = 0
                    End If
                    If Not rsConsultar.Item("No_Identificacao") Is DBNull.Value Then
                        .NoIdentificacao = rsConsultar.Item("No_Identificacao")
                    Else
                        .NoIdentificacao = 0
                    End If
                    If Not rsConsultar.Item("No_Impressora") Is DBNull.Value Then
                        .NoImpressora = rsConsultar.Item("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If
                    If Not rsConsultar.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                        .NoLancamentoCaixaGeral = rsConsultar.Item("No_LancamentoCaixaGeral")
                    Else
                        .NoLancamentoCaixaGeral = 0
                    End If
                    If Not rsConsultar.Item("Vl_ConferenciaDeSangria") Is DBNull.Value Then
                        .VlConferenciaDeSangria = rsConsultar.Item("Vl_ConferenciaDeSangria")
                    Else
                        .VlConferenciaDeSangria = 0
                    End If
                    If Not rsConsultar.Item("Vl_Sangria") Is DBNull.Value Then
                        .VlSangria = rsConsultar.Item("Vl_Sangria")
                    Else
                        .VlSangria = 0
                    End If
                    If Not rsConsultar.Item("Nm_TipoRecebimento") Is DBNull.Value Then
                        .NmTipoRecebimento = rsConsultar.Item("Nm_TipoRecebimento")
                    Else
                        .NmTipoRecebimento = String.Empty
                    End If
                    If Not rsConsultar.Item("Ds_Abertura") Is DBNull.Value Then
                        .DsAbertura = rsConsultar.Item("Ds_Abertura")
                    Else
                        .DsAbertura = String.Empty
                    End If
                    If Not rsConsultar.Item("No_Sequencial") Is DBNull.Value Then
                        .NoSequencial = rsConsultar.Item("No_Sequencial")
                    Else
                        .NoSequencial = String.Empty
                    End If
                    If Not rsConsultar.Item("Cd_CaixaOrigem") Is DBNull.Value Then
                        .CdCaixaOrigem = rsConsultar.Item("Cd_CaixaOrigem")
                    Else
                        .CdCaixaOrigem = 0
                    End If
                    If Not rsConsultar.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = rsConsultar.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                listSangriaBO.Add(SangriaBO)
            End While
        Catch ob As Exception
            Throw ob
        Finally
            ' Only the reader is closed here; the connection stays in the state the caller left
            ' it.
            If Not rsConsultar Is Nothing Then
                rsConsultar.Close()
            End If
        End Try
        Return listSangriaBO
        '----------------------------------------------------------------------------
    End Function

    ''' <summary>
    ''' Friend form of Obter for callers that already opened BDados. Same guard that rejects two
    ''' zero keys, same single-row mapping, same Nothing result when no row is found.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdSangria As Integer) As SangriaBO
        '----------------------------------------------------------------------------
        If CdPessoaUsuaria = 0 And CdSangria = 0 Then
            Throw New Exception("Erro na consulta da Sangria, não foi informado o código para pesquisa")
        End If
        '----------------------------------------------------------------------------
        Dim dao As ISangriaDAL = FabricaDeDados.FabricarSangriaDAL
        Dim rsConsultar As DbDataReader
        Dim SangriaBO As SangriaBO = Nothing
        '----------------------------------------------------------------------------
        Try
            'Checa se usuário pode consultar
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            rsConsultar = dao._obter(BDados, CdPessoaUsuaria, CdSangria)
            If rsConsultar.Read Then
                SangriaBO = New SangriaBO(BDados)
                With SangriaBO
                    If Not rsConsultar.Item("Cd_Caixa") Is DBNull.Value Then
                        .CdCaixa = rsConsultar.Item("Cd_Caixa")
                    Else
                        .CdCaixa = 0
                    End If
                    If Not rsConsultar.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = rsConsultar.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not rsConsultar.Item("Cd_Sangria") Is DBNull.Value Then
                        .CdSangria = rsConsultar.Item("Cd_Sangria")
                    Else
                        .CdSangria = 0
                    End If
                    If Not rsConsultar.Item("Cd_TipoRecebimento") Is DBNull.Value Then
                        .CdTipoRecebimento = rsConsultar.Item("Cd_TipoRecebimento")
                    Else
                        .CdTipoRecebimento = 0
                    End If
                    If Not rsConsultar.Item("Cd_TipoSangria") Is DBNull.Value Then
                        .CdTipoSangria = rsConsultar.Item("Cd_TipoSangria")
                    Else
                        .CdTipoSangria = 0
                    End If
                    If Not rsConsultar.Item("Dt_Emissao") Is DBNull.Value Then
                        .DtEmissao = rsConsultar.Item("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If Not rsConsultar.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = rsConsultar.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not rsConsultar.Item("No_AcertoAbastecimento") Is DBNull.Value Then
                        .NoAcertoAbastecimento = rsConsultar.Item("No_AcertoAbastecimento")
                    Else
                        .NoAcertoAbastecimento = 0
                    End If
                    If Not rsConsultar.Item("No_Atualizacao") Is DBNull.Value Then
                        .NoAtualizacao = rsConsultar.Item("No_Atualizacao")
                    Else
                        .NoAtualizacao = 0
                    End If
                    If Not rsConsultar.Item("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = rsConsultar.Item("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If Not rsConsultar.Item("No_ColetaDeSangria") Is DBNull.Value Then
                        .NoColetaDeSangria = rsConsultar.Item("No_ColetaDeSangria")
                    Else
                        .NoColetaDeSangria = 0
                    End If
                    If Not rsConsultar.Item("No_Coo") Is DBNull.Value Then
                        .NoCoo = rsConsultar.Item("No_Coo")
                    Else
                        .NoCoo = 0
                    End If
                    If Not rsConsultar.Item("No_Identificacao") Is DBNull.Value Then
                        .NoIdentificacao = rsConsultar.Item("No_Identificacao")
                    Else
                        .NoIdentificacao = 0
                    End If
                    If Not rsConsultar.Item("No_Impressora") Is DBNull.Value Then
                        .NoImpressora = rsConsultar.Item("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If
                    If Not rsConsultar.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                        .NoLancamentoCaixaGeral = rsConsultar.Item("No_LancamentoCaixaGeral")
                    Else
                        .NoLancamentoCaixaGeral = 0
                    End If
                    If Not rsConsultar.Item("Vl_ConferenciaDeSangria") Is DBNull.Value Then
                        .VlConferenciaDeSangria = rsConsultar.Item("Vl_ConferenciaDeSangria")
                    Else
                        .VlConferenciaDeSangria = 0
                    End If
                    If Not rsConsultar.Item("Vl_Sangria") Is DBNull.Value Then
                        .VlSangria = rsConsultar.Item("Vl_Sangria")
                    Else
                        .VlSangria = 0
                    End If
                    If Not rsConsultar.Item("Nm_TipoRecebimento") Is DBNull.Value Then
                        .NmTipoRecebimento = rsConsultar.Item("Nm_TipoRecebimento")
                    Else
                        .NmTipoRecebimento = String.Empty
                    End If
                    If Not rsConsultar.Item("Ds_Abertura") Is DBNull.Value Then
                        .DsAbertura = rsConsultar.Item("Ds_Abertura")
                    Else
                        .DsAbertura = String.Empty
                    End If
                    If Not rsConsultar.Item("No_Sequencial") Is DBNull.Value Then
                        .NoSequencial = rsConsultar.Item("No_Sequencial")
                    Else
                        .NoSequencial = String.Empty
                    End If
                    If Not rsConsultar.Item("Cd_CaixaOrigem") Is DBNull.Value Then
                        .CdCaixaOrigem = rsConsultar.Item("Cd_CaixaOrigem")
                    Else
                        .CdCaixaOrigem = 0
                    End If
                    If Not rsConsultar.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = rsConsultar.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ob As Exception
            Throw ob
        Finally
            ' Like _consultar, this closes the reader but leaves the connection open for the
            ' caller.
            If Not rsConsultar Is Nothing Then
                rsConsultar.Close()
            End If
        End Try
        Return SangriaBO
        '----------------------------------------------------------------------------
    End Function

    ''' <summary>
    ''' Saves, in one transaction, every item in the list whose FoiAtualizado flag is set. Items not
    ''' flagged are skipped without being touched.
    ''' </summary>
    Public Sub Salvar(ByRef SangriaBO As List(Of SangriaBO))
        '----------------------------------------------------------------------------
        Try
            BDados.AbrirConexao()

            'Checa se usupario pode Alterar 
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' The permission check runs outside the transaction. The connection is then closed and
            ' opened again inside the scope, so that the work done inside it happens on a
            ' connection opened under the TransactionScope.
            BDados.FecharConexao()
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each obj In SangriaBO
                    ' DefinirBDados binds each item to this class's BancoDeDados before _salvar,
                    ' so an object loaded elsewhere still writes through the connection opened in
                    ' this scope.
                    If obj.FoiAtualizado Then
                        obj.DefinirBDados(BDados)
                        obj._salvar()
                    End If
                Next
                ' Reached only after every flagged item has saved. If any _salvar throws, the
                ' Using block disposes the scope without Complete, and none of the items in the
                ' list are committed.
                tx.Complete()
            End Using
        Catch ob As Exception
            Throw ob
        Finally
            ' Closes the connection even when the scope or a save threw; it runs after the Using
            ' block has already disposed the scope.
            BDados.FecharConexao()
        End Try
        '----------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Single-object form of the list Salvar: same close-then-reopen order around the scope. The
    ''' FoiAtualizado flag is not checked here, so _salvar always runs.
    ''' </summary>
    Public Sub Salvar(ByRef SangriaBO As SangriaBO)
        '----------------------------------------------------------------------------
        Try
            BDados.AbrirConexao()

            'Checa se usuário pode alterar
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            BDados.FecharConexao()
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                SangriaBO.DefinirBDados(BDados)
                SangriaBO._salvar()

                tx.Complete()
            End Using
        Catch ob As Exception
            Throw ob
        Finally
            BDados.FecharConexao()
        End Try
        '----------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Checks the "Alterar" permission and returns an unsaved SangriaBO already bound to BDados.
    ''' The Finally closes the connection even though Return runs inside the Try.
    ''' </summary>
    Public Function Novo() As SangriaBO
        '----------------------------------------------------------------------------
        Try
            BDados.AbrirConexao()

            'Checa se usuário pode alterar
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Return New SangriaBO(BDados)
        Catch ob As Exception
            Throw ob
        Finally
            BDados.FecharConexao()
        End Try
        '----------------------------------------------------------------------------
    End Function

    ''' <summary>
    ''' Inserts one sangria and returns the identifier produced by the object's _incluir. Here the
    ''' connection is opened inside the scope from the start, so the permission check also runs
    ''' under the transaction.
    ''' </summary>
    Public Function Incluir(ByRef Sangria As SangriaBO) As Integer
        '----------------------------------------------------------------------------
        Dim IdentificadorUnico As Integer
        Try
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                'Checa se usuário pode incluir
                If _acessoPermitido("Incluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

                ' Binding the object to this BDados before _incluir makes the insert use the
                ' connection opened inside this scope.
                Sangria.DefinirBDados(BDados)

                'Atualiza a Sequência Específica de Sangria
                IdentificadorUnico = Sangria._incluir

                tx.Complete()
            End Using
        Catch ob As Exception
            Throw ob
        Finally
            BDados.FecharConexao()
        End Try
        Return IdentificadorUnico
        '----------------------------------------------------------------------------
    End Function

    ''' <summary>
    ''' Runs a single _alterar with no TransactionScope; the update happens directly on the
    ''' connection opened at the top.
    ''' </summary>
    Public Sub Alterar(ByRef Sangria As SangriaBO)
        '----------------------------------------------------------------------------
        Try
            BDados.AbrirConexao()
            'Checa se usuário pode alterar
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Sangria.DefinirBDados(BDados)
            Sangria._alterar()
        Catch ob As Exception
            Throw ob
        Finally
            BDados.FecharConexao()
        End Try
        '----------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Deletes every object in the list under one RequiresNew scope. If one _excluir throws,
    ''' Complete is never reached and none of the deletes are committed. The IcSincronizando
    ''' argument is accepted but not read here.
    ''' </summary>
    Public Sub Excluir(ByRef SangriaBO As List(Of SangriaBO), Optional ByVal IcSincronizando As Boolean = False)
        '----------------------------------------------------------------------------
        Try
            BDados.AbrirConexao()

            'Checa se usuário pode excluir
            If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Each item is bound to this BDados before its own _excluir, so all deletes use
                ' the connection opened in the scope.
                For Each eSangria In SangriaBO
                    eSangria.DefinirBDados(BDados)
                    eSangria._excluir()
                Next

                tx.Complete()
            End Using
        Catch ob As Exception
            Throw ob
        Finally
            BDados.FecharConexao()
        End Try
        '----------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Single-object form of the list Excluir: permission check, close, reopen inside the scope,
    ''' bind, delete, Complete.
    ''' </summary>
    Public Sub Excluir(ByRef SangriaBO As SangriaBO, Optional ByVal IcSincronizando As Boolean = False)
        '----------------------------------------------------------------------------
        Try
            BDados.AbrirConexao()

            'Checa se usuário pode excluir
            If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                SangriaBO.DefinirBDados(BDados)
                SangriaBO._excluir()

                tx.Complete()
            End Using
        Catch ob As Exception
            Throw ob
        Finally
            BDados.FecharConexao()
        End Try
        '----------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Each of these helper factories builds a new BP on every call, sharing this BDados and
    ''' usuarioVO. Their work therefore runs on whatever connection and transaction this class has
    ''' open at that moment.
    ''' </summary>
    Private Function _tipoRecebimentoBP() As TipoRecebimentoBP
        Return New TipoRecebimentoBP(BDados, usuarioVO)
    End Function
    Private Function _RecebimentoBP() As RecebimentoBP
        Return New RecebimentoBP(BDados, usuarioVO)
    End Function
    Private Function _NotaSaidaBP() As NotaSaidaBP
        Return New NotaSaidaBP(BDados, usuarioVO)
    End Function
    Private Function _CaixaBP() As CaixaBP
        Return New CaixaBP(BDados, usuarioVO)
    End Function
    Private Function _SangriaNaoRegistradaBP() As SangriaNaoRegistradaBP
        Return New SangriaNaoRegistradaBP(BDados, usuarioVO)
    End Function

    ''' <summary>
    ''' Loads the user through Contexto using BDados, then maps the operation name to a result. Each
    ''' of the five names listed returns True. Because of this, the "= False" checks in the callers
    ''' pass for those names.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim blSolicitaSenha As Boolean

        Dim Usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                blSolicitaSenha = True
            Case "Incluir"
                blSolicitaSenha = True
            Case "Alterar"
                blSolicitaSenha = True
            Case "Excluir"
                blSolicitaSenha = True
            Case "Impremir"
                blSolicitaSenha = True
            Case Else
                ' Any operation name not listed throws an ErroGenericoException whose message
                ' includes that name, instead of returning False.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return blSolicitaSenha
    End Function

#Region "Suprimento "
    ''' <summary>
    ''' Records a suprimento in one transaction. When the receipt type is a change-cheque type, each
    ''' cheque in a numbered run is validated, logged to its history, given its own RecebimentoBO
    ''' and marked as used. Otherwise one LanCaixaGeral entry is made for type 5, and one
    ''' RecebimentoBO is inserted or updated. Validation problems are collected into one numbered
    ''' message and thrown at the end, so nothing is committed when any check failed.
    ''' </summary>
    Public Sub SalvarSuprimento(ByVal CdPessoaUsuaria As Integer,
                                ByVal CdTipoRecebimento As Integer,
                                ByVal DtSuprimento As Date,
                                ByVal CdCaixa As Integer,
                                ByVal DtAbertura As Date,
                                ByVal VlSuprimento As Decimal,
                                ByVal DsConta As String,
                                ByVal NmIdDocumento As String,
                                ByVal QtCheques As Integer,
                                ByVal NmDocumento As String,
                                Optional ByVal NoRecebimento As Integer = 0,
                                Optional ByVal NoLancamentoCaixaGeral As Integer = 0)
        ' DsConta is split on '-', and from each part the text after the first ':' is kept. For
        ' example, "Banco: 1 - Agencia: 234 - Conta: 5678" gives CdBanco 1, CdAgencia 234 and
        ' CdConta 5678. A part with no ':' is used whole, because IndexOf returns -1 and the
        ' substring then starts at 0.
        Dim vVals() As String = DsConta.Split("-"c)
        Dim CdBanco As Integer
        Dim CdAgencia As Integer
        Dim CdConta As Integer
        ' With fewer than three parts the three codes stay 0. Extra parts beyond the third are
        ' ignored. A part that is not numeric fails in the implicit string-to-Integer conversion.
        If vVals.Count >= 3 Then
            CdBanco = vVals(0).Substring(vVals(0).IndexOf(":") + 1).Trim
            CdAgencia = vVals(1).Substring(vVals(1).IndexOf(":") + 1).Trim
            CdConta = vVals(2).Substring(vVals(2).IndexOf(":") + 1).Trim
        End If
        Dim ChequeTroco As ChequeTrocoBO
        Dim HistoricoChequeTroco As HistoricoChequeTrocoBO
        Dim SomaVlLancamentosADebito As Decimal
        Dim NoErros As String = String.Empty
        Dim NoContErro As Integer
        Try
            ' Everything below, including the cheque updates and the final error check, runs in
            ' this scope. The throw on accumulated errors therefore also undoes history rows and
            ' receipts already written for the cheques that passed.
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                'Inclui cheques Troco se for TipoRecebimento = 4
                ChequeTroco = New ChequeTrocoBO(BDados)
                HistoricoChequeTroco = New HistoricoChequeTrocoBO(BDados)
                NoErros = String.Empty
                ' Selects the cheque path from the receipt type, as decided by TipoRecebimentoBP.
                ' One ChequeTrocoBO instance is reused for every cheque in the loop, which is why
                ' it is cleared at the start of each pass.
                If _tipoRecebimentoBP._verificarSeTipoRecebimentoEChequeTroco(CdPessoaUsuaria, CdTipoRecebimento) Then
                    ' Runs QtCheques times. With QtCheques 0 or less the loop body never runs, and
                    ' the non-cheque branch is skipped too, so no record is written.
                    For iCheque As Int64 = 0 To QtCheques - 1
                        With ChequeTroco
                            ' Limpar clears values left by the previous cheque before the keys for
                            ' this one are set.
                            .Limpar()
                            .CdPessoaUsuaria = CdPessoaUsuaria
                            .CdBanco = CdBanco
                            .CdAgencia = CdAgencia
                            .CdConta = CdConta
                            ' The cheque number is the numeric value of NmIdDocumento plus the
                            ' loop index. For example, "1005" with QtCheques 3 gives 1005, 1006
                            ' and 1007. Val reads only leading digits, so non-numeric text counts
                            ' as 0.
                            .IdLancamento = (Trim((Val(NmIdDocumento) + iCheque)))
                            .NoLanCcBancaria = ChequeTroco._obterNoLanCcBancariaDoChequeTroco(.CdPessoaUsuaria, .CdBanco, .CdAgencia, .CdConta, .IdLancamento)
                            ' No bank entry found: a numbered error is added and this cheque is
                            ' skipped. The remaining cheques are still checked, so one call
                            ' reports every problem at once.
                            If .NoLanCcBancaria = 0 Then
                                ' Errors are joined with "," and a carriage return and numbered
                                ' with two digits, giving for example "01) ...," followed by "02)
                                ' ...".
                                If NoErros <> "" Then NoErros += "," & vbCr
                                NoContErro += 1
                                NoErros += Format(NoContErro, "00") + ") Não existe registro na  LanCcBancaria  com o numero do IdLancamento : " + .IdLancamento.ToString + " ,ou esta sem sincronizador 'HistoricoChequeTroco'"
                                Continue For
                            End If
                            ' The cheque must already be registered as a change cheque. If it is
                            ' not, the error is recorded and the cheque is skipped before anything
                            ' is written for it.
                            If _existe(CdPessoaUsuaria, CdBanco, CdAgencia, CdConta, .IdLancamento) = False Then
                                If NoErros <> "" Then NoErros += "," & vbCr
                                NoContErro += 1
                                NoErros += Format(NoContErro, "00") + ") Não existe registro do Cheque:" + .IdLancamento.ToString + ", faça inclusão do cheque troco primeiro, suprimento não permitido"
                                Continue For
                            End If
                            ' Loads the cheque by the keys set above, which fills NoEstado and
                            ' VlLancamento for the checks that follow.
                            ._consultar()
                            ' States 3 and 4 add an error but do not skip the cheque. It still
                            ' goes on to the history, the receipt and _alterar, all of which are
                            ' undone by the throw before Complete.
                            If .NoEstado = 3 Then
                                If NoErros <> "" Then NoErros += "," & vbCr
                                NoContErro += 1
                                NoErros += Format(NoContErro, "00") + ") Consta que o cheque:" + CType(.IdLancamento, String) + " já foi incluído como suprimento, suprimento não permitido"
                            ElseIf .NoEstado = 4 Then
                                If NoErros <> "" Then NoErros += "," & vbCr
                                NoContErro += 1
                                NoErros += Format(NoContErro, "00") + ") Consta que o cheque:" + CType(.IdLancamento, String) + " já foi entregue a cliente para troco, suprimento não permitido"
                            End If
                            ' A registered value of 0 skips the comparison. Otherwise the absolute
                            ' values must match: a cheque stored as -100.00 passes with
                            ' VlSuprimento 100.00, while 120.00 against 100.00 adds an error.
                            If .VlLancamento <> 0 Then
                                If Math.Abs(.VlLancamento) <> Math.Abs(VlSuprimento) Then
                                    If NoErros <> "" Then NoErros += "," & vbCr
                                    NoContErro += 1
                                    NoErros += Format(NoContErro, "00") + ") No momento da inclusão do cheque:" + CType(.IdLancamento, String) + " foi definido com valor = " + Format(Math.Abs(.VlLancamento), "###,###,##0.00") + ", no suprimento foi está sendo definido valor = " + Format(VlSuprimento, "###,###,##0.00") + ", não é permitido atribuir valor diferente no suprimento"
                                End If
                            End If
                            'InclusãoDe Historico de Cheques
                            _incluirHistoricoChequeTroco(.CdPessoaUsuaria, .NoLanCcBancaria)
                            Dim NoRecebimentoOrigem As Integer

                            ' Each cheque gets its own receipt for the full VlSuprimento, so three
                            ' cheques with VlSuprimento 100 produce three receipts of 100. The
                            ' bank codes, cheque number and bank-entry number are stored on each
                            ' receipt.
                            NoRecebimentoOrigem = _incluirRecebimento(CdPessoaUsuaria, CdTipoRecebimento, DtSuprimento, CdCaixa,
                                                                            VlSuprimento, CdBanco, CdAgencia, CdConta, .IdLancamento, .NoLanCcBancaria, NoLancamentoCaixaGeral:=0)

                            'atualizando soma dos Debitos
                            SomaVlLancamentosADebito += VlSuprimento
                            ' Marking the cheque as state 3 and linking it to its receipt is what
                            ' the state-3 check above later finds when the same cheque is offered
                            ' again.
                            .NoEstado = 3
                            .NoRecebimentoSuprimento = NoRecebimentoOrigem
                            ._alterar()
                        End With
                    Next
                Else
                    'Atualizando tabela LancamentoCaixaGeral
                    If CdTipoRecebimento = 5 Then
                        ' Only receipt type 5 creates or updates a LanCaixaGeral entry. The number
                        ' returned replaces the parameter and is then stored on a newly inserted
                        ' receipt.
                        NoLancamentoCaixaGeral = _salvarLanCaixaGeral(CdPessoaUsuaria, DtSuprimento, CdCaixa, DtAbertura, VlSuprimento, NoLancamentoCaixaGeral)
                    End If
                    'Atualizando tabela recebimento
                    If NoRecebimento > 0 Then
                        ' An existing receipt number means an edit: only the value and the
                        ' amortization are rewritten, and the other fields stay as stored.
                        _alterarRecebimento(CdPessoaUsuaria, NoRecebimento, VlSuprimento)
                    Else
                        ' A new receipt with no bank data and "SUPRIMENTO" as its document ID. It
                        ' carries the LanCaixaGeral number, which is 0 unless set for type 5
                        ' above.
                        _incluirRecebimento(CdPessoaUsuaria, CdTipoRecebimento, DtSuprimento, CdCaixa, VlSuprimento, 0, 0, 0, "SUPRIMENTO", 0, NoLancamentoCaixaGeral)
                    End If
                End If
                ' Throwing here, before Complete, discards every write made in this scope whenever
                ' any check above recorded an error.
                If NoErros <> String.Empty Then
                    Throw New Exception(NoErros)
                End If
                tx.Complete()
            End Using
        Catch ob As Exception
            Throw ob
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the decimal computed by the DAL for one user and cash register. The connection is
    ''' opened only around that single call.
    ''' </summary>
    Public Function ObterValorTotalSagriaDoCaixa(ByVal CdPessoaUsuaria As Integer,
                                                 ByVal CdCaixa As Integer) As Decimal
        Dim ValorDinheiro As Decimal
        Dim dao As ISangriaDAL = FabricaDeDados.FabricarSangriaDAL
        Try

            BDados.AbrirConexao()
            ValorDinheiro = dao._obterValorTotalSagriaDoCaixa(BDados, CdPessoaUsuaria, CdCaixa)
        Catch ob As Exception
            Throw ob
        Finally
            BDados.FecharConexao()
        End Try

        Return ValorDinheiro
    End Function
#End Region

    ''' <summary>
    ''' Inserts a sangria and, in the same transaction, points each given receipt at the new sangria
    ''' identifier. A failure on any receipt also undoes the insert.
    ''' </summary>
    Public Function Incluir(ByRef Sangria As SangriaBO, ByVal ListRecebimentoBO As List(Of RecebimentoBO)) As Integer
        '----------------------------------------------------------------------------
        Dim IdentificadorUnico As Integer
        Try

            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                'Checa se usuário pode incluir
                If _acessoPermitido("Incluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

                Sangria.DefinirBDados(BDados)

                'Atualiza a Sequência Específica de Sangria
                IdentificadorUnico = Sangria._incluir

                'alterar o Recebimento de acordo com a criação da SangriaBO
                For Each eRecebimento In ListRecebimentoBO
                    ' Each pass builds a new RecebimentoBP sharing this BDados. The receipts are
                    ' updated under the sangria's own CdPessoaUsuaria, not a separate user value.
                    _RecebimentoBP._atualizarRecebimentoComCdSangria(Sangria.CdPessoaUsuaria, eRecebimento.NoRecebimento, IdentificadorUnico)
                Next

                tx.Complete()
            End Using
        Catch ob As Exception
            Throw ob
        Finally
            BDados.FecharConexao()
        End Try
        ' Holds the identifier from _incluir only after a committed scope; on any error the
        ' exception propagates instead.
        Return IdentificadorUnico
        '----------------------------------------------------------------------------
    End Function

#Region "Coleta de Sangria Recursos 1"

    ''' <summary>
    ''' Grouped query for one user and cash register, mapped into SangriaAgrupadoTipoRecebimentoVO
    ''' objects. Unlike Consultar, it also reads No_SangriaNaoRegistrada and Nm_TipoSangria.
    ''' </summary>
    Public Function SangriaAgrupadoTipoRecebimento(ByVal CdPessoaUsuaria As Integer,
                                                   ByVal CdCaixa As Integer) As List(Of SangriaAgrupadoTipoRecebimentoVO)
        Dim dao As ISangriaDAL = FabricaDeDados.FabricarSangriaDAL
        Dim rsConsultar As DbDataReader = Nothing
        Dim listSangriaBO As New List(Of SangriaAgrupadoTipoRecebimentoVO)
        Try

            BDados.AbrirConexao()
            'Checa se usuário pode consultar
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            rsConsultar = dao._sangriaAgrupadoTipoRecebimento(BDados, CdPessoaUsuaria, CdCaixa)
            ' Same null handling as the other readers: numeric columns become 0, text becomes
            ' String.Empty, and the date becomes Nothing.
            While rsConsultar.Read
                Dim SangriaBO As New SangriaAgrupadoTipoRecebimentoVO
                With SangriaBO

                    If Not rsConsultar.Item("Cd_Caixa") Is DBNull.Value Then
                        .CdCaixa = rsConsultar.Item("Cd_Caixa")
                    Else
                        .CdCaixa = 0
                    End If
                    If Not rsConsultar.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = rsConsultar.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not rsConsultar.Item("Cd_Sangria") Is DBNull.Value Then
                        .CdSangria = rsConsultar.Item("Cd_Sangria")
                    Else
                        .CdSangria = 0
                    End If
                    If Not rsConsultar.Item("No_SangriaNaoRegistrada") Is DBNull.Value Then
                        .NoSangriaNaoRegistrada = rsConsultar.Item("No_SangriaNaoRegistrada")
                    Else
                        .NoSangriaNaoRegistrada = 0
                    End If
                    If Not rsConsultar.Item("Cd_TipoRecebimento") Is DBNull.Value Then
                        .CdTipoRecebimento = rsConsultar.Item("Cd_TipoRecebimento")
                    Else
                        .CdTipoRecebimento = 0
                    End If
                    If Not rsConsultar.Item("Cd_TipoSangria") Is DBNull.Value Then
                        .CdTipoSangria = rsConsultar.Item("Cd_TipoSangria")
                    Else
                        .CdTipoSangria = 0
                    End If
                    If Not rsConsultar.Item("No_ColetaDeSangria") Is DBNull.Value Then
                        .NoColetaDeSangria = rsConsultar.Item("No_ColetaDeSangria")
                    Else
                        .NoColetaDeSangria = 0
                    End If
                    If Not rsConsultar.Item("Dt_Emissao") Is DBNull.Value Then
                        .DtEmissao = rsConsultar.Item("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If Not rsConsultar.Item("No_AcertoAbastecimento") Is DBNull.Value Then
                        .NoAcertoAbastecimento = rsConsultar.Item("No_AcertoAbastecimento")
                    Else
                        .NoAcertoAbastecimento = 0
                    End If
                    If Not rsConsultar.Item("No_Coo") Is DBNull.Value Then
                        .NoCoo = rsConsultar.Item("No_Coo")
                    Else
                        .NoCoo = 0
                    End If
                    If Not rsConsultar.Item("No_Identificacao") Is DBNull.Value Then
                        .NoIdentificacao = rsConsultar.Item("No_Identificacao")
                    Else
                        .NoIdentificacao = 0
                    End If
                    If Not rsConsultar.Item("No_Impressora") Is DBNull.Value Then
                        .NoImpressora = rsConsultar.Item("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If
                    If Not rsConsultar.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                        .NoLancamentoCaixaGeral = rsConsultar.Item("No_LancamentoCaixaGeral")
                    Else
                        .NoLancamentoCaixaGeral = 0
                    End If
                    If Not rsConsultar.Item("Vl_ConferenciaDeSangria") Is DBNull.Value Then
                        .VlConferenciaDeSangria = rsConsultar.Item("Vl_ConferenciaDeSangria")
                    Else
                        .VlConferenciaDeSangria = 0
                    End If
                    If Not rsConsultar.Item("Vl_Sangria") Is DBNull.Value Then
                        .VlSangria = rsConsultar.Item("Vl_Sangria")
                    Else
                        .VlSangria = 0
                    End If
                    If Not rsConsultar.Item("Nm_TipoRecebimento") Is DBNull.Value Then
                        .NmTipoRecebimento = rsConsultar.Item("Nm_TipoRecebimento")
                    Else
                        .NmTipoRecebimento = String.Empty
                    End If
                    If Not rsConsultar.Item("Nm_TipoSangria") Is DBNull.Value Then
                        .NmTipoSangria = rsConsultar.Item("Nm_TipoSangria")
                    Else
                        .NmTipoSangria = String.Empty
                    End If
                    If Not rsConsultar.Item("Cd_CaixaOrigem") Is DBNull.Value Then
                        .CdCaixaOrigem = rsConsultar.Item("Cd_CaixaOrigem")
                    Else
                        .CdCaixaOrigem = 0
                    End If
                End With
                listSangriaBO.Add(SangriaBO)
            End While
        Catch ob As Exception
            Throw ob
        Finally
            ' Closes the connection and the reader whether the loop finished or threw.
            BDados.FecharConexao()
            If Not rsConsultar Is Nothing Then
                rsConsultar.Close()
            End If
        End Try
        Return listSangriaBO
    End Function

    ''' <summary>
    ''' Validates the requested adjustment and then applies it in one transaction by receipt type.
    ''' Type 5 adjusts cash, -1 rewrites an existing sangria, 0 records a SangriaNaoRegistradaBO,
    ''' and any other type posts a pair of adjustment receipts. Validation runs before the
    ''' transaction opens, so a rejected request writes nothing.
    ''' </summary>
    Public Function IncluirSangria(ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer,
                                   ByVal SangriaBO As SangriaBO,
                                   ByVal SangriaNaoRegistradaBO As SangriaNaoRegistradaBO) As Integer
        Dim IdentificadorUnico As Integer
        Dim TipoRecebimentoBO As New TipoRecebimentoBO(BDados)
        Dim NoErros As String = String.Empty
        Dim CdTipoRecebimento As Long
        CdTipoRecebimento = SangriaBO.CdTipoRecebimento
        Dim NoContErro As Integer
        ' Only type 5 is always allowed. Every other value, including -1 and 0, needs the company
        ' flag IcPermitidoAjustarRecebimentoPorValor. For example, type -1 with that flag off adds
        ' error "01)".
        Select Case CdTipoRecebimento
            Case 5 'É Dinheiro
            Case Else
                If Contexto.EmpresaUsuariaBO.IcPermitidoAjustarRecebimentoPorValor = False Then
                    If NoErros <> "" Then NoErros += "," & vbCr
                    NoContErro += 1
                    NoErros += Format(NoContErro, "00") + ") É permitido ajustar o valor somente para recebimentos em dinheiro"
                End If
        End Select
        ' A zero VlSangria is rejected for every type, including type 0, where the values written
        ' come from SangriaNaoRegistradaBO.
        If SangriaBO.VlSangria = 0 Then
            If NoErros <> "" Then NoErros += "," & vbCr
            NoContErro += 1
            NoErros += Format(NoContErro, "00") + ") É obrigatório informar o valor"
        End If
        ' Receipt types above zero, type 5 included, are looked up and checked against their
        ' restriction flags. Types 0 and -1 skip this lookup.
        If CdTipoRecebimento > 0 Then
            With TipoRecebimentoBO
                .CdPessoaUsuaria = SangriaBO.CdPessoaUsuaria
                .CdTipoRecebimento = CdTipoRecebimento
                ' The connection is opened and closed only around this lookup, because the
                ' transactional work opens it again inside the scope further down.
                BDados.AbrirConexao()
                ._consultar()
                BDados.FecharConexao()
                If .CdModoAutorizacaoRecebimento <> 0 Then
                    If NoErros <> "" Then NoErros += "," & vbCr
                    NoContErro += 1
                    NoErros += Format(NoContErro, "00") + ") Não é permitido ajustar " + .NmTipoRecebimento + " por valor"
                End If
                If .FleCartaFrete = True Then
                    If NoErros <> "" Then NoErros += "," & vbCr
                    NoContErro += 1
                    NoErros += Format(NoContErro, "00") + ") Não é permitido ajustar CARTA FRETE por valor"
                End If
                If .FleValeTrocoCartaFrete = True Then
                    If NoErros <> "" Then NoErros += "," & vbCr
                    NoContErro += 1
                    NoErros += Format(NoContErro, "00") + ") Não é permitido ajustar TROCO DE CARTA FRETE por valor"
                End If
                If .FleTransferenciaBanco = True Then
                    If NoErros <> "" Then NoErros += "," & vbCr
                    NoContErro += 1
                    NoErros += Format(NoContErro, "00") + ") Não é permitido ajustar TRANSFERENCIA CHEQUE por valor"
                End If
                If .IcEHaverEmitido = True Then
                    If NoErros <> "" Then NoErros += "," & vbCr
                    NoContErro += 1
                    NoErros += Format(NoContErro, "00") + ") Não é permitido HAVER EMITIDO por valor"
                End If
                If .IcEHaverRecebido = True Then
                    If NoErros <> "" Then NoErros += "," & vbCr
                    NoContErro += 1
                    NoErros += Format(NoContErro, "00") + ") Não é permitido ajustar HAVER RECEBIDO por valor"
                End If
            End With
        End If
        ' A single problem gives a message starting "Erro:", and two or more give "Erros:". Either
        ' way, the throw happens before any write.
        If NoContErro = 1 Then
            Throw New Exception("Erro:" & vbCr + NoErros)
        ElseIf NoContErro > 1 Then
            Throw New Exception("Erros:" & vbCr + NoErros)
        End If
        Try
            ' The branch taken depends on the receipt type and on the company's
            ' IcUtilizaColetaDeSangria flag. Some combinations, such as type 5 with that flag on,
            ' write nothing and simply complete the empty scope.
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Cash is adjusted here only when the company does not use coleta de sangria.
                If CdTipoRecebimento = 5 Then
                    If Contexto.EmpresaUsuariaBO.IcUtilizaColetaDeSangria = False Then
                        _ajustarFormaRecebimentoDinheiroControlePorRecebimentoDeNfce(NoModoCalculoDinheiroNoCaixaVendasRecebimentos, SangriaBO)
                    End If
                ElseIf CdTipoRecebimento = -1 Then
                    If Contexto.EmpresaUsuariaBO.IcUtilizaColetaDeSangria Then
                        ' The user check throws inside the scope before any write, so nothing is
                        ' committed when access is refused.
                        If Contexto.UsuarioBO.IcPermitidoCorrigirValorDasSangrias = 0 Then Throw New Exception("Acesso negado")
                        AtualizarValorDeSangria(SangriaBO)
                    End If
                ElseIf CdTipoRecebimento = 0 Then
                    If Contexto.EmpresaUsuariaBO.IcUtilizaColetaDeSangria Then
                        ' Inserts or updates the SangriaNaoRegistradaBO passed in. This runs only
                        ' when coleta de sangria is used.
                        _atualizarValorDeSangriaNaoRegistrada(SangriaNaoRegistradaBO)
                    End If
                Else
                    ' Any other positive type, and any negative type other than -1, goes to the
                    ' paired non-cash adjustment.
                    _ajustarFormaRecebimentoNaoDinheiroNfce(NoModoCalculoDinheiroNoCaixaVendasRecebimentos, SangriaBO)
                End If
                tx.Complete()
            End Using
        Catch ob As Exception
            Throw ob
        Finally
            BDados.FecharConexao()
        End Try
        Return IdentificadorUnico
        '----------------------------------------------------------------------------
    End Function

    ''' <summary>
    ''' Calls _alterar on the object exactly as received. No DefinirBDados is called first, so it
    ''' writes through whatever BancoDeDados the object already holds.
    ''' </summary>
    Private Sub AtualizarValorDeSangria(ByVal SangriaBO As SangriaBO)
        SangriaBO._alterar()

    End Sub

    ''' <summary>
    ''' Moves the difference between the recorded total for the sangria's receipt type and the
    ''' counted VlSangria into cash. It posts one type-5 receipt and one receipt of the original
    ''' type, with opposite signs, linked to a note from this cash register.
    ''' </summary>
    Private Sub _ajustarFormaRecebimentoNaoDinheiroNfce(ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer,
                                                        ByVal SangriaBO As SangriaBO)
        Dim NotaSaida As NotaSaidaBO
        Dim listNotaSaidaBO As New List(Of NotaSaidaBO)
        Dim RecebimentoDebito As RecebimentoBO
        Dim RecebimentoCredito As RecebimentoBO
        Dim CdTipoRecebimento As Long
        Dim ValorRecebimentoCaixa As Decimal
        Dim ValorSangria As Decimal
        NotaSaida = New NotaSaidaBO(BDados)
        RecebimentoDebito = New RecebimentoBO(BDados)
        RecebimentoCredito = New RecebimentoBO(BDados)
        'Obter a NotaSaidaBO
        listNotaSaidaBO = _NotaSaidaBP.Consultar(SangriaBO.CdPessoaUsuaria, 0, 0, "", "", Nothing, Nothing, -1, "", "", False, False, False, -1, "", "(0,1,4)", 10, SangriaBO.CdCaixa, 0)
        ' Without at least one note the adjustment receipts would have no NoNota to reference, so
        ' the method stops before writing anything.
        If listNotaSaidaBO.Count = 0 Then Throw New Exception("Não existe 'nfce' neste caixa, não é permitido fazer ajuste de recebimento.")

        For Each eNotaSaida In listNotaSaidaBO
            ' Takes the first note whose CdTipoVenda is between 21 and 58 inclusive. If none
            ' qualifies, NotaSaida stays the empty NotaSaidaBO created above, and its CdTipoNF and
            ' NoNota are used as they are.
            If eNotaSaida.CdTipoVenda > 20 And eNotaSaida.CdTipoVenda < 59 Then
                NotaSaida = eNotaSaida
                Exit For
            End If
        Next
        CdTipoRecebimento = SangriaBO.CdTipoRecebimento
        ' The recorded total for this receipt type in this cash register, computed by CaixaBP
        ' according to the calculation mode passed in.
        ValorRecebimentoCaixa = _CaixaBP._obterValorRecebimento(SangriaBO.CdPessoaUsuaria, SangriaBO.CdCaixa, NoModoCalculoDinheiroNoCaixaVendasRecebimentos, SangriaBO.CdTipoRecebimento)

        ValorSangria = SangriaBO.VlSangria
        ' The cash side gets recorded minus counted. For example, a card total of 300 with a
        ' sangria of 250 gives a cash receipt of +50.
        With RecebimentoDebito
            .CdPessoaUsuaria = SangriaBO.CdPessoaUsuaria
            .TpDocDebito = 20
            .CdTipoRecebimento = 5 'Dinheiro
            ' Both receipts are labelled "AJUSTE" followed by the current time formatted as
            ' ddMMyyHHmmss.
            .NmIdDocumentoRec = "AJUSTE " + Format(Now, "ddMMyyHHmmss")
            .CdTipoNF = NotaSaida.CdTipoNF
            .NoNota = NotaSaida.NoNota
            .TpOperacao = 0
            .DtRecebimento = NotaSaida.dtEmissao
            .VlRecebimento = ValorRecebimentoCaixa - ValorSangria
            .QtDiasAtraso = 0
            .VlAmortizacao = ValorRecebimentoCaixa - ValorSangria
            .VlJurosRec = 0
            .TxMoraRec = 0
            .DtLancamento = Now.Date
            .CdCaixa = SangriaBO.CdCaixa
            .NoSangria = 0
            .IcAjusteTipoRecebimento = True
            ._incluir()
        End With
        ' The original type gets counted minus recorded, -50 in the same example, so the two
        ' receipts sum to zero and the card total drops to the counted 250.
        With RecebimentoCredito
            .CdPessoaUsuaria = SangriaBO.CdPessoaUsuaria
            .TpDocDebito = 20
            .CdTipoRecebimento = CdTipoRecebimento
            .NmIdDocumentoRec = "AJUSTE " + Format(Now, "ddMMyyHHmmss")
            .CdTipoNF = NotaSaida.CdTipoNF
            .NoNota = NotaSaida.NoNota
            .TpOperacao = 0
            .DtRecebimento = NotaSaida.dtEmissao
            .VlRecebimento = ValorSangria - ValorRecebimentoCaixa
            .QtDiasAtraso = 0
            .VlAmortizacao = ValorSangria - ValorRecebimentoCaixa
            .VlJurosRec = 0
            .TxMoraRec = 0
            .DtLancamento = Now.Date
            .CdCaixa = SangriaBO.CdCaixa
            .NoSangria = 0
            .IcAjusteTipoRecebimento = True
            ._incluir()
        End With

    End Sub

    ''' <summary>
    ''' For cash, no receipt is posted. The gap between the recorded cash total and the counted
    ''' sangria is written to the cash register through CaixaBP as one of two differences, with the
    ''' other set to 0.
    ''' </summary>
    Private Sub _ajustarFormaRecebimentoDinheiroControlePorRecebimentoDeNfce(ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer,
                                                                             ByVal SangriaBO As SangriaBO)
        Dim NotaSaidaBO As NotaSaidaBO = Nothing
        Dim CdTipoRecebimento As Long
        Dim ValorRecebimentoCaixa As Decimal
        Dim ValorSangria As Decimal

        Dim listNotaSaidaBO As List(Of NotaSaidaBO) = _NotaSaidaBP.Consultar(SangriaBO.CdPessoaUsuaria, SangriaBO.CdCaixa, 0, "", "", Nothing, Nothing, -1, "", "", False, False, False, -1, "", "", 0, 0, 0)
        For Each NotaSaidaBO2 In listNotaSaidaBO
            If NotaSaidaBO2.CdTipoVenda > 20 And NotaSaidaBO2.CdTipoVenda < 59 Then
                NotaSaidaBO = NotaSaidaBO2
                Exit For
            End If
        Next
        CdTipoRecebimento = SangriaBO.CdTipoRecebimento
        ' Recorded cash for this register, computed by CaixaBP with the given calculation mode and
        ' the sangria's receipt type.
        ValorRecebimentoCaixa = _CaixaBP._obterValorRecebimento(SangriaBO.CdPessoaUsuaria, SangriaBO.CdCaixa, NoModoCalculoDinheiroNoCaixaVendasRecebimentos, SangriaBO.CdTipoRecebimento)

        ValorSangria = SangriaBO.VlSangria
        Dim VlDiferencaAOuFalta As Decimal
        Dim VlDiferencaASobra As Decimal
        ' Counted above recorded fills VlDiferencaAOuFalta. For example, recorded 500 and counted
        ' 520 gives 20 and 0. Counted at or below recorded fills VlDiferencaASobra: recorded 500
        ' and counted 480 gives 0 and 20, and equal amounts give 0 and 0.
        If ValorRecebimentoCaixa - ValorSangria < 0 Then
            ' The difference is formatted with two decimals and converted back to Decimal on
            ' assignment, which rounds it to cents.
            VlDiferencaAOuFalta = Format(ValorSangria - ValorRecebimentoCaixa, "###,###,##0.00")
            VlDiferencaASobra = 0
            _CaixaBP._atualizarSangriaCaixa(SangriaBO.CdPessoaUsuaria, SangriaBO.CdCaixa, VlDiferencaAOuFalta, VlDiferencaASobra)
        Else
            VlDiferencaAOuFalta = 0
            VlDiferencaASobra = Format(ValorRecebimentoCaixa - ValorSangria, "###,###,##0.00")
            _CaixaBP._atualizarSangriaCaixa(SangriaBO.CdPessoaUsuaria, SangriaBO.CdCaixa, VlDiferencaAOuFalta, VlDiferencaASobra)
        End If
    End Sub

    ''' <summary>
    ''' Looks for an existing unregistered-sangria record with the same cash register, user, receipt
    ''' type and sangria type. If none exists, the object passed in is inserted; otherwise that same
    ''' object is updated, not the record found.
    ''' </summary>
    Private Sub _atualizarValorDeSangriaNaoRegistrada(ByVal SangriaNaoRegistradaBO As SangriaNaoRegistradaBO)
        Dim ListSangriaNaoRegistradaBO As List(Of SangriaNaoRegistradaBO)
        ListSangriaNaoRegistradaBO = _SangriaNaoRegistradaBP.Consultar(SangriaNaoRegistradaBO.CdCaixa,
                                                                       SangriaNaoRegistradaBO.CdPessoaUsuaria,
                                                                       SangriaNaoRegistradaBO.CdTipoRecebimento,
                                                                       SangriaNaoRegistradaBO.CdTipoSangria,
                                                                       Nothing, Nothing, 0, 0, 0, 0)
        If ListSangriaNaoRegistradaBO.Count = 0 Then
            SangriaNaoRegistradaBO._incluir()
        Else
            SangriaNaoRegistradaBO._alterar()
        End If
    End Sub

    ''' <summary>
    ''' Public wrapper that opens the connection for _consultarColetaSangria and closes it
    ''' afterwards. Exceptions are rethrown with a bare Throw.
    ''' </summary>
    Public Function ConsultarColetaSangria(ByVal CdPessoaUsuaria As Integer,
                                           ByVal NoColetaDeSangria As Integer,
                                           ByVal CdTipoSangria As Integer) As List(Of SangriaBO)
        Try
            BDados.AbrirConexao()
            Return _consultarColetaSangria(CdPessoaUsuaria, NoColetaDeSangria, CdTipoSangria)
        Catch ex As Exception
            Throw
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Public wrapper that opens the connection for _consultarConferenciaDeColetaDeSangria and
    ''' closes it afterwards.
    ''' </summary>
    Public Function ConsultarConferenciaDeColetaDeSangria(ByVal CdPessoaUsuaria As Integer,
                                         ByVal NoColetaDeSangria As Integer) As List(Of SangriaBO)
        Try
            BDados.AbrirConexao()
            Return _consultarConferenciaDeColetaDeSangria(CdPessoaUsuaria, NoColetaDeSangria)
        Catch ex As Exception
            Throw
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Public wrapper that opens the connection for _consultarSomaDaColeta. The result is Nothing
    ''' when the DAL returns no row.
    ''' </summary>
    Public Function ConsultarSomaDaColeta(ByVal CdPessoaUsuaria As Integer,
                                           ByVal NoColetaDeSangria As Integer) As SangriaBO
        Try
            BDados.AbrirConexao()
            Return _consultarSomaDaColeta(CdPessoaUsuaria, NoColetaDeSangria)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Lists the sangrias of one coleta for a user and sangria type, on a connection the caller has
    ''' already opened. Only the columns this query returns are mapped, including Nm_Pessoa and
    ''' Nm_TipoSangria; the other properties keep the defaults of a new SangriaBO.
    ''' </summary>
    Friend Function _consultarColetaSangria(ByVal CdPessoaUsuaria As Integer,
                                            ByVal NoColetaDeSangria As Integer,
                                            ByVal CdTipoSangria As Integer) As List(Of SangriaBO)
        Dim dao As ISangriaDAL = FabricaDeDados.FabricarSangriaDAL
        Dim rsConsultar As DbDataReader = Nothing
        Dim listSangriaBO As New List(Of SangriaBO)
        Try
            rsConsultar = dao._consultarColetaSangria(BDados, CdPessoaUsuaria, NoColetaDeSangria, CdTipoSangria)
            While rsConsultar.Read
                Dim SangriaBO As New SangriaBO(BDados)
                With SangriaBO
                    If Not rsConsultar.Item("Cd_Caixa") Is DBNull.Value Then
                        .CdCaixa = rsConsultar.Item("Cd_Caixa")
                    Else
                        .CdCaixa = 0
                    End If
                    If Not rsConsultar.Item("Cd_Sangria") Is DBNull.Value Then
                        .CdSangria = rsConsultar.Item("Cd_Sangria")
                    Else
                        .CdSangria = 0
                    End If
                    If Not rsConsultar.Item("Dt_Emissao") Is DBNull.Value Then
                        .DtEmissao = rsConsultar.Item("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If Not rsConsultar.Item("No_Coo") Is DBNull.Value Then
                        .NoCoo = rsConsultar.Item("No_Coo")
                    Else
                        .NoCoo = 0
                    End If
                    If Not rsConsultar.Item("No_Identificacao") Is DBNull.Value Then
                        .NoIdentificacao = rsConsultar.Item("No_Identificacao")
                    Else
                        .NoIdentificacao = 0
                    End If
                    If Not rsConsultar.Item("No_Impressora") Is DBNull.Value Then
                        .NoImpressora = rsConsultar.Item("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If
                    If Not rsConsultar.Item("Vl_Sangria") Is DBNull.Value Then
                        .VlSangria = rsConsultar.Item("Vl_Sangria")
                    Else
                        .VlSangria = 0
                    End If
                    If Not rsConsultar.Item("Nm_TipoRecebimento") Is DBNull.Value Then
                        .NmTipoRecebimento = rsConsultar.Item("Nm_TipoRecebimento")
                    Else
                        .NmTipoRecebimento = String.Empty
                    End If
                    If Not rsConsultar.Item("Ds_Abertura") Is DBNull.Value Then
                        .DsAbertura = rsConsultar.Item("Ds_Abertura")
                    Else
                        .DsAbertura = String.Empty
                    End If
                    If Not rsConsultar.Item("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = rsConsultar.Item("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If Not rsConsultar.Item("Nm_TipoSangria") Is DBNull.Value Then
                        .NmTipoSangria = rsConsultar.Item("Nm_TipoSangria")
                    Else
                        .NmTipoSangria = String.Empty
                    End If
                    If Not rsConsultar.Item("Cd_TipoSangria") Is DBNull.Value Then
                        .CdTipoSangria = rsConsultar.Item("Cd_TipoSangria")
                    Else
                        .CdTipoSangria = 0
                    End If
                End With
                listSangriaBO.Add(SangriaBO)
            End While
        Catch
            Throw
        Finally
            If Not rsConsultar Is Nothing Then
                rsConsultar.Close()
            End If
        End Try
        Return listSangriaBO
    End Function

    ''' <summary>
    ''' Like _consultarColetaSangria, but for the conference view: it also maps
    ''' Vl_ConferenciaDeSangria and No_SangriaNaoRegistrada, and takes no sangria-type filter.
    ''' </summary>
    Friend Function _consultarConferenciaDeColetaDeSangria(ByVal CdPessoaUsuaria As Integer,
                                                           ByVal NoColetaDeSangria As Integer) As List(Of SangriaBO)
        Dim dao As ISangriaDAL = FabricaDeDados.FabricarSangriaDAL
        Dim rsConsultar As DbDataReader = Nothing
        Dim listSangriaBO As New List(Of SangriaBO)
        Try
            rsConsultar = dao._consultarConferenciaDeColetaDeSangria(BDados, CdPessoaUsuaria, NoColetaDeSangria)
            While rsConsultar.Read
                Dim SangriaBO As New SangriaBO(BDados)
                With SangriaBO
                    If Not rsConsultar.Item("Cd_Caixa") Is DBNull.Value Then
                        .CdCaixa = rsConsultar.Item("Cd_Caixa")
                    Else
                        .CdCaixa = 0
                    End If
                    If Not rsConsultar.Item("Cd_Sangria") Is DBNull.Value Then
                        .CdSangria = rsConsultar.Item("Cd_Sangria")
                    Else
                        .CdSangria = 0
                    End If
                    If Not rsConsultar.Item("Dt_Emissao") Is DBNull.Value Then
                        .DtEmissao = rsConsultar.Item("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If Not rsConsultar.Item("No_Coo") Is DBNull.Value Then
                        .NoCoo = rsConsultar.Item("No_Coo")
                    Else
                        .NoCoo = 0
                    End If
                    If Not rsConsultar.Item("No_Identificacao") Is DBNull.Value Then
                        .NoIdentificacao = rsConsultar.Item("No_Identificacao")
                    Else
                        .NoIdentificacao = 0
                    End If
                    If Not rsConsultar.Item("No_Impressora") Is DBNull.Value Then
                        .NoImpressora = rsConsultar.Item("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If
                    If Not rsConsultar.Item("Vl_Sangria") Is DBNull.Value Then
                        .VlSangria = rsConsultar.Item("Vl_Sangria")
                    Else
                        .VlSangria = 0
                    End If
                    If Not rsConsultar.Item("Nm_TipoRecebimento") Is DBNull.Value Then
                        .NmTipoRecebimento = rsConsultar.Item("Nm_TipoRecebimento")
                    Else
                        .NmTipoRecebimento = String.Empty
                    End If
                    If Not rsConsultar.Item("Ds_Abertura") Is DBNull.Value Then
                        .DsAbertura = rsConsultar.Item("Ds_Abertura")
                    Else
                        .DsAbertura = String.Empty
                    End If
                    If Not rsConsultar.Item("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = rsConsultar.Item("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If Not rsConsultar.Item("Nm_TipoSangria") Is DBNull.Value Then
                        .NmTipoSangria = rsConsultar.Item("Nm_TipoSangria")
                    Else
                        .NmTipoSangria = String.Empty
                    End If
                    If Not rsConsultar.Item("Cd_TipoSangria") Is DBNull.Value Then
                        .CdTipoSangria = rsConsultar.Item("Cd_TipoSangria")
                    Else
                        .CdTipoSangria = 0
                    End If
                    If Not rsConsultar.Item("Vl_ConferenciaDeSangria") Is DBNull.Value Then
                        .VlConferenciaDeSangria = rsConsultar.Item("Vl_ConferenciaDeSangria")
                    Else
                        .VlConferenciaDeSangria = 0
                    End If
                    If Not rsConsultar.Item("No_SangriaNaoRegistrada") Is DBNull.Value Then
                        .NoSangriaNaoRegistrada = rsConsultar.Item("No_SangriaNaoRegistrada")
                    Else
                        .NoSangriaNaoRegistrada = 0
                    End If
                End With
                listSangriaBO.Add(SangriaBO)
            End While
        Catch
            Throw
        Finally
            If Not rsConsultar Is Nothing Then
                rsConsultar.Close()
            End If
        End Try
        Return listSangriaBO
    End Function

    ''' <summary>
    ''' Returns the two totals of one coleta in a SangriaBO whose other fields are left unset. Both
    ''' keys are required, and each zero key throws its own message before the DAL is called.
    ''' </summary>
    Friend Function _consultarSomaDaColeta(ByVal CdPessoaUsuaria As Integer,
                                            ByVal NoColetaDeSangria As Integer) As SangriaBO
        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ConsultarSomaDaColeta, não foi informado o CdPessoaUsuaria para pesquisa")
        End If
        If NoColetaDeSangria = 0 Then
            Throw New Exception("Erro na consulta da ConsultarSomaDaColeta, não foi informado o NoColetaDeSangria para pesquisa")
        End If
        Dim dao As ISangriaDAL = FabricaDeDados.FabricarSangriaDAL
        Dim rsConsultar As DbDataReader = Nothing
        Dim SangriaBO As SangriaBO = Nothing
        Try
            rsConsultar = dao._consultarSomaDaColeta(BDados, CdPessoaUsuaria, NoColetaDeSangria)
            ' A null sum, as SQL aggregates can return for an empty group, becomes 0. No row at
            ' all leaves the result as Nothing.
            If rsConsultar.Read Then
                SangriaBO = New SangriaBO(BDados)
                With SangriaBO
                    If Not rsConsultar.Item("SomaDeVl_Sangria") Is DBNull.Value Then
                        .SomaDeVlSangria = rsConsultar.Item("SomaDeVl_Sangria")
                    Else
                        .SomaDeVlSangria = 0
                    End If
                    If Not rsConsultar.Item("SomaDeVl_ConferenciaDeSangria") Is DBNull.Value Then
                        .SomaDeVlConferenciaDeSangria = rsConsultar.Item("SomaDeVl_ConferenciaDeSangria")
                    Else
                        .SomaDeVlConferenciaDeSangria = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not rsConsultar Is Nothing Then
                rsConsultar.Close()
            End If
        End Try
        Return SangriaBO
    End Function

    ''' <summary>
    ''' Sends the conference value for one sangria straight to the DAL. There is no permission check
    ''' and no connection handling, so the caller must hold an open connection and any transaction
    ''' it needs.
    ''' </summary>
    Friend Sub _ajustarSangria(ByVal CdPessoaUsuaria As Integer,
                               ByVal CdSangria As Integer,
                               ByVal VlConferenciaDeSangria As Decimal)

        Dim dao As ISangriaDAL = FabricaDeDados.FabricarSangriaDAL
        dao._ajustarSangria(BDados, CdPessoaUsuaria, CdSangria, VlConferenciaDeSangria)

    End Sub

#End Region


    ''' <summary>
    ''' Builds and inserts one suprimento receipt tied to the cash register and returns the number
    ''' produced by _incluir. The bank fields come from the caller and are 0 on the non-cheque path.
    ''' TpDocDebito 20 marks the document as cash-register, per the inline comment.
    ''' </summary>
    Private Function _incluirRecebimento(ByVal CdPessoaUsuaria As Integer,
                  ByVal CdTipoRecebimento As Integer,
                  ByVal DtSuprimento As Date,
                  ByVal CdCaixa As Integer,
                  ByVal VlSuprimento As Decimal,
                  ByVal CdBanco As Integer,
                  ByVal CdAgencia As Integer,
                  ByVal CdConta As Integer,
                  ByVal NmIdDocumentoRec As String,
                  ByVal NoLanCcBancaria As Integer,
                  ByVal NoLancamentoCaixaGeral As Integer) As Integer
        Dim Recebimento As RecebimentoBO
        Dim IdentificadorUnico As Integer
        Recebimento = New RecebimentoBO(BDados)
        With Recebimento
            .CdPessoaUsuaria = CdPessoaUsuaria
            .NoRecebimento = 0
            .TpDocDebito = 20 'Caixa
            .CdContaAReceber = 0
            .CdBancoRec = CdBanco
            .CdAgenciaRec = CdAgencia
            .CdContaRec = CdConta
            .NmIdDocumentoRec = NmIdDocumentoRec
            .CdTipoRecebimento = CdTipoRecebimento
            .IcSuprimento = True
            .DtRecebimento = DtSuprimento
            .VlRecebimento = VlSuprimento
            .VlAmortizacao = VlSuprimento
            .VlJurosRec = 0
            .DtLancamento = DtSuprimento
            .CdCaixa = CdCaixa
            .IcSuprimento = True
            .NoLanCcBancaria = NoLanCcBancaria
            .NoLancamentoCaixaGeral = NoLancamentoCaixaGeral
            IdentificadorUnico = ._incluir
        End With
        Return IdentificadorUnico
    End Function

    ''' <summary>
    ''' Reloads the receipt by user and number so the other fields keep their stored values,
    ''' rewrites only the value and the amortization, and returns the same receipt number.
    ''' </summary>
    Private Function _alterarRecebimento(ByVal CdPessoaUsuaria As Integer,
                                         ByVal NoRecebimento As Integer,
                                         ByVal VlRecebimento As Decimal) As Integer
        Dim Recebimento As RecebimentoBO
        Recebimento = New RecebimentoBO(BDados)
        With Recebimento
            .CdPessoaUsuaria = CdPessoaUsuaria
            .NoRecebimento = NoRecebimento
            ._consultar()
            .VlRecebimento = VlRecebimento
            .VlAmortizacao = VlRecebimento
            ._alterar()
        End With
        Return Recebimento.NoRecebimento
    End Function

    ''' <summary>
    ''' Creates a LanCaixaGeral entry when the number given is 0, or otherwise reloads and re-prices
    ''' the existing one. Either way the stored value is the negated suprimento, for example 150
    ''' becomes -150. The entry number is returned.
    ''' </summary>
    Private Function _salvarLanCaixaGeral(ByVal CdPessoaUsuaria As Integer,
                                          ByVal DtSuprimento As Date,
                                          ByVal CdCaixa As Integer,
                                          ByVal DtAbertura As Date,
                                          ByVal VlSuprimento As Decimal,
                                          ByVal NoLancamentoCaixaGeral As Integer) As Integer
        Dim LancamentoCaixaGeral As LanCaixaGeralBO
        LancamentoCaixaGeral = New LanCaixaGeralBO(BDados)

        If NoLancamentoCaixaGeral = 0 Then
            With LancamentoCaixaGeral
                .CdPessoaUsuaria = CdPessoaUsuaria
                .NoLancamentoCaixaGeral = 0
                .CdCaixa = CdCaixa
                .DtLancamento = DtSuprimento
                .VlSaldo = 0
                .VlLancamento = VlSuprimento * -1
                ' The history text names the cash register, its opening date as dd/MM/yyyy, and
                ' the employee name of the current Contexto user.
                .DsHistorico = "SUPRIMENTO DE DINHEIRO NO CAIXA :" & CdCaixa & " ,ABERTO :" & DtAbertura.ToString("dd/MM/yyyy") & " ,FUNCIONÁRIO.:" & Contexto.UsuarioBO.NmFuncionario
                .NoSequenciaLancamentoCaixa = 4
                .IcLancamentoFeitoPeloSistema = True
                .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir
                NoLancamentoCaixaGeral = ._incluir
            End With
        Else
            With LancamentoCaixaGeral
                .CdPessoaUsuaria = CdPessoaUsuaria
                .NoLancamentoCaixaGeral = NoLancamentoCaixaGeral
                ' Only VlLancamento changes on an existing entry; its history text and other
                ' fields stay as loaded.
                ._consultar()
                .VlLancamento = VlSuprimento * -1
                ._alterar()
            End With
        End If
        Return NoLancamentoCaixaGeral
    End Function

    ''' <summary>
    ''' Public form of _existe that opens and closes the connection around the check. The function
    ''' name itself is assigned, so the result is returned when the Try completes.
    ''' </summary>
    Public Function Existe(ByVal CdPessoaUsuaria As Integer, ByVal CdBanco As Integer, ByVal CdAgencia As Integer, ByVal CdConta As Integer, ByVal IdLancamento As String) As Boolean
        Try
            BDados.AbrirConexao()
            Existe = _existe(CdPessoaUsuaria, CdBanco, CdAgencia, CdConta, IdLancamento)
        Catch ob As Exception
            Throw ob
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Asks the change-cheque DAL whether a cheque with these bank keys and this cheque number is
    ''' registered. SalvarSuprimento uses it to reject cheques that have not been included first.
    ''' </summary>
    Private Function _existe(ByVal CdPessoaUsuaria As Integer, ByVal CdBanco As Integer, ByVal CdAgencia As Integer, ByVal CdConta As Integer, ByVal IdLancamento As String) As Boolean
        Dim dao As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL
        Return dao._existe(BDados, CdPessoaUsuaria, CdBanco, CdAgencia, CdConta, IdLancamento)
    End Function

    ''' <summary>
    ''' Inserts a ChequeTrocoBO with zeroed codes, state 0, no inclusion date and the Incluir edit
    ''' mode. Only CdPessoaUsuaria is taken from the parameters.
    ''' </summary>
    Private Sub _incluirChequeTroco(ByVal CdPessoaUsuaria As Integer, ByVal DtSuprimento As DateTime, ByVal CdCaixa As Integer, ByVal VlSuprimento As Decimal)
        Dim ChequeTroco As ChequeTrocoBO
        ChequeTroco = New ChequeTrocoBO(BDados)
        With ChequeTroco
            .CdPessoaUsuaria = CdPessoaUsuaria
            .NoLanCcBancaria = 0
            .CdFuncionario = 0
            .NoLoteChequeTroco = 0
            .NoEstado = 0
            .DtInclusao = Nothing
            .NoRecebimentoSuprimento = 0
            .NoRecebimentoTroco = 0
            .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir
            ._incluir()
        End With
    End Sub

    ''' <summary>
    ''' Appends one history row for a cheque used in a suprimento. The existing history is loaded
    ''' first, so the new row continues its sequence.
    ''' </summary>
    Private Sub _incluirHistoricoChequeTroco(ByVal CdPessoaUsuaria As Integer, ByVal NoLanCcBancaria As Integer)
        Dim HistoricoChequeTroco As HistoricoChequeTrocoBO
        HistoricoChequeTroco = New HistoricoChequeTrocoBO(BDados)
        ' The new instance is replaced by the object returned from _consultar, and the fields set
        ' below are written on top of that loaded record.
        HistoricoChequeTroco = HistoricoChequeTroco._consultar(CdPessoaUsuaria, NoLanCcBancaria)
        With HistoricoChequeTroco
            ' The next sequence number is the loaded one plus one; for example, a loaded sequence
            ' of 2 gives a new row numbered 3.
            .NoSequenciaHistoricoChequeTroco = .NoSequenciaHistoricoChequeTroco + 1
            .NoHistoricoChequeTroco = 3
            .DtHistoricoChequeTroco = Now
            ' The description includes the current employee code, the Contexto cash date as
            ' dd/MM/yyyy and the Contexto sequence number.
            .DsHistoricoChequeTroco = "SUPRIMENTO CAIXA FUNCIONÁRIO:" + CType(Contexto.UsuarioBO.CdFuncionario, String) + ", ABERTO EM:" + Format(Contexto.DtCaixa, "dd/MM/yyyy") + ", SEQUENCIA:" + CType(Contexto.NoSequencial, String)
            ._incluir()
        End With
    End Sub

End Class
