' Business layer for RelFinanceiro1 records. It checks an operation name with _acessoPermitido,
' reads rows through the IRelFinanceiro1DAL built by FabricaDeDados, and maps each row's columns
' into a RelFinanceiro1BO. To write, it hands BO objects its own BancoDeDados and asks them to
' save, include, change or delete themselves. Each instance holds one BancoDeDados, chosen by
' module in the public constructor or passed in by the Friend one, together with the caller's
' UsuarioVO. Public methods open the connection and close it in Finally, while the Friend
' _consultar and _obter expect the caller to hold it open. List saves and deletions run inside a
' new TransactionScope, so a batch commits or rolls back as a whole.
Option Strict On
Imports System.Data.Common
Imports System.Transactions

Public Class RelFinanceiro1BP
    ''' <summary>
    ''' Construtor sem o módulo do sistema não é permitido
    ''' </summary>
    Public Sub New()
        ' Throwing here means an instance can only be built with a module and user, or with an
        ' existing BancoDeDados through the Friend constructor.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RelFinanceiro1BP sem informar o módulo do Sistema")
    End Sub

   ''' <summary>
   ''' Construtor com o modulo que está instanciado 
   ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' The first five modules get their BancoDeDados from FabricaDeDados, and the remaining
        ' ones are built directly with an empty second argument. A module not listed leaves
        ' _BDados as Nothing, so any later call to BDados.AbrirConexao would throw.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Administrador
                Me._BDados = FabricaDeDados.ObterBancoDeDados(Comum.Enumerador.ModuloSistema.Administrador)
            Case Comum.Enumerador.ModuloSistema.Contabil
                Me._BDados = FabricaDeDados.ObterBancoDeDados(Comum.Enumerador.ModuloSistema.Contabil)
            Case Comum.Enumerador.ModuloSistema.Financeiro
                Me._BDados = FabricaDeDados.ObterBancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro)
            Case Comum.Enumerador.ModuloSistema.Fiscal
                Me._BDados = FabricaDeDados.ObterBancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal)
            Case Comum.Enumerador.ModuloSistema.Acao
                Me._BDados = FabricaDeDados.ObterBancoDeDados(Comum.Enumerador.ModuloSistema.Acao)
            Case Comum.Enumerador.ModuloSistema.ProvedorServicoWeb
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ProvedorServicoWeb, "")
            Case Comum.Enumerador.ModuloSistema.ProvedorDeDados
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ProvedorDeDados, "")
            Case Comum.Enumerador.ModuloSistema.AcaoOficial
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AcaoOficial, "")
            Case Comum.Enumerador.ModuloSistema.AcaoGerencial
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AcaoGerencial, "")
            Case Comum.Enumerador.ModuloSistema.Rural
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Rural, "")
            Case Comum.Enumerador.ModuloSistema.Ponto
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Ponto, "")
        End Select
        ' The user is stored as given and later passed to Contexto._obterUsuario on each
        ' permission check.
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Construtor usado para transações
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Shares the caller's BancoDeDados instead of choosing one by module, so this instance
        ' works on the same connection object as the caller; the Friend _consultar and _obter rely
        ' on this, since they never open or close it themselves.
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    'Propriedades
    '********************************************************************************************
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Read-only, but the same BancoDeDados object is handed to every RelFinanceiro1BO through its
    ''' constructor or DefinirBDados, so all of them share one connection.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Private _usuarioVO As Comum.UsuarioVO
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property
    '********************************************************************************************

    Public Event AndamentoRelFinanceiro1(ByVal DsAndamento As String)


    ''' <summary>
    ''' Consultar
    ''' </summary>
    Public Function Consultar() As List(Of RelFinanceiro1BO)
        Dim RelFinanceiro1DAL As IRelFinanceiro1DAL = FabricaDeDados.FabricarRelFinanceiro1DAL
        Dim dr As DbDataReader
        Dim ListaRelFinanceiro1 As New List(Of RelFinanceiro1BO)

        ' The permission check runs before the connection is opened, so a rejected call does no
        ' database work.
        If Not Me._acessoPermitido("Consultar") Then
            Throw New ErroGenericoException("Usuário não tem permissão para consultar")
        End If

        Try
            ' Opened here and closed in Finally, so the connection is released even when the DAL
            ' call or a column conversion throws.
            Me.BDados.AbrirConexao() 'Abre a conexão com o Banco de Dados

            dr = RelFinanceiro1DAL._consultar(Me.BDados)
            ' Each row becomes one BO bound to the same BDados. An empty result gives an empty
            ' list, not Nothing.
            While dr.Read 'Percorre o resultado e cria o objeto referente a esse registro
                Dim RelFinanceiro1_ As New RelFinanceiro1BO(Me.BDados)
                With RelFinanceiro1_

                    ' Every column follows one rule: DBNull becomes a neutral default (empty
                    ' string, False, Decimal.Zero), anything else goes through CStr, CBool or
                    ' CDec. For example a row with Ds_Observacao NULL, Ic_Sincronizado NULL and
                    ' Vl_Soma1 12.50 yields DsObservacao "", IcSincronizado False and VlSoma1
                    ' 12.50. A value that cannot be converted throws and is passed up by the
                    ' Catch.
                    If dr.Item("Ds_Observacao") IsNot DBNull.Value Then
                        .DsObservacao = CStr(dr.Item("Ds_Observacao"))
                    Else
                        .DsObservacao = String.Empty
                    End If

                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If dr.Item("Nm_Descricao") IsNot DBNull.Value Then
                        .NmDescricao = CStr(dr.Item("Nm_Descricao"))
                    Else
                        .NmDescricao = String.Empty
                    End If

                    If dr.Item("Nm_Grupo") IsNot DBNull.Value Then
                        .NmGrupo = CStr(dr.Item("Nm_Grupo"))
                    Else
                        .NmGrupo = String.Empty
                    End If

                    If dr.Item("Vl_Soma1") IsNot DBNull.Value Then
                        .VlSoma1 = CDec(dr.Item("Vl_Soma1"))
                    Else
                        .VlSoma1 = Decimal.Zero
                    End If


                End With

                ListaRelFinanceiro1.Add(RelFinanceiro1_)

            End While


            ' The reader is closed only on a normal finish; after an exception only the connection
            ' close in Finally runs.
            dr.Close()

        Catch ex As Exception
            'Envia a excessao para a camada de cima
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

        Return ListaRelFinanceiro1

    End Function
    '********************************************************************************************

    ''' <summary>
    ''' Obter
    ''' </summary>
    Public Function Obter() As RelFinanceiro1BO
        'Verifica Permissao
        If Not Me._acessoPermitido("Consultar") Then
            Throw New ErroGenericoException("Usuário não tem permissão para consultar")
        End If
        Dim RelFinanceiro1DAL As IRelFinanceiro1DAL = FabricaDeDados.FabricarRelFinanceiro1DAL
        Dim dr As DbDataReader
        Dim RelFinanceiro1_ As RelFinanceiro1BO = Nothing
        Try
            'Abre a conexão com o Banco de Dados
            Me.BDados.AbrirConexao()

            ' _obter receives only BDados, so which row comes back is decided on the DAL side.
            dr = RelFinanceiro1DAL._obter(Me.BDados)
            ' Only the first row is used. When the reader has no rows the method returns Nothing,
            ' so callers must test the result before using it.
            If dr.Read Then
                RelFinanceiro1_ = New RelFinanceiro1BO(Me.BDados())
                With RelFinanceiro1_

                    ' Same DBNull-to-default mapping as Consultar. The four copies of this block
                    ' (Consultar, Obter, _consultar, _obter) must be changed together when a
                    ' column is added or renamed.
                    If dr.Item("Ds_Observacao") IsNot DBNull.Value Then
                        .DsObservacao = CStr(dr.Item("Ds_Observacao"))
                    Else
                        .DsObservacao = String.Empty
                    End If

                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If dr.Item("Nm_Descricao") IsNot DBNull.Value Then
                        .NmDescricao = CStr(dr.Item("Nm_Descricao"))
                    Else
                        .NmDescricao = String.Empty
                    End If

                    If dr.Item("Nm_Grupo") IsNot DBNull.Value Then
                        .NmGrupo = CStr(dr.Item("Nm_Grupo"))
                    Else
                        .NmGrupo = String.Empty
                    End If

                    If dr.Item("Vl_Soma1") IsNot DBNull.Value Then
                        .VlSoma1 = CDec(dr.Item("Vl_Soma1"))
                    Else
                        .VlSoma1 = Decimal.Zero
                    End If


                End With

                dr.Close()
            End If
        Catch ex As Exception
            'Envia a excessao para a camada de cima
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
        Return RelFinanceiro1_
    End Function
    '********************************************************************************************


#Region "Salvar Incluir Alterar Excluir Métodos"

    ''' <summary>
    ''' Friend twin of Consultar for code that already holds an open connection, for example an
    ''' instance made with the Friend constructor inside a transaction. It neither opens nor closes
    ''' BDados and only closes its own reader.
    ''' </summary>
    Friend Function _consultar() As List(Of RelFinanceiro1BO)
        Dim RelFinanceiro1DAL As IRelFinanceiro1DAL = FabricaDeDados.FabricarRelFinanceiro1DAL
        Dim dr As DbDataReader
        Dim ListaRelFinanceiro1 As New List(Of RelFinanceiro1BO)

        If Not Me._acessoPermitido("Consultar") Then
            Throw New ErroGenericoException("Usuário não tem permissão para consultar")
        End If

        Try

            dr = RelFinanceiro1DAL._consultar(Me.BDados)
            While dr.Read 'Percorre o resultado e cria o objeto referente a esse registro
                Dim RelFinanceiro1_ As New RelFinanceiro1BO(Me.BDados)
                With RelFinanceiro1_

                    If dr.Item("Ds_Observacao") IsNot DBNull.Value Then
                        .DsObservacao = CStr(dr.Item("Ds_Observacao"))
                    Else
                        .DsObservacao = String.Empty
                    End If

                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If dr.Item("Nm_Descricao") IsNot DBNull.Value Then
                        .NmDescricao = CStr(dr.Item("Nm_Descricao"))
                    Else
                        .NmDescricao = String.Empty
                    End If

                    If dr.Item("Nm_Grupo") IsNot DBNull.Value Then
                        .NmGrupo = CStr(dr.Item("Nm_Grupo"))
                    Else
                        .NmGrupo = String.Empty
                    End If

                    If dr.Item("Vl_Soma1") IsNot DBNull.Value Then
                        .VlSoma1 = CDec(dr.Item("Vl_Soma1"))
                    Else
                        .VlSoma1 = Decimal.Zero
                    End If


                End With

                ListaRelFinanceiro1.Add(RelFinanceiro1_)

            End While

        Catch ex As Exception
            'Envia a excessao para a camada de cima
            Throw ex
        Finally
            ' dr is Nothing until the DAL returns a reader, so if _consultar itself throws, this
            ' check avoids a second exception in Finally that would replace the first.
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return ListaRelFinanceiro1
    End Function
    '********************************************************************************************

    Friend Function _obter() As RelFinanceiro1BO
        'Verifica Permissao
        If Not Me._acessoPermitido("Consultar") Then
            Throw New ErroGenericoException("Usuário não tem permissão para consultar")
        End If
        Dim RelFinanceiro1DAL As IRelFinanceiro1DAL = FabricaDeDados.FabricarRelFinanceiro1DAL
        Dim dr As DbDataReader
        Dim RelFinanceiro1_ As RelFinanceiro1BO = Nothing
        Try

            ' Like Obter but without touching the connection. It returns Nothing when no row comes
            ' back, and the reader is closed in Finally whether or not a row was read.
            dr = RelFinanceiro1DAL._obter(Me.BDados)
            If dr.Read Then
                RelFinanceiro1_ = New RelFinanceiro1BO(Me.BDados())
                With RelFinanceiro1_

                    If dr.Item("Ds_Observacao") IsNot DBNull.Value Then
                        .DsObservacao = CStr(dr.Item("Ds_Observacao"))
                    Else
                        .DsObservacao = String.Empty
                    End If

                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If dr.Item("Nm_Descricao") IsNot DBNull.Value Then
                        .NmDescricao = CStr(dr.Item("Nm_Descricao"))
                    Else
                        .NmDescricao = String.Empty
                    End If

                    If dr.Item("Nm_Grupo") IsNot DBNull.Value Then
                        .NmGrupo = CStr(dr.Item("Nm_Grupo"))
                    Else
                        .NmGrupo = String.Empty
                    End If

                    If dr.Item("Vl_Soma1") IsNot DBNull.Value Then
                        .VlSoma1 = CDec(dr.Item("Vl_Soma1"))
                    Else
                        .VlSoma1 = Decimal.Zero
                    End If


                End With

            End If

        Catch ex As Exception
            'Envia a excessao para a camada de cima
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return RelFinanceiro1_
    End Function
    '********************************************************************************************

    ''' <summary>
    '''  Salvar uma lista de Objetos 
    ''' </summary>
    Public Sub Salvar(ByRef RelFinanceiro1BO As List(Of RelFinanceiro1BO))

        Try
            ' The connection is opened for the permission check, which hands BDados to
            ' Contexto._obterUsuario, and closed again before the transaction scope starts.
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            ' RequiresNew starts a fresh transaction regardless of any ambient one, and the
            ' connection is reopened inside the scope so its work happens while that transaction
            ' is current. If any _salvar throws, Complete is never reached and disposing the scope
            ' rolls back the whole batch.
            Using stTransactionScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Only objects whose FoiAtualizado is True are rebound and saved. For example,
                ' with three objects of which one was changed, only that one gets DefinirBDados
                ' and _salvar. An empty list simply completes an empty transaction.
                Me.BDados.AbrirConexao()
                'Percorre a lista de Objetos
                For Each RelFinanceiro1 As RelFinanceiro1BO In RelFinanceiro1BO
                    'Verifica se objeto está alterado
                    If RelFinanceiro1.FoiAtualizado Then
                        'Define o BDados da transação no Objeto
                        RelFinanceiro1.DefinirBDados(Me.BDados)
                        'Salva o Objeto
                        RelFinanceiro1._salvar()
                    End If
                Next
                'Commita os dados
                stTransactionScope.Complete()
            End Using
        Catch ex As Exception
            'Envia a excessao para a camada de cima
            Throw ex
        Finally
            ' Runs after the scope is disposed, and also when the permission check threw, so the
            ' connection opened for the check is always closed.
            Me.BDados.FecharConexao()
        End Try
    End Sub
    '********************************************************************************************

    ''' <summary>
    ''' Salvar um objeto
    ''' </summary>
    Public Sub Salvar(ByRef RelFinanceiro1BO As RelFinanceiro1BO)
        ' Same open, check, close, reopen sequence as the list version, but this object is saved
        ' whether or not FoiAtualizado is set.
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()

            Using stTransactionScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                'Define o BDados da transação no Objeto
                RelFinanceiro1BO.DefinirBDados(Me.BDados)
                'Salva o Objeto
                RelFinanceiro1BO._salvar()
                'Commita os dados
                stTransactionScope.Complete()
            End Using

        Catch ex As Exception
            'Envia a excessao para a camada de cima
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    '********************************************************************************************

    ''' <summary>
    ''' Cria um novo objeto para ser preenchido e Incluido
    ''' </summary>
    Public Function Novo() As RelFinanceiro1BO
        ' Only builds an unsaved BO bound to BDados. Nothing reaches the database until the object
        ' is passed to Incluir or a Salvar overload.
        If Not Me._acessoPermitido("Incluir") Then
            Throw New ErroGenericoException("Usuário não tem permissão para incluir")
        End If
        Return New RelFinanceiro1BO(Me.BDados)
    End Function
    '********************************************************************************************

    ''' <summary>
    ''' Incluir um objeto
    ''' </summary>
    Public Sub Incluir(ByRef RelFinanceiro1 As RelFinanceiro1BO)
        ' Incluir and Alterar check permission before opening the connection and run without a
        ' TransactionScope of their own, unlike the Salvar and Excluir overloads.
        If Not Me._acessoPermitido("Incluir") Then
            Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
        End If
        Try
            'Abre a conexão com o Banco de Dados
            Me.BDados.AbrirConexao()

            'Define o BDados
            RelFinanceiro1.DefinirBDados(Me.BDados)
            ' DefinirBDados is called first so that _incluir works on the connection just opened
            ' here. The connection is closed in Finally whether the insert succeeds or not.
            RelFinanceiro1._incluir()
        Catch ex As Exception
            'Envia a excessao para a camada de cima
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    '********************************************************************************************

    ''' <summary>
    ''' Alterar um objeto
    ''' </summary>
    Public Sub Alterar(ByRef RelFinanceiro1 As RelFinanceiro1BO)
        If Not Me._acessoPermitido("Alterar") Then
            Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
        End If

        Try

            'Abre a conexão com o Banco de Dados
            Me.BDados.AbrirConexao()

            'Define o BDados
            RelFinanceiro1.DefinirBDados(Me.BDados)
            ' As in Incluir, the object is rebound to the opened BDados before _alterar runs.
            RelFinanceiro1._alterar()
        Catch ex As Exception
            'Envia a excessao para a camada de cima
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    '********************************************************************************************

    ''' <summary>
    ''' Recebe uma lista de objetos a ser excluido
    ''' </summary>
    Public Sub Excluir(ByRef RelFinanceiro1BO As List(Of RelFinanceiro1BO))
        ' Unlike the list Salvar, every object in the list is deleted, with no FoiAtualizado
        ' filter.
        Try
            'Abre a conexão com o Banco de Dados
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If


            Me.BDados.FecharConexao()
            Using stTransactionScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a conexão com o Banco de Dados
                Me.BDados.AbrirConexao()
                For Each RelFinanceiro1 As RelFinanceiro1BO In RelFinanceiro1BO
                    'Define o BDados da transação no Objeto
                    RelFinanceiro1.DefinirBDados(Me.BDados)
                    RelFinanceiro1._excluir()
                Next

                ' Reached only if every _excluir succeeded. A failure on any object stops the
                ' loop, and the scope, disposed without Complete, rolls back the deletions already
                ' made.
                stTransactionScope.Complete()
            End Using

        Catch ex As Exception
            'Envia a excessao para a camada de cima
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    '********************************************************************************************

    Public Sub Excluir(ByRef RelFinanceiro1BO As RelFinanceiro1BO)
        ' Single-object form of Excluir: the same permission check on an open connection, then one
        ' _excluir inside its own RequiresNew scope.
        Try
            'Abre a conexão com o Banco de Dados
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()
            Using stTransactionScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a conexão com o Banco de Dados
                Me.BDados.AbrirConexao()
                'Define o BDados da transação no Objeto
                RelFinanceiro1BO.DefinirBDados(Me.BDados)
                RelFinanceiro1BO._excluir()
                stTransactionScope.Complete()
            End Using

        Catch ex As Exception
            'Envia a excessao para a camada de cima
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Verifica se usuário tem permissão
    ''' </summary>
    ''' <param name="dsMetodo">Metodo que chamou a funçao precisa ser exatamente com o nome</param>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' blRetorno starts False, but each listed case sets it to True and any other name throws,
        ' so as written the function returns True or raises an exception.
        Dim blRetorno As Boolean = False

        ' The user is looked up through Contexto with the current BDados. Salvar and Excluir make
        ' this call with the connection open, while Consultar, Obter, Incluir, Alterar and Novo
        ' make it with the connection as the caller left it.
        Dim objContexto As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)


        ' Callers pass an operation name from this list, not their own method name: both Salvar
        ' overloads pass "Alterar", and Novo and Incluir pass "Incluir".
        Select Case dsMetodo
            Case "Consultar"
                blRetorno = True
            Case "Incluir"
                blRetorno = True
            Case "Alterar"
                blRetorno = True
            Case "Excluir"
                blRetorno = True
            Case "Imprimir"
                blRetorno = True
            Case Else
                ' Any other name, such as "Salvar", ends here with an exception that includes the
                ' name, instead of a False result.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        Return blRetorno

    End Function

#End Region

End Class
