Imports System.Data.Common
Imports System.Transactions

Public Class ParametroCurvaABCBP
    Private _BDados As BancoDeDados
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Construtor para BP da classe ParametroCurvaABC
    ''' </summary>
    Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParametroCurvaABCBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Construtor para BP da classe ParametroCurvaABC
    ''' </summary>
    ''' <param name="NoModuloSistema">Módulo do sitema</param>
    Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Varejo
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Varejo, "")
            Case Comum.Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PDV, "")
            Case Comum.Enumerador.ModuloSistema.Caixa
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Caixa, "")
            Case Comum.Enumerador.ModuloSistema.Pedidos
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Pedidos, "")
            Case Comum.Enumerador.ModuloSistema.Rest
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Rest, "")
            Case Comum.Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal, "")
            Case Comum.Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Estoque, "")
            Case Comum.Enumerador.ModuloSistema.OrdemDeProducao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.OrdemDeProducao, "")
            Case Comum.Enumerador.ModuloSistema.Manutencao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Manutencao, "")
            Case Comum.Enumerador.ModuloSistema.EstoqueIndustria
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EstoqueIndustria, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")

        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Construtor interno para quando o módulo BS(BancoDeDados) já foi criado
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' propriedade para acesso aos dados sem ter que ficar passando o BDados como parâmetro
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    Public Event AndamentoParametroCurvaABC(ByVal DsAndamento As String)


    ''' <summary>
    ''' Faz a consulta de ParametroCurvaABC, de acordo com os parametros passados
    ''' </summary>
    ''' <param name="CdParametroCurvaABC">ID do ParametroCurvaABC que se deseja trazer</param>
    ''' <returns>Retorna uma lista de ParametroCurvaABC</returns>
    Public Function Consultar(Optional ByVal CdParametroCurvaABC As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of ParametroCurvaABCBO)

        Dim ParametroCurvaABCDAL As IParametroCurvaABCDAL = FabricaDeDados.FabricarParametroCurvaABCDAL

        Dim retorno As DbDataReader = Nothing
        'declara a lista de ParametroCurvaABCBO
        Dim ParametroCurvaABCBOs As New List(Of ParametroCurvaABCBO)


        Try

            'Verifica a permissão na(s) tabela(s) do módulo pertencente no sistemausuario
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            retorno = ParametroCurvaABCDAL._consultar(Me.BDados, CdParametroCurvaABC, CdPessoaUsuaria)

            'cria os objetos de ParametroCurvaABCBO, e adicioan a lista
            While retorno.Read

                'criar um objeto ParametroCurvaABCBO
                Dim obj As New ParametroCurvaABCBO(Me.BDados)

                With obj

                    If (retorno.Item("Cd_ParametroCurvaABC") Is DBNull.Value) Then
                        .CdParametroCurvaABC = 0
                    Else
                        .CdParametroCurvaABC = CInt(retorno.Item("Cd_ParametroCurvaABC"))
                    End If


                    If (retorno.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = 0
                    Else
                        .CdPessoaUsuaria = CInt(retorno.Item("Cd_PessoaUsuaria"))
                    End If


                    If (retorno.Item("Ds_ParametroCurvaABC") Is DBNull.Value) Then
                        .DsParametroCurvaABC = String.Empty
                    Else
                        .DsParametroCurvaABC = CStr(retorno.Item("Ds_ParametroCurvaABC"))
                    End If


                    If (retorno.Item("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = False
                    Else
                        .IcSincronizado = CBool(retorno.Item("Ic_Sincronizado"))
                    End If


                    If (retorno.Item("Tx_AcumuladoA") Is DBNull.Value) Then
                        .TxAcumuladoA = 0
                    Else
                        .TxAcumuladoA = CInt(retorno.Item("Tx_AcumuladoA"))
                    End If


                    If (retorno.Item("Tx_AcumuladoB") Is DBNull.Value) Then
                        .TxAcumuladoB = 0
                    Else
                        .TxAcumuladoB = CInt(retorno.Item("Tx_AcumuladoB"))
                    End If


                    If (retorno.Item("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = CInt(retorno.Item("No_CheckSum"))
                    End If

                End With

                ParametroCurvaABCBOs.Add(obj)

            End While

        Catch ex As Exception

            Throw ex

        Finally
            Me.BDados.FecharConexao()

            If Not (retorno Is Nothing) Then
                retorno.Close()
            End If

        End Try

        Return ParametroCurvaABCBOs

    End Function

    ''' <summary>
    ''' Obtem um único Objeto ParametroCurvaABC de acordo com o ID sendo passado
    ''' </summary>
    ''' <param name="CdParametroCurvaABC">ID do ParametroCurvaABC que se deseja trazer</param>
    ''' <returns>Retorna o objeto ParametroCurvaABC</returns>
    Public Function Obter(ByRef CdParametroCurvaABC As Integer, ByRef CdPessoaUsuaria As Integer) As ParametroCurvaABCBO


        If CdParametroCurvaABC = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ParametroCurvaABC, não foi informado o código para pesquisa")
        End If

        Dim ParametroCurvaABCDAL As IParametroCurvaABCDAL = FabricaDeDados.FabricarParametroCurvaABCDAL

        Dim retorno As DbDataReader
        Dim obj As ParametroCurvaABCBO = Nothing

        Try

            'verifica se o usuário tem permissão para verificar os dados
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            retorno = ParametroCurvaABCDAL._obter(Me.BDados, CdParametroCurvaABC, CdPessoaUsuaria)

            If retorno.Read Then

                'criar um objeto ParametroCurvaABCBO

                obj = New ParametroCurvaABCBO(Me.BDados)

                With obj

                    If (retorno.Item("Cd_ParametroCurvaABC") Is DBNull.Value) Then
                        .CdParametroCurvaABC = 0
                    Else
                        .CdParametroCurvaABC = CInt(retorno.Item("Cd_ParametroCurvaABC"))
                    End If


                    If (retorno.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = 0
                    Else
                        .CdPessoaUsuaria = CInt(retorno.Item("Cd_PessoaUsuaria"))
                    End If


                    If (retorno.Item("Ds_ParametroCurvaABC") Is DBNull.Value) Then
                        .DsParametroCurvaABC = String.Empty
                    Else
                        .DsParametroCurvaABC = CStr(retorno.Item("Ds_ParametroCurvaABC"))
                    End If


                    If (retorno.Item("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = False
                    Else
                        .IcSincronizado = CBool(retorno.Item("Ic_Sincronizado"))
                    End If


                    If (retorno.Item("Tx_AcumuladoA") Is DBNull.Value) Then
                        .TxAcumuladoA = 0
                    Else
                        .TxAcumuladoA = CInt(retorno.Item("Tx_AcumuladoA"))
                    End If


                    If (retorno.Item("Tx_AcumuladoB") Is DBNull.Value) Then
                        .TxAcumuladoB = 0
                    Else
                        .TxAcumuladoB = CInt(retorno.Item("Tx_AcumuladoB"))
                    End If


                    If (retorno.Item("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = CInt(retorno.Item("No_CheckSum"))
                    End If

                End With

            End If

        Catch ex As Exception

            Throw ex

        Finally
            Me.BDados.FecharConexao()

            If Not (retorno Is Nothing) Then
                retorno.Close()
            End If

        End Try

        Return obj

    End Function

    ''' <summary>
    ''' Faz a consulta de ParametroCurvaABC, de acordo com os parametros passados
    ''' </summary>
    ''' <param name="CdParametroCurvaABC">ID do ParametroCurvaABC que se deseja trazer</param>
    ''' <returns>Retorna uma lista de ParametroCurvaABC</returns>
    Friend Function _consultar(Optional ByVal CdParametroCurvaABC As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of ParametroCurvaABCBO)

        Dim ParametroCurvaABCDAL As IParametroCurvaABCDAL = FabricaDeDados.FabricarParametroCurvaABCDAL

        Dim retorno As DbDataReader = Nothing
        'declara a lista de ParametroCurvaABCBO
        Dim ParametroCurvaABCBOs As New List(Of ParametroCurvaABCBO)


        Try

            'Verifica a permissão na(s) tabela(s) do módulo pertencente no sistemausuario
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            retorno = ParametroCurvaABCDAL._consultar(Me.BDados, CdParametroCurvaABC, CdPessoaUsuaria)

            'cria os objetos de ParametroCurvaABCBO, e adicioan a lista
            While retorno.Read

                'criar um objeto ParametroCurvaABCBO
                Dim obj As New ParametroCurvaABCBO(Me.BDados)

                With obj

                    If (retorno.Item("Cd_ParametroCurvaABC") Is DBNull.Value) Then
                        .CdParametroCurvaABC = 0
                    Else
                        .CdParametroCurvaABC = CInt(retorno.Item("Cd_ParametroCurvaABC"))
                    End If


                    If (retorno.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = 0
                    Else
                        .CdPessoaUsuaria = CInt(retorno.Item("Cd_PessoaUsuaria"))
                    End If


                    If (retorno.Item("Ds_ParametroCurvaABC") Is DBNull.Value) Then
                        .DsParametroCurvaABC = String.Empty
                    Else
                        .DsParametroCurvaABC = CStr(retorno.Item("Ds_ParametroCurvaABC"))
                    End If


                    If (retorno.Item("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = False
                    Else
                        .IcSincronizado = CBool(retorno.Item("Ic_Sincronizado"))
                    End If


                    If (retorno.Item("Tx_AcumuladoA") Is DBNull.Value) Then
                        .TxAcumuladoA = 0
                    Else
                        .TxAcumuladoA = CInt(retorno.Item("Tx_AcumuladoA"))
                    End If


                    If (retorno.Item("Tx_AcumuladoB") Is DBNull.Value) Then
                        .TxAcumuladoB = 0
                    Else
                        .TxAcumuladoB = CInt(retorno.Item("Tx_AcumuladoB"))
                    End If


                    If (retorno.Item("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = CInt(retorno.Item("No_CheckSum"))
                    End If

                End With

                ParametroCurvaABCBOs.Add(obj)

            End While

        Catch ex As Exception

            Throw ex

        Finally

            If Not (retorno Is Nothing) Then
                retorno.Close()
            End If

        End Try

        Return ParametroCurvaABCBOs

    End Function

    ''' <summary>
    ''' Obtem um único Objeto ParametroCurvaABC de acordo com o ID sendo passado
    ''' </summary>
    ''' <param name="CdParametroCurvaABC">ID do ParametroCurvaABC que se deseja trazer</param>
    ''' <returns>Retorna o objeto ParametroCurvaABC</returns>
    Friend Function _obter(ByRef CdParametroCurvaABC As Integer, ByRef CdPessoaUsuaria As Integer) As ParametroCurvaABCBO


        If CdParametroCurvaABC = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ParametroCurvaABC, não foi informado o código para pesquisa")
        End If

        Dim ParametroCurvaABCDAL As IParametroCurvaABCDAL = FabricaDeDados.FabricarParametroCurvaABCDAL

        Dim retorno As DbDataReader
        Dim obj As ParametroCurvaABCBO = Nothing

        Try

            'verifica se o usuário tem permissão para verificar os dados

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            retorno = ParametroCurvaABCDAL._obter(Me.BDados, CdParametroCurvaABC, CdPessoaUsuaria)

            If retorno.Read Then

                'criar um objeto ParametroCurvaABCBO

                obj = New ParametroCurvaABCBO(Me.BDados)

                With obj

                    If (retorno.Item("Cd_ParametroCurvaABC") Is DBNull.Value) Then
                        .CdParametroCurvaABC = 0
                    Else
                        .CdParametroCurvaABC = CInt(retorno.Item("Cd_ParametroCurvaABC"))
                    End If


                    If (retorno.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = 0
                    Else
                        .CdPessoaUsuaria = CInt(retorno.Item("Cd_PessoaUsuaria"))
                    End If


                    If (retorno.Item("Ds_ParametroCurvaABC") Is DBNull.Value) Then
                        .DsParametroCurvaABC = String.Empty
                    Else
                        .DsParametroCurvaABC = CStr(retorno.Item("Ds_ParametroCurvaABC"))
                    End If


                    If (retorno.Item("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = False
                    Else
                        .IcSincronizado = CBool(retorno.Item("Ic_Sincronizado"))
                    End If


                    If (retorno.Item("Tx_AcumuladoA") Is DBNull.Value) Then
                        .TxAcumuladoA = 0
                    Else
                        .TxAcumuladoA = CInt(retorno.Item("Tx_AcumuladoA"))
                    End If


                    If (retorno.Item("Tx_AcumuladoB") Is DBNull.Value) Then
                        .TxAcumuladoB = 0
                    Else
                        .TxAcumuladoB = CInt(retorno.Item("Tx_AcumuladoB"))
                    End If


                    If (retorno.Item("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = CInt(retorno.Item("No_CheckSum"))
                    End If

                End With

            End If

        Catch ex As Exception

            Throw ex

        Finally

            If Not (retorno Is Nothing) Then
                retorno.Close()
            End If

        End Try

        Return obj

    End Function

    ''' <summary>
    ''' Salva lista de ParametroCurvaABC, insert ou update, de acordo com estado do ParametroCurvaABC
    ''' </summary>
    ''' <param name="ParametroCurvaABCBO">Lista de ParametroCurvaABCs a serem salvos</param>
    Public Sub Salvar(ByRef ParametroCurvaABCBO As List(Of ParametroCurvaABCBO))

        Try

            'abre a conexão para fazer uma validação de negócios antes de abrir a transaction
            Me.BDados.AbrirConexao()

            'verifica se o usuário tem permissão para salvar os dados
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)


                Me.BDados.AbrirConexao()

                'varre a lista de ParametroCurvaABCBO, que foi passado como parametro, para realizar o updade ou insert
                For Each obj As ParametroCurvaABCBO In ParametroCurvaABCBO

                    'verifica se o objeto foi atualizado
                    If obj.FoiAtualizado Then

                        'Caso tenha sido atualizado chama o metodo de atualizar
                        obj.DefinirBDados(Me.BDados)
                        obj._salvar()

                    End If

                Next

                scope.Complete()

            End Using



        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Salva o ParametroCurvaABC, insert ou update, de acordo com estado do ParametroCurvaABC
    ''' </summary>
    ''' <param name="ParametroCurvaABCBO">ParametroCurvaABC a ser salvo</param>
    Public Sub Salvar(ByRef ParametroCurvaABCBO As ParametroCurvaABCBO)

        Try

            'abre a conexão para fazer uma validação de negócios antes de abrir a transaction
            Me.BDados.AbrirConexao()

            'verifica se o usuário tem permissão para salvar os dados
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                ParametroCurvaABCBO.DefinirBDados(Me.BDados)
                ParametroCurvaABCBO._salvar()

                scope.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Metodo para preparar um novo objeto ParametroCurvaABC, com os valores default
    ''' </summary>
    ''' <returns>Retorna o objeto ParametroCurvaABC com valores pré-definidos</returns>
    Public Function Novo() As ParametroCurvaABCBO

        Try
            'verifica se o usuário tem permissão para salvar os dados
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Dim obj As New ParametroCurvaABCBO(Me.BDados)
            Return obj

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Metodo publico para inclusao de ParametroCurvaABC como metodo transacao(sozinho), caso esteja em uma transação não usar.
    ''' </summary>
    ''' <param name="ParametroCurvaABC">ParametroCurvaABC para inclusão</param>
    ''' <returns>Retorna o código do ParametroCurvaABC incluído</returns>
    Public Function Incluir(ByRef ParametroCurvaABC As ParametroCurvaABCBO) As Integer

        Try

            Me.BDados.AbrirConexao()

            'verifica se o usuário tem permissão para salvar os dados
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            'Chama o metodo interno para realizar a inclusão
            ParametroCurvaABC.DefinirBDados(Me.BDados)
            Return ParametroCurvaABC._incluir()

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try


    End Function

    ''' <summary>
    ''' Alterar ParametroCurvaABC
    ''' </summary>
    ''' <param name="ParametroCurvaABC">ParametroCurvaABC para alteração</param>
    Public Sub Alterar(ByRef ParametroCurvaABC As ParametroCurvaABCBO)

        Try

            Me.BDados.AbrirConexao()

            'verifica se o usuário tem permissão para salvar os dados
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ParametroCurvaABC.DefinirBDados(Me.BDados)
            ParametroCurvaABC._alterar()

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try


    End Sub

    ''' <summary>
    ''' Exclui o ParametroCurvaABC se for sozinho, se estiver em uma transação não usar
    ''' </summary>
    ''' <param name="ParametroCurvaABCBO">Lista de ParametroCurvaABCBO</param>
    Public Sub Excluir(ByRef ParametroCurvaABCBO As List(Of ParametroCurvaABCBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            'verifica o acesso
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each obj As ParametroCurvaABCBO In ParametroCurvaABCBO
                    obj.DefinirBDados(Me.BDados)
                    obj._excluir()
                Next
                scope.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Exclui o ParametroCurvaABC, se estiver em uma transação não usar
    ''' </summary>
    ''' <param name="ParametroCurvaABCBO">ParametroCurvaABCBO</param>
    Public Sub Excluir(ByRef ParametroCurvaABCBO As ParametroCurvaABCBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            'verifica o acesso
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                ParametroCurvaABCBO.DefinirBDados(Me.BDados)
                ParametroCurvaABCBO._excluir()
                scope.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try


    End Sub


    ''' <summary>
    ''' Metodo que verifica o sistema do usuario, e verifica as permissões para tabelas e procedures do modulo
    ''' </summary>
    ''' <param name="dsMetodo">Descricao do Metodo sendo chamado na BP: "Consultar","Incluir","Alterar","Excluir","Imprimir"</param>
    ''' <returns>Retorna verdadeiro ou falso, para concessão de permissão</returns>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim retorno As Boolean = False
        Dim vUsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        'verifica as permissões para tabela Parametro com a VO de usuario
        Select Case dsMetodo
            Case "Consultar"
                retorno = True

            Case "Incluir"
                retorno = True

            Case "Alterar"
                retorno = True

            Case "Excluir"
                retorno = True

            Case "Imprimir"
                retorno = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return retorno

    End Function

End Class
