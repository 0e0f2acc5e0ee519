' Provides the business-layer entry points for price negotiation records: listing them with
' filters, fetching one, creating, inserting, updating, saving in bulk and deleting. Every public
' method follows the same sequence: open the shared BancoDeDados connection, run the
' _acessoPermitido check for the action, delegate to the DAL from FabricaDeDados or to the record
' object's own _salvar/_incluir/_alterar/_excluir, then close the connection in Finally. Query
' results come back through a DbDataReader and are copied column by column into new
' NegociacaoDePrecoBO objects, each bound to the same BDados. Batch saves and deletes close the
' connection after the permission check and reopen it inside a RequiresNew TransactionScope, so
' the writes commit or roll back as one unit. The Friend _consultar and _obter variants neither
' open nor close the connection, so they rely on the caller having opened BDados beforehand.
Imports System.Data.Common
Imports System.Transactions

Public Class NegociacaoDePrecoBP

    ''' <summary>
    ''' Connection wrapper shared by every method here and handed to each record object through its
    ''' constructor or DefinirBDados, so all of them work on one connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    Public Event AndamentoNegociacaoDePreco(ByVal DsAndamento As String)

    ''' <summary>
    ''' Creating the object without a module always throws, so callers must use one of the
    ''' constructors that supplies a connection source.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe NegociacaoDePrecoBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a new BancoDeDados for the given module, with an empty string as its second argument.
    ''' A module value that is not among the nine listed cases leaves _BDados unset.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Administrativo : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Administrativo, "")
            Case Comum.Enumerador.ModuloSistema.Apuracao : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Apuracao, "")
            Case Comum.Enumerador.ModuloSistema.Coletor : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Coletor, "")
            Case Comum.Enumerador.ModuloSistema.CriadorDePista : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CriadorDePista, "")
            Case Comum.Enumerador.ModuloSistema.Negociador : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Negociador, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.retaguarda : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.retaguarda, "")
            Case Comum.Enumerador.ModuloSistema.PontoVenda : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PontoVenda, "")
            Case Comum.Enumerador.ModuloSistema.NotaFiscal : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NotaFiscal, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns instead of creating one, so this object runs
    ''' on the caller's connection. It pairs with the Friend _consultar and _obter methods, which
    ''' expect that connection to be open already.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Every method goes through this property rather than the field, so the connection used is the
    ''' one chosen at construction.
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
    ''' <summary>
    ''' Returns every matching negotiation as a list, which is empty when nothing matches, never
    ''' Nothing. The zero defaults and IcAtivo = -1 are passed to the DAL unchanged, and the DAL
    ''' decides how each value filters. NoPublicoAlvo defaults to Nothing, which for an Integer is
    ''' 0.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCliente As Integer = 0, _
                              Optional ByVal CdGrupoCliente As Integer = 0, _
                              Optional ByVal CdNegociacaoDePreco As Integer = 0, _
                              Optional ByVal CdPessoaUsuaria As Integer = 0, _
                              Optional ByVal CdTipoVenda As Integer = 0, _
                              Optional ByVal IcAtivo As Integer = -1, _
                              Optional ByVal NoPublicoAlvo As Integer = Nothing) As List(Of NegociacaoDePrecoBO)

        ' The factory supplies the DAL implementation behind the INegociacaoDePrecoDAL interface,
        ' so this class does not depend on a specific database.
        Dim negociacaoDePrecoDAL As INegociacaoDePrecoDAL = FabricaDeDados.FabricarNegociacaoDePrecoDAL()
        Dim dtrConsulta As DbDataReader = Nothing
        Dim listaNegociacaoDePreco As New List(Of NegociacaoDePrecoBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()

            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' All seven filter values are forwarded to the DAL in the same order as this method's
            ' parameters.
            dtrConsulta = negociacaoDePrecoDAL._consultar(BDados, CdCliente, CdGrupoCliente, CdNegociacaoDePreco, CdPessoaUsuaria, CdTipoVenda, IcAtivo, NoPublicoAlvo)

            Do While dtrConsulta.Read()
                ' Each row gets its own record object, bound to the same BDados, so later saves on
                ' that object use this connection.
                Dim itemNegociacaoDePreco As New NegociacaoDePrecoBO(BDados)

                With itemNegociacaoDePreco
                    ' A database NULL becomes Nothing, which is 0 for Integer fields and False for
                    ' Boolean fields. For example, a row with Cd_Cliente NULL ends up with
                    ' CdCliente = 0, the same as a real 0.
                    If dtrConsulta.Item("Cd_Cliente") IsNot DBNull.Value Then .CdCliente = CInt(dtrConsulta.Item("Cd_Cliente")) Else .CdCliente = Nothing
                    If dtrConsulta.Item("Cd_GrupoCliente") IsNot DBNull.Value Then .CdGrupoCliente = CInt(dtrConsulta.Item("Cd_GrupoCliente")) Else .CdGrupoCliente = Nothing
                    If dtrConsulta.Item("Cd_NegociacaoDePreco") IsNot DBNull.Value Then .CdNegociacaoDePreco = CInt(dtrConsulta.Item("Cd_NegociacaoDePreco")) Else .CdNegociacaoDePreco = Nothing
                    If dtrConsulta.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(dtrConsulta.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If dtrConsulta.Item("Cd_TipoVenda") IsNot DBNull.Value Then .CdTipoVenda = CInt(dtrConsulta.Item("Cd_TipoVenda")) Else .CdTipoVenda = Nothing
                    ' CBool turns any non-zero numeric value into True, so a stored 1 maps to True
                    ' and 0 to False. NULL also ends up as False.
                    If dtrConsulta.Item("Ic_Ativo") IsNot DBNull.Value Then .IcAtivo = CBool(dtrConsulta.Item("Ic_Ativo")) Else .IcAtivo = Nothing
                    If dtrConsulta.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(dtrConsulta.Item("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                    If dtrConsulta.Item("No_PublicoAlvo") IsNot DBNull.Value Then .NoPublicoAlvo = CInt(dtrConsulta.Item("No_PublicoAlvo")) Else .NoPublicoAlvo = Nothing
                    ' For text columns, a NULL becomes String.Empty rather than Nothing, so
                    ' callers can use these fields without a null check.
                    If dtrConsulta.Item("Nm_GrupoCliente") IsNot DBNull.Value Then .NmGrupoCliente = CStr(dtrConsulta.Item("Nm_GrupoCliente")) Else .NmGrupoCliente = String.Empty
                    If dtrConsulta.Item("Ds_TipoVenda") IsNot DBNull.Value Then .DsTipoVenda = CStr(dtrConsulta.Item("Ds_TipoVenda")) Else .DsTipoVenda = String.Empty
                    If dtrConsulta.Item("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = CStr(dtrConsulta.Item("Nm_Pessoa")) Else .NmPessoa = String.Empty
                    ' The column is read by its upper-case name DS_PUBLICOALVO. The lookup must
                    ' match the name the DAL query returns.
                    If dtrConsulta.Item("DS_PUBLICOALVO") IsNot DBNull.Value Then .Dspublicoalvo = CStr(dtrConsulta.Item("DS_PUBLICOALVO")) Else .Dspublicoalvo = String.Empty

                    If dtrConsulta.Item("Ds_Ativo") IsNot DBNull.Value Then .DsAtivo = CStr(dtrConsulta.Item("Ds_Ativo")) Else .DsAtivo = String.Empty

                    If dtrConsulta.Item("Ic_ExigirIdentificacaoDoClienteNoAbastecimento") IsNot DBNull.Value Then .IcExigirIdentificacaoDoClienteNoAbastecimento = CBool(dtrConsulta.Item("Ic_ExigirIdentificacaoDoClienteNoAbastecimento")) Else .IcExigirIdentificacaoDoClienteNoAbastecimento = Nothing
                    If dtrConsulta.Item("Ic_AceitarProgramaFidelidadeAdministradora") IsNot DBNull.Value Then .IcAceitarProgramaFidelidadeAdministradora = CBool(dtrConsulta.Item("Ic_AceitarProgramaFidelidadeAdministradora")) Else .IcAceitarProgramaFidelidadeAdministradora = Nothing
                    ' NoCheckSum is copied as an Integer, with NULL mapped to 0 like the other
                    ' numeric columns.
                    If dtrConsulta.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dtrConsulta.Item("No_CheckSum")) Else .NoCheckSum = Nothing

                End With
                listaNegociacaoDePreco.Add(itemNegociacaoDePreco)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure alike, closing the connection and then the reader if
            ' one was obtained.
            BDados.FecharConexao()
            If dtrConsulta IsNot Nothing Then dtrConsulta.Close()
        End Try

        Return listaNegociacaoDePreco
    End Function
    ''' <summary>
    ''' Fetches a single negotiation by code or by user and returns Nothing when the DAL yields no
    ''' row.
    ''' </summary>
    Public Function Obter(ByRef CdNegociacaoDePreco As Integer, ByRef CdPessoaUsuaria As Integer) As NegociacaoDePrecoBO

        ' Throws only when both codes are 0. For example, (0, 0) throws, while (12, 0) or (0, 7)
        ' reach the DAL. And evaluates both comparisons, which is harmless here because they have
        ' no side effects.
        If CdNegociacaoDePreco = 0 And CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da NegociacaoDePreco, não foi informado o código para pesquisa")

        Dim NegociacaoDePrecoDAL As INegociacaoDePrecoDAL = FabricaDeDados.FabricarNegociacaoDePrecoDAL()
        Dim dtrConsulta As DbDataReader

        Dim retornoNegociacaoDePreco As NegociacaoDePrecoBO = Nothing

        Try
            BDados.AbrirConexao()

            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dtrConsulta = NegociacaoDePrecoDAL._obter(BDados, CdNegociacaoDePreco, CdPessoaUsuaria)

            ' Only the first row is read. Any further rows the DAL returns are ignored.
            If dtrConsulta.Read() Then

                ' Fields are copied with the same NULL rules as in Consultar: 0 or False for
                ' numeric and Boolean columns, String.Empty for text columns.
                Dim itemNegociacaoDePrecoBO As New NegociacaoDePrecoBO(BDados)

                With itemNegociacaoDePrecoBO
                    If dtrConsulta.Item("Cd_Cliente") IsNot DBNull.Value Then .CdCliente = CInt(dtrConsulta.Item("Cd_Cliente")) Else .CdCliente = Nothing
                    If dtrConsulta.Item("Cd_GrupoCliente") IsNot DBNull.Value Then .CdGrupoCliente = CInt(dtrConsulta.Item("Cd_GrupoCliente")) Else .CdGrupoCliente = Nothing
                    If dtrConsulta.Item("Cd_NegociacaoDePreco") IsNot DBNull.Value Then .CdNegociacaoDePreco = CInt(dtrConsulta.Item("Cd_NegociacaoDePreco")) Else .CdNegociacaoDePreco = Nothing
                    If dtrConsulta.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(dtrConsulta.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If dtrConsulta.Item("Cd_TipoVenda") IsNot DBNull.Value Then .CdTipoVenda = CInt(dtrConsulta.Item("Cd_TipoVenda")) Else .CdTipoVenda = Nothing
                    If dtrConsulta.Item("Ic_Ativo") IsNot DBNull.Value Then .IcAtivo = CBool(dtrConsulta.Item("Ic_Ativo")) Else .IcAtivo = Nothing
                    If dtrConsulta.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(dtrConsulta.Item("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                    If dtrConsulta.Item("No_PublicoAlvo") IsNot DBNull.Value Then .NoPublicoAlvo = CInt(dtrConsulta.Item("No_PublicoAlvo")) Else .NoPublicoAlvo = Nothing
                    If dtrConsulta.Item("Nm_GrupoCliente") IsNot DBNull.Value Then .NmGrupoCliente = CStr(dtrConsulta.Item("Nm_GrupoCliente")) Else .NmGrupoCliente = String.Empty
                    If dtrConsulta.Item("Ds_TipoVenda") IsNot DBNull.Value Then .DsTipoVenda = CStr(dtrConsulta.Item("Ds_TipoVenda")) Else .DsTipoVenda = String.Empty
                    If dtrConsulta.Item("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = CStr(dtrConsulta.Item("Nm_Pessoa")) Else .NmPessoa = String.Empty
                    If dtrConsulta.Item("DS_PUBLICOALVO") IsNot DBNull.Value Then .Dspublicoalvo = CStr(dtrConsulta.Item("DS_PUBLICOALVO")) Else .Dspublicoalvo = String.Empty

                    If dtrConsulta.Item("Ds_Ativo") IsNot DBNull.Value Then .DsAtivo = CStr(dtrConsulta.Item("Ds_Ativo")) Else .DsAtivo = String.Empty

                    If dtrConsulta.Item("Ic_ExigirIdentificacaoDoClienteNoAbastecimento") IsNot DBNull.Value Then .IcExigirIdentificacaoDoClienteNoAbastecimento = CBool(dtrConsulta.Item("Ic_ExigirIdentificacaoDoClienteNoAbastecimento")) Else .IcExigirIdentificacaoDoClienteNoAbastecimento = Nothing
                    If dtrConsulta.Item("Ic_AceitarProgramaFidelidadeAdministradora") IsNot DBNull.Value Then .IcAceitarProgramaFidelidadeAdministradora = CBool(dtrConsulta.Item("Ic_AceitarProgramaFidelidadeAdministradora")) Else .IcAceitarProgramaFidelidadeAdministradora = Nothing
                    If dtrConsulta.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dtrConsulta.Item("No_CheckSum")) Else .NoCheckSum = Nothing

                End With

                ' The object is assigned only after every field is copied, so a failure partway
                ' through still leaves the result as Nothing.
                retornoNegociacaoDePreco = itemNegociacaoDePrecoBO

            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dtrConsulta IsNot Nothing Then dtrConsulta.Close()
        End Try

        Return retornoNegociacaoDePreco
    End Function
    ''' <summary>
    ''' Same query and copying as Consultar, but without opening or closing the connection, so
    ''' BDados must already be open. Here IcAtivo is a Boolean whose Nothing default is False, not
    ''' the -1 that the public Consultar passes.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCliente As Integer = 0, _
                               Optional ByVal CdGrupoCliente As Integer = 0, _
                               Optional ByVal CdNegociacaoDePreco As Integer = 0, _
                               Optional ByVal CdPessoaUsuaria As Integer = 0, _
                               Optional ByVal CdTipoVenda As Integer = 0, _
                               Optional ByVal IcAtivo As Boolean = Nothing, _
                               Optional ByVal NoPublicoAlvo As Integer = Nothing) As List(Of NegociacaoDePrecoBO)

        Dim negociacaoDePrecoDAL As INegociacaoDePrecoDAL = FabricaDeDados.FabricarNegociacaoDePrecoDAL()
        Dim dtrConsulta As DbDataReader = Nothing
        Dim listaNegociacaoDePreco As New List(Of NegociacaoDePrecoBO)

        Try


            ' The permission check still runs, so BDados must already be open for the user lookup.
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' A Boolean IcAtivo goes to the same DAL method that Consultar calls with an Integer,
            ' so the DAL receives False or True here instead of -1.
            dtrConsulta = negociacaoDePrecoDAL._consultar(BDados, CdCliente, CdGrupoCliente, CdNegociacaoDePreco, CdPessoaUsuaria, CdTipoVenda, IcAtivo, NoPublicoAlvo)

            Do While dtrConsulta.Read()
                Dim itemNegociacaoDePreco As New NegociacaoDePrecoBO(BDados)

                With itemNegociacaoDePreco
                    If dtrConsulta.Item("Cd_Cliente") IsNot DBNull.Value Then .CdCliente = CInt(dtrConsulta.Item("Cd_Cliente")) Else .CdCliente = Nothing
                    If dtrConsulta.Item("Cd_GrupoCliente") IsNot DBNull.Value Then .CdGrupoCliente = CInt(dtrConsulta.Item("Cd_GrupoCliente")) Else .CdGrupoCliente = Nothing
                    If dtrConsulta.Item("Cd_NegociacaoDePreco") IsNot DBNull.Value Then .CdNegociacaoDePreco = CInt(dtrConsulta.Item("Cd_NegociacaoDePreco")) Else .CdNegociacaoDePreco = Nothing
                    If dtrConsulta.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(dtrConsulta.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If dtrConsulta.Item("Cd_TipoVenda") IsNot DBNull.Value Then .CdTipoVenda = CInt(dtrConsulta.Item("Cd_TipoVenda")) Else .CdTipoVenda = Nothing
                    If dtrConsulta.Item("Ic_Ativo") IsNot DBNull.Value Then .IcAtivo = CBool(dtrConsulta.Item("Ic_Ativo")) Else .IcAtivo = Nothing
                    If dtrConsulta.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(dtrConsulta.Item("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                    If dtrConsulta.Item("No_PublicoAlvo") IsNot DBNull.Value Then .NoPublicoAlvo = CInt(dtrConsulta.Item("No_PublicoAlvo")) Else .NoPublicoAlvo = Nothing
                    If dtrConsulta.Item("Nm_GrupoCliente") IsNot DBNull.Value Then .NmGrupoCliente = CStr(dtrConsulta.Item("Nm_GrupoCliente")) Else .NmGrupoCliente = String.Empty
                    If dtrConsulta.Item("Ds_TipoVenda") IsNot DBNull.Value Then .DsTipoVenda = CStr(dtrConsulta.Item("Ds_TipoVenda")) Else .DsTipoVenda = String.Empty
                    If dtrConsulta.Item("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = CStr(dtrConsulta.Item("Nm_Pessoa")) Else .NmPessoa = String.Empty
                    If dtrConsulta.Item("DS_PUBLICOALVO") IsNot DBNull.Value Then .Dspublicoalvo = CStr(dtrConsulta.Item("DS_PUBLICOALVO")) Else .Dspublicoalvo = String.Empty

                    If dtrConsulta.Item("Ds_Ativo") IsNot DBNull.Value Then .DsAtivo = CStr(dtrConsulta.Item("Ds_Ativo")) Else .DsAtivo = String.Empty

                    If dtrConsulta.Item("Ic_ExigirIdentificacaoDoClienteNoAbastecimento") IsNot DBNull.Value Then .IcExigirIdentificacaoDoClienteNoAbastecimento = CBool(dtrConsulta.Item("Ic_ExigirIdentificacaoDoClienteNoAbastecimento")) Else .IcExigirIdentificacaoDoClienteNoAbastecimento = Nothing
                    If dtrConsulta.Item("Ic_AceitarProgramaFidelidadeAdministradora") IsNot DBNull.Value Then .IcAceitarProgramaFidelidadeAdministradora = CBool(dtrConsulta.Item("Ic_AceitarProgramaFidelidadeAdministradora")) Else .IcAceitarProgramaFidelidadeAdministradora = Nothing
                    If dtrConsulta.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dtrConsulta.Item("No_CheckSum")) Else .NoCheckSum = Nothing

                End With
                listaNegociacaoDePreco.Add(itemNegociacaoDePreco)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed. The connection stays open for whoever opened it.
            If dtrConsulta IsNot Nothing Then dtrConsulta.Close()
        End Try

        Return listaNegociacaoDePreco
    End Function
    ''' <summary>
    ''' Single-row lookup that uses the caller's open connection. It applies the same rule as Obter,
    ''' throwing when both codes are 0, and returns Nothing when no row is found.
    ''' </summary>
    Friend Function _obter(ByRef CdNegociacaoDePreco As Integer, ByRef CdPessoaUsuaria As Integer) As NegociacaoDePrecoBO

        If CdNegociacaoDePreco = 0 And CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da NegociacaoDePreco, não foi informado o código para pesquisa")

        Dim NegociacaoDePrecoDAL As INegociacaoDePrecoDAL = FabricaDeDados.FabricarNegociacaoDePrecoDAL()
        Dim dtrConsulta As DbDataReader
        Dim retornoNegociacaoDePreco As NegociacaoDePrecoBO = Nothing

        Try


            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Same DAL call as Obter, run on the connection the caller already opened.
            dtrConsulta = NegociacaoDePrecoDAL._obter(BDados, CdNegociacaoDePreco, CdPessoaUsuaria)

            If dtrConsulta.Read() Then

                ' The object built from the row keeps a reference to the shared BDados.
                Dim itemNegociacaoDePrecoBO As New NegociacaoDePrecoBO(BDados)

                With itemNegociacaoDePrecoBO
                    If dtrConsulta.Item("Cd_Cliente") IsNot DBNull.Value Then .CdCliente = CInt(dtrConsulta.Item("Cd_Cliente")) Else .CdCliente = Nothing
                    If dtrConsulta.Item("Cd_GrupoCliente") IsNot DBNull.Value Then .CdGrupoCliente = CInt(dtrConsulta.Item("Cd_GrupoCliente")) Else .CdGrupoCliente = Nothing
                    If dtrConsulta.Item("Cd_NegociacaoDePreco") IsNot DBNull.Value Then .CdNegociacaoDePreco = CInt(dtrConsulta.Item("Cd_NegociacaoDePreco")) Else .CdNegociacaoDePreco = Nothing
                    If dtrConsulta.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(dtrConsulta.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If dtrConsulta.Item("Cd_TipoVenda") IsNot DBNull.Value Then .CdTipoVenda = CInt(dtrConsulta.Item("Cd_TipoVenda")) Else .CdTipoVenda = Nothing
                    If dtrConsulta.Item("Ic_Ativo") IsNot DBNull.Value Then .IcAtivo = CBool(dtrConsulta.Item("Ic_Ativo")) Else .IcAtivo = Nothing
                    If dtrConsulta.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(dtrConsulta.Item("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                    If dtrConsulta.Item("No_PublicoAlvo") IsNot DBNull.Value Then .NoPublicoAlvo = CInt(dtrConsulta.Item("No_PublicoAlvo")) Else .NoPublicoAlvo = Nothing
                    If dtrConsulta.Item("Nm_GrupoCliente") IsNot DBNull.Value Then .NmGrupoCliente = CStr(dtrConsulta.Item("Nm_GrupoCliente")) Else .NmGrupoCliente = String.Empty
                    If dtrConsulta.Item("Ds_TipoVenda") IsNot DBNull.Value Then .DsTipoVenda = CStr(dtrConsulta.Item("Ds_TipoVenda")) Else .DsTipoVenda = String.Empty
                    If dtrConsulta.Item("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = CStr(dtrConsulta.Item("Nm_Pessoa")) Else .NmPessoa = String.Empty
                    If dtrConsulta.Item("DS_PUBLICOALVO") IsNot DBNull.Value Then .Dspublicoalvo = CStr(dtrConsulta.Item("DS_PUBLICOALVO")) Else .Dspublicoalvo = String.Empty

                    If dtrConsulta.Item("Ds_Ativo") IsNot DBNull.Value Then .DsAtivo = CStr(dtrConsulta.Item("Ds_Ativo")) Else .DsAtivo = String.Empty

                    If dtrConsulta.Item("Ic_ExigirIdentificacaoDoClienteNoAbastecimento") IsNot DBNull.Value Then .IcExigirIdentificacaoDoClienteNoAbastecimento = CBool(dtrConsulta.Item("Ic_ExigirIdentificacaoDoClienteNoAbastecimento")) Else .IcExigirIdentificacaoDoClienteNoAbastecimento = Nothing
                    If dtrConsulta.Item("Ic_AceitarProgramaFidelidadeAdministradora") IsNot DBNull.Value Then .IcAceitarProgramaFidelidadeAdministradora = CBool(dtrConsulta.Item("Ic_AceitarProgramaFidelidadeAdministradora")) Else .IcAceitarProgramaFidelidadeAdministradora = Nothing
                    If dtrConsulta.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dtrConsulta.Item("No_CheckSum")) Else .NoCheckSum = Nothing

                End With

                retornoNegociacaoDePreco = itemNegociacaoDePrecoBO

            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is left open because this method did not open it.
            If dtrConsulta IsNot Nothing Then dtrConsulta.Close()
        End Try

        Return retornoNegociacaoDePreco
    End Function
    ''' <summary>
    ''' Saves a list of negotiations in one transaction, writing only the items whose FoiAtualizado
    ''' is True. Unchanged items are skipped without any database work.
    ''' </summary>
    Public Sub Salvar(ByRef NegociacaoDePrecoBO As List(Of NegociacaoDePrecoBO))

        Try
            BDados.AbrirConexao()

            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection is closed after the permission check and reopened inside the scope,
            ' so that the reopened connection enlists in the new ambient transaction.
            BDados.FecharConexao()
            ' RequiresNew starts a fresh transaction even if the caller is already inside one, so
            ' this batch commits or rolls back independently of the caller.
            Using contextoTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each NegociacaoDePreco In NegociacaoDePrecoBO
                    ' The FoiAtualizado flag on each object decides whether it is written.
                    If NegociacaoDePreco.FoiAtualizado Then
                        ' The object is rebound to this BDados before saving, so _salvar runs on
                        ' the connection enlisted in this scope.
                        NegociacaoDePreco.DefinirBDados(BDados)
                        NegociacaoDePreco._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar succeeded. An exception skips it, and
                ' disposing the scope then rolls back every write in the loop.
                contextoTransacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the scope has been disposed, whether the batch committed
            ' or failed.
            BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Single-object version of the batch save. Unlike the list overload, it always calls _salvar,
    ''' with no FoiAtualizado check, inside its own RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef NegociacaoDePrecoBO As NegociacaoDePrecoBO)
        Try
            BDados.AbrirConexao()

            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()
            Using contextoTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                NegociacaoDePrecoBO.DefinirBDados(BDados)
                NegociacaoDePrecoBO._salvar()
                contextoTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Returns an empty record object bound to BDados after an "Alterar" permission check. The
    ''' connection opened for the check is closed in Finally before the caller uses the object.
    ''' </summary>
    Public Function Novo() As NegociacaoDePrecoBO
        Try

            BDados.AbrirConexao()

            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Finally still runs after this Return, so the new object's connection is closed by
            ' the time the caller receives it.
            Return New NegociacaoDePrecoBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Inserts one negotiation and returns the Integer that _incluir produces. Unlike Salvar and
    ''' Excluir, it runs without a TransactionScope.
    ''' </summary>
    Public Function Incluir(ByRef NegociacaoDePreco As NegociacaoDePrecoBO) As Integer
        Try
            BDados.AbrirConexao()

            If Me._acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' Binds the object to this connection so that _incluir runs on it.
            NegociacaoDePreco.DefinirBDados(BDados)
            Return NegociacaoDePreco._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Updates one negotiation through _alterar after an "Alterar" check. It runs on the plain
    ''' connection, with no TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef NegociacaoDePreco As NegociacaoDePrecoBO)

        Try

            BDados.AbrirConexao()

            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            NegociacaoDePreco.DefinirBDados(BDados)
            NegociacaoDePreco._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every object in the list inside one RequiresNew transaction, so either all of the
    ''' deletes commit or none of them do. An empty list commits an empty transaction.
    ''' </summary>
    Public Sub Excluir(ByRef NegociacaoDePrecoBO As List(Of NegociacaoDePrecoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using contextoTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' Unlike the list overload of Salvar, no FoiAtualizado check is made here: every
                ' item in the list is deleted.
                For Each NegociacaoDePreco In NegociacaoDePrecoBO
                    NegociacaoDePreco.DefinirBDados(BDados)
                    NegociacaoDePreco._excluir()
                Next

                ' Skipped if any _excluir throws, in which case disposing the scope undoes the
                ' deletes already made.
                contextoTransacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-object delete inside its own RequiresNew transaction, using the same
    ''' close-then-reopen sequence as the other transactional methods.
    ''' </summary>
    Public Sub Excluir(ByRef NegociacaoDePrecoBO As NegociacaoDePrecoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using contextoTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                NegociacaoDePrecoBO.DefinirBDados(BDados)
                NegociacaoDePrecoBO._excluir()
                contextoTransacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Decides access by the action name passed as a string. Each of the five recognized names
    ''' (Consultar, Incluir, Alterar, Excluir, Imprimir) yields True, and any other name throws.
    ''' Callers must pass the names spelled exactly as in the Case labels, because Select Case
    ''' compares strings case-sensitively by default.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim permissao As Boolean = False
        ' The user lookup runs before the name is checked and needs BDados open, so an exception
        ' from Contexto._obterUsuario reaches the caller whatever dsMetodo is.
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                permissao = True
            Case "Incluir"
                permissao = True
            Case "Alterar"
                permissao = True
            Case "Excluir"
                permissao = True
            Case "Imprimir" : permissao = True
            Case Else
                ' An unrecognized name, for example "Exportar", throws here with that name
                ' embedded in the message instead of returning False.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return permissao
    End Function

End Class
