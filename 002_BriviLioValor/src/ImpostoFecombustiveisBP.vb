Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports System.Transactions
Imports System.Data.Common

Public Class ImpostoFecombustiveisBP

    Private _BDados As BancoDeDados

    Private _usuarioVO As UsuarioVO

    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ImpostoFecombustiveisBP sem informar o módulo do Sistema")
    End Sub
    
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.gateway
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.gateway, "")
            Case Enumerador.ModuloSistema.produtor
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.produtor, "")
            Case Enumerador.ModuloSistema.restaurante
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.restaurante, "")
            Case Enumerador.ModuloSistema.mawdyPDV
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.mawdyPDV, "")
            Case Enumerador.ModuloSistema.suporte
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.suporte, "")
            Case Enumerador.ModuloSistema.financeiro
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.financeiro, "")
            Case Enumerador.ModuloSistema.ecommerce
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ecommerce, "")
            Case Enumerador.ModuloSistema.tokenCliente
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.tokenCliente, "")
            Case Enumerador.ModuloSistema.valorMG
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.valorMG, "")
            Case Enumerador.ModuloSistema.valorBA
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.valorBA, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    Public Event AndamentoImpostoFecombustiveis(ByVal DsAndamento As String)

#Region "ConsultarprocessoBP"

    ''' <summary>
    ''' Função pública Consultar no Processo de Negocio para Impostofecombustiveis
    ''' Retorna uma lista de Impostofecombustiveis baseado em filtro [Cd_ProdutoANP] [Cd_UF]
    ''' </summary>
    ''' <param name="CdProdutoANP">Codigo da ANP</param>
    ''' <param name="CdUF">Codigo da UF do produto</param>
    Public Function Consultar(Optional ByVal CdProdutoANP As Integer = Nothing, Optional ByVal CdUF As Integer = Nothing) As List(Of ImpostoFecombustiveisBO)
        Dim oImpostoFecombustiveisDAL As IImpostoFecombustiveisDAL = FabricaDeDados.FabricarImpostoFecombustiveisDAL()
        Dim oDBDataReader As DbDataReader = Nothing
        Dim oImpostoFecombustiveis As ImpostoFecombustiveisBO
        Dim ListaImpostoFecombustiveis As New List(Of ImpostoFecombustiveisBO)

        Try
            'Abre conexão com o Banco de Dados
            Me.BDados.AbrirConexao()

            'Verifica permissão com o Usuario
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            oDBDataReader = oImpostoFecombustiveisDAL._consultar(Me.BDados, CdProdutoANP, CdUF)

            Do While oDBDataReader.Read()
                oImpostoFecombustiveis = New ImpostoFecombustiveisBO(Me.BDados)
                With oImpostoFecombustiveis
                    If oDBDataReader.Item("Cd_ProdutoANP") IsNot DBNull.Value Then
                        .CdProdutoANP = CInt(oDBDataReader.Item("Cd_ProdutoANP"))
                    Else
                        .CdProdutoANP = 0
                    End If


                    If oDBDataReader.Item("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = CInt(oDBDataReader.Item("Cd_UF"))
                    Else
                        .CdUF = 0
                    End If


                    If oDBDataReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(oDBDataReader.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False

                    End If


                    If oDBDataReader.Item("Vl_EstadualSeProdutoNacional") IsNot DBNull.Value Then
                        .VlEstadualSeProdutoNacional = CDec(oDBDataReader.Item("Vl_EstadualSeProdutoNacional"))
                    Else
                        .VlEstadualSeProdutoNacional = 0

                    End If


                    If oDBDataReader.Item("Vl_FederalSeProdutoNacional") IsNot DBNull.Value Then
                        .VlFederalSeProdutoNacional = CDec(oDBDataReader.Item("Vl_FederalSeProdutoNacional"))
                    Else
                        .VlFederalSeProdutoNacional = 0

                    End If


                    If oDBDataReader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(oDBDataReader.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0

                    End If

                End With
                ListaImpostoFecombustiveis.Add(oImpostoFecombustiveis)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If oDBDataReader IsNot Nothing Then oDBDataReader.Close()
        End Try

        Return ListaImpostoFecombustiveis
    End Function

    ''' <summary>
    ''' Função pública Obter no Processo de Negocio para Impostofecombustiveis
    ''' Retorna a instancia de um Impostofecombustiveis
    ''' </summary>
    ''' <param name="CdProdutoANP">Codigo da ANP</param>
    ''' <param name="CdUF">Codigo da UF do produto</param>
    Public Function Obter(ByRef CdProdutoANP As Integer, ByRef CdUF As Integer) As ImpostoFecombustiveisBO
        If CdProdutoANP = Nothing And CdUF = Nothing Then
            Throw New Exception("Erro na consulta da ImpostoFecombustiveis, não foi informado o código para pesquisa")
        End If

        Dim oImpostoFecombustiveisDAL As IImpostoFecombustiveisDAL = FabricaDeDados.FabricarImpostoFecombustiveisDAL()
        Dim oDBDataReader As DbDataReader = Nothing
        Dim oImpostoFecombustiveis As ImpostoFecombustiveisBO = Nothing

        Try
            'Abre conexão com o Banco de Dados
            Me.BDados.AbrirConexao()

            'Verifica permissão com o Usuario
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            oDBDataReader = oImpostoFecombustiveisDAL._obter(Me.BDados, CdProdutoANP, CdUF)

            If oDBDataReader.Read() Then
                oImpostoFecombustiveis = New ImpostoFecombustiveisBO(Me.BDados)
                With oImpostoFecombustiveis
                    If oDBDataReader.Item("Cd_ProdutoANP") IsNot DBNull.Value Then
                        .CdProdutoANP = CInt(oDBDataReader.Item("Cd_ProdutoANP"))
                    Else
                        .CdProdutoANP = 0
                    End If


                    If oDBDataReader.Item("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = CInt(oDBDataReader.Item("Cd_UF"))
                    Else
                        .CdUF = 0
                    End If


                    If oDBDataReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(oDBDataReader.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False

                    End If


                    If oDBDataReader.Item("Vl_EstadualSeProdutoNacional") IsNot DBNull.Value Then
                        .VlEstadualSeProdutoNacional = CDec(oDBDataReader.Item("Vl_EstadualSeProdutoNacional"))
                    Else
                        .VlEstadualSeProdutoNacional = 0

                    End If


                    If oDBDataReader.Item("Vl_FederalSeProdutoNacional") IsNot DBNull.Value Then
                        .VlFederalSeProdutoNacional = CDec(oDBDataReader.Item("Vl_FederalSeProdutoNacional"))
                    Else
                        .VlFederalSeProdutoNacional = 0

                    End If


                    If oDBDataReader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(oDBDataReader.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0

                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not oDBDataReader Is Nothing Then oDBDataReader.Close()
        End Try
        Return oImpostoFecombustiveis
    End Function

    ''' <summary>
    ''' Função Friend Consultar no Processo de Negocio para Impostofecombustiveis
    ''' Retorna uma lista de Impostofecombustiveis baseado em filtro [Cd_ProdutoANP] [Cd_UF]
    ''' </summary>
    ''' <param name="CdProdutoANP">Codigo da ANP</param>
    ''' <param name="CdUF">Codigo da UF do produto</param>
    Friend Function _consultar(Optional ByVal CdProdutoANP As Integer = Nothing, Optional ByVal CdUF As Integer = Nothing) As List(Of ImpostoFecombustiveisBO)
        Dim oImpostoFecombustiveisDAL As IImpostoFecombustiveisDAL = FabricaDeDados.FabricarImpostoFecombustiveisDAL()
        Dim oDBDataReader As DbDataReader = Nothing
        Dim oImpostoFecombustiveis As ImpostoFecombustiveisBO
        Dim ListaImpostoFecombustiveis As New List(Of ImpostoFecombustiveisBO)

        Try
            'Verifica permissão com o Usuario
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            oDBDataReader = oImpostoFecombustiveisDAL._consultar(Me.BDados, CdProdutoANP, CdUF)

            Do While oDBDataReader.Read()
                oImpostoFecombustiveis = New ImpostoFecombustiveisBO(Me.BDados)
                With oImpostoFecombustiveis
                    If oDBDataReader.Item("Cd_ProdutoANP") IsNot DBNull.Value Then
                        .CdProdutoANP = CInt(oDBDataReader.Item("Cd_ProdutoANP"))
                    Else
                        .CdProdutoANP = 0
                    End If


                    If oDBDataReader.Item("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = CInt(oDBDataReader.Item("Cd_UF"))
                    Else
                        .CdUF = 0
                    End If


                    If oDBDataReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(oDBDataReader.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False

                    End If


                    If oDBDataReader.Item("Vl_EstadualSeProdutoNacional") IsNot DBNull.Value Then
                        .VlEstadualSeProdutoNacional = CDec(oDBDataReader.Item("Vl_EstadualSeProdutoNacional"))
                    Else
                        .VlEstadualSeProdutoNacional = 0

                    End If


                    If oDBDataReader.Item("Vl_FederalSeProdutoNacional") IsNot DBNull.Value Then
                        .VlFederalSeProdutoNacional = CDec(oDBDataReader.Item("Vl_FederalSeProdutoNacional"))
                    Else
                        .VlFederalSeProdutoNacional = 0

                    End If


                    If oDBDataReader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(oDBDataReader.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0

                    End If

                End With
                ListaImpostoFecombustiveis.Add(oImpostoFecombustiveis)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            If oDBDataReader IsNot Nothing Then oDBDataReader.Close()
        End Try

        Return ListaImpostoFecombustiveis
    End Function

    ''' <summary>
    ''' Função Friend Obter no Processo de Negocio para Impostofecombustiveis
    ''' Retorna a instancia de um Impostofecombustiveis
    ''' </summary>
    ''' <param name="CdProdutoANP">Codigo da ANP</param>
    ''' <param name="CdUF">Codigo da UF do produto</param>
    Friend Function _obter(ByRef CdProdutoANP As Integer, ByRef CdUF As Integer) As ImpostoFecombustiveisBO
        If CdProdutoANP = Nothing And CdUF = Nothing Then
            Throw New Exception("Erro na consulta da ImpostoFecombustiveis, não foi informado o código para pesquisa")
        End If

        Dim oImpostoFecombustiveisDAL As IImpostoFecombustiveisDAL = FabricaDeDados.FabricarImpostoFecombustiveisDAL()
        Dim oDBDataReader As DbDataReader = Nothing
        Dim oImpostoFecombustiveis As ImpostoFecombustiveisBO = Nothing

        Try
            'Verifica permissão com o Usuario
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            oDBDataReader = oImpostoFecombustiveisDAL._obter(Me.BDados, CdProdutoANP, CdUF)

            If oDBDataReader.Read() Then
                oImpostoFecombustiveis = New ImpostoFecombustiveisBO(Me.BDados)
                With oImpostoFecombustiveis
                    If oDBDataReader.Item("Cd_ProdutoANP") IsNot DBNull.Value Then
                        .CdProdutoANP = CInt(oDBDataReader.Item("Cd_ProdutoANP"))
                    Else
                        .CdProdutoANP = 0
                    End If


                    If oDBDataReader.Item("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = CInt(oDBDataReader.Item("Cd_UF"))
                    Else
                        .CdUF = 0
                    End If


                    If oDBDataReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(oDBDataReader.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False

                    End If


                    If oDBDataReader.Item("Vl_EstadualSeProdutoNacional") IsNot DBNull.Value Then
                        .VlEstadualSeProdutoNacional = CDec(oDBDataReader.Item("Vl_EstadualSeProdutoNacional"))
                    Else
                        .VlEstadualSeProdutoNacional = 0

                    End If


                    If oDBDataReader.Item("Vl_FederalSeProdutoNacional") IsNot DBNull.Value Then
                        .VlFederalSeProdutoNacional = CDec(oDBDataReader.Item("Vl_FederalSeProdutoNacional"))
                    Else
                        .VlFederalSeProdutoNacional = 0

                    End If


                    If oDBDataReader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(oDBDataReader.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0

                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not oDBDataReader Is Nothing Then oDBDataReader.Close()
        End Try
        Return oImpostoFecombustiveis
    End Function


#End Region

#Region "SalvarProcessoBP"

    ''' <summary>
    ''' Gerencia a Transação com o banco de dados de [ImpostoFecombustiveisBO] somente os objeto alterados será salvo
    ''' este método pode ser chamado para salvar uma lista de [ImpostoFecombustiveisBO]
    ''' </summary>
    ''' <param name="ImpostoFecombustiveisBO">Propriedade [ImpostoFecombustiveisBO]que será salvo os dados na base de dados</param>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef ImpostoFecombustiveisBO As List(Of ImpostoFecombustiveisBO))
        Try
            'Abre conexão com o Banco de Dados
            Me.BDados.AbrirConexao()

            'Verifica permissão com o Usuario
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()

            'Definir propriedade de controle de transação Distribuida
            Using scope As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                'Efetuar iterações nos objetos da Lista
                For Each oImpostoFecombustiveisBO As ImpostoFecombustiveisBO In ImpostoFecombustiveisBO
                    'Salva objetos Alterados
                    If oImpostoFecombustiveisBO.FoiAtualizado Then
                        oImpostoFecombustiveisBO.DefinirBDados(Me.BDados)
                        oImpostoFecombustiveisBO._salvar()
                    End If
                Next oImpostoFecombustiveisBO 'Próximo objeto
                'Confirmar transação
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha conexão com o Banco de Dados
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Gerencia a Transação com o banco de dados de [ImpostoFecombustiveisBO] somente os objeto alterados será salvo
    ''' este método pode ser chamado para salvar um unico objeto [ImpostoFecombustiveisBO]
    ''' </summary>
    ''' <param name="ImpostoFecombustiveisBO">Propriedade [ImpostoFecombustiveisBO]que será salvo os dados na base de dados</param>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef ImpostoFecombustiveisBO As ImpostoFecombustiveisBO)
        Try
            'Abre conexão com o Banco de Dados
            Me.BDados.AbrirConexao()

            'Verifica permissão com o Usuario
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()

            'Definir propriedade de controle de transação Distribuida
            Using scope As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                'Salva objetos Alterados
                ImpostoFecombustiveisBO.DefinirBDados(Me.BDados)
                ImpostoFecombustiveisBO._salvar()
                'Confirmar transação
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha conexão com o Banco de Dados
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Adição (instanciação) do objeto ImpostoFecombustiveisBO
    ''' </summary>
    ''' <returns>ImpostoFecombustiveisBO</returns>
    ''' <remarks></remarks>
    Public Function Novo() As ImpostoFecombustiveisBO
        Try
            'Abre conexão com o Banco de Dados
            Me.BDados.AbrirConexao()

            'Verifica permissão com o Usuario
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New ImpostoFecombustiveisBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha conexão com o Banco de Dados
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inclui o objeto [ImpostoFecombustiveisBO] na base de dados
    ''' </summary>
    ''' <param name="ImpostoFecombustiveis">Propriedade [ImpostoFecombustiveis]que será salvo os dados na base de dados</param>
    ''' <remarks></remarks>
    Public Function Incluir(ByRef ImpostoFecombustiveis As ImpostoFecombustiveisBO) As Integer
        Try
            'Abre conexão com o Banco de Dados
            Me.BDados.AbrirConexao()

            'Verifica permissão com o Usuario
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ImpostoFecombustiveis.DefinirBDados(Me.BDados)
            Return ImpostoFecombustiveis._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha conexão com o Banco de Dados
            Me.BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Altera o objeto [ImpostoFecombustiveisBO] na base de dados
    ''' </summary>
    ''' <param name="ImpostoFecombustiveis">Propriedade [ImpostoFecombustiveis]que será salvo os dados na base de dados</param>
    ''' <remarks></remarks>
    Public Sub Alterar(ByRef ImpostoFecombustiveis As ImpostoFecombustiveisBO)
        Try
            'Abre conexão com o Banco de Dados
            Me.BDados.AbrirConexao()

            'Verifica permissão com o Usuario
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ImpostoFecombustiveis.DefinirBDados(Me.BDados)
            ImpostoFecombustiveis._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha conexão com o Banco de Dados
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "ApagarProcessoBP"
    ''' <summary>
    ''' Gerencia a Transação com o banco de dados de [ImpostoFecombustiveisBO]
    ''' este método pode ser chamado para excluir uma lista de [ImpostoFecombustiveisBO] 
    ''' </summary>
    ''' <param name="ImpostoFecombustiveisBO">Propriedade [ImpostoFecombustiveisBO]que será excluido na base de dados</param>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef ImpostoFecombustiveisBO As List(Of ImpostoFecombustiveisBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            'Abre conexão com o Banco de Dados
            Me.BDados.AbrirConexao()

            'Verifica permissão com o Usuario
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            'Definir propriedade de controle de transação Distribuida
            Using scope As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                'Efetuar iterações nos objetos da Lista
                For Each oImpostoFecombustiveisBO As ImpostoFecombustiveisBO In ImpostoFecombustiveisBO
                    'Exclui objetos
                    oImpostoFecombustiveisBO.DefinirBDados(Me.BDados)
                    oImpostoFecombustiveisBO._excluir()
                Next oImpostoFecombustiveisBO 'Próximo objeto

                'Confirmar transação
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha conexão com o Banco de Dados
            Me.BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Gerencia a Transação com o banco de dados de [ImpostoFecombustiveisBO] 
    ''' este método pode ser chamado para excluir um unico objeto [ImpostoFecombustiveisBO]
    ''' </summary>
    ''' <param name="ImpostoFecombustiveisBO">Propriedade [ImpostoFecombustiveisBO]que será excluido na base de dados</param>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef ImpostoFecombustiveisBO As ImpostoFecombustiveisBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            'Abre conexão com o Banco de Dados
            Me.BDados.AbrirConexao()

            'Verifica permissão com o Usuario
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            'Definir propriedade de controle de transação Distribuida
            Using scope As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                'Exclui objetos
                ImpostoFecombustiveisBO.DefinirBDados(Me.BDados)
                ImpostoFecombustiveisBO._excluir()
                'Confirmar transação
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha conexão com o Banco de Dados
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Métodos Auxiliares"

    ''' <summary>
    ''' Método auxiliar que verifica se o usuário tem permissão para executar o método
    ''' </summary>
    ''' <param name="dsMetodo">Nome do método executado</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim blnRetAcessoPermitido As Boolean = False
        'Consultar dados do Usuário
        Dim oUsuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                blnRetAcessoPermitido = True
            Case "Incluir"
                blnRetAcessoPermitido = True
            Case "Alterar"
                blnRetAcessoPermitido = True
            Case "Excluir"
                blnRetAcessoPermitido = True
            Case "Imprimir"
                blnRetAcessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return blnRetAcessoPermitido
    End Function
#End Region
    End Class
