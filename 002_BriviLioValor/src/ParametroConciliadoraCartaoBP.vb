Option Strict On
Option Explicit On
Option Infer Off

Imports System.Data.Common
Imports System.Transactions

''' <summary>
''' Classe para persistência de objetos do tipo ParametroConciliadoraCartaoBO.
''' <example>Para utilizar essa classe, adicione o <see cref="[Namespace]"/> na área de Imports do seu projeto.
''' <code>Imports BriviLio.Valor</code>
''' Segue abaixo um exemplo de como efetuar uma consulta, fazendo uso do método <see cref="Consultar"></see>
''' <code>Dim bpConsulta As New ParametroConciliadoraCartaoBP(Enumerador.ModuloSistema.Administracao)
''' Dim boConsulta As ParametroConciliadoraCartaoBO
'''
''' ''Efetua a consulta no banco de dados dos registros que estão de acordo com os paramêtros da consulta
''' bpConsulta.Consultar()
''' </code></example>
''' </summary>
''' <remarks></remarks>
Public Class ParametroConciliadoraCartaoBP

#Region "Membros de uso interno - Classes envolvidas neste namespace podem acessar estes membros"

    ''' <summary>
    ''' Shares the caller's BancoDeDados and user instead of building its own. The Friend
    ''' _consultar and _obter below therefore run on a connection the caller opens and closes.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Never opens or closes the connection, so BDados must already be open when this is
    ''' called. A parameter of 0 is the default and goes to the DAL unchanged. Returns an empty
    ''' list, not Nothing, when no row comes back.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0) As Generic.List(Of ParametroConciliadoraCartaoBO)
        Dim dalConsulta As IParametroConciliadoraCartaoDAL = FabricaDeDados.FabricarParametroConciliadoraCartaoDAL()
        Dim drConsulta As Common.DbDataReader = Nothing
        Dim clParametroConciliadoraCartao As New Generic.List(Of ParametroConciliadoraCartaoBO)

        Try

            ' With "Consultar" the check returns True, so this branch only matters if the
            ' access rules change.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            '''''''''''''''''''''''''''''''''''
            ' Executa a consulta no banco de dados
            drConsulta = dalConsulta._consultar(BDados, CdPessoaUsuaria)

            ' Each row becomes a new BO bound to the same BDados as this class.
            While drConsulta.Read

                'Instancia a BusinessObject propriamente dita
                Dim ParametroConciliadoraCartaoBO As New ParametroConciliadoraCartaoBO(BDados)

                ' Lê os dados obtidos
                With ParametroConciliadoraCartaoBO

                    ' A DBNull column is mapped to 0 or String.Empty, so after loading, a
                    ' stored null cannot be told apart from a stored zero or empty text. CInt
                    ' throws if a numeric column holds a value outside the Int32 range.
                    If drConsulta("Cd_ConciliadoraCartao") IsNot DBNull.Value Then .CdConciliadoraCartao = CInt(drConsulta("Cd_ConciliadoraCartao")) Else .CdConciliadoraCartao = 0
                    If drConsulta("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(drConsulta("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If drConsulta("Ds_ChaveAPI") IsNot DBNull.Value Then .DsChaveAPI = CStr(drConsulta("Ds_ChaveAPI")) Else .DsChaveAPI = String.Empty
                    If drConsulta("Ds_EmpresaNaConciliadora") IsNot DBNull.Value Then .DsEmpresaNaConciliadora = CStr(drConsulta("Ds_EmpresaNaConciliadora")) Else .DsEmpresaNaConciliadora = String.Empty
                    If drConsulta("Ds_Estabelecimento") IsNot DBNull.Value Then .DsEstabelecimento = CStr(drConsulta("Ds_Estabelecimento")) Else .DsEstabelecimento = String.Empty
                    If drConsulta("Ds_SenhaNaConciliadora") IsNot DBNull.Value Then .DsSenhaNaConciliadora = CStr(drConsulta("Ds_SenhaNaConciliadora")) Else .DsSenhaNaConciliadora = String.Empty
                    If drConsulta("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(drConsulta("No_CheckSum")) Else .NoCheckSum = 0
                End With
                'adiciona o objeto ParametroConciliadoraCartao na coleção
                clParametroConciliadoraCartao.Add(ParametroConciliadoraCartaoBO)
            End While

        Catch e As Exception
            Throw e
        Finally

            ' drConsulta starts as Nothing, so Close runs only if the DAL call returned a
            ' reader. A failure in the permission check skips it.
            If drConsulta IsNot Nothing Then
                drConsulta.Close()
            End If
        End Try

        Return clParametroConciliadoraCartao
    End Function

    Friend Function _obter(ByRef CdPessoaUsuaria As Integer) As ParametroConciliadoraCartaoBO
        ' Zero is rejected before the Try, so no connection work or Finally runs for it.
        ' Negative codes are not rejected and go on to the DAL.
        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ParametroConciliadoraCartao, não foi informado o código para pesquisa")
        End If

        Dim dalConsulta As IParametroConciliadoraCartaoDAL = FabricaDeDados.FabricarParametroConciliadoraCartaoDAL()
        Dim drConsulta As DbDataReader
        Dim clParametroConciliadoraCartao As ParametroConciliadoraCartaoBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drConsulta = dalConsulta._obter(BDados, CdPessoaUsuaria)


            ' Only the first row is read and any further rows are ignored. With no row the
            ' method returns Nothing instead of throwing.
            If drConsulta.Read Then

                'Instancia a BusinessObject propriamente dita
                Dim ParametroConciliadoraCartaoBO As New ParametroConciliadoraCartaoBO(BDados)

                ' Lê os dados obtidos
                With ParametroConciliadoraCartaoBO

                    If drConsulta("Cd_ConciliadoraCartao") IsNot DBNull.Value Then .CdConciliadoraCartao = CInt(drConsulta("Cd_ConciliadoraCartao")) Else .CdConciliadoraCartao = 0
                    If drConsulta("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(drConsulta("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If drConsulta("Ds_ChaveAPI") IsNot DBNull.Value Then .DsChaveAPI = CStr(drConsulta("Ds_ChaveAPI")) Else .DsChaveAPI = String.Empty
                    If drConsulta("Ds_EmpresaNaConciliadora") IsNot DBNull.Value Then .DsEmpresaNaConciliadora = CStr(drConsulta("Ds_EmpresaNaConciliadora")) Else .DsEmpresaNaConciliadora = String.Empty
                    If drConsulta("Ds_Estabelecimento") IsNot DBNull.Value Then .DsEstabelecimento = CStr(drConsulta("Ds_Estabelecimento")) Else .DsEstabelecimento = String.Empty
                    If drConsulta("Ds_SenhaNaConciliadora") IsNot DBNull.Value Then .DsSenhaNaConciliadora = CStr(drConsulta("Ds_SenhaNaConciliadora")) Else .DsSenhaNaConciliadora = String.Empty
                    If drConsulta("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(drConsulta("No_CheckSum")) Else .NoCheckSum = 0

                End With

                clParametroConciliadoraCartao = ParametroConciliadoraCartaoBO
            End If

        Catch e As Exception
            Throw e
        Finally

            If drConsulta IsNot Nothing Then
                drConsulta.Close()
            End If
        End Try

        Return clParametroConciliadoraCartao

    End Function

    ''' <summary>
    ''' Every method name listed below grants access, so the callers' "If Not" branches never
    ''' fire for these names. A name that is not listed throws here instead of returning False,
    ''' so a misspelled name fails loudly rather than silently denying access. The user is
    ''' loaded before the Select, so that lookup runs on every check, including the ones that
    ''' throw.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim boAcessoPermitido As Boolean = False
        Dim boUsuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo

            Case "Consultar"

                boAcessoPermitido = True


            Case "Incluir"

                boAcessoPermitido = True


            Case "Alterar"

                boAcessoPermitido = True

            Case "Excluir"

                boAcessoPermitido = True


            Case "Imprimir"

                boAcessoPermitido = True


            Case Else

                ' For a name such as "Consultarx" the message reads "O usuário não tem
                ' permissão para modulo  : Consultarx procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return boAcessoPermitido
    End Function
#End Region

#Region " Membros de uso Público - Qualquer classe, estando dentro ou fora deste namespace pode acessar estes membros"

    ''' <summary>
    ''' Construtor que não informa o modulo do sistema
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Always throws, so callers must pass a module and the class can build its own
        ' BancoDeDados from it.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParametroConciliadoraCartaoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' A classe BP é responsável por controlar a lógica de negócios relativa a ParametroConciliadoraCartao.
    ''' Ela é responsável também por validar os dados a serem persistidos.
    ''' 
    ''' <example>Exemplo da utilização desta Classe:<code>
    ''' Dim bp as New ParametroConciliadoraCartaoBP(Enumerador.ModuloSistema.Suprimentos, UsuarioVO)
    ''' bp.Consultar()
    ''' </code></example>
    ''' 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

        ' Each case builds a BancoDeDados for the same module it received, with an empty
        ' second argument. A module value not listed here leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Administracao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Administracao, "")

            Case Comum.Enumerador.ModuloSistema.Suprimentos
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Suprimentos, "")

            Case Comum.Enumerador.ModuloSistema.Vendas
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Vendas, "")

            Case Comum.Enumerador.ModuloSistema.Producao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Producao, "")

            Case Comum.Enumerador.ModuloSistema.Servico
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Servico, "")

            Case Comum.Enumerador.ModuloSistema.NFeConsumidor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFeConsumidor, "")

            Case Comum.Enumerador.ModuloSistema.Web
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Web, "")

            Case Comum.Enumerador.ModuloSistema.SmartServer
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SmartServer, "")

            Case Comum.Enumerador.ModuloSistema.SmartGuardian
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SmartGuardian, "")

            Case Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
        End Select

        _usuarioVO = UsuarioVO
    End Sub

    Public Delegate Sub AndamentoParametroConciliadoraCartaoEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoParametroConciliadoraCartao As AndamentoParametroConciliadoraCartaoEventHandler

    ''' <summary>
    '''   Retorna uma coleção de objetos clParametroConciliadoraCartao para lista. 
    ''' </summary>
    ''' <remarks>   </remarks>
    ''' <param name="CdPessoaUsuaria">Código do ParametroConciliadoraCartao
    ''' </param>
    ''' <returns>    
    '''        Coleção de objetos do tipo ParametroConciliadoraCartaoBO
    ''' </returns>
    ''' <example>    
    ''' O exemplo a seguir retorna todas as ParametroConciliadoraCartaos associadas a uma empresa do usuário logado
    ''' sysUsuario.Novo(Enumerador.ModuloSistema.Administracao)_x00D_
    '''     
    ''' sysUsuario.Conectar_x00D_
    '''     
    ''' If sysUsuario.Autenticar() Then_x00D_
    '''     
    '''     Dim sysParametroConciliadoraCartao As ParametroConciliadoraCartaoBO_x00D_
    ''' _x00D_
    ''' ' Lista da ParametroConciliadoraCartao_x00D_
    ''' sysParametroConciliadoraCartao.Consultar() _x00D_
    '''     
    '''     For Each _ParametroConciliadoraCartaoBO as ParametroConciliadoraCartaoBO Is sysParametroConciliadoraCartao_x00D_
    ''' _x00D_
    ''' Listbox1.Items.Add(_ParametroConciliadoraCartaoBO.DsParametro())_x00D_
    ''' _x00D_
    '''     Next_x00D_
    '''     
    '''             sysUsuario.Desconectar()_x00D_
    ''' _x00D_
    ''' End If_x00D_
    ''' </example>
    ''' <remarks></remarks>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0) As Generic.List(Of ParametroConciliadoraCartaoBO)
        ' Unlike _consultar, this opens and closes the connection itself, so callers need no
        ' open connection beforehand.
        Dim dalConsulta As IParametroConciliadoraCartaoDAL = FabricaDeDados.FabricarParametroConciliadoraCartaoDAL()
        Dim drConsulta As Common.DbDataReader = Nothing
        Dim clParametroConciliadoraCartao As New Generic.List(Of ParametroConciliadoraCartaoBO)

        Try

            ' Abre a conexão com o banco de dados
            BDados.AbrirConexao()

            ' The check runs after AbrirConexao because _acessoPermitido loads the user
            ' through BDados.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            '''''''''''''''''''''''''''''''''''
            ' Executa a consulta no banco de dados
            drConsulta = dalConsulta._consultar(BDados, CdPessoaUsuaria)

            ' Rows are mapped the same way as in _consultar, so DBNull columns load as 0 or
            ' String.Empty here too.
            While drConsulta.Read

                'Instancia a BusinessObject propriamente dita
                Dim ParametroConciliadoraCartaoBO As New ParametroConciliadoraCartaoBO(BDados)

                ' Lê os dados obtidos
                With ParametroConciliadoraCartaoBO

                    If drConsulta("Cd_ConciliadoraCartao") IsNot DBNull.Value Then .CdConciliadoraCartao = CInt(drConsulta("Cd_ConciliadoraCartao")) Else .CdConciliadoraCartao = 0
                    If drConsulta("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(drConsulta("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If drConsulta("Ds_ChaveAPI") IsNot DBNull.Value Then .DsChaveAPI = CStr(drConsulta("Ds_ChaveAPI")) Else .DsChaveAPI = String.Empty
                    If drConsulta("Ds_EmpresaNaConciliadora") IsNot DBNull.Value Then .DsEmpresaNaConciliadora = CStr(drConsulta("Ds_EmpresaNaConciliadora")) Else .DsEmpresaNaConciliadora = String.Empty
                    If drConsulta("Ds_Estabelecimento") IsNot DBNull.Value Then .DsEstabelecimento = CStr(drConsulta("Ds_Estabelecimento")) Else .DsEstabelecimento = String.Empty
                    If drConsulta("Ds_SenhaNaConciliadora") IsNot DBNull.Value Then .DsSenhaNaConciliadora = CStr(drConsulta("Ds_SenhaNaConciliadora")) Else .DsSenhaNaConciliadora = String.Empty
                    If drConsulta("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(drConsulta("No_CheckSum")) Else .NoCheckSum = 0
                End With
                'adiciona o objeto ParametroConciliadoraCartao na coleção
                clParametroConciliadoraCartao.Add(ParametroConciliadoraCartaoBO)
            End While

        Catch e As Exception
            Throw e
        Finally
            ' Fecha a conexão com o banco de dados
            BDados.FecharConexao()

            If drConsulta IsNot Nothing Then
                drConsulta.Close()
            End If
        End Try

        Return clParametroConciliadoraCartao
    End Function

    ''' <summary>
    '''   Retorna um objeto BO da classe clParametroConciliadoraCartao de acordo com o código informado.
    ''' </summary>
    ''' <remarks>   </remarks>
    ''' <param name="CdPessoaUsuaria">Código da PessoaUsuaria
    ''' </param>
    ''' <returns>    
    '''       O objeto BO da classe clParametroConciliadoraCartao que tem o código especificado.
    ''' </returns>
    ''' <example>    
    ''' O exemplo a seguir obtem informações acerca da ParametroConciliadoraCartao, mais especificamente a descricao:
    ''' sysUsuario.Novo(Enumerador.ModuloSistema.Administracao)_x00D_
    '''     
    ''' sysUsuario.Conectar_x00D_
    '''     
    ''' If sysUsuario.Autenticar() Then_x00D_
    '''     
    '''     Dim sysParametroConciliadoraCartao As ParametroConciliadoraCartaoBO_x00D_
    ''' _x00D_
    ''' ' Inicializa o objeto para trabalha_x00D_
    ''' sysParametroConciliadoraCartao = sysUsuario.BP.ParametroConciliadoraCartao.Obter(123)_x00D_
    ''' _x00D_
    ''' Listbox1.Items.Add(sysParametroConciliadoraCartao.DsParametro()))_x00D_
    '''     
    ''' sysUsuario.Desconectar()_x00D_
    '''     
    ''' End If_x00D_
    ''' </example>
    ''' <remarks></remarks>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer) As ParametroConciliadoraCartaoBO
        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ParametroConciliadoraCartao, não foi informado o código para pesquisa")
        End If

        Dim dalConsulta As IParametroConciliadoraCartaoDAL = FabricaDeDados.FabricarParametroConciliadoraCartaoDAL()
        Dim drConsulta As DbDataReader
        Dim clParametroConciliadoraCartao As ParametroConciliadoraCartaoBO = Nothing

        Try

            ' Abre a conexão com o banco de dados
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Same mapping as _obter: only the first row is used, and the result is Nothing
            ' when nothing matches.
            drConsulta = dalConsulta._obter(BDados, CdPessoaUsuaria)


            If drConsulta.Read Then

                'Instancia a BusinessObject propriamente dita
                Dim ParametroConciliadoraCartaoBO As New ParametroConciliadoraCartaoBO(BDados)

                ' Lê os dados obtidos
                With ParametroConciliadoraCartaoBO

                    If drConsulta("Cd_ConciliadoraCartao") IsNot DBNull.Value Then .CdConciliadoraCartao = CInt(drConsulta("Cd_ConciliadoraCartao")) Else .CdConciliadoraCartao = 0
                    If drConsulta("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(drConsulta("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If drConsulta("Ds_ChaveAPI") IsNot DBNull.Value Then .DsChaveAPI = CStr(drConsulta("Ds_ChaveAPI")) Else .DsChaveAPI = String.Empty
                    If drConsulta("Ds_EmpresaNaConciliadora") IsNot DBNull.Value Then .DsEmpresaNaConciliadora = CStr(drConsulta("Ds_EmpresaNaConciliadora")) Else .DsEmpresaNaConciliadora = String.Empty
                    If drConsulta("Ds_Estabelecimento") IsNot DBNull.Value Then .DsEstabelecimento = CStr(drConsulta("Ds_Estabelecimento")) Else .DsEstabelecimento = String.Empty
                    If drConsulta("Ds_SenhaNaConciliadora") IsNot DBNull.Value Then .DsSenhaNaConciliadora = CStr(drConsulta("Ds_SenhaNaConciliadora")) Else .DsSenhaNaConciliadora = String.Empty
                    If drConsulta("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(drConsulta("No_CheckSum")) Else .NoCheckSum = 0

                End With

                clParametroConciliadoraCartao = ParametroConciliadoraCartaoBO
            End If

        Catch e As Exception
            Throw e
        Finally
            ' Fecha a conexão com o banco de dados
            BDados.FecharConexao()

            If drConsulta IsNot Nothing Then
                drConsulta.Close()
            End If
        End Try

        Return clParametroConciliadoraCartao

    End Function

    ''' <summary>
    '''   Salva uma lista de objetos ParametroConciliadoraCartaoBO. 
    ''' </summary>
    ''' <remarks>   </remarks>
    ''' <param name="ParametroConciliadoraCartaoBO">Coleção de objetos ParametroConciliadoraCartaos</param>
    ''' <example>    
    ''' O exemplo a seguir salva uma coleção de ParametroConciliadoraCartaos.
    ''' sysUsuario.Novo(Enumerador.ModuloSistema.Administracao)_x00D_
    '''     
    ''' sysUsuario.Conectar_x00D_
    '''     
    ''' If sysUsuario.Autenticar() Then_x00D_
    '''     
    '''     Dim sysParametroConciliadoraCartao As ParametroConciliadoraCartaoBO_x00D_
    '''    ''Instancia o objeto e já inicializa com o valor correspondente a chave primária_x00D_
    ''' sysParametroConciliadoraCartao.AbrirObjeto(123)_x00D_
    '''    ''Adicionando novas ParametroConciliadoraCartaos_x00D_
    ''' Dim sysParametroConciliadoraCartaoNovo As ParametroConciliadoraCartaoBO = sysParametroConciliadoraCartao.NovoItem()_x00D_
    '''_x00D_
    ''' sysParametroConciliadoraCartaoNovo.DsParametro = "ParametroConciliadoraCartao01"_x00D_
    ''' sysParametroConciliadoraCartaoNovo.NoPrecoMedioVenda = 1_x00D_
    '''_x00D_
    '''    ''Salva a coleção_x00D_
    ''' sysParametroConciliadoraCartao.Salvar()_x00D_
    '''_x00D_
    '''     
    '''     sysUsuario.Desconectar()_x00D_
    '''     
    ''' End If_x00D_
    ''' </example>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef ParametroConciliadoraCartaoBO As Generic.List(Of ParametroConciliadoraCartaoBO))
        ' Saves the whole list in one new transaction. RequiresNew keeps it independent of any
        ' transaction the caller already has open, so it commits or rolls back on its own. If
        ' any _salvar throws, Complete is never reached and disposing the scope rolls back
        ' every item already written in this call.
        Try

            ' Abre a conexão com o banco de dados
            BDados.AbrirConexao()

            ' Saving uses the "Alterar" permission, both for new and for existing items.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection is closed before the scope starts and reopened inside it. A
            ' connection opened inside a TransactionScope enlists in that transaction; one
            ' left open from before the scope would not.
            BDados.FecharConexao()

            ' Executa em uma transação, para o caso de haxer rollback.
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Abre a conexão com o banco de dados
                BDados.AbrirConexao()


                ' Efetua um laço nos itens encontrados
                For Each _ParametroConciliadoraCartaoBO As ParametroConciliadoraCartaoBO In ParametroConciliadoraCartaoBO

                    ' Only items flagged by FoiAtualizado are written and unchanged ones are
                    ' skipped. An empty list, or one with no changed item, still commits an
                    ' empty transaction.
                    If _ParametroConciliadoraCartaoBO.FoiAtualizado() Then
                        ' Binds the item to this class's connection so that its _salvar runs
                        ' on the enlisted connection inside the scope.
                        _ParametroConciliadoraCartaoBO.DefinirBDados(BDados)

                        _ParametroConciliadoraCartaoBO._salvar()
                    End If
                Next

                ' Efetua o commit da transação.
                transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Fecha a conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    '''   Salva um objeto da classe ParametroConciliadoraCartaoBO. 
    ''' </summary>
    ''' <remarks>   </remarks>
    ''' <param name="ParametroConciliadoraCartaoBO">Objeto da classe ParametroConciliadoraCartaoBO</param>
    ''' <example>    
    ''' O exemplo a seguir salva uma ParametroConciliadoraCartao.
    ''' sysUsuario.Novo(Enumerador.ModuloSistema.Administracao)_x00D_
    '''     
    ''' sysUsuario.Conectar_x00D_
    '''     
    ''' If sysUsuario.Autenticar() Then_x00D_
    '''     
    '''     Dim sysParametroConciliadoraCartao As ParametroConciliadoraCartaoBO_x00D_
    ''' _x00D_
    ''' ' Inicializa o objeto para trabalhar_x00D_
    ''' sysParametroConciliadoraCartao = sysUsuario.BP.ParametroConciliadoraCartao.Obter(123)_x00D_
    ''' _x00D_
    ''' sysParametroConciliadoraCartao.NoPrecoMedioVenda = 1_x00D_
    '''_x00D_
    ''' sysParametroConciliadoraCartao.Salvar()_x00D_
    '''_x00D_
    ''' sysUsuario.Desconectar()_x00D_
    '''     
    ''' End If_x00D_
    ''' </example>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef ParametroConciliadoraCartaoBO As ParametroConciliadoraCartaoBO)
        ' Single-object form of the list Salvar. The same close-then-reopen step puts the
        ' write inside its own RequiresNew transaction. The object is saved whether or not
        ' FoiAtualizado is set.
        Try

            ' Abre a conexão com o banco de dados
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()


            ' Executa em uma transação, para o caso de haxer rollback.
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Abre a conexão com o banco de dados
                BDados.AbrirConexao()

                ' Without this rebinding the object would keep whatever BancoDeDados it held
                ' before, which may not be the connection enlisted in this scope.
                ParametroConciliadoraCartaoBO.DefinirBDados(BDados)
                ParametroConciliadoraCartaoBO._salvar()

                ' Efetua o commit da transação.
                transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Fecha a conexão com o banco de dados
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    '''   Obtém um novo objeto da classe ParametroConciliadoraCartaoBO.
    ''' </summary>
    ''' <remarks>   </remarks>
    ''' <returns>    
    '''       Um novo objeto da classe ParametroConciliadoraCartaoBO. 
    ''' </returns>
    ''' <example>    
    ''' O exemplo a seguir adiciona uma nova ParametroConciliadoraCartao.
    ''' sysUsuario.Novo(Enumerador.ModuloSistema.Administracao)_x00D_
    '''     
    ''' sysUsuario.Conectar_x00D_
    '''     
    ''' If sysUsuario.Autenticar() Then_x00D_
    '''     
    '''     Dim sysParametroConciliadoraCartao As ParametroConciliadoraCartaoBO_x00D_
    ''' _x00D_
    ''' ' Inicializa o objeto para trabalhar_x00D_
    ''' sysParametroConciliadoraCartao = sysUsuario.BP.ParametroConciliadoraCartao.Novo()_x00D_
    ''' _x00D_
    ''' sysParametroConciliadoraCartao.NoPrecoMedioVenda = 1_x00D_
    ''' .CdCentroCusto = 1_x00D_
    '''_x00D_
    ''' ' Salva_x00D_
    ''' sysParametroConciliadoraCartao.Salvar()_x00D_
    '''_x00D_
    ''' sysUsuario.Desconectar()_x00D_
    '''     
    ''' End If_x00D_
    ''' </example>
    ''' <remarks></remarks>
    Public Function Novo() As ParametroConciliadoraCartaoBO
        ' Checks the "Alterar" permission, not "Incluir". The returned BO is bound to BDados,
        ' but the Finally closes the connection before the caller gets it, so a later save
        ' must reopen and rebind, as Salvar does.
        Try

            ' Abre a conexão com o banco de dados
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Returning from inside the Try still runs the Finally, so the connection is
            ' always closed on the way out.
            Return New ParametroConciliadoraCartaoBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            ' Fecha a conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    '''   Inclui um objeto da classe ParametroConciliadoraCartaoBO.
    ''' </summary>
    ''' <remarks>   </remarks>
    ''' <param name="ParametroConciliadoraCartao">Objeto da classe ParametroConciliadoraCartaoBO
    ''' </param>
    ''' <returns>    
    '''     O número de registros incluidos.
    ''' </returns>
    ''' <remarks></remarks>
    Public Function Incluir(ByRef ParametroConciliadoraCartao As ParametroConciliadoraCartaoBO) As Integer
        ' Has no TransactionScope of its own, so the insert runs directly on the plain
        ' connection. The return value is whatever count _incluir reports.
        Try

            ' Abre a conexão com o banco de dados
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' Rebinds the object so that _incluir uses the connection opened just above.
            ParametroConciliadoraCartao.DefinirBDados(BDados)

            Return ParametroConciliadoraCartao._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            ' Fecha a conexão com o banco de dados
            BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    '''   Altera um objeto da classe ParametroConciliadoraCartaoBO.
    ''' </summary>
    ''' <remarks>   </remarks>
    ''' <param name="ParametroConciliadoraCartao">Objeto da classe ParametroConciliadoraCartaoBO
    ''' </param>
    ''' <example>    
    ''' O exemplo a seguir altera uma ParametroConciliadoraCartao.
    ''' sysUsuario.Novo(Enumerador.ModuloSistema.Administracao)_x00D_
    '''     
    ''' sysUsuario.Conectar_x00D_
    '''     
    ''' If sysUsuario.Autenticar() Then_x00D_
    '''     
    '''     Dim sysParametroConciliadoraCartao As ParametroConciliadoraCartaoBO_x00D_
    ''' _x00D_
    ''' ' Inicializa o objeto para trabalhar_x00D_
    ''' sysParametroConciliadoraCartao = sysUsuario.BP.ParametroConciliadoraCartao.Obter(123)_x00D_
    ''' _x00D_
    ''' sysParametroConciliadoraCartao.NoPrecoMedioVenda = 1_x00D_
    '''_x00D_
    ''' ' Salva_x00D_
    ''' sysParametroConciliadoraCartao.Alterar()_x00D_
    '''_x00D_
    ''' sysUsuario.Desconectar()_x00D_
    '''     
    ''' End If_x00D_
    ''' </example>
    ''' <remarks></remarks>
    Public Sub Alterar(ByRef ParametroConciliadoraCartao As ParametroConciliadoraCartaoBO)
        ' Like Incluir, this has no TransactionScope of its own and writes through the plain
        ' connection opened here.
        Try

            ' Abre a conexão com o banco de dados
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Rebinds the object so that _alterar uses the connection opened just above.
            ParametroConciliadoraCartao.DefinirBDados(BDados)

            ParametroConciliadoraCartao._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            ' Fecha a conexão com o banco de dados
            BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    '''   Exclui uma coleção de objetos ParametroConciliadoraCartaoBO.
    ''' </summary>
    ''' <remarks>   </remarks>
    ''' <param name="ParametroConciliadoraCartaoBO">Coleção de objetos da classe ParametroConciliadoraCartaoBO
    ''' </param>
    ''' <example>    
    ''' O exemplo a seguir exclui uma coleção de ParametroConciliadoraCartaoes.
    ''' sysUsuario.Novo(Enumerador.ModuloSistema.Administracao)_x00D_
    '''     
    ''' sysUsuario.Conectar_x00D_
    '''     
    ''' If sysUsuario.Autenticar() Then_x00D_
    '''     
    '''     Dim sysParametroConciliadoraCartao As ParametroConciliadoraCartaoBO_x00D_
    ''' ' inicializa o objeto para trabalhara
    ''' sysParametroConciliadoraCartao = sysUsuario.BP.ParametroConciliadoraCartao.Obter(123)_x00D_
    ''' Dim blResposta As Boolean_x00D_
    ''' blResposta = sysParametroConciliadoraCartao.Excluir(sysParametroConciliadoraCartao)_x00D_
    '''_x00D_
    ''' sysUsuario.Desconectar()_x00D_
    '''     
    ''' End If_x00D_
    ''' </example>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef ParametroConciliadoraCartaoBO As Generic.List(Of ParametroConciliadoraCartaoBO), Optional IcSincronizando As Boolean = False)
        ' Deletes every item in the list, with no FoiAtualizado filter, inside one RequiresNew
        ' transaction. Either all items are removed or, if one _excluir throws, none are. An
        ' empty list commits an empty transaction.
        Try

            ' Abre a conexão com o banco de dados
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed here so that the reopen inside the scope enlists the connection in the
            ' new transaction.
            BDados.FecharConexao()

            ' Executa em uma transação, para o caso de haxer rollback.
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Abre a conexão com o banco de dados
                BDados.AbrirConexao()

                ' Efetua um laço nos itens encontrados
                For Each _ParametroConciliadoraCartaoBO As ParametroConciliadoraCartaoBO In ParametroConciliadoraCartaoBO

                    ' Binds each item to the enlisted connection before it is deleted.
                    _ParametroConciliadoraCartaoBO.DefinirBDados(BDados)

                    _ParametroConciliadoraCartaoBO._excluir()
                Next

                ' Efetua o commit da transação.
                transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Fecha a conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    '''   Exclui um objeto da classe ParametroConciliadoraCartaoBO.
    ''' </summary>
    ''' <remarks>   </remarks>
    ''' <param name="ParametroConciliadoraCartaoBO">Objeto da classe ParametroConciliadoraCartaoBO
    ''' </param>
    ''' <example>    
    ''' O exemplo a seguir exclui uma ParametroConciliadoraCartao.
    ''' sysUsuario.Novo(Enumerador.ModuloSistema.Administracao)_x00D_
    '''     
    ''' sysUsuario.Conectar_x00D_
    '''     
    ''' If sysUsuario.Autenticar() Then_x00D_
    '''     
    '''     Dim sysParametroConciliadoraCartao As ParametroConciliadoraCartaoBO_x00D_
    ''' ' inicializa o objeto para trabalhara
    ''' sysParametroConciliadoraCartao = sysUsuario.BP.ParametroConciliadoraCartao.Obter(123)_x00D_
    ''' Dim blResposta As Boolean_x00D_
    ''' blResposta = sysParametroConciliadoraCartao.Excluir(sysParametroConciliadoraCartao)_x00D_
    '''_x00D_
    ''' sysUsuario.Desconectar()_x00D_
    '''     
    ''' End If_x00D_
    ''' </example>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef ParametroConciliadoraCartaoBO As ParametroConciliadoraCartaoBO, Optional IcSincronizando As Boolean = False)
        ' Single-object form of the list Excluir. It follows the same close, scope and reopen
        ' sequence so that the delete runs in its own transaction.
        Try

            ' Abre a conexão com o banco de dados
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            ' Executa em uma transação, para o caso de haxer rollback.
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Abre a conexão com o banco de dados
                BDados.AbrirConexao()

                ParametroConciliadoraCartaoBO.DefinirBDados(BDados)

                ParametroConciliadoraCartaoBO._excluir()

                ' Efetua o commit da transação.
                transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Fecha a conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The same BancoDeDados instance is handed to every BO this class creates or rebinds.
    ''' Opening or closing it through any of them affects all of them.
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

#End Region

#Region " Membros de uso Privado - Qualquer classe, estando dentro ou fora deste namespace NÃO acessa estes membros"

    ''' <summary>
    ''' Set once, either by a constructor or by the caller through the Friend constructor, and
    ''' never replaced afterwards.
    ''' </summary>
    Dim _BDados As BriviLio.Valor.Comum.BancoDeDados

    Private _usuarioVO As Comum.UsuarioVO

#End Region

End Class
