Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador



'''<summary>
''' Define a classe CESTBP.vb com os atributos e operações relacionando CEST - Código Especificador da Substituição Tributária
''' </summary>
Public Class CESTBP

    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO

#Region "Construtores"
    ''' <summary>
    ''' Construtor padrão da Classe CESTBP, não permitido sem informar o módulo do sistema
    ''' </summary>
    ''' <Exception> Exceção </Exception>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CESTBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Construtor padrão da Classe CESTBP, inicializa o objeto de banco de dados para acesso ao banco de dados informado no parâmetro do construtor e inicializa o objeto usuário
    ''' </summary>
    ''' <Exception> Exceção </Exception>
    ''' <param name="UsuarioVO">Objeto Instanciado do tipo UsuarioVO.vb com informações do usuário logado;</param>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        Select Case NoModuloSistema
            Case ModuloSistema.Fisico
                _BDados = New BancoDeDados(ModuloSistema.Fisico, "")
            Case ModuloSistema.Comum
                _BDados = New BancoDeDados(ModuloSistema.Comum, "")
            Case ModuloSistema.Cadastros
                _BDados = New BancoDeDados(ModuloSistema.Cadastros, "")
            Case ModuloSistema.OrdemServico
                _BDados = New BancoDeDados(ModuloSistema.OrdemServico, "")
            Case ModuloSistema.Restaurante
                _BDados = New BancoDeDados(ModuloSistema.Restaurante, "")
            Case ModuloSistema.NFe
                _BDados = New BancoDeDados(ModuloSistema.NFe, "")
            Case ModuloSistema.PDV
                _BDados = New BancoDeDados(ModuloSistema.PDV, "")
            Case ModuloSistema.Orcamento
                _BDados = New BancoDeDados(ModuloSistema.Orcamento, "")
            Case ModuloSistema.Completo
                _BDados = New BancoDeDados(ModuloSistema.Completo, "")
            Case ModuloSistema.NFse
                _BDados = New BancoDeDados(ModuloSistema.NFse, "")
            Case ModuloSistema.CTe
                _BDados = New BancoDeDados(ModuloSistema.CTe, "")
        End Select

        _usuarioVO = UsuarioVO
    End Sub


    '''<summary>
    ''' Construtor personalizado da Classe CESTBP, inicializa o objeto 
    '''</summary>
    ''' <param name="BDados">Objeto com a sessão do banco aberta para ser utilizado nas transações</param>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades"


    ''' <summary>
    ''' Objeto de acesso ao banco de dados
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Propriedade referente ao objeto Usuario
    ''' </summary>
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoCEST(ByVal DsAndamento As String)


#End Region

#Region "Funções e Rotinas Públicas"

    ''' <summary>
    ''' Função que Retornará uma Lista de Objetos "CEST"
    ''' </summary>
    ''' <returns>Lista de objetos</returns>
    Public Function Consultar(Optional ByVal CdCEST As String = "", Optional ByVal DsCEST As String = "") As List(Of CESTBO)


        Dim FabricaCEST As ICESTDAL = FabricaDeDados.FabricarCESTDAL()

        Dim Dr As DbDataReader = Nothing
        Dim list As New List(Of CESTBO)

        Try
            ' ###############################
            ' Abre Conexao
            ' ###############################
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Dr = FabricaCEST._consultar(BDados, CdCEST, DsCEST)
            While Dr.Read
                Dim VO = New CESTBO(BDados)
                With VO
                    If Not Dr("Cd_CEST") Is DBNull.Value Then
                        .CdCEST = Dr("Cd_CEST")
                    Else
                        .CdCEST = String.Empty
                    End If

                    If Not Dr("Ds_CEST") Is DBNull.Value Then
                        .DsCEST = Dr("Ds_CEST")
                    Else
                        .DsCEST = String.Empty
                    End If

                    If Not Dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not Dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = Dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                list.Add(VO)
            End While
        Catch ex As Exception
            Throw (ex)
        Finally
            'Fecha conexao com o banco
            BDados.FecharConexao()

            If Dr IsNot Nothing Then
                Dr.Close()
            End If
        End Try

        Return list
    End Function


    ''' <summary>
    ''' Função que obtem e retorna um objeto CESTBO
    ''' </summary>
    ''' <returns>Objeto CESTBO</returns>
    Public Function Obter(ByRef CdCEST As String) As CESTBO

        If CdCEST = String.Empty Then Throw New Exception("Erro na consulta da CEST, não foi informado o código para pesquisa")


        Dim FabricaDeCEST As ICESTDAL = FabricaDeDados.FabricarCESTDAL()
        Dim Dr As DbDataReader = Nothing
        Dim VO As CESTBO = Nothing
        Try

            ' ###############################
            ' Abre Conexao
            ' ###############################
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Dr = FabricaDeCEST._obter(BDados, CdCEST)

            If Dr.Read Then


                VO = New CESTBO(BDados)

                With VO



                    If Not Dr("Cd_CEST") Is DBNull.Value Then
                        .CdCEST = Dr("Cd_CEST")
                    Else
                        .CdCEST = String.Empty
                    End If

                    If Not Dr("Ds_CEST") Is DBNull.Value Then
                        .DsCEST = Dr("Ds_CEST")
                    Else
                        .DsCEST = String.Empty
                    End If

                    If Not Dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not Dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = Dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If


        Catch ex As Exception
            Throw (ex)
        Finally
            'Fecha conexao com o banco
            BDados.FecharConexao()
            If Dr IsNot Nothing Then Dr.Close()
        End Try

        Return VO
    End Function

    ''' <summary>
    ''' Função que recupera uma lista de entidades CESTBO
    ''' </summary>
    ''' <returns>Lista de objetos CESTBO</returns>
    Friend Function _consultar(Optional ByVal CdCEST As String = "", Optional ByVal DsCEST As String = "") As List(Of CESTBO)
        Dim FabricaDeCEST As ICESTDAL = FabricaDeDados.FabricarCESTDAL()
        Dim Dr As DbDataReader = Nothing
        Dim list As New List(Of CESTBO)

        Try


            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Dr = FabricaDeCEST._consultar(BDados, CdCEST, DsCEST)

            While Dr.Read


                Dim VO = New CESTBO(BDados)

                With VO

                    If Not Dr("Cd_CEST") Is DBNull.Value Then
                        .CdCEST = Dr("Cd_CEST")
                    Else
                        .CdCEST = String.Empty
                    End If

                    If Not Dr("Ds_CEST") Is DBNull.Value Then
                        .DsCEST = Dr("Ds_CEST")
                    Else
                        .DsCEST = String.Empty
                    End If

                    If Not Dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not Dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = Dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If


                End With

                list.Add(VO)

            End While

        Catch ex As Exception
            Throw (ex)
        Finally
            If Dr IsNot Nothing Then Dr.Close()
        End Try

        Return list

    End Function

    ''' <summary>
    ''' Função de uso interno do BP que obtem e retorna um objeto CESTBO
    ''' </summary>
    ''' <returns>Objeto CESTBO</returns>
    Friend Function _obter(ByRef CdCEST As String) As CESTBO

        If CdCEST = String.Empty Then Throw New Exception("Erro na consulta da CEST, não foi informado o código para pesquisa")

        Dim FabricaDeCEST As ICESTDAL = FabricaDeDados.FabricarCESTDAL()
        Dim Dr As DbDataReader = Nothing
        Dim VO As CESTBO = Nothing
        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Dr = FabricaDeCEST._obter(BDados, CdCEST)

            If Dr.Read Then

                VO = New CESTBO(BDados)

                With VO

                    If Not Dr("Cd_CEST") Is DBNull.Value Then
                        .CdCEST = Dr("Cd_CEST")
                    Else
                        .CdCEST = String.Empty
                    End If

                    If Not Dr("Ds_CEST") Is DBNull.Value Then
                        .DsCEST = Dr("Ds_CEST")
                    Else
                        .DsCEST = String.Empty
                    End If

                    If Not Dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not Dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = Dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If


        Catch ex As Exception
            Throw (ex)
        Finally
            If Dr IsNot Nothing Then Dr.Close()
        End Try

        Return VO
    End Function


    ''' <summary>
    ''' Procedímento que Porcede a Alteração de registros Existentes Inserindo uma coleção de objetos na transação
    ''' </summary>
    ''' <param name="CESTBO"> Objeto VO do Arquivo "CESTBO.vb"</param>
    Public Sub Salvar(ByRef CESTBO As List(Of CESTBO))
        ' Porcedimento que salva uma Coleção de Objetos
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'Fecha a conexão com Banco de dados
            BDados.FecharConexao()

            'Escopo transacional
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                'Abre conexão com banco de dados
                BDados.AbrirConexao()

                'Loop de gravação
                For Each cEST As CESTBO In CESTBO
                    If cEST.FoiAtualizado() Then
                        'Configura banco de dados
                        cEST.DefinirBDados(BDados)

                        'salva
                        cEST._salvar()
                    End If
                Next

                ' Finaliza o Escopo de Transação
                Transacao.Complete()

            End Using
        Catch ex As Exception
            Throw (ex)
        Finally
            'Fecha conexão com banco de dados
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Procedímento que Porcede a Alteração de um registro Existente Inserindo um objeto na transação
    ''' </summary>
    ''' <param name="CESTBO"> Objeto VO do Arquivo "CESTBO.vb"</param>
    Public Sub Salvar(ByRef CESTBO As CESTBO)
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'Fecha a conexão com Banco de dados
            BDados.FecharConexao()

            'Escopo transacional
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                'Abre conexão com banco de dados
                BDados.AbrirConexao()

                'Configura banco de dados
                CESTBO.DefinirBDados(BDados)

                'salva
                CESTBO._salvar()

                ' Finaliza o Escopo de Transação
                Transacao.Complete()

            End Using

        Catch ex As Exception
            Throw (ex)
        Finally
            'Fecha conexão com banco de dados
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Cria um objeto para receber as informaçoes
    ''' </summary>
    ''' <return>retorna um objeto instanciado da classe "CESTBO.vb"</return>
    Public Function Novo() As CESTBO
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New CESTBO(BDados)

        Catch ex As Exception
            Throw (ex)
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Procedímento que Porcede a Inserção de novos registros, inicia as configurações de banco e transações, cada novo objeto deve 
    ''' ser incluido na transação Separadamente. Cada inclusão na transação deve ser Auto-Suficiente(Ter início, meio e fim).
    ''' </summary>
    ''' <param name="CEST"> Objeto VO do Arquivo "CESTBO.vb"</param>
    Public Function Incluir(ByRef CEST As CESTBO) As Integer
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            CEST.DefinirBDados(BDados)
            Return CEST._incluir


        Catch ex As Exception
            Throw (ex)
        Finally

            BDados.FecharConexao()

        End Try
    End Function


    ''' <summary>
    ''' Procedímento que Porcede a Alteração de registros Existentes, inicia as configurações de banco e transações, cada novo objeto deve ser incluido na transação Separadamente
    ''' </summary>
    ''' <param name="CEST"> Objeto VO do Arquivo "CESTBO.vb"</param>
    Public Sub Alterar(ByRef CEST As CESTBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            CEST.DefinirBDados(BDados)

            CEST._alterar()

        Catch ex As Exception
            Throw (ex)
        Finally

            BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Procedímento que Exclui registros Existentes Incluindo os objetos na transação
    ''' </summary>
    ''' <param name="CESTBO"> Objeto VO do Arquivo "CESTBO.vb"</param>
    Public Sub Excluir(ByRef CESTBO As List(Of CESTBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Porcedimento que Exclui uma Coleção de Objetos
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            'Fecha a conexão com Banco de dados
            BDados.FecharConexao()

            'Escopo transacional
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                'Abre conexão com banco de dados
                BDados.AbrirConexao()

                'Loop de exclusão
                For Each _CESTBO As CESTBO In CESTBO
                    'Configura banco de dados
                    _CESTBO.DefinirBDados(BDados)

                    'Exclui
                    _CESTBO._excluir()
                Next

                ' Finaliza o Escopo de Transação
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw (ex)
        Finally
            'Fecha conexão com banco de dados
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Porcedimento que Inclui um objeto na transação para Exclusão
    ''' </summary>
    ''' <param name="CESTBO"> Objeto VO do Arquivo "CESTBO.vb"</param>
    Public Sub Excluir(ByRef CESTBO As CESTBO, Optional ByVal IcSincronizando As Boolean = False)
        Try


            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            'Fecha a conexão com Banco de dados
            BDados.FecharConexao()

            'Escopo transacional
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                'Abre conexão com banco de dados
                BDados.AbrirConexao()

                'Configura banco de dados
                CESTBO.DefinirBDados(BDados)

                'Exclui
                CESTBO._excluir()


                ' Finaliza o Escopo de Transação
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw (ex)
        Finally
            'Fecha conexão com banco de dados
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Demais Funções e Procedimentos do BP"

    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False

        Dim usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo

            Case "Consultar"
                acessoPermitido = True
            Case "Incluir"
                acessoPermitido = True
            Case "Alterar"
                acessoPermitido = True
            Case "Excluir"
                acessoPermitido = True
            Case "Imprimir"
                acessoPermitido = True
            Case Else
                Throw New ErroGenericoException(("O usuário não tem permissão para modulo  : " + dsMetodo) + " procure o suporte técnico")
        End Select

        Return acessoPermitido
    End Function
#End Region

End Class
