' Business-layer class for GrupoContaDRE records: it holds one BancoDeDados and the caller's
' UsuarioVO and shares that same BancoDeDados with every GrupoContaDREBO it creates or handles.
' Public methods open the connection, check the operation name through _acessoPermitido, then call
' the data-access object from FabricaDeDados or the BO's own Friend methods, and close the
' connection in Finally. Friend _consultar and _obter do the same reads without opening or closing
' anything, so the caller must already hold an open connection. Save and delete close the
' connection used for the permission check, then reopen it inside a new TransactionScope so the BO
' work runs under that scope and commits only on Complete.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class GrupoContaDREBP
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO

    Public Sub New()
        ' The parameterless constructor always throws, so an instance can only be created by
        ' naming a module or by passing an existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe GrupoContaDREBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module builds a BancoDeDados for that same module with an empty second argument.
    ''' A module value not listed leaves _BDados as Nothing, and every later method that touches
    ''' BDados would then fail on first use.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.ArquivoCNAB
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ArquivoCNAB, "")
            Case Enumerador.ModuloSistema.ArquivoOFX
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ArquivoOFX, "")
            Case Enumerador.ModuloSistema.ContasPagarReceber
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ContasPagarReceber, "")
            Case Enumerador.ModuloSistema.EnvioEmail
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.EnvioEmail, "")
            Case Enumerador.ModuloSistema.GerenciadorNotasNFSE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.GerenciadorNotasNFSE, "")
            Case Enumerador.ModuloSistema.ModuloBancos
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ModuloBancos, "")
            Case Enumerador.ModuloSistema.NFE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFE, "")
            Case Enumerador.ModuloSistema.NFSE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFSE, "")
            Case Enumerador.ModuloSistema.Pessoa
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Pessoa, "")
            Case Enumerador.ModuloSistema.ArquivosGeral
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ArquivosGeral, "")
            Case Enumerador.ModuloSistema.Produto
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Produto, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend constructor that reuses a BancoDeDados already owned by another class. It fits with
    ''' _consultar and _obter, which leave the opening and closing of the connection to that owner.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#Region "Eventos"
    Public Event AndamentoGrupoContaDRE(ByVal DsAndamento As String)
#End Region

#Region " Consulta "
    ''' <summary>
    ''' A code of 0 is the default for both filters, and both are passed unchanged to the
    ''' data-access _consultar with an empty fourth argument. How that layer treats a 0 filter is
    ''' decided there.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdGrupoContaDRE As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of GrupoContaDREBO)
        'Instânciando o Objeto de Acesso a Dados
        Dim _GrupoContaDREDAL As IGrupoContaDREDAL = FabricaDeDados.FabricarGrupoContaDREDAL
        Dim DtrResultado As Common.DbDataReader = Nothing
        Dim _GrupoContaDREBOLista As New List(Of GrupoContaDREBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto._obterUsuario with this same BDados.
            BDados.AbrirConexao()
            'Verificando se o usuário tem permissão para usar esses métodos
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Consultado os dados
            DtrResultado = _GrupoContaDREDAL._consultar(BDados, CdGrupoContaDRE, CdPessoaUsuaria, "")
            'Traz até ultimo resultado
            Do While DtrResultado.Read
                ' Every BO built here receives the shared BDados, so it can later save or delete
                ' through the same database object.
                Dim grupoContaDRE = New GrupoContaDREBO(BDados)
                With grupoContaDRE
                    ' Each column is read only when it is not DBNull. Otherwise the property gets
                    ' a fixed default: 0 for codes and checksum, False for Ic_Sincronizado, and
                    ' String.Empty for the name. For example, a row with a null Nm_GrupoContaDRE
                    ' yields NmGrupoContaDRE = "".
                    If DtrResultado("Cd_GrupoContaDRE") IsNot DBNull.Value Then .CdGrupoContaDRE = DtrResultado("Cd_GrupoContaDRE") Else .CdGrupoContaDRE = 0
                    If DtrResultado("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = DtrResultado("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If DtrResultado("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = DtrResultado("Ic_Sincronizado") Else .IcSincronizado = False
                    If DtrResultado("Nm_GrupoContaDRE") IsNot DBNull.Value Then .NmGrupoContaDRE = DtrResultado("Nm_GrupoContaDRE") Else .NmGrupoContaDRE = String.Empty
                    If DtrResultado("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DtrResultado("No_CheckSum") Else .NoCheckSum = 0
                End With
                _GrupoContaDREBOLista.Add(grupoContaDRE)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Finally runs on success and on failure. The reader is closed only if the DAL call
            ' was reached; a failed permission check leaves it Nothing.
            BDados.FecharConexao()
            If DtrResultado IsNot Nothing Then DtrResultado.Close()
        End Try
        ' When the reader has no rows, an empty list is returned, never Nothing.
        Return _GrupoContaDREBOLista
    End Function

    Public Function Obter(ByRef CdGrupoContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) As GrupoContaDREBO
        ' The method throws only when both codes are 0. One non-zero code is enough to query, so
        ' (5, 0) passes this check and reaches the DAL.
        If CdGrupoContaDRE = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da GrupoContaDRE, não foi informado o código para pesquisa")
        End If

        'Instânciando o Objeto de Acesso a Dados
        Dim _GrupoContaDREDAL As IGrupoContaDREDAL = FabricaDeDados.FabricarGrupoContaDREDAL
        ' A local without an initializer still starts as Nothing in VB, so the Finally check works
        ' when an exception happens before the DAL call.
        Dim DtrResultado As Common.DbDataReader
        Dim _GrupoContaDREBO As GrupoContaDREBO = Nothing
        Try
            BDados.AbrirConexao()
            'Verificando se o usuário tem permissão para usar esses métodos
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            'Consultado os dados
            DtrResultado = _GrupoContaDREDAL._obter(BDados, CdGrupoContaDRE, CdPessoaUsuaria)
            'Traz até ultimo resultado
            If DtrResultado.Read Then
                _GrupoContaDREBO = New GrupoContaDREBO(BDados)
                With _GrupoContaDREBO
                    If DtrResultado("Cd_GrupoContaDRE") IsNot DBNull.Value Then .CdGrupoContaDRE = DtrResultado("Cd_GrupoContaDRE") Else .CdGrupoContaDRE = 0
                    If DtrResultado("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = DtrResultado("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If DtrResultado("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = DtrResultado("Ic_Sincronizado") Else .IcSincronizado = False
                    If DtrResultado("Nm_GrupoContaDRE") IsNot DBNull.Value Then .NmGrupoContaDRE = DtrResultado("Nm_GrupoContaDRE") Else .NmGrupoContaDRE = String.Empty
                    If DtrResultado("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DtrResultado("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not DtrResultado Is Nothing Then DtrResultado.Close()
        End Try
        Return _GrupoContaDREBO
    End Function

    'Metodo Internal
    Friend Function _consultar(Optional ByVal CdGrupoContaDRE As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of GrupoContaDREBO)
        'Instânciando o Objeto de Acesso a Dados
        Dim _GrupoContaDREDAL As IGrupoContaDREDAL = FabricaDeDados.FabricarGrupoContaDREDAL
        Dim DtrResultado As Common.DbDataReader = Nothing
        Dim _GrupoContaDREBOLista As New List(Of GrupoContaDREBO)

        ' No AbrirConexao or FecharConexao here. BDados must already be open, and it stays open
        ' afterwards for the caller that owns it.
        Try
            'Verificando se o usuário tem permissão para usar esses métodos
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            'Consultado os dados
            DtrResultado = _GrupoContaDREDAL._consultar(BDados, CdGrupoContaDRE, CdPessoaUsuaria, "")
            'Traz até ultimo resultado
            Do While DtrResultado.Read
                Dim grupoContaDRE = New GrupoContaDREBO(BDados)
                With grupoContaDRE
                    If DtrResultado("Cd_GrupoContaDRE") IsNot DBNull.Value Then .CdGrupoContaDRE = DtrResultado("Cd_GrupoContaDRE") Else .CdGrupoContaDRE = 0
                    If DtrResultado("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = DtrResultado("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If DtrResultado("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = DtrResultado("Ic_Sincronizado") Else .IcSincronizado = False
                    If DtrResultado("Nm_GrupoContaDRE") IsNot DBNull.Value Then .NmGrupoContaDRE = DtrResultado("Nm_GrupoContaDRE") Else .NmGrupoContaDRE = String.Empty
                    If DtrResultado("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DtrResultado("No_CheckSum") Else .NoCheckSum = 0
                End With
                _GrupoContaDREBOLista.Add(grupoContaDRE)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed. The connection state is left exactly as the caller had
            ' it.
            If DtrResultado IsNot Nothing Then DtrResultado.Close()
        End Try

        Return _GrupoContaDREBOLista
    End Function

    'Metodo Internal
    Friend Function _obter(ByRef CdGrupoContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) As GrupoContaDREBO
        ' Same rule as Obter: both codes 0 throws, and one non-zero code is enough to query.
        If CdGrupoContaDRE = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da GrupoContaDRE, não foi informado o código para pesquisa")
        End If

        'Instânciando o Objeto de Acesso a Dados
        Dim _GrupoContaDREDAL As IGrupoContaDREDAL = FabricaDeDados.FabricarGrupoContaDREDAL
        Dim DtrResultado As Common.DbDataReader
        Dim _GrupoContaDREBO As GrupoContaDREBO = Nothing
        Try
            'Verificando se o usuário tem permissão para usar esses métodos
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            'Consultado os dados
            DtrResultado = _GrupoContaDREDAL._obter(BDados, CdGrupoContaDRE, CdPessoaUsuaria)
            'Traz até ultimo resultado
            If DtrResultado.Read Then
                _GrupoContaDREBO = New GrupoContaDREBO(BDados)
                With _GrupoContaDREBO
                    If DtrResultado("Cd_GrupoContaDRE") IsNot DBNull.Value Then .CdGrupoContaDRE = DtrResultado("Cd_GrupoContaDRE") Else .CdGrupoContaDRE = 0
                    If DtrResultado("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = DtrResultado("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If DtrResultado("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = DtrResultado("Ic_Sincronizado") Else .IcSincronizado = False
                    If DtrResultado("Nm_GrupoContaDRE") IsNot DBNull.Value Then .NmGrupoContaDRE = DtrResultado("Nm_GrupoContaDRE") Else .NmGrupoContaDRE = String.Empty
                    If DtrResultado("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DtrResultado("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' As in _consultar, the connection is not closed here. A missing row returns Nothing.
            If DtrResultado IsNot Nothing Then DtrResultado.Close()
        End Try
        Return _GrupoContaDREBO
    End Function

#End Region

#Region "Salvar"
    ''' <summary>
    ''' Only items whose FoiAtualizado is True are saved. All of them share one transaction, so if
    ''' any _salvar throws, Complete is never reached and disposing the scope rolls back every item
    ''' saved in this call.
    ''' </summary>
    Public Sub Salvar(ByRef GrupoContaDREBO As List(Of GrupoContaDREBO))
        Try
            BDados.AbrirConexao()
            'Verificando se o usuário tem permissão para usar esses métodos
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'Fechando o banco do Parent Transaction
            BDados.FecharConexao()

            ' RequiresNew starts an independent transaction even when an ambient one exists. Its
            ' commit or rollback therefore does not follow any outer transaction.
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                'Reabrindo a Conexao para Child Transactino
                BDados.AbrirConexao()
                For Each itemGrupoContaDRE As GrupoContaDREBO In GrupoContaDREBO
                    If itemGrupoContaDRE.FoiAtualizado Then
                        ' DefinirBDados runs before _salvar so that each item uses the connection
                        ' reopened inside the scope rather than whatever BancoDeDados it was built
                        ' with.
                        itemGrupoContaDRE.DefinirBDados(BDados)
                        itemGrupoContaDRE._salvar()
                    End If
                Next
                'Commitando a transaçao
                Transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' The scope has already been disposed here, committing after Complete or rolling back
            ' otherwise. This Finally then closes the connection in both cases.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, there is no FoiAtualizado check here: the single BO is always
    ''' passed to _salvar inside its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef GrupoContaDREBO As GrupoContaDREBO)
        Try
            BDados.AbrirConexao()
            'Verificando se o usuário tem permissão para usar esses métodos
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            'Fechando o banco do Parent Transaction
            BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                'Reabrindo a Conexao para Child Transactino
                BDados.AbrirConexao()
                GrupoContaDREBO.DefinirBDados(BDados)
                GrupoContaDREBO._salvar()
                'Commitando a transaçao
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The connection is opened only for the permission check. The Return inside Try still runs
    ''' Finally, so the returned BO carries a BDados whose connection is already closed.
    ''' </summary>
    Public Function Novo() As GrupoContaDREBO
        Try
            BDados.AbrirConexao()
            'Verificando se o usuário tem permissão para usar esses métodos
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New GrupoContaDREBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs without a TransactionScope, under "Incluir" permission, and returns whatever integer
    ''' the BO's _incluir produces. The connection is closed after the call either way.
    ''' </summary>
    Public Function Incluir(ByRef GrupoContaDRE As GrupoContaDREBO) As Integer
        Try
            BDados.AbrirConexao()
            'Verificando se o usuário tem permissão para usar esses métodos
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            GrupoContaDRE.DefinirBDados(BDados)
            Return GrupoContaDRE._incluir
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Like Incluir, this runs directly on the open connection with no new TransactionScope. Any
    ''' transaction around it is whatever ambient one the caller has.
    ''' </summary>
    Public Sub Alterar(ByRef GrupoContaDRE As GrupoContaDREBO)
        Try
            BDados.AbrirConexao()
            'Verificando se o usuário tem permissão para usar esses métodos
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            GrupoContaDRE.DefinirBDados(BDados)
            GrupoContaDRE._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Excluir"

    ''' <summary>
    ''' Every item in the list is deleted, with no FoiAtualizado filter, all within one RequiresNew
    ''' transaction. One failing _excluir rolls back the deletions already done in this call.
    ''' </summary>
    Public Sub Excluir(ByRef GrupoContaDREBO As List(Of GrupoContaDREBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            'Verificando se o usuário tem permissão para usar esses métodos
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            'Fechando o banco do Parent Transaction
            BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                'Reabrindo a Conexao para Child Transactino
                BDados.AbrirConexao()
                For Each itemGrupoContaDRE As GrupoContaDREBO In GrupoContaDREBO
                    itemGrupoContaDRE.DefinirBDados(BDados)
                    itemGrupoContaDRE._excluir()
                Next
                'Commitando a transaçao
                Transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item deletion, using the same close, new scope, reopen, then DefinirBDados sequence
    ''' as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef GrupoContaDREBO As GrupoContaDREBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            'Verificando se o usuário tem permissão para usar esses métodos
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            'Fechando o banco do Parent Transaction
            BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                'Reabrindo a Conexao para Child Transactino
                BDados.AbrirConexao()
                GrupoContaDREBO.DefinirBDados(BDados)
                GrupoContaDREBO._excluir()
                'Commitando a transaçao
                Transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region


#Region "Auxiliares"
    ''' <summary>
    ''' The user is loaded through Contexto._obterUsuario before the name is checked, so a failure
    ''' there surfaces first. Each of the five listed names returns True. Any other name throws
    ''' ErroGenericoException instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Permitido As Boolean = False
        'Verificando se o usuário tem permissão para usar esses métodos
        Dim usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                Permitido = True
            Case "Incluir"
                Permitido = True
            Case "Alterar"
                Permitido = True
            Case "Excluir"
                Permitido = True
            Case "Imprimir"
                Permitido = True
            Case Else
                ' For example, dsMetodo "Listar" produces a message ending in ": Listar procure o
                ' suporte técnico". Callers here pass only "Consultar", "Incluir", "Alterar" and
                ' "Excluir".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return Permitido
    End Function

#End Region


End Class
