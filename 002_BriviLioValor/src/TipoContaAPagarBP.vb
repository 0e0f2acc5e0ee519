Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Constantes
Imports BriviLio.Valor.Comum.Enumerador

Public Class TipoContaAPagarBP
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO
#Region "Delegates e Eventos"
    Event AndamentoTipoContaAPagar(ByVal DsAndamento As String)
#End Region
#Region "Construtores"
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoContaAPagarBP sem informar o módulo do Sistema")
    End Sub
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case ModuloSistema.BalcaoDeCheque
                _BDados = New BancoDeDados(ModuloSistema.BalcaoDeCheque)
            Case ModuloSistema.EstoqueDLL
                _BDados = New BancoDeDados(ModuloSistema.EstoqueDLL)
            Case ModuloSistema.EstoqueTabletAndroid
                _BDados = New BancoDeDados(ModuloSistema.EstoqueTabletAndroid)
            Case ModuloSistema.EmissorDeNotasFiscais
                _BDados = New BancoDeDados(ModuloSistema.EmissorDeNotasFiscais)
            Case ModuloSistema.ControleDeSeguranca
                _BDados = New BancoDeDados(ModuloSistema.ControleDeSeguranca)
            Case ModuloSistema.OFX
                _BDados = New BancoDeDados(ModuloSistema.OFX)
            Case ModuloSistema.GNRE
                _BDados = New BancoDeDados(ModuloSistema.GNRE)
            Case ModuloSistema.NFE
                _BDados = New BancoDeDados(ModuloSistema.NFE)
            Case ModuloSistema.MDFE
                _BDados = New BancoDeDados(ModuloSistema.MDFE)
            Case ModuloSistema.CTe
                _BDados = New BancoDeDados(ModuloSistema.CTe)
            Case ModuloSistema.SAT
                _BDados = New BancoDeDados(ModuloSistema.SAT)
        End Select
        'Carrega Propriedades
        Me._usuarioVO = UsuarioVO
    End Sub
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        'Carrega Propriedades
        Me._usuarioVO = UsuarioVO
    End Sub
#End Region
#Region "Propriedades"
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region
#Region "Consultar"
    Public Function Consultar(Optional ByVal CdTipoContaAPagar As Integer = 0) As List(Of TipoContaAPagarBO)
        'Declaração de variáveis
        Dim TipoContaAPagarDAL As ITipoContaAPagarDAL = Nothing
        Dim DTR As DbDataReader = Nothing
        Dim TipoContaAPagarBOList As New List(Of TipoContaAPagarBO)
        'Cria um objeto de acesso a dados
        TipoContaAPagarDAL = FabricaDeDados.FabricarTipoContaAPagarDAL()
        Try
            'Abre a conexão com o BD
            BDados.AbrirConexao()
            'Validação de permissão de acesso ao método Consultar
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DTR = TipoContaAPagarDAL._consultar(BDados, CdTipoContaAPagar)
            'Percorre os registros do DataReader e preenche o ObjetoDeNegocio
            Do While DTR.Read
                Dim TipoContaAPagarBO As New TipoContaAPagarBO(BDados)
                With TipoContaAPagarBO
                    If DTR.Item("Cd_TipoContaAPagar") IsNot DBNull.Value Then .CdTipoContaAPagar = CInt(DTR.Item("Cd_TipoContaAPagar")) Else .CdTipoContaAPagar = CInt(0)
                    If DTR.Item("Ds_ContaAPagar") IsNot DBNull.Value Then .DsContaAPagar = CStr(DTR.Item("Ds_ContaAPagar")) Else .DsContaAPagar = String.Empty
                    If DTR.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(DTR.Item("Ic_Sincronizado")) Else .IcSincronizado = CBool(False)
                    If DTR.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(DTR.Item("No_CheckSum")) Else .NoCheckSum = CInt(0)
                End With
                TipoContaAPagarBOList.Add(TipoContaAPagarBO)
            Loop
        Catch ex As Exception
            'Levanta o erro pra cima
            Throw ex
        Finally
            'Fecha a conexão com o BD
            BDados.FecharConexao()
            'Fecha o Objeto de DataReader
            If DTR IsNot Nothing Then DTR.Close()
        End Try
        'Retorna o Objeto com a Lista dos Objetos de Negocio
        Return TipoContaAPagarBOList
    End Function

    Public Function Obter(ByRef CdTipoContaAPagar As Integer) As TipoContaAPagarBO
        'Valida parametros obrigatórios
        If CdTipoContaAPagar = 0 Then
            Throw New Exception("Erro na consulta da TipoContaAPagar, não foi informado o código para pesquisa")
        End If
        'Declaração de variáveis
        Dim TipoContaAPagarDAL As ITipoContaAPagarDAL = Nothing
        Dim DTR As DbDataReader = Nothing
        Dim TipoContaAPagarBO As TipoContaAPagarBO = Nothing
        'Cria um objeto de acesso a dados
        TipoContaAPagarDAL = FabricaDeDados.FabricarTipoContaAPagarDAL()
        Try
            'Abre a conexão com o BD
            BDados.AbrirConexao()
            'Validação de permissão de acesso ao método Obter
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DTR = TipoContaAPagarDAL._obter(BDados, CdTipoContaAPagar)
            If DTR.Read() Then
                Dim TipoContaAPagarBOTmp As New TipoContaAPagarBO(BDados)
                With TipoContaAPagarBOTmp
                    If DTR.Item("Cd_TipoContaAPagar") IsNot DBNull.Value Then .CdTipoContaAPagar = CInt(DTR.Item("Cd_TipoContaAPagar")) Else .CdTipoContaAPagar = CInt(0)
                    If DTR.Item("Ds_ContaAPagar") IsNot DBNull.Value Then .DsContaAPagar = CStr(DTR.Item("Ds_ContaAPagar")) Else .DsContaAPagar = String.Empty
                    If DTR.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(DTR.Item("Ic_Sincronizado")) Else .IcSincronizado = CBool(False)
                    If DTR.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(DTR.Item("No_CheckSum")) Else .NoCheckSum = CInt(0)
                End With
                TipoContaAPagarBO = TipoContaAPagarBOTmp
            End If
        Catch ex As Exception
            'Levanta o erro pra cima
            Throw ex
        Finally
            'Fecha a conexão com o BD
            BDados.FecharConexao()
            'Fecha o Objeto de DataReader
            If DTR IsNot Nothing Then DTR.Close()
        End Try
        'Retorna o Objeto de Negocio
        Return TipoContaAPagarBO
    End Function

    Friend Function _consultar(Optional ByVal CdTipoContaAPagar As Integer = 0) As List(Of TipoContaAPagarBO)
        'Declaração de variáveis
        Dim TipoContaAPagarDAL As ITipoContaAPagarDAL = Nothing
        Dim DTR As DbDataReader = Nothing
        Dim TipoContaAPagarBOList As New List(Of TipoContaAPagarBO)
        'Cria um objeto de acesso a dados
        TipoContaAPagarDAL = FabricaDeDados.FabricarTipoContaAPagarDAL()
        Try
            'Validação de permissão de acesso ao método Consultar
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            'Executa a consulta e pega o DataReader
            DTR = TipoContaAPagarDAL._consultar(BDados, CdTipoContaAPagar)
            'Percorre os registros do DataReader e preenche o ObjetoDeNegocio
            Do While DTR.Read
                Dim TipoContaAPagarBO As New TipoContaAPagarBO(BDados)
                With TipoContaAPagarBO
                    If DTR.Item("Cd_TipoContaAPagar") IsNot DBNull.Value Then .CdTipoContaAPagar = CInt(DTR.Item("Cd_TipoContaAPagar")) Else .CdTipoContaAPagar = CInt(0)
                    If DTR.Item("Ds_ContaAPagar") IsNot DBNull.Value Then .DsContaAPagar = CStr(DTR.Item("Ds_ContaAPagar")) Else .DsContaAPagar = String.Empty
                    If DTR.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(DTR.Item("Ic_Sincronizado")) Else .IcSincronizado = CBool(False)
                    If DTR.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(DTR.Item("No_CheckSum")) Else .NoCheckSum = CInt(0)
                End With
                TipoContaAPagarBOList.Add(TipoContaAPagarBO)
            Loop
        Catch ex As Exception
            'Levanta o erro pra cima
            Throw ex
        Finally
            'Libera o DataReader
            If DTR IsNot Nothing Then DTR.Close()
        End Try
        'Retorna o Objeto com a Lista dos Objetos de Negocio
        Return TipoContaAPagarBOList
    End Function

    Friend Function _obter(ByRef CdTipoContaAPagar As Integer) As TipoContaAPagarBO
        'Valida parametros obrigatórios
        If CdTipoContaAPagar = 0 Then
            Throw New Exception("Erro na consulta da TipoContaAPagar, não foi informado o código para pesquisa")
        End If

        'Declaração de variáveis
        Dim TipoContaAPagarDAL As ITipoContaAPagarDAL = Nothing
        Dim DTR As DbDataReader = Nothing
        Dim TipoContaAPagarBO As TipoContaAPagarBO = Nothing
        'Cria um objeto de acesso a dados
        TipoContaAPagarDAL = FabricaDeDados.FabricarTipoContaAPagarDAL()

        Try
            'Validação de permissão de acesso ao método Obter
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Executa a consulta e pega o DataReader
            DTR = TipoContaAPagarDAL._obter(BDados, CdTipoContaAPagar)
            If DTR.Read() Then 'SE LEU ACHOU
                'PREENCHE OBJETO COM DADOS DO DR
                Dim TipoContaAPagarBOTmp As New TipoContaAPagarBO(BDados)
                With TipoContaAPagarBOTmp
                    If DTR.Item("Cd_TipoContaAPagar") IsNot DBNull.Value Then .CdTipoContaAPagar = CInt(DTR.Item("Cd_TipoContaAPagar")) Else .CdTipoContaAPagar = CInt(0)
                    If DTR.Item("Ds_ContaAPagar") IsNot DBNull.Value Then .DsContaAPagar = CStr(DTR.Item("Ds_ContaAPagar")) Else .DsContaAPagar = String.Empty
                    If DTR.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(DTR.Item("Ic_Sincronizado")) Else .IcSincronizado = CBool(False)
                    If DTR.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(DTR.Item("No_CheckSum")) Else .NoCheckSum = CInt(0)
                End With
                TipoContaAPagarBO = TipoContaAPagarBOTmp
            End If

        Catch ex As Exception
            'Levanta o erro pra cima
            Throw ex
        Finally
            'Libera o DataReader
            If DTR IsNot Nothing Then DTR.Close()
        End Try
        'Retorna o Objeto de Negocio
        Return TipoContaAPagarBO
    End Function
#End Region
#Region "Salvar"
    Public Sub Salvar(ByRef TipoContaAPagarBO As List(Of TipoContaAPagarBO))
        Try
            'Abre conexão com o BD
            BDados.AbrirConexao()
            'Validação de permissão de acesso ao método Salvar
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            'Abre Transação, esta classe do .NET controla transações 
            'no BD por conexão.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                'Reabre a conexão com o BD
                BDados.AbrirConexao()
                For Each oTipoContaAPagarBO In TipoContaAPagarBO
                    If oTipoContaAPagarBO.FoiAtualizado Then
                        oTipoContaAPagarBO.DefinirBDados(BDados)
                        oTipoContaAPagarBO._salvar()
                    End If
                Next
                'Confirma a transação
                scope.Complete()
            End Using
        Catch ex As Exception
            'Levanta o erro pra cima
            Throw ex
        Finally
            'Fecha a Conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Sub

    Public Sub Salvar(ByRef TipoContaAPagarBO As TipoContaAPagarBO)
        Try
            'Abre conexão com o BD
            BDados.AbrirConexao()
            'Validação de permissão de acesso ao método Salvar
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            'Abre Transação, esta classe do .NET controla transações 
            'no BD por conexão.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                'Reabre a conexão com o BD
                BDados.AbrirConexao()
                TipoContaAPagarBO.DefinirBDados(BDados)
                TipoContaAPagarBO._salvar()
                'Confirma a transação
                scope.Complete()
            End Using
        Catch ex As Exception
            'Levanta o erro pra cima
            Throw ex
        Finally
            'Fecha a Conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Sub
#End Region
#Region "Incluir"
    Public Function Novo() As TipoContaAPagarBO
        Try
            'Abre conexão com o BD
            BDados.AbrirConexao()
            'Validação de permissão de acesso ao método Novo
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New TipoContaAPagarBO(BDados)
        Catch ex As Exception
            'Levanta o erro pra cima
            Throw ex
        Finally
            'Fecha a Conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Function

    Public Function Incluir(ByRef TipoContaAPagar As TipoContaAPagarBO) As Integer
        Try
            'Abre uma conexão com o banco de dados
            BDados.AbrirConexao()
            'Validação de permissão de acesso ao método Incluir
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            'Define Banco de dados no objeto a ser incluir
            'Deve ser definido isso, pois as classes de negocio são 
            'disponibilizadas e não contém a variavel de Banco
            TipoContaAPagar.DefinirBDados(BDados)
            'Inclui o Objeto
            Return TipoContaAPagar._incluir
        Catch ex As Exception
            'Levanta o erro pra cima
            Throw ex
        Finally
            'Fecha a Conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Function
#End Region
#Region "Alterar"
    Public Sub Alterar(ByRef TipoContaAPagar As TipoContaAPagarBO)
        Try
            'Abre uma conexão com o banco de dados
            BDados.AbrirConexao()
            'Validação de permissão de acesso ao método Alterar
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            'Define Banco de dados no objeto a ser Alterar
            'Deve ser definido isso, pois as classes de negocio são 
            'disponibilizadas e não contém a variavel de Banco
            TipoContaAPagar.DefinirBDados(BDados)
            'Altera o Objeto
            TipoContaAPagar._alterar()
        Catch ex As Exception
            'Levanta o erro pra cima
            Throw ex
        Finally
            'Fecha a Conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Sub
#End Region
#Region "Excluir"
    Public Sub Excluir(ByRef TipoContaAPagarBO As List(Of TipoContaAPagarBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            'Abre conexão com o BD
            BDados.AbrirConexao()
            'Validação de permissão de acesso ao método Excluir
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            'Abre Transação, esta classe do .NET controla transações 
            'no BD por conexão.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                'Reabre a conexão com o BD
                BDados.AbrirConexao()
                For Each oTipoContaAPagarBO In TipoContaAPagarBO
                    oTipoContaAPagarBO.DefinirBDados(BDados)
                    oTipoContaAPagarBO._excluir()
                Next
                'Confirma a transação
                scope.Complete()
            End Using
        Catch ex As Exception
            'Levanta o erro pra cima
            Throw ex
        Finally
            'Fecha a Conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Sub

    Public Sub Excluir(ByRef TipoContaAPagarBO As TipoContaAPagarBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            'Abre conexão com o BD
            BDados.AbrirConexao()
            'Validação de permissão de acesso ao método Excluir
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            'Abre Transação, esta classe do .NET controla transações 
            'no BD por conexão.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                'Reabre a conexão com o BD
                BDados.AbrirConexao()
                TipoContaAPagarBO.DefinirBDados(BDados)
                TipoContaAPagarBO._excluir()
                'Confirma a transação
                scope.Complete()
            End Using
        Catch ex As Exception
            'Levanta o erro pra cima
            Throw ex
        Finally
            'Fecha a Conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Sub
#End Region
#Region "Validações"
    'Método responsavel por validar o acesso a determinada funcionalidade do sistema de acordo com as permissões do usuário logado
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        'Inicializando acessoPermitido como False
        Dim acessoPermitido As Boolean = False

        'Obter usuário logado
        Dim usuarioLogadoBO As UsuarioBO
        usuarioLogadoBO = Contexto._obterUsuario(Me.usuarioVO, BDados)

        With usuarioLogadoBO
            Select Case dsMetodo
                Case "Consultar"
                    acessoPermitido = True
                Case "Incluir"
                    acessoPermitido = True
                Case "Alterar"
                    acessoPermitido = True
                Case "Excluir"
                    acessoPermitido = True
                Case "Impremir"
                    acessoPermitido = True
                Case Else
                    Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))


            End Select
        End With

        Return acessoPermitido

    End Function

#End Region

End Class
