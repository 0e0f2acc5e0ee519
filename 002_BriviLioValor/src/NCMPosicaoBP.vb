''' <summary>
''' Provides reading and writing of NCMPosicaoBO records for one database module and one user. Each
''' public method opens the shared BancoDeDados connection, asks _acessoPermitido whether the named
''' operation is allowed, and then does one of two things: for reads, it maps rows from the DAL that
''' FabricaDeDados supplies; for writes, it hands the connection to each BO and calls that BO's own
''' _salvar, _incluir, _alterar or _excluir. The public methods close the connection in Finally. The
''' Friend _consultar and _obter never open or close it, so their caller must already hold it open.
''' The collection writes, and both Salvar and Excluir overloads, run inside a new TransactionScope,
''' so their items commit or roll back together.
''' </summary>
Public Class NCMPosicaoBP

#Region "Declarações"

    ''' <summary>
    ''' The one connection object every method of this instance uses; it is also handed to each BO
    ''' through DefinirBDados so the BO's own writes run on it.
    ''' </summary>
    Dim _BDados As BancoDeDados
    Dim _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

#End Region

#Region "Construtores"

    ''' <summary>
    ''' Always throws, so the class cannot be built without naming a system module.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe NCMPosicaoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module builds a BancoDeDados for that same module with an empty second argument.
    ''' A module not listed leaves _BDados as Nothing, so the first BDados.AbrirConexao call
    ''' afterwards raises NullReferenceException.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.BD_CadastroBasico
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BD_CadastroBasico, "")
            Case Comum.Enumerador.ModuloSistema.BD_RelatoriosCtb
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BD_RelatoriosCtb, "")
            Case Comum.Enumerador.ModuloSistema.BD_IntegradoCtb
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BD_IntegradoCtb, "")
            Case Comum.Enumerador.ModuloSistema.BD_Contabilidade
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BD_Contabilidade, "")
            Case Comum.Enumerador.ModuloSistema.BD_Tributos
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BD_Tributos, "")
            Case Comum.Enumerador.ModuloSistema.FS_Contabilidade
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FS_Contabilidade, "")
            Case Comum.Enumerador.ModuloSistema.FS_Tributos
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FS_Tributos, "")
            Case Comum.Enumerador.ModuloSistema.SQLITE_Autenticador
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SQLITE_Autenticador, "")
            Case Comum.Enumerador.ModuloSistema.FS_Entidades
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FS_Entidades, "")
            Case Comum.Enumerador.ModuloSistema.FS_Importador
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FS_Importador, "")
            Case Comum.Enumerador.ModuloSistema.FS_ContabilidadeConfig
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FS_ContabilidadeConfig, "")
        End Select
        ' The user is stored whichever module was chosen; _acessoPermitido later resolves it
        ' through Contexto.
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a connection the caller already owns instead of creating one, which lets the Friend
    ''' _consultar and _obter run on a connection the caller has opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Propriedades"

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#End Region

#Region "Eventos"

    Public Event AndamentoNCMPosicao(ByVal DsAndamento As String)

#End Region

#Region "Consultar"
    ''' <summary>
    ''' Consulta e retorna List(Of NCMPosicaoBO)
    ''' </summary>
    Public Function Consultar(Optional ByVal CdNCMCapitulo As Integer = -1, Optional ByVal CdNCMPosicao As Integer = -1) As List(Of NCMPosicaoBO)

        Dim DALC As INCMPosicaoDAL = FabricaDeDados.FabricarNCMPosicaoDAL
        ' Starts as Nothing so the Finally block can tell whether the DAL ever returned a reader.
        Dim DRConsulta As Common.DbDataReader = Nothing
        Dim Ret As New List(Of NCMPosicaoBO)
        Try

            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto with this same BDados.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The -1 defaults are passed to the DAL unchanged; how the DAL reads them decides
            ' whether a code filters the result.
            DRConsulta = DALC._consultar(Me.BDados, CdNCMCapitulo, CdNCMPosicao)

            Do While DRConsulta.Read

                Dim VO As New NCMPosicaoBO(Me.BDados)
                With VO
                    ' Each of the four columns maps DBNull to 0, so a row whose No_CheckSum is
                    ' NULL comes back with NoCheckSum = 0, the same as a stored zero.
                    If DRConsulta("Cd_NCMCapitulo") IsNot DBNull.Value Then
                        .CdNCMCapitulo = DRConsulta("Cd_NCMCapitulo")
                    Else
                        .CdNCMCapitulo = 0
                    End If
                    If DRConsulta("Cd_NCMPosicao") IsNot DBNull.Value Then
                        .CdNCMPosicao = DRConsulta("Cd_NCMPosicao")
                    Else
                        .CdNCMPosicao = 0
                    End If
                    If DRConsulta("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DRConsulta("Ic_Sincronizado")
                    Else
                        .IcSincronizado = 0
                    End If
                    If DRConsulta("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DRConsulta("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                Ret.Add(VO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, closing the connection first and then the reader if
            ' one was obtained.
            Me.BDados.FecharConexao()
            If DRConsulta IsNot Nothing Then
                DRConsulta.Close()
            End If
        End Try

        ' Returns an empty list, never Nothing, when no rows match.
        Return Ret

    End Function
    ''' <summary>
    ''' Recupera um NCMPosicao, usando a PK da tabela.
    ''' </summary>
    Public Function Obter(ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer) As NCMPosicaoBO

        ' Rejects the call only when both codes are -1; for example (5, -1) passes this guard and
        ' reaches the DAL.
        If (CdNCMCapitulo = -1 And CdNCMPosicao = -1) Then

            Throw New Exception("Erro na consulta da NCMPosicao, não foi informado o código para pesquisa")

        End If

        Dim DALT As INCMPosicaoDAL = FabricaDeDados.FabricarNCMPosicaoDAL
        ' Not initialised, but as a reference local it is Nothing by default, so the Finally check
        ' still works if an exception is thrown before the DAL returns.
        Dim DRConsulta As Common.DbDataReader
        Dim Ret As NCMPosicaoBO = Nothing
        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DRConsulta = DALT._obter(Me.BDados, CdNCMCapitulo, CdNCMPosicao)

            ' Only the first row is read; any further rows the reader holds are ignored.
            If DRConsulta.Read Then

                Dim VO As New NCMPosicaoBO(Me.BDados)
                With VO
                    If DRConsulta("Cd_NCMCapitulo") IsNot DBNull.Value Then
                        .CdNCMCapitulo = DRConsulta("Cd_NCMCapitulo")
                    Else
                        .CdNCMCapitulo = 0
                    End If
                    If DRConsulta("Cd_NCMPosicao") IsNot DBNull.Value Then
                        .CdNCMPosicao = DRConsulta("Cd_NCMPosicao")
                    Else
                        .CdNCMPosicao = 0
                    End If
                    If DRConsulta("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DRConsulta("Ic_Sincronizado")
                    Else
                        .IcSincronizado = 0
                    End If
                    If DRConsulta("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DRConsulta("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                Ret = VO

            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If DRConsulta IsNot Nothing Then
                DRConsulta.Close()
            End If
        End Try

        ' Nothing when no row matched, so callers must check before using the result.
        Return Ret

    End Function

#End Region

#Region "Consultar no mesmo Banco"

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection, so BDados must
    ''' already be open, for example through the Friend constructor sharing the caller's connection.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdNCMCapitulo As Integer = -1, Optional ByVal CdNCMPosicao As Integer = -1) As List(Of NCMPosicaoBO)

        Dim DALC As INCMPosicaoDAL = FabricaDeDados.FabricarNCMPosicaoDAL
        Dim DRConsulta As Common.DbDataReader = Nothing
        Dim Ret As New List(Of NCMPosicaoBO)
        Try

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DRConsulta = DALC._consultar(Me.BDados, CdNCMCapitulo, CdNCMPosicao)

            Do While DRConsulta.Read

                Dim VO As New NCMPosicaoBO(Me.BDados)
                With VO
                    If DRConsulta("Cd_NCMCapitulo") IsNot DBNull.Value Then
                        .CdNCMCapitulo = DRConsulta("Cd_NCMCapitulo")
                    Else
                        .CdNCMCapitulo = 0
                    End If
                    If DRConsulta("Cd_NCMPosicao") IsNot DBNull.Value Then
                        .CdNCMPosicao = DRConsulta("Cd_NCMPosicao")
                    Else
                        .CdNCMPosicao = 0
                    End If
                    If DRConsulta("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DRConsulta("Ic_Sincronizado")
                    Else
                        .IcSincronizado = 0
                    End If
                    If DRConsulta("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DRConsulta("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                Ret.Add(VO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection is left in whatever state the caller
            ' opened it.
            If DRConsulta IsNot Nothing Then
                DRConsulta.Close()
            End If
        End Try

        Return Ret

    End Function
    ''' <summary>
    ''' Recupera um NCMPosicao, usando a PK da tabela.
    ''' </summary>
    Friend Function _obter(ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer) As NCMPosicaoBO

        ' Same guard as Obter: only (-1, -1) is refused here.
        If (CdNCMCapitulo = -1 And CdNCMPosicao = -1) Then

            Throw New Exception("Erro na consulta da NCMPosicao, não foi informado o código para pesquisa")

        End If

        Dim DALT As INCMPosicaoDAL = FabricaDeDados.FabricarNCMPosicaoDAL
        Dim DRConsulta As Common.DbDataReader
        Dim Ret As NCMPosicaoBO = Nothing
        Try

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Runs on the caller's open connection; this method never opens or closes it.
            DRConsulta = DALT._obter(Me.BDados, CdNCMCapitulo, CdNCMPosicao)

            If DRConsulta.Read Then

                Dim VO As New NCMPosicaoBO(Me.BDados)
                With VO
                    If DRConsulta("Cd_NCMCapitulo") IsNot DBNull.Value Then
                        .CdNCMCapitulo = DRConsulta("Cd_NCMCapitulo")
                    Else
                        .CdNCMCapitulo = 0
                    End If
                    If DRConsulta("Cd_NCMPosicao") IsNot DBNull.Value Then
                        .CdNCMPosicao = DRConsulta("Cd_NCMPosicao")
                    Else
                        .CdNCMPosicao = 0
                    End If
                    If DRConsulta("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DRConsulta("Ic_Sincronizado")
                    Else
                        .IcSincronizado = 0
                    End If
                    If DRConsulta("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DRConsulta("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                Ret = VO

            End If
        Catch ex As Exception
            Throw ex
        Finally
            If DRConsulta IsNot Nothing Then
                DRConsulta.Close()
            End If
        End Try

        Return Ret

    End Function

#End Region

#Region "Salvar"

    ''' <summary>
    ''' The permission check runs on a short-lived connection that is closed before the
    ''' TransactionScope starts. The connection is then reopened inside the scope so that its work
    ''' can enlist in the new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef NCMPosicaoBO As List(Of NCMPosicaoBO))
        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()

            ' RequiresNew always starts its own transaction, even when the caller is already
            ' inside one, so these saves commit or roll back apart from the caller's work.
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each VO As NCMPosicaoBO In NCMPosicaoBO
                    ' Only items flagged FoiAtualizado are written; unchanged items in the list
                    ' cause no database work.
                    If VO.FoiAtualizado Then
                        VO.DefinirBDados(Me.BDados)
                        VO._salvar()
                    End If
                Next

                ' Reached only when every item has saved; an exception skips Complete, and
                ' disposing the scope then rolls back all items written so far.
                Transacao.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, on both the success path and the
            ' exception path.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, the item is saved without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef NCMPosicaoBO As NCMPosicaoBO)
        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()

            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                NCMPosicaoBO.DefinirBDados(Me.BDados)
                NCMPosicaoBO._salvar()

                Transacao.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Novo"
    ''' <summary>
    '''  Método para retornar um novo NCMPosicaoBO
    ''' </summary> 
    Public Function Novo() As NCMPosicaoBO
        ' The connection is opened only for the permission check. The new BO is bound to BDados,
        ' but Finally closes the connection before the caller receives it.
        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Finally still runs after this Return, so the BO is handed back with the connection
            ' already closed.
            Return New NCMPosicaoBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region "Incluir"

#Region "Incluir Um NCMPosicao" 'BO 

    ''' <summary>
    ''' Runs without a TransactionScope; the return value is whatever the BO's _incluir yields.
    ''' </summary>
    Public Function Incluir(ByRef NCMPosicao As NCMPosicaoBO) As Integer
        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            NCMPosicao.DefinirBDados(Me.BDados)

            ' DefinirBDados above must come first, so that _incluir runs on this instance's
            ' connection, which is open at this point.
            Return NCMPosicao._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

#End Region

#End Region

#Region "Incluir"

#Region "Alterar"

    ''' <summary>
    ''' Runs without a TransactionScope, so a failure inside _alterar is not rolled back by this
    ''' method.
    ''' </summary>
    Public Sub Alterar(ByRef NCMPosicao As NCMPosicaoBO)
        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            NCMPosicao.DefinirBDados(Me.BDados)

            NCMPosicao._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#End Region

#Region "Excluir"

#Region "Excluir (Sub) NCMPosicaoBO" 'Coleção

    ''' <summary>
    ''' Every item in the list is deleted, with no FoiAtualizado filter, in one RequiresNew
    ''' transaction; if any _excluir throws, the earlier deletions roll back.
    ''' </summary>
    Public Sub Excluir(ByRef NCMPosicaoBO As List(Of NCMPosicaoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each VO As NCMPosicaoBO In NCMPosicaoBO
                    VO.DefinirBDados(Me.BDados)
                    VO._excluir()
                Next

                Transacao.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Excluir (Sub) NCMPosicaoBO" 'Itens

    ''' <summary>
    ''' Same pattern as the list overload: the permission check runs on a short-lived connection,
    ''' and the delete runs inside its own RequiresNew transaction on a reopened connection.
    ''' </summary>
    Public Sub Excluir(ByRef NCMPosicaoBO As NCMPosicaoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                NCMPosicaoBO.DefinirBDados(Me.BDados)
                NCMPosicaoBO._excluir()
                Transacao.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub


#End Region

#End Region

#Region "Métodos Auxiliares"
    ''' <summary>
    ''' Needs BDados already open, because it loads the UsuarioBO through Contexto on that
    ''' connection. The answer depends only on dsMetodo: the five names Consultar, Incluir, Alterar,
    ''' Excluir and Imprimir return True.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        'A principio, não há permissão para executar o método
        Dim ret As Boolean = False

        'Obtém o UsuarioBO, conforme o UsuarioVO informado
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' The match is on exact, case-sensitive text, so a caller passing a different name, for
        ' example "Salvar", lands in Case Else.
        Select Case dsMetodo
            Case "Consultar"

                'Está vindo sempre permitido
                ret = True

            Case "Incluir"

                ret = True

            Case "Alterar"

                ret = True

            Case "Excluir"

                ret = True

            Case "Imprimir"

                ret = True

            Case Else

                ' An unknown operation name throws instead of returning False, so callers receive
                ' this message rather than their own "no permission" exception.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return ret

    End Function

#End Region

End Class
